' The start: a short host program. It loads the stand-in host (stubs/Host) from the device
' description file named on the command line, puts the real CGUIControl on a Form, calls Init and
' offers the host's calls through a plain menu.
Imports HostStandIn
Imports MIDETRA.DTM.GUI.Controls
Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting

''' <summary>
''' Main returns the process exit code: 1 when the device file is missing or fails to load, 0 once
''' the host window has been closed.
''' </summary>
Public Module Program

    Public Function Main(ByVal aArgs() As String) As Integer
        ' Sends Trace output to the console, so trace messages appear next to the error lines
        ' written below.
        Trace.Listeners.Add(New ConsoleTraceListener())
        Dim server As CDeviceServer
        Try
            ' A missing argument is thrown rather than handled here, so the usage text takes the
            ' same report path as a load failure.
            If aArgs.Length < 1 Then Throw New ArgumentException("Usage: Example.exe <device file>")
            server = CDeviceServer.Load(aArgs(0))
        Catch ex As Exception
            ' The message goes to standard error and to a message box, and the program then ends
            ' with code 1 before any window is created.
            Console.Error.WriteLine(ex.Message)
            MessageBox.Show(ex.Message, "Device file", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 1
        End Try
        ' With ThrowException, an exception on the UI thread leaves Application.Run instead of
        ' opening the Windows Forms error dialog. Windows Forms accepts this call only before the
        ' first control is created, so it must stay ahead of the form's construction.
        Application.SetUnhandledExceptionMode(UnhandledExceptionMode.ThrowException)
        ' Using disposes the form, and with it the GUI control, once Application.Run returns.
        Using form As New CHostForm(server)
            Application.Run(form)
        End Using
        Return 0
    End Function

End Module

''' <summary>The host's window: the GUI control and a menu of the host's calls.</summary>
Public Class CHostForm
    Inherits Form

    ''' <summary>
    ''' The device server whose mirror, environment and parameters back the control; it is disposed
    ''' only when closing is accepted.
    ''' </summary>
    Private m_Server As CDeviceServer
    Private m_Control As New CGUIControl
    ''' <summary>
    ''' The last role picked in the User menu, starting at None. Level changes resend it so that a
    ''' role and a level always go out together.
    ''' </summary>
    Private m_Role As UserRoleStates = UserRoleStates.None

    ''' <summary>
    ''' Every menu call goes through the IGUIControl interface, the view the host has of the
    ''' control; m_Control itself is used only for docking, adding to the form and ExitGUIControl.
    ''' </summary>
    Private ReadOnly Property Gui() As IGUIControl
        Get
            Return m_Control
        End Get
    End Property

    Public Sub New(ByVal aServer As CDeviceServer)
        m_Server = aServer
        ' The server gets the control before Init, because the mirror posts its done callbacks
        ' through this control's SynchronizeInvoke.
        m_Server.Control = m_Control
        Size = New Size(900, 650)
        m_Control.Dock = DockStyle.Fill
        Controls.Add(m_Control)
        Dim comm As New MenuItem("&Communication")
        comm.MenuItems.Add("On", Sub() Gui.SetCommunication(True))
        comm.MenuItems.Add("Off", Sub() Gui.SetCommunication(False))
        AddStates(comm, "Connection state", GetType(ConnectionStates), Sub(v) Gui.SetConnectionState(CType(v, ConnectionStates)))
        AddStates(comm, "Communication in progress", GetType(CommunicationInProgressStates), Sub(v) Gui.SetCommunicationInProgressState(CType(v, CommunicationInProgressStates)))
        AddStates(comm, "Data source", GetType(DataSourceStates), Sub(v) Gui.SetDataSourceState(CType(v, DataSourceStates)))
        AddStates(comm, "Instance data set", GetType(InstanceDataSetStates), Sub(v) Gui.SetInstanceDataSetState(CType(v, InstanceDataSetStates)))
        comm.MenuItems.Add("Set device value...", AddressOf SetDeviceValue)
        Dim user As New MenuItem("&User")
        ' Choosing a role sends it with the level the mirror currently reports.
        AddStates(user, "Role", GetType(UserRoleStates), Sub(v)
                                                            m_Role = CType(v, UserRoleStates)
                                                            Gui.SetUserLevel(m_Role, m_Server.DeviceMirror.Level)
                                                        End Sub)
        Dim level As MenuItem = user.MenuItems.Add("Level")
        ' Levels 0 to 3. Each item keeps its own copy of the number, so item "2" sets the mirror's
        ' Level and the GUI's level to 2 rather than to the final loop value.
        For i As Integer = 0 To 3
            Dim value As Integer = i
            level.MenuItems.Add(i.ToString(), Sub()
                                                  m_Server.DeviceMirror.Level = value
                                                  Gui.SetUserLevel(m_Role, value)
                                              End Sub)
        Next
        Dim language As MenuItem = user.MenuItems.Add("Language")
        ' Each id goes both to the server's Language and to the GUI, through the same per-item
        ' copy as the levels.
        For Each id As Integer In New Integer() {1033, 1031}
            Dim value As Integer = id
            language.MenuItems.Add(id.ToString(), Sub()
                                                      m_Server.Language = value
                                                      Gui.SetLanguage(value)
                                                  End Sub)
        Next
        Dim view As New MenuItem("&GUI")
        view.MenuItems.Add("Lock", Sub() Gui.Lock())
        view.MenuItems.Add("Unlock", Sub() Gui.UnLock())
        view.MenuItems.Add("Disable", Sub() Gui.Disable())
        view.MenuItems.Add("Enable", Sub() Gui.Enable())
        view.MenuItems.Add("Validate", Sub() Gui.Validate())
        view.MenuItems.Add("Update state (True)", Sub() Gui.UpdateState(True))
        view.MenuItems.Add("Update state (False)", Sub() Gui.UpdateState(False))
        ' The menu bar shows Communication, User and GUI, in this order.
        Menu = New MainMenu(New MenuItem() {comm, user, view})
    End Sub

    ''' <summary>A sub-menu with one item per value of an enum.</summary>
    Private Sub AddStates(ByVal aMenu As MenuItem, ByVal aText As String, ByVal aEnum As Type, ByVal aCall As Action(Of Object))
        Dim item As MenuItem = aMenu.MenuItems.Add(aText)
        For Each value As Object In [Enum].GetValues(aEnum)
            ' A per-iteration copy, so each item passes its own value and not the last one.
            Dim state As Object = value
            item.MenuItems.Add(value.ToString(), Sub() aCall(state))
        Next
    End Sub

    ''' <summary>Changes a value in the simulated device ("GROUP.NAME=value"); a read shows it.</summary>
    Private Sub SetDeviceValue(ByVal sender As Object, ByVal e As EventArgs)
        ' Splitting into at most two parts keeps any further "=" in the value: "G.N=a=b" gives
        ' "G.N" and "a=b". A cancelled box returns an empty string, which gives one part and so no
        ' change.
        Dim parts() As String = InputBox("GROUP.NAME=value", "Device value").Split(New Char() {"="c}, 2)
        If parts.Length < 2 Then Return
        ' An unknown path, or a value the parameter's type does not accept, is dropped without a
        ' message. Only DeviceValue changes; the cache shown by the GUI picks up the value on the
        ' next read.
        Dim param As CDeviceParameter = m_Server.FindParameter(parts(0).Trim())
        If param IsNot Nothing AndAlso param.Fits(parts(1).Trim()) Then param.DeviceValue = parts(1).Trim()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' Init runs when the form loads, after the server has the control. The title shows the
        ' first identification line followed by Init's result.
        Text = m_Server.IdentificationData.Line1Text & " - Init: " & Gui.Init(m_Server).ToString()
    End Sub

    ''' <summary>Closing goes through the control's close protocol; a refusal keeps the window.</summary>
    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        ' AllowFinalPrepareToRelease is called before ExitGUIControl. When ExitGUIControl returns
        ' False, closing is cancelled and the server stays alive; only an accepted close disposes
        ' it.
        Gui.AllowFinalPrepareToRelease()
        e.Cancel = Not m_Control.ExitGUIControl()
        If Not e.Cancel Then m_Server.Dispose()
        MyBase.OnFormClosing(e)
    End Sub

End Class
