' Replacement of the outside assembly MIDETRA.DTM.GUI.Interface.Remoting, written from its callers in src/:
' the host's data server, mirror and data model as the control sees them, and the state enums.
Imports MIDETRA.DTM.GUI.Interface

Namespace Global.MIDETRA.DTM.GUI.[Interface].Remoting

    Public Interface IGUIDataServer
        ReadOnly Property Mirror() As IGUIMirror
        ReadOnly Property IdentificationData() As IGUIIdentificationData
        ReadOnly Property ApplicationData() As IGUIApplicationArea
        ReadOnly Property IsRemote() As Boolean
        Function GetTableEntries(ByVal aTableName As String) As System.Collections.Hashtable
        Function GetMainTableEntries() As System.Collections.Hashtable
        Function GetLanguageText(ByVal aKey As String) As String
        Function GetDictionaryTexts(ByVal aDictionary As String, ByVal aKeys() As String) As String()
        Function GetHelpMenuEntries() As System.Collections.Hashtable
    End Interface

    Public Interface IGUIMirror
        ReadOnly Property Environment() As IGUIAppEnvironment
        ReadOnly Property UserLevel() As Integer
        Function GetGroup(ByVal aGroupKey As String) As IGUINavigationNode
        Function GetRootGroupOfFunction(ByVal aFunctionId As String) As IGUINavigationNode
        Function GetParameter(ByVal aParameterPath As String) As IGUIParameter
        Function IsFunctionPrintable(ByVal aFunctionCall As String) As Boolean
        Function DoParameterAction(ByVal aParameterActionId As String, ByVal aParameter As IGUIParameter) As Boolean
        Function ReadGroupParameter(ByVal aGuiId As String, ByVal aGroupId As String, ByVal aAspect As String, ByVal aWithChilds As Boolean) As Boolean
        Function WriteGroupParameter(ByVal aGuiId As String, ByVal aGroupId As String, ByVal aAspect As String, ByVal aWithChilds As Boolean) As Boolean
        Function CyclicRefreshGroupParameter(ByVal aMilliseconds As Integer, ByVal aCyclicRefreshId As String, ByVal aGroupId As String, ByVal aAspect As String, ByVal aReadChilds As Boolean) As Boolean
        Function CancelReadWriteParameter(ByVal aInvokeId As String) As Boolean
        Sub StartRecording(ByVal aGuiNodeId As String)
        Function PrintGroupParameter(ByVal aFunctionCall As String, ByVal aGroupId As String, ByVal aWithSubGroups As Boolean) As Boolean
        Function SetParameterValue(ByVal aParameter As IGUIParameter, ByVal aUserLevel As Integer, ByVal aNewValue As String) As Boolean
        Function RegisterGroup(ByVal aGroupKey As String, ByVal aRegisterKey As String, ByVal aObserver As IGUIObserver, ByVal aFlag As Boolean) As Boolean
        Function DeregisterGroup(ByVal aGroupKey As String, ByVal aRegisterKey As String, ByVal aObserver As IGUIObserver, ByVal aFlag As Boolean) As Boolean
    End Interface

    Public Interface IGUIAppEnvironment
        ReadOnly Property ApplicationPath() As String
        ReadOnly Property PrivateDialogEnabled() As Boolean
        Sub LogErrorMessage(ByVal aMessage As String)
        Function DisplayMessage(ByVal aMessage As String, _
                                Optional ByVal aTitle As String = Nothing, _
                                Optional ByVal aButtons As System.Windows.Forms.MessageBoxButtons = Nothing, _
                                Optional ByVal aIcon As System.Windows.Forms.MessageBoxIcon = Nothing, _
                                Optional ByVal aDefButton As System.Windows.Forms.MessageBoxDefaultButton = Nothing, _
                                Optional ByVal aHelpFile As String = Nothing, _
                                Optional ByVal aHelpContext As String = Nothing) As System.Windows.Forms.DialogResult
    End Interface

    Public Interface IGUINavigationNode
        ReadOnly Property Key() As String
        ReadOnly Property State() As ParameterState
        ReadOnly Property IsDirectMode() As Boolean
        ReadOnly Property IsControl() As Boolean
        Property CommRequestedByGuiId() As String
        Function IsReadable(ByVal aUserLevel As Integer, ByVal aNodeOption As NodeChildOption) As Boolean
        Function IsWriteable(ByVal aUserLevel As Integer, ByVal aNodeOption As NodeChildOption) As Boolean
        Function IsPrintable(ByVal aUserLevel As Integer, ByVal aNodeOption As NodeChildOption) As Boolean
        Function IsLocked(ByVal aUserLevel As Integer) As Boolean
        Function HasEditableParameters(ByVal aUserLevel As Integer, ByVal aNodeOption As NodeChildOption) As Boolean
        Sub UpdateNodeState()
        Function GetNodeItems() As System.Collections.ArrayList
        Function DoPostEdit() As Boolean
        Function DoPreEdit() As Boolean
        Function GetExternalControl() As IGUIExternalControl
        ' Read by the navigation tree: the node's text and its sub-groups (IGUINavigationNode).
        ReadOnly Property Label() As String
        ReadOnly Property ChildNodes() As System.Collections.ArrayList
    End Interface

    Public Interface IGUINodeItem
        Function IsVisible(ByVal aUserLevel As Integer) As Boolean
    End Interface

    Public Interface IGUIParameter
        ReadOnly Property Name() As String
        ReadOnly Property Label() As String
        ReadOnly Property ShortName() As String
        ReadOnly Property Value() As String
        ReadOnly Property Unit() As String
        ReadOnly Property Source() As ParameterSource
        ReadOnly Property ValueIconIndex() As Integer
        Property ProtectedByEdit() As Boolean
        Sub DoPostEdit()
        ' Read by the parameter grid: the state image, the action button and the read-only cells.
        ReadOnly Property State() As ParameterState
        ReadOnly Property IsAction() As Boolean
        ReadOnly Property IsWriteable() As Boolean
    End Interface

    Public Interface IGUIExternalControl
    End Interface

    Public Interface IGUIApplicationArea
        ReadOnly Property ValueImageList() As System.Collections.Hashtable
        ReadOnly Property ParameterImageList() As System.Collections.Hashtable
        ReadOnly Property ShowInvisibleParameter() As Boolean
    End Interface

    Public Interface IGUIIdentification
        Property CompanyImagePath() As String
        Property DeviceImagePath() As String
        Property Line1Label() As String
        Property Line1Text() As String
        Property Line2Label() As String
        Property Line2Text() As String
        Property Line3Label() As String
        Property Line3Text() As String
        Property CompanyImageUrlPath() As String
        Property DeviceImageUrlPath() As String
    End Interface

    Public Interface IGUIIdentificationData
        ReadOnly Property Line1Text() As String
        ReadOnly Property Line2Text() As String
        ReadOnly Property Line3Text() As String
        ReadOnly Property DeviceImagePath() As String
        ReadOnly Property CompanyImagePath() As String
        ReadOnly Property CompanyImageUrlPath() As String
        ReadOnly Property DeviceImageUrlPath() As String
    End Interface

    Public Interface IGUIObserver
        Enum GuiManEventType
            None
        End Enum
        Function GUIEvent(ByVal aEvent As GuiManEventType, Optional ByVal aEventParameter As Object = Nothing) As Boolean
        ReadOnly Property InvokeId() As String
        Function Release() As Integer
    End Interface

    Public Enum NodeChildOption
        JustBaseNode
        CheckOnlyChildren
        BaseAndAllDeeperSubNodes
    End Enum

    Public Enum ConnectionStates
        None
        Init
        Ready
        ConfigurationFound
        Closed
        ClosedCommunicationInProgress
        LostConnection
        [Error]
    End Enum

    Public Enum CommunicationInProgressStates
        None
        CommunicationInProgress
    End Enum

    Public Enum DataSourceStates
        Unknown
        Unloaded
        DeviceDB
        InstanceDB
        Device
        Rack
        Variable
        DeviceAndInstanceDB
        DeviceAndVariable
        RackAndInstanceDB
        RackAndVariable
        CONNECTED_TO_DEVICE
        DISCONNECTED_FROM_DEVICE
        REDRIVE_CONNECTED_TO_DEVICE
        REDRIVE_DISCONNECTED_FROM_DEVICE
    End Enum

    Public Enum InstanceDataSetStates
        None
        Closed
        MultiInstance
        SingleInstance
        SingleInstanceCreated
    End Enum

End Namespace
