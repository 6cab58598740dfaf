Namespace ApplicationArea
Partial Class CApplicationArea

#Region " Windows Form Designer generated code "


    Private components As System.ComponentModel.IContainer

    Friend WithEvents pnlApplArea As MIDETRA.DTM.GUI.Controls.ApplicationArea.CApplPanel

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.pnlApplArea = New MIDETRA.DTM.GUI.Controls.ApplicationArea.CApplPanel()
        Me.SuspendLayout()
        '
        'pnlApplArea
        '
        Me.pnlApplArea.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlApplArea.CommunicationSet = False
        Me.pnlApplArea.Controls.Add(Me.pnlApplArea.MessageLabel)
        Me.pnlApplArea.Language = 0
        Me.pnlApplArea.Location = New System.Drawing.Point(0, 0)
        '
        'pnlApplArea.MessageLabel
        '
        Me.pnlApplArea.MessageLabel.Location = New System.Drawing.Point(0, 0)
        Me.pnlApplArea.MessageLabel.Name = ""
        Me.pnlApplArea.MessageLabel.TabIndex = 0
        Me.pnlApplArea.MessageLabel.Visible = False
        Me.pnlApplArea.Name = "pnlApplArea"
        Me.pnlApplArea.Size = New System.Drawing.Size(328, 150)
        Me.pnlApplArea.TabIndex = 0
        Me.pnlApplArea.UserLevel = 0
        '
        'CApplicationArea
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.pnlApplArea)
        Me.Name = "CApplicationArea"
        Me.Size = New System.Drawing.Size(328, 150)
        Me.ResumeLayout(False)

    End Sub

#End Region


#Region " Interface resource handling (release) "


    '''<summary>
    ''' Because of (common) disposing the dispose procedure must be override
    ''' to free all allocated resources.
    ''' </summary>
    '''<remarks>
    ''' If disposing is true then the Components collection in base class may
    ''' be disposed. Notice that the Components collection in base class is
    ''' used when components are added to children at design time.
    ''' </remarks>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)

        If disposing Then
            If (Not (Me.components Is Nothing)) Then
                Me.components.Dispose()
            End If

            Me.DisposeMyObjects()
        End If
        MyBase.Dispose(disposing)

    End Sub

#End Region

End Class
End Namespace
