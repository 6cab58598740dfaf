' Defines the identifiers that tag GUI change events and the payload classes passed with them.
' GuiCommunicationRequest names the read or write scope for a navigation node, and ChangeEvents
' names what changed and in which GUI area. CGUIEventServerData adds an optional data server to
' the base event data. CGUIControlEventData adds one field per kind of payload; each of its
' constructors sets the event id and fills only the field that event carries, leaving the rest at
' their defaults. The property that holds meaningful data therefore depends on the event id.
Imports MIDETRA.DTM.Global
Imports MIDETRA.DTM.Global.Tracing
Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting

#Region " Enumerationen GUI Events "

''' <summary>
''' Numbered from 0: None first, then the read scopes at 1 to 3 and the write scopes at 4 to 6. It
''' is passed with a navigation node through the three-argument node constructor of
''' CGUIControlEventData.
''' </summary>
Public Enum GuiCommunicationRequest
    None

    'Communication requests to/from Server.
    ReadNodeOnly
    ReadNodeChilds
    ReadAll
    WriteNodeOnly
    WriteNodeChilds
    WriteAll

End Enum

#End Region


#Region " Description "
'
'   The enumerations are the identifiers for the "Change" event.
'   they allow to identify which part of a GUI is changes and how it 
'   changes. The Event has an additional Data Object in which there 
'   are all required information.
'
#End Region


#Region " GuiEvents "

''' <summary>Identifier for the GUI Events</summary>
Public Enum ChangeEvents
    None

    'Identification area (optional)
    IdentificationUpdate
    IdentificationVisibleChanged

    'Toolbar (optional)
    ToolbarUpdate
    ToolButtonCreated
    ToolButtonClicked
    ToolButtonDropDownMenuClicked
    ToolButtonActionDone

    'Navigation area (required)
    NavigationChanged
    NavigationSelectNode
    NavigationBeforeTreeViewSelected
    NavigationAfterTreeViewSelected
    NavigationSetTreeViewStructure
    NavigationSelectedNodeInfo
    NavigationUpdateNodeStates
    ''' <summary>
    ''' DataModelUpdate and InvokedDataModelUpdate are pinned to 47 and 48. ApplicationUpdate resets
    ''' the count to 15 so it directly follows NavigationUpdateNodeStates at 14, and counting on
    ''' from there puts CommunicationRequest at 46. A member appended after CommunicationRequest
    ''' would get 47, the same value as DataModelUpdate. Inserting a member anywhere from
    ''' ApplicationUpdate onward shifts every later value, which matters wherever these numbers
    ''' travel as Integer event ids.
    ''' </summary>
    DataModelUpdate = 47
    InvokedDataModelUpdate = 48

    'Application Area (required)
    ApplicationUpdate = 15
    ApplicationUpdateParameterStates
    ApplicationButtonParameterClicked
    ApplicationButtonParameterActionStart
    ApplicationButtonParameterActionDone
    ApplicationDoGlobalValidate
    ApplicationSetParameterValue

    'Action Area (optional)
    ActionAreaUpdate
    ActionAreaButtonClicked

    ''' <summary>
    ''' CreateExternalControl is 24; the single-argument IGUIExternalControl constructor of
    ''' CGUIControlEventData sets it as its event id.
    ''' </summary>
    CreateExternalControl

    'Status Bar (optional)
    StatusBarUpdate
    StatusBarSetLanguage
    StatusBarPanelStateChanged

    'Presentation
    SetCommunication
    SetConnectionState
    SetCommunicationInProgressState
    SetDataSourceState
    SetInstanceDataSetState
    SetFDTUserRole
    SetUserLevel
    SetProcessProgress
    SetLanguage

    'Validate if necessary
    Validate

    'General UI Abos
    ControlsLock
    ControlsUnLock
    ControlsDisable
    ControlsEnable
    CloseGUIControls
    CloseGUIControlsForced
    ''' <summary>
    ''' ExceptionThrown (44) and Trace (45) are the ids that the exception and message constructors
    ''' set on their own.
    ''' </summary>
    ExceptionThrown
    Trace
    CommunicationRequest
End Enum

#End Region


''' <summary>
''' Event data that can optionally carry the data server; the event id goes to the base class
''' unchanged.
''' </summary>
Public Class CGUIEventServerData
    Inherits CCommonGUIEventData

    ''' <summary>
    ''' Stays Nothing when the one-argument constructor is used, so GUIDataServer can return
    ''' Nothing.
    ''' </summary>
    Private m_GUIDataServer As IGUIDataServer = Nothing

#Region " constructor "

    Public Sub New(ByVal aEventId As Integer)
        MyBase.New(aEventId)
    End Sub

    Public Sub New(ByVal aEventId As Integer, ByVal aGUIDataServer As IGUIDataServer)
        MyBase.New(aEventId)
        m_GUIDataServer = aGUIDataServer
    End Sub

#End Region

#Region " public properties "

    Public ReadOnly Property GUIDataServer() As IGUIDataServer
        Get
            Return m_GUIDataServer
        End Get
    End Property

#End Region


End Class


