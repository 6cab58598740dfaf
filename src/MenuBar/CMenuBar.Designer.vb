Namespace MenuBar
    Partial Public Class CMenuBar

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Wird vom Windows Form-Designer benötigt.
        Private components As System.ComponentModel.IContainer

        'HINWEIS: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
        'Das Bearbeiten ist über den Windows Form-Designer möglich.  
        'Das Bearbeiten über den Code-Editor ist nicht möglich.
        Friend WithEvents Label1 As System.Windows.Forms.Label
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.Label1 = New System.Windows.Forms.Label
            Me.SuspendLayout()
            '
            'Label1
            '
            Me.Label1.Location = New System.Drawing.Point(0, 0)
            Me.Label1.Name = "Label1"
            Me.Label1.Size = New System.Drawing.Size(240, 24)
            Me.Label1.TabIndex = 0
            Me.Label1.Text = "CMenuBar"
            '
            'CMenuBar
            '
            Me.Controls.Add(Me.Label1)
            Me.Name = "CMenuBar"
            Me.Size = New System.Drawing.Size(512, 40)
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
