' Replacement of the outside assembly MIDETRA.DTM.GUI.Pattern.Mediator, written from its callers in src/:
' the event data, the colleague and the mediator base classes, and the areas' event-name enums.
Namespace Global.MIDETRA.DTM.GUI.Pattern.Mediator

    ''' <summary>
    ''' Base of every event that travels through the mediator. The event id is a ChangeEvents number.
    ''' </summary>
    Public Class CGUIEventData

        Private m_EventId As Integer

        Public Sub New(ByVal aEventId As Integer)
            m_EventId = aEventId
        End Sub

        Public ReadOnly Property EventId() As Integer
            Get
                Return m_EventId
            End Get
        End Property

        ''' <summary>
        ''' Each area spells the answers in its own way: the names are aliases of one
        ''' accepted and one refused value. UNDEFINED is neutral.
        ''' </summary>
        Public Enum eResult
            UNDEFINED = 0
            HANDLED = 1
            OK = 1
            Succeeded = 1
            Changed = 1
            UpdateOK = 1
            NOT_HANDLED = 2
            Failed = 2
            NotChanged = 2
            User_Error = 2
            Internal_Error = 3
            InvalidData = 4
        End Enum

        ''' <summary>
        ''' Names of the identification area for the ChangeEvents numbers.
        ''' </summary>
        Public Enum eGUIEventId
            eGUI_EV_DeviceIdentChanged = 1
            eGUI_EV_R_IdentAreaStatusChanged = 2
            eGUI_EV_R_ToolBarButtonChanged = 5
            eGUI_EV_ValueIconIndexDefined = 15
            eGUI_EV_UpdateAdditionalInfoLine = 16
            ' No sender: SetLanguage re-reads the texts with eGUI_EV_DeviceIdentChanged.
            eGUI_EV_HelpSettingChanged = 1001
        End Enum

    End Class

    ''' <summary>
    ''' A GUI area. Setting Mediator registers it; its own changes go to the mediator's DataExchange.
    ''' </summary>
    Public Class CGUIColleague
        Inherits System.Windows.Forms.UserControl

        Private m_Mediator As CGUIMediator

        Public Property Mediator() As CGUIMediator
            Get
                Return m_Mediator
            End Get
            Set(ByVal Value As CGUIMediator)
                If m_Mediator Is Value Then Return
                If m_Mediator IsNot Nothing Then m_Mediator.Unregister(Me)
                m_Mediator = Value
                If Value IsNot Nothing Then Value.Register(Me)
            End Set
        End Property

        Public Overridable Function UpdateGUI(ByVal aEventData As CGUIEventData) As CGUIEventData.eResult
            Return CGUIEventData.eResult.UNDEFINED
        End Function

        ''' <summary>
        ''' Without a mediator (during construction, after deregistration) nothing is sent.
        ''' </summary>
        Protected Function ChangedGUI(ByVal aEventData As CGUIEventData, ByVal aSender As CGUIColleague) As CGUIEventData.eResult
            If m_Mediator Is Nothing Then Return CGUIEventData.eResult.UNDEFINED
            Return m_Mediator.DataExchange(aEventData, aSender)
        End Function

        Friend Sub ClearMediator()
            m_Mediator = Nothing
        End Sub

    End Class

    ''' <summary>
    ''' Hands every event to its own UpdateGUI and to each registered colleague, the sender included.
    ''' One refusal makes the result NOT_HANDLED, else it is HANDLED.
    ''' </summary>
    Public Class CGUIMediator
        Inherits System.Windows.Forms.UserControl

        Private m_Colleagues As New ArrayList

        Public Overridable Function UpdateGUI(ByVal aEventData As CGUIEventData) As CGUIEventData.eResult
            Return CGUIEventData.eResult.HANDLED
        End Function

        Public Function DataExchange(ByVal aEventData As CGUIEventData, ByVal aSender As CGUIColleague) As CGUIEventData.eResult
            Dim refused As Boolean = IsRefusal(UpdateGUI(aEventData))
            For Each colleague As CGUIColleague In m_Colleagues.ToArray()
                If m_Colleagues.Contains(colleague) AndAlso IsRefusal(colleague.UpdateGUI(aEventData)) Then refused = True
            Next
            Return If(refused, CGUIEventData.eResult.NOT_HANDLED, CGUIEventData.eResult.HANDLED)
        End Function

        Private Shared Function IsRefusal(ByVal aResult As CGUIEventData.eResult) As Boolean
            Return aResult <> CGUIEventData.eResult.UNDEFINED AndAlso aResult <> CGUIEventData.eResult.HANDLED
        End Function

        Friend Sub Register(ByVal aColleague As CGUIColleague)
            If Not m_Colleagues.Contains(aColleague) Then m_Colleagues.Add(aColleague)
        End Sub

        Friend Sub Unregister(ByVal aColleague As CGUIColleague)
            m_Colleagues.Remove(aColleague)
        End Sub

        Protected Sub Deregister(ByVal aColleague As CGUIColleague)
            Unregister(aColleague)
            aColleague.ClearMediator()
        End Sub

    End Class

    ''' <summary>Names of the action area for the ChangeEvents numbers.</summary>
    Public Enum GUIEventCodes
        NavigationTreeRootNode = 12
        NavigationNodeSelected = 13
        GUIConfigRequested = 22
        ActionAreaBtnClicked = 23
        UserLevelChanged = 34
        GUIStarted = 36
        Lock = 38
        Unlock = 39
        Disable = 40
        Enable = 41
    End Enum

    ''' <summary>Names of the application area for the ChangeEvents numbers.</summary>
    Public Enum UIEvents
        GlobalClose = 10
        ItemSelected = 13
        ConfigurationEntry_Available = 15
        ParameterUpdate_Occured = 16
        ActionStarts = 18
        ActionEnds = 19
        CommunicationSet_Changed = 28
        Language_Changed = 34
        UILanguage_Changed = 36
        Refresh_Requested = 37
        Lock_Set = 38
        Lock_Cleared = 39
        Disable_Requested = 40
        Enable_Requested = 41
        Close_Requested = 42
        ForcedClose_Requested = 43
        ParameterData_Read = 47
    End Enum

    ''' <summary>
    ''' Names of the status bar for the ChangeEvents numbers. The names that no sender uses
    ''' lie outside the ChangeEvents range.
    ''' </summary>
    Public Enum CGUIEventIdentifier
        StatusBarDataRequest = 25
        StatusBarDataResponse = 26
        StatusBarChanged = 27
        ConnectionStateChanged = 29
        CommunicationInProgressStateChanged = 30
        DataSourceChanged = 31
        InstanceDataSetOpened = 32
        FDTUserRoleChanged = 33
        ProgressChanged = 35
        MainFormVisibilityChanged = 1000
        SaveAllBlockDataRequest
        OnlineDataAvailable
        CommandResponse
        CollapseNodeRequest
        LogOutputSelected
        LogOutputVisibilityChanged
        LoadProjectRequest
        UpdateGUIBegin
        UpdateGUIEnd
        BuildAssociationsStarted
        BuildAssociationsCompleted
        UpdateAssociationsStarted
        UpdateAssociationsCompleted
        UpdateAllModifiedInDeviceStatesCompleted
        SelectCommunicationLinkRequest
        DocumentationViewVisibilityChanged
        ParameterGridViewVisibilityChanged
        SearchViewVisibilityChanged
        DeviceBrowserViewVisibilityChanged
    End Enum

End Namespace