''' <summary>
''' Payload for GUI control events, with one private field per kind of data. Each field is filled by
''' the constructor whose parameter types match, or afterwards through its property.
''' </summary>
Public Class CGUIControlEventData
    Inherits CGUIEventServerData


    Private m_Exception As Exception
    Private m_Method As Reflection.MethodBase
    Private m_Message As String
    ''' <summary>
    ''' Defaults to Info, so the two-argument message constructor produces Info-level trace data.
    ''' </summary>
    Private m_Severity As ITracer.RTSeverity = ITracer.RTSeverity.Info

    Private m_CommunicationIsSet As Boolean
    Private m_ConnectionState As ConnectionStates
    Private m_CommunicationInProgressState As CommunicationInProgressStates
    Private m_DataSourceState As DataSourceStates
    Private m_InstanceDataSet As InstanceDataSetStates
    Private m_FDTUserRole As UserRoleStates
    Private m_UserLevel As Integer
    Private m_Percent As Int16
    ''' <summary>
    ''' No constructor takes a language id; it is set only through LanguageId.
    ''' </summary>
    Private m_LanguageID As Integer

    Private m_IExternalControl As IGUIExternalControl
    Private m_IGUIDataControl As IGUIDataControl
    Private m_IGUINavigationNode As IGUINavigationNode
    Private m_GuiCommunicationRequest As GuiCommunicationRequest

    Private m_CyclicUpdate As Boolean
#Region " constructor "

    Public Sub New(ByVal eventId As Integer)
        MyBase.New(eventId)
    End Sub

    Public Sub New(ByVal eventId As Integer, ByVal aDataServer As IGUIDataServer)
        MyBase.New(eventId, aDataServer)
    End Sub

    ''' <summary>
    ''' Sets the event id to ExceptionThrown, so callers reporting an exception pass no id; Message
    ''' stays Nothing and Severity stays Info.
    ''' </summary>
    Public Sub New(ByVal aException As Exception, ByVal aMethod As Reflection.MethodBase)
        MyBase.New(ChangeEvents.ExceptionThrown)
        m_Method = aMethod
        m_Exception = aException
    End Sub

    ''' <summary>
    ''' Sets the event id to Trace; Exception stays Nothing.
    ''' </summary>
    Public Sub New(ByVal aMessage As String, ByVal aMethod As Reflection.MethodBase)
        MyBase.New(ChangeEvents.Trace)
        m_Method = aMethod
        m_Message = aMessage
    End Sub

    Public Sub New(ByVal aMessage As String, ByVal aMethod As Reflection.MethodBase, ByVal aSeverity As ITracer.RTSeverity)
        MyBase.New(ChangeEvents.Trace)
        m_Method = aMethod
        m_Message = aMessage
        m_Severity = aSeverity
    End Sub

    ''' <summary>
    ''' The overloads from here to the Int16 one differ only in the second parameter's type, so the
    ''' argument's static type picks which field is set. An Integer such as 3 lands in UserLevel,
    ''' Percent needs an Int16 value such as CShort(3), and each enum type reaches its own field.
    ''' The event id passed is not checked against that field.
    ''' </summary>
    Public Sub New(ByVal eventId As Integer, ByVal aSetCommunication As Boolean)
        MyBase.New(eventId)
        m_CommunicationIsSet = aSetCommunication
    End Sub

    Public Sub New(ByVal eventId As Integer, ByVal aConnectionState As ConnectionStates)
        MyBase.New(eventId)
        m_ConnectionState = aConnectionState
    End Sub

    Public Sub New(ByVal eventId As Integer, ByVal aCommunicationInProgressState As CommunicationInProgressStates)
        MyBase.New(eventId)
        m_CommunicationInProgressState = aCommunicationInProgressState
    End Sub

    Public Sub New(ByVal eventId As Integer, ByVal aDataSourceState As DataSourceStates)
        MyBase.New(eventId)
        m_DataSourceState = aDataSourceState
    End Sub

    Public Sub New(ByVal eventId As Integer, ByVal aInstanceDataSet As InstanceDataSetStates)
        MyBase.New(eventId)
        m_InstanceDataSet = aInstanceDataSet
    End Sub

    Public Sub New(ByVal eventId As Integer, ByVal aFDTUserRole As UserRoleStates)
        MyBase.New(eventId)
        m_FDTUserRole = aFDTUserRole
    End Sub

    Public Sub New(ByVal eventId As Integer, ByVal aUserLevel As Integer)
        MyBase.New(eventId)
        m_UserLevel = aUserLevel
    End Sub

    ''' <summary>
    ''' Holds any Int16 value; no range such as 0 to 100 is enforced here.
    ''' </summary>
    Public Sub New(ByVal eventId As Integer, ByVal aPercent As Int16)
        MyBase.New(eventId)
        m_Percent = aPercent
    End Sub

    ''' <summary>
    ''' Sets the event id to CreateExternalControl and keeps the control for IExternalControl, which
    ''' has no setter.
    ''' </summary>
    Public Sub New(ByVal aIExternalControl As IGUIExternalControl)
        MyBase.New(ChangeEvents.CreateExternalControl)
        m_IExternalControl = aIExternalControl
    End Sub

    ''' <summary>
    ''' Carries a node and the read or write scope for it under an event id the caller chooses; both
    ''' stay read-only afterwards.
    ''' </summary>
    Public Sub New(ByVal eventId As Integer, ByVal aNode As IGUINavigationNode, ByVal aGuiCommunicationRequest As GuiCommunicationRequest)
        MyBase.New(eventId)
        m_IGUINavigationNode = aNode
        m_GuiCommunicationRequest = aGuiCommunicationRequest
    End Sub

