Imports MIDETRA.DTM.GUI.Pattern.Mediator
Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting

Namespace StatusBar

  Partial Class CStatusBar
    Inherits CCommonGUIColleague

    ''' <summary>
    ''' Dispose the managed and unmanaged resources
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      If Not Me.m_Disposed Then
        Try
          If disposing Then
            If Not components Is Nothing Then
              components.Dispose()
            End If

            If Not m_TimerIcon Is Nothing Then
              m_TimerIcon.Dispose()
            End If
          End If

          'Dispose unmanaged object here
          For Each panel As CPanel In m_Panels
            For Each state As CState In panel.ConfiguredStates
              If Not state.Icon Is Nothing Then
                'The state's icon owns its handle (GetIcon copied it from the GetHicon handle)
                state.Icon.Dispose()
                state.Icon = Nothing
              End If

              If Not state(CState.Icons.Icon2) Is Nothing Then
                'The second icon owns its handle too
                state(CState.Icons.Icon2).Dispose()
                state.SetIcon(Nothing, CState.Icons.Icon2, state.AnimatedIcon)
              End If

            Next state
          Next panel

          Me.m_Disposed = True
        Finally
          MyBase.Dispose(disposing)
        End Try
      End If
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents m_Statusbar As CColoredStatusbar
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents m_PnlConnection As System.Windows.Forms.StatusBarPanel
    Friend WithEvents m_PnlCommunicationInProgress As System.Windows.Forms.StatusBarPanel
    Friend WithEvents m_PnlDataSource As System.Windows.Forms.StatusBarPanel
    Friend WithEvents m_PnlInstanceDataSet As System.Windows.Forms.StatusBarPanel
    Friend WithEvents m_PnlModifiedInDevice As System.Windows.Forms.StatusBarPanel
    Friend WithEvents m_PnlDirectMode As System.Windows.Forms.StatusBarPanel
    Friend WithEvents m_PnlDeviceDiagnosis As System.Windows.Forms.StatusBarPanel
    Friend WithEvents m_PnlUserRole As System.Windows.Forms.StatusBarPanel
    Friend WithEvents m_PnlProgress As System.Windows.Forms.StatusBarPanel
    Friend WithEvents m_TimerIcon As System.Windows.Forms.Timer

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
      Me.components = New System.ComponentModel.Container
      Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
      Me.SuspendLayout()
      '
      'CStatusBar
      '
      Me.Name = "CStatusBar"
      Me.Size = New System.Drawing.Size(936, 64)
      Me.ResumeLayout(False)

    End Sub

  End Class

End Namespace
