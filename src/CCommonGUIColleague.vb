' Base colleague for GUI controls: it sends tracing, communication requests and observer
' notifications as CGUIControlEventData through the inherited ChangedGUI, with itself as sender.
' Shared helpers decide node access by checking the lock, disabled and communication flags first
' and asking the navigation node only when all of them pass. It also implements IGUIObserver:
' every GUI-manager event goes on as a data-model update, the observer id is a GUID fixed per
' instance, and Release defers to the overridable CommonGUIRelease. ShowToolTips raises
' ShowToolTipsChanged through OnShowToolTips whenever its value actually changes.
Imports MIDETRA.DTM.GUI.Pattern.Mediator
Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports MIDETRA.DTM.GUI.Interface

Public Class CCommonGUIColleague
    Inherits CGUIColleague
    Implements IGUIObserver

    Private components As System.ComponentModel.IContainer

    Public Event ShowToolTipsChanged As EventHandler

    Private m_ShowToolTips As Boolean = True

    ''' <summary>
    ''' A new GUID string is made for each instance and kept for its lifetime. It is returned as the
    ''' observer's InvokeId, so no two colleagues share an id.
    ''' </summary>
    Private m_TriggerUpdateID As String = System.Guid.NewGuid.ToString

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The designer container is disposed only on explicit disposal, not from a finalizer. The base
    ''' then releases its own resources.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    ''' <summary>
    ''' Severity defaults to Info when it is omitted.
    ''' </summary>
    Protected Overloads Sub GUITrace(ByVal aMessage As String, ByVal aMethod As System.Reflection.MethodBase, _
                                    Optional ByVal aSeverity As Global.MIDETRA.DTM.Global.Tracing.ITracer.RTSeverity = Global.MIDETRA.DTM.Global.Tracing.ITracer.RTSeverity.Info)
        ChangedGUI(New CGUIControlEventData(aMessage, aMethod, aSeverity), Me)
    End Sub

    Protected Overloads Shared Function IsNodeReadable(ByVal aNode As IGUINavigationNode, _
                                                       ByVal aNodeOption As NodeChildOption, _
                                                       ByVal aLocked As Boolean, _
                                                       ByVal aDisabled As Boolean, _
                                                       ByVal aCommunicationIsSet As Boolean, _
                                                       ByVal aUserLevel As Integer) As Boolean
        ' Or evaluates all three flags, and OrElse then checks the node only if none of them is
        ' set. For example, an unlocked, enabled control with communication set and a non-null
        ' node falls through to the node's own IsReadable for that user level.
        If (aLocked Or aDisabled Or Not aCommunicationIsSet) OrElse aNode Is Nothing Then
            Return False
        Else
            Return aNode.IsReadable(aUserLevel, aNodeOption)
        End If
    End Function

    Protected Overloads Shared Function IsNodeWriteable(ByVal aNode As IGUINavigationNode, _
                                                        ByVal aNodeOption As NodeChildOption, _
                                                        ByVal aLocked As Boolean, _
                                                        ByVal aDisabled As Boolean, _
                                                        ByVal aCommunicationIsSet As Boolean, _
                                                        ByVal aUserLevel As Integer) As Boolean
        If (aLocked Or aDisabled Or Not aCommunicationIsSet) OrElse aNode Is Nothing Then
            Return False
        Else
            Return aNode.IsWriteable(aUserLevel, aNodeOption)
        End If
    End Function

    Protected Overloads Shared Function IsNodePrintable(ByVal aNode As IGUINavigationNode, _
                                                        ByVal aNodeOption As NodeChildOption, _
                                                        ByVal aLocked As Boolean, _
                                                        ByVal aDisabled As Boolean, _
                                                        ByVal aUserLevel As Integer) As Boolean
        ' Unlike the read and write checks, printing ignores whether communication is set, so a
        ' node can be printable while communication is not set.
        If (aLocked Or aDisabled) OrElse aNode Is Nothing Then
            Return False
        Else
            Return aNode.IsPrintable(aUserLevel, aNodeOption)
        End If
    End Function

    Protected Function SendCommunicationRequest(ByVal aCommReq As GuiCommunicationRequest, ByVal aSelectedNode As IGUINavigationNode) As Boolean
        ' None, or a missing node, returns False without raising anything. Otherwise any result
        ' other than Failed counts as success, including one that was not handled.
        If aCommReq = GuiCommunicationRequest.None Then
            Return False
        ElseIf aSelectedNode Is Nothing Then
            Return False
        Else
            Dim ev As New CGUIControlEventData(ChangeEvents.CommunicationRequest, aSelectedNode, aCommReq)
            If ChangedGUI(ev, Me) = CGUIEventData.eResult.Failed Then
                Return False
            Else
                Return True
            End If
        End If
    End Function

    <System.ComponentModel.DefaultValue(True)> _
    Public Property ShowToolTips() As Boolean
        Get
            Return m_ShowToolTips
        End Get
        Set(ByVal Value As Boolean)
            ' ShowToolTipsChanged is raised only on an actual change, so assigning the current
            ' value is silent.
            If m_ShowToolTips <> Value Then
                m_ShowToolTips = Value
                OnShowToolTips(New System.EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Overrides should call the base method, or ShowToolTipsChanged is no longer raised.
    ''' </summary>
    Protected Overridable Sub OnShowToolTips(ByVal e As System.EventArgs)
        RaiseEvent ShowToolTipsChanged(Me, e)
    End Sub

    Protected Overridable Function CommonGUIProcess(ByVal blockList As String) As Boolean

    End Function

    Protected Overridable Function CommonGUIRelease() As Integer

    End Function

    Private Function GUIEvent(ByVal aEvent As IGUIObserver.GuiManEventType, Optional ByVal aEventParameter As Object = Nothing) As Boolean Implements IGUIObserver.GUIEvent
        ' Whatever the event type and parameter, the mediator receives a DataModelUpdate. The
        ' result is True only when the mediator reports HANDLED, which is stricter than
        ' SendCommunicationRequest, where anything but Failed counts.
        Dim ev As New CGUIControlEventData(ChangeEvents.DataModelUpdate)

        Dim ret As CGUIEventData.eResult = ChangedGUI(ev, Me)
        Return ret = CGUIEventData.eResult.HANDLED
    End Function

    Private ReadOnly Property InvokeId() As String Implements IGUIObserver.InvokeId
        Get
            Return m_TriggerUpdateID
        End Get
    End Property

    ''' <summary>
    ''' Observer release defers to the overridable CommonGUIRelease, so derived classes decide the
    ''' value returned.
    ''' </summary>
    Private Function Release() As Integer Implements IGUIObserver.Release
        Return CommonGUIRelease()
    End Function
End Class
