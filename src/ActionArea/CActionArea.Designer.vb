Namespace ActionArea
Partial Class CActionArea

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents pnlBtns As System.Windows.Forms.Panel
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.pnlBtns = New System.Windows.Forms.Panel
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdApply = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlBtns.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlBtns
        '
        Me.pnlBtns.Controls.Add(Me.cmdClose)
        Me.pnlBtns.Controls.Add(Me.cmdOk)
        Me.pnlBtns.Controls.Add(Me.cmdCancel)
        Me.pnlBtns.Controls.Add(Me.cmdApply)
        Me.pnlBtns.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlBtns.DockPadding.Top = 10
        Me.pnlBtns.Location = New System.Drawing.Point(252, 0)
        Me.pnlBtns.Name = "pnlBtns"
        Me.pnlBtns.Size = New System.Drawing.Size(364, 64)
        Me.pnlBtns.TabIndex = 4
        '
        'cmdClose
        '
        Me.cmdClose.Enabled = False
        Me.cmdClose.Location = New System.Drawing.Point(248, 24)
        Me.cmdClose.Name = "cmdClose"
        ' 22 pixels high: Mono draws no caption on a lower button.
        Me.cmdClose.Size = New System.Drawing.Size(100, 22)
        Me.cmdClose.TabIndex = 3
        Me.cmdClose.Text = "Close*"
        '
        'cmdOk
        '
        Me.cmdOk.Enabled = False
        Me.cmdOk.Location = New System.Drawing.Point(16, 24)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(100, 22)
        Me.cmdOk.TabIndex = 0
        Me.cmdOk.Text = "Ok*"
        '
        'cmdCancel
        '
        Me.cmdCancel.Enabled = False
        Me.cmdCancel.Location = New System.Drawing.Point(132, 24)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(100, 22)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Cancel*"
        '
        'cmdApply
        '
        Me.cmdApply.Enabled = False
        Me.cmdApply.Location = New System.Drawing.Point(248, 24)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(100, 22)
        Me.cmdApply.TabIndex = 2
        Me.cmdApply.Text = "Apply*"
        '
        'CActionArea
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.pnlBtns)
        Me.Name = "CActionArea"
        Me.Size = New System.Drawing.Size(616, 64)
        Me.pnlBtns.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
