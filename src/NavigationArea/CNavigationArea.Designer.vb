Namespace NavigationArea
Partial Class CNavigationArea

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            m_GUIDataServer = Nothing
            m_SelectedTreeNode = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents tvNavigation As System.Windows.Forms.TreeView
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.tvNavigation = New System.Windows.Forms.TreeView
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'ImageList1
        '
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'tvNavigation
        '
        Me.tvNavigation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvNavigation.HideSelection = False
        Me.tvNavigation.ImageList = Me.ImageList1
        Me.tvNavigation.Location = New System.Drawing.Point(0, 0)
        Me.tvNavigation.Name = "tvNavigation"
        Me.tvNavigation.Size = New System.Drawing.Size(120, 290)
        Me.tvNavigation.TabIndex = 0
        '
        'CNavigationArea
        '
        Me.Controls.Add(Me.tvNavigation)
        Me.Name = "CNavigationArea"
        Me.Size = New System.Drawing.Size(120, 290)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
