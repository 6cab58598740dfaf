Imports MIDETRA.DTM.GUI.Pattern.Mediator

Namespace MenuBar
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Public Class CMenuBar
        Inherits CGUIColleague

        Public Sub New()
            MyBase.New()

            'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
            InitializeComponent()

            'Fügen Sie eine beliebige Initialisierung nach dem InitializeComponent()-Aufruf hinzu.

        End Sub

        ''' <summary>
        ''' Ignores eventData and always reports UpdateOK, so the mediator never sees a failure from
        ''' the menu bar.
        ''' </summary>
        Public Overrides Function UpdateGUI(ByVal eventData As MIDETRA.DTM.GUI.Pattern.Mediator.CGUIEventData) As MIDETRA.DTM.GUI.Pattern.Mediator.CGUIEventData.eResult
            Return CGUIEventData.eResult.UpdateOK
        End Function

    End Class

End Namespace