#End Region

#Region " public properties "


    Public Property Exception() As Exception
        Get
            Return m_Exception
        End Get
        Set(ByVal Value As Exception)
            m_Exception = Value
        End Set
    End Property

    Public Property Method() As Reflection.MethodBase
        Get
            Return m_Method
        End Get
        Set(ByVal Value As Reflection.MethodBase)
            m_Method = Value
        End Set
    End Property

    Public Property Message() As String
        Get
            Return m_Message
        End Get
        Set(ByVal Value As String)
            m_Message = Value
        End Set
    End Property

    Public Property Severity() As ITracer.RTSeverity
        Get
            Return m_Severity
        End Get
        Set(ByVal Value As ITracer.RTSeverity)
            m_Severity = Value
        End Set
    End Property

    Public Property FDTUserRole() As UserRoleStates
        Get
            Return m_FDTUserRole
        End Get
        Set(ByVal Value As UserRoleStates)
            ' The comparison only skips assigning an equal value, and the property has no other
            ' side effect; the setters below follow the same pattern.
            If m_FDTUserRole <> Value Then
                m_FDTUserRole = Value
            End If
        End Set
    End Property

    Public Property UserLevel() As Integer
        Get
            Return m_UserLevel
        End Get
        Set(ByVal Value As Integer)
            If m_UserLevel <> Value Then
                m_UserLevel = Value
            End If
        End Set
    End Property

    Public Property CommunicationIsSet() As Boolean
        Get
            Return m_CommunicationIsSet
        End Get
        Set(ByVal Value As Boolean)
            If m_CommunicationIsSet <> Value Then
                m_CommunicationIsSet = Value
            End If
        End Set
    End Property

    Public Property ConnectionState() As ConnectionStates
        Get
            Return m_ConnectionState
        End Get
        Set(ByVal Value As ConnectionStates)
            If m_ConnectionState <> Value Then
                m_ConnectionState = Value
            End If
        End Set
    End Property

    Public Property CommunicationInProgressState() As CommunicationInProgressStates
        Get
            Return m_CommunicationInProgressState
        End Get
        Set(ByVal Value As CommunicationInProgressStates)
            If m_CommunicationInProgressState <> Value Then
                m_CommunicationInProgressState = Value
            End If
        End Set
    End Property

    Public Property DataSourceState() As DataSourceStates
        Get
            Return m_DataSourceState
        End Get
        Set(ByVal Value As DataSourceStates)
            If m_DataSourceState <> Value Then
                m_DataSourceState = Value
            End If
        End Set
    End Property

    Public Property InstanceDataSet() As InstanceDataSetStates
        Get
            Return m_InstanceDataSet
        End Get
        Set(ByVal Value As InstanceDataSetStates)
            If m_InstanceDataSet <> Value Then
                m_InstanceDataSet = Value
            End If
        End Set
    End Property

    Public Property Percent() As Int16
        Get
            Return m_Percent
        End Get
        Set(ByVal Value As Int16)
            If m_Percent <> Value Then
                m_Percent = Value
            End If
        End Set
    End Property

    Public Property LanguageId() As Integer
        Get
            Return m_LanguageID
        End Get
        Set(ByVal Value As Integer)
            If m_LanguageID <> Value Then
                m_LanguageID = Value
            End If
        End Set
    End Property

    Public ReadOnly Property IExternalControl() As IGUIExternalControl
        Get
            Return m_IExternalControl
        End Get
    End Property

    ''' <summary>
    ''' The only interface-typed payload with a setter; no constructor fills it.
    ''' </summary>
    Public Property IGUIDataControl() As IGUIDataControl
        Get
            Return m_IGUIDataControl
        End Get
        Set(ByVal Value As IGUIDataControl)
            m_IGUIDataControl = Value
        End Set
    End Property

    Public ReadOnly Property IGUINavigationNode() As IGUINavigationNode
        Get
            Return m_IGUINavigationNode
        End Get
    End Property

    Public ReadOnly Property GuiCommunicationRequest() As GuiCommunicationRequest
        Get
            Return m_GuiCommunicationRequest
        End Get
    End Property

    ''' <summary>
    ''' No constructor sets it, so it stays False until assigned.
    ''' </summary>
    Public Property CyclicUpdate As Boolean
        Get
            Return m_CyclicUpdate
        End Get
        Set(value As Boolean)
            If m_CyclicUpdate <> value Then
                m_CyclicUpdate = value
            End If
        End Set
    End Property
#End Region


End Class
