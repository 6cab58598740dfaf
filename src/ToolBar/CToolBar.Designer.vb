Namespace ToolBar
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CToolBar
    Inherits CCommonGUIColleague

    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If m_Disposed Then
            Return
        End If
        
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            
            For Each tempToolBarButton As CToolBarButton In m_ToolBarButtons
                If tempToolBarButton.Icon IsNot Nothing Then
                    tempToolBarButton.Icon.Dispose()
                End If
            Next
            
            If m_GUIMirror IsNot Nothing Then
                m_GUIMirror = Nothing
            End If
            If Not m_CurrDropDownButton Is Nothing Then
                m_CurrDropDownButton = Nothing
            End If
            If m_SelTreeNode IsNot Nothing Then
                m_SelTreeNode = Nothing
            End If
            If m_HelpNameFilePairs IsNot Nothing Then
                If m_HelpNameFilePairs.Count > 0 Then
                    m_HelpNameFilePairs.Clear()
                End If
                m_HelpNameFilePairs = Nothing
            End If
            m_Disposed = True
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private WithEvents ToolBar1 As CToolBarComp

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolBar1 = New MIDETRA.DTM.GUI.Controls.ToolBar.CToolBarComp()
        Me.SuspendLayout()
        '
        'ToolBar1
        '
        Me.ToolBar1.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.ToolBar1.DropDownArrows = True
        Me.ToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.ToolBar1.Name = "ToolBar1"
        Me.ToolBar1.ShowToolTips = True
        Me.ToolBar1.Size = New System.Drawing.Size(456, 42)
        Me.ToolBar1.TabIndex = 0
        '
        'CToolBar
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.ToolBar1)
        Me.Name = "CToolBar"
        Me.Size = New System.Drawing.Size(456, 64)
        Me.ResumeLayout(False)

    End Sub

End Class

End Namespace
