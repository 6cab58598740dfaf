' Stand-in of the host's mirror (IGUIMirror of MIDETRA.DTM.GUI.Interface.Remoting): the parameter
' cache in front of a simulated device. A read copies device values into the cache, a write the
' other way, a cyclic refresh reads on a timer, an action sets its target in the device. Every done
' call back into IGUIControl is posted through its SynchronizeInvoke, so it runs on the UI thread
' after the mirror call has returned.
Imports System.IO
Imports System.Text
Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting

Namespace Global.HostStandIn

    Public Class CDeviceMirror
        Implements IGUIMirror

#Region "Fields"
        Private m_Server As CDeviceServer
        ' Ids of posted reads, writes and actions not yet done; a cancel removes them.
        Private m_Pending As New List(Of String)
        Private m_Timers As New Dictionary(Of String, Timer)
        Private m_CyclicGroups As New Dictionary(Of String, CDeviceGroup)
        Private m_Observers As New Dictionary(Of String, List(Of IGUIObserver))
        Private m_RecordingId As String = ""
#End Region

        Public Sub New(ByVal aServer As CDeviceServer)
            m_Server = aServer
        End Sub

#Region "Stand-in data"
        ''' <summary>The user level the host reports (the device file's userLevel).</summary>
        Public Property Level As Integer

        ''' <summary>The id of the last StartRecording.</summary>
        Public ReadOnly Property RecordingId() As String
            Get
                Return m_RecordingId
            End Get
        End Property

        ''' <summary>Stops every cyclic refresh timer.</summary>
        Public Sub StopTimers()
            For Each timer As Timer In m_Timers.Values
                timer.Dispose()
            Next
            m_Timers.Clear()
            m_CyclicGroups.Clear()
        End Sub

        Private Sub Post(ByVal aCall As MethodInvoker)
            m_Server.Control.SynchronizeInvoke.BeginInvoke(aCall, Nothing)
        End Sub

        ''' <summary>
        ''' Copies device to cache (read: parameters not protected by an edit) or cache to device
        ''' (write: valid modified parameters), sets the states to Initial and tells the observers.
        ''' </summary>
        Private Sub Transfer(ByVal aGroup As CDeviceGroup, ByVal aWithChilds As Boolean, ByVal aRead As Boolean)
            Dim groups As New ArrayList
            aGroup.CollectGroups(groups, aWithChilds)
            For Each group As CDeviceGroup In groups
                For Each param As CDeviceParameter In group.Parameters
                    If param.IsAction Then Continue For
                    If aRead AndAlso Not param.ProtectedByEdit Then
                        param.CacheValue = param.DeviceValue
                        param.State = ParameterState.Initial
                    ElseIf Not aRead AndAlso param.State = ParameterState.ValidModified Then
                        param.DeviceValue = param.CacheValue
                        param.State = ParameterState.Initial
                    End If
                Next
            Next
            m_Server.Root.UpdateNodeState()
            For Each group As CDeviceGroup In groups
                Notify(group)
            Next
        End Sub

        Private Sub Notify(ByVal aGroup As CDeviceGroup)
            Dim observers As List(Of IGUIObserver) = Nothing
            If Not m_Observers.TryGetValue(aGroup.Key, observers) Then Return
            For Each observer As IGUIObserver In observers.ToArray()
                observer.GUIEvent(IGUIObserver.GuiManEventType.None, aGroup.Key)
            Next
        End Sub

        Private Function StartTransfer(ByVal aGuiId As String, ByVal aGroupId As String, ByVal aWithChilds As Boolean, ByVal aRead As Boolean) As Boolean
            Dim group As CDeviceGroup = m_Server.FindGroup(aGroupId)
            If group Is Nothing OrElse m_Pending.Contains(aGuiId) Then Return False
            Dim ctl As IGUIControl = m_Server.Control
            m_Pending.Add(aGuiId)
            Post(Sub()
                     If Not m_Pending.Contains(aGuiId) Then Return
                     ctl.SetCommunicationInProgressState(CommunicationInProgressStates.CommunicationInProgress)
                     ctl.SetProcessProgress(aGuiId, 0, False)
                 End Sub)
            Post(Sub()
                     If Not m_Pending.Remove(aGuiId) Then Return
                     Transfer(group, aWithChilds, aRead)
                     ctl.SetProcessProgress(aGuiId, 100, False)
                     ctl.SetProcessProgress(aGuiId, -1, False)
                     ctl.SetCommunicationInProgressState(CommunicationInProgressStates.None)
                     If aRead Then
                         ctl.SetDoneReadParameter(aGuiId)
                     Else
                         ctl.SetDoneWriteParameter(aGuiId)
                     End If
                 End Sub)
            Return True
        End Function
#End Region

#Region "IGUIMirror"
        Public ReadOnly Property Environment() As IGUIAppEnvironment Implements IGUIMirror.Environment
            Get
                Return m_Server.Environment
            End Get
        End Property

        Public ReadOnly Property UserLevel() As Integer Implements IGUIMirror.UserLevel
            Get
                Return Level
            End Get
        End Property

        Public Function GetGroup(ByVal aGroupKey As String) As IGUINavigationNode Implements IGUIMirror.GetGroup
            Return m_Server.FindGroup(aGroupKey)
        End Function

        ''' <summary>
        ''' Nothing gives the data-set root (every top-level group); the device has one function,
        ''' so every function id gives the navigation root.
        ''' </summary>
        Public Function GetRootGroupOfFunction(ByVal aFunctionId As String) As IGUINavigationNode Implements IGUIMirror.GetRootGroupOfFunction
            If aFunctionId Is Nothing Then Return m_Server.FindGroup("")
            Return m_Server.Root
        End Function

        ''' <summary>A parameter by "GROUPKEY.NAME"; Nothing when there is none.</summary>
        Public Function GetParameter(ByVal aParameterPath As String) As IGUIParameter Implements IGUIMirror.GetParameter
            Return m_Server.FindParameter(aParameterPath)
        End Function

        Public Function IsFunctionPrintable(ByVal aFunctionCall As String) As Boolean Implements IGUIMirror.IsFunctionPrintable
            Return True
        End Function

        ''' <summary>
        ''' Posts SetDoWriteAction, then sets the action's target to its value in the device (and
        ''' in the cache unless an edit protects it) and posts SetDoneWriteAction with the same id.
        ''' </summary>
        Public Function DoParameterAction(ByVal aParameterActionId As String, ByVal aParameter As IGUIParameter) As Boolean Implements IGUIMirror.DoParameterAction
            Dim action As CDeviceParameter = TryCast(aParameter, CDeviceParameter)
            If action Is Nothing OrElse Not action.IsAction OrElse m_Pending.Contains(aParameterActionId) Then Return False
            Dim ctl As IGUIControl = m_Server.Control
            m_Pending.Add(aParameterActionId)
            Post(Sub()
                     If m_Pending.Contains(aParameterActionId) Then ctl.SetDoWriteAction()
                 End Sub)
            Post(Sub()
                     If Not m_Pending.Remove(aParameterActionId) Then Return
                     Dim target As CDeviceParameter = action.ActionTarget
                     target.DeviceValue = action.ActionValue
                     If Not target.ProtectedByEdit Then
                         target.CacheValue = action.ActionValue
                         target.State = ParameterState.Initial
                     End If
                     m_Server.Root.UpdateNodeState()
                     Notify(target.Group)
                     ctl.SetDoneWriteAction(aParameterActionId)
                 End Sub)
            Return True
        End Function

        Public Function ReadGroupParameter(ByVal aGuiId As String, ByVal aGroupId As String, ByVal aAspect As String, ByVal aWithChilds As Boolean) As Boolean Implements IGUIMirror.ReadGroupParameter
            Return StartTransfer(aGuiId, aGroupId, aWithChilds, True)
        End Function

        Public Function WriteGroupParameter(ByVal aGuiId As String, ByVal aGroupId As String, ByVal aAspect As String, ByVal aWithChilds As Boolean) As Boolean Implements IGUIMirror.WriteGroupParameter
            Return StartTransfer(aGuiId, aGroupId, aWithChilds, False)
        End Function

        ''' <summary>
        ''' Above 0 ms starts (or retunes) a timer for the id that reads the group and reports
        ''' SetCyclicRefreshStopped(True, id) on each tick; 0 ms stops it and posts (False, id).
        ''' </summary>
        Public Function CyclicRefreshGroupParameter(ByVal aMilliseconds As Integer, ByVal aCyclicRefreshId As String, ByVal aGroupId As String, ByVal aAspect As String, ByVal aReadChilds As Boolean) As Boolean Implements IGUIMirror.CyclicRefreshGroupParameter
            Dim ctl As IGUIControl = m_Server.Control
            Dim timer As Timer = Nothing
            m_Timers.TryGetValue(aCyclicRefreshId, timer)
            If aMilliseconds <= 0 Then
                If timer IsNot Nothing Then
                    timer.Dispose()
                    m_Timers.Remove(aCyclicRefreshId)
                    m_CyclicGroups.Remove(aCyclicRefreshId)
                End If
                Post(Sub() ctl.SetCyclicRefreshStopped(False, aCyclicRefreshId))
                Return True
            End If
            Dim group As CDeviceGroup = m_Server.FindGroup(aGroupId)
            ' The device is busy while a read, write or action is pending.
            If group Is Nothing OrElse m_Pending.Count > 0 Then Return False
            m_CyclicGroups(aCyclicRefreshId) = group
            If timer Is Nothing Then
                timer = New Timer
                AddHandler timer.Tick, Sub()
                                           Transfer(m_CyclicGroups(aCyclicRefreshId), aReadChilds, True)
                                           ctl.SetCyclicRefreshStopped(True, aCyclicRefreshId)
                                       End Sub
                m_Timers(aCyclicRefreshId) = timer
            End If
            timer.Interval = aMilliseconds
            timer.Start()
            Return True
        End Function

        ''' <summary>Drops the pending reads, writes and actions of the GUI part aInvokeId.</summary>
        Public Function CancelReadWriteParameter(ByVal aInvokeId As String) As Boolean Implements IGUIMirror.CancelReadWriteParameter
            m_Pending.RemoveAll(Function(id As String) id.StartsWith(aInvokeId))
            Return True
        End Function

        Public Sub StartRecording(ByVal aGuiNodeId As String) Implements IGUIMirror.StartRecording
            m_RecordingId = aGuiNodeId
        End Sub

        ''' <summary>Writes the group to a text file in the temp folder and tells the user where.</summary>
        Public Function PrintGroupParameter(ByVal aFunctionCall As String, ByVal aGroupId As String, ByVal aWithSubGroups As Boolean) As Boolean Implements IGUIMirror.PrintGroupParameter
            Dim group As CDeviceGroup = m_Server.FindGroup(aGroupId)
            If group Is Nothing Then Return False
            Dim text As New StringBuilder
            group.WriteTo(text, aWithSubGroups, "")
            Dim file As String = Path.Combine(Path.GetTempPath(), "device-" & String.Join("_", group.Key.Split(Path.GetInvalidFileNameChars())) & ".txt")
            IO.File.WriteAllText(file, text.ToString())
            m_Server.Environment.DisplayMessage("Printed to " & file, "Print", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return True
        End Function

        ''' <summary>
        ''' Stores a value that fits the parameter's type when the parameter is writeable at the
        ''' user level; the parameter becomes ValidModified. A refused value leaves the cache.
        ''' </summary>
        Public Function SetParameterValue(ByVal aParameter As IGUIParameter, ByVal aUserLevel As Integer, ByVal aNewValue As String) As Boolean Implements IGUIMirror.SetParameterValue
            Dim param As CDeviceParameter = TryCast(aParameter, CDeviceParameter)
            If param Is Nothing OrElse Not param.IsWriteable OrElse aUserLevel < param.Level OrElse Not param.Fits(aNewValue) Then Return False
            param.CacheValue = aNewValue
            param.State = ParameterState.ValidModified
            m_Server.Root.UpdateNodeState()
            Return True
        End Function

        Public Function RegisterGroup(ByVal aGroupKey As String, ByVal aRegisterKey As String, ByVal aObserver As IGUIObserver, ByVal aFlag As Boolean) As Boolean Implements IGUIMirror.RegisterGroup
            Dim observers As List(Of IGUIObserver) = Nothing
            If Not m_Observers.TryGetValue(aGroupKey, observers) Then
                observers = New List(Of IGUIObserver)
                m_Observers(aGroupKey) = observers
            End If
            If Not observers.Contains(aObserver) Then observers.Add(aObserver)
            Return True
        End Function

        Public Function DeregisterGroup(ByVal aGroupKey As String, ByVal aRegisterKey As String, ByVal aObserver As IGUIObserver, ByVal aFlag As Boolean) As Boolean Implements IGUIMirror.DeregisterGroup
            Dim observers As List(Of IGUIObserver) = Nothing
            Return m_Observers.TryGetValue(aGroupKey, observers) AndAlso observers.Remove(aObserver)
        End Function
#End Region

    End Class

End Namespace
