Namespace ApplicationArea
Partial Class CApplPanel
    Inherits System.Windows.Forms.Panel

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        m_Disposing = True
        If disposing Then

            If (Not (components Is Nothing)) Then
                components.Dispose()
            End If
            If Not m_MessageLabel Is Nothing Then
                If Not m_MessageLabel.IsDisposed Then
                    m_MessageLabel.Dispose()
                End If
            End If
            m_MessageLabel = Nothing
            If Not m_ContainedControl Is Nothing Then
                If Not m_ContainedControl.IsDisposed Then
                    m_ContainedControl.Dispose()
                End If
            End If
            m_ContainedControl = Nothing

            If Not m_ContainedParameterGrid Is Nothing Then
                If Not m_ContainedParameterGrid.IsDisposed Then
                    m_ContainedParameterGrid.Dispose()
                End If
            End If
            m_ContainedParameterGrid = Nothing

            m_ContainedIExternGUIControl = Nothing
            If Me.Controls.Count > 0 Then
                Me.Controls.Clear()
            End If
        End If
        MyBase.Dispose(disposing)
        m_Disposing = False
    End Sub

#Region " Windows Form-Designer generierter Code "
    Private components As System.ComponentModel.IContainer
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub
#End Region

End Class
End Namespace
