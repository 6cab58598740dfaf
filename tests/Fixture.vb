Imports HostStandIn
Imports MIDETRA.DTM.GUI.Controls
Imports MIDETRA.DTM.GUI.Interface

''' <summary>
''' The host's part for a test: a Form with the real CGUIControl, the stand-in host read from a
''' device description, Init called; the traces written meanwhile are collected. Dispose closes the
''' GUI as a host does (AllowFinalPrepareToRelease, ExitGUIControl).
''' </summary>
Public Class CFixture
    Implements IDisposable

    Public Const DefaultDevice As String = _
        "<device>" & _
        "<identification line1='Pressure transmitter PT-100' line2='Tag: PT-4711' line3='Site 3'/>" & _
        "<group key='ROOT' label='Device'>" & _
        "<parameter name='TAG' label='Tag' type='String' value='PT-4711' writeable='true'/>" & _
        "<parameter name='SERIAL' label='Serial number' type='Integer' value='1234' writeable='false'/>" & _
        "<group key='MEAS' label='Measurement'>" & _
        "<parameter name='PV' label='Pressure' unit='bar' type='Double' value='1.5' device='2.5'/>" & _
        "<parameter name='ZERO' label='Zero point' type='Action' target='PV' set='0'/>" & _
        "</group>" & _
        "<group key='SETUP' label='Setup'>" & _
        "<parameter name='RANGE' label='Range' unit='bar' type='Double' value='10' writeable='true'/>" & _
        "<parameter name='MODE' label='Mode' type='Enum' options='Normal|Fast' value='Normal' writeable='true'/>" & _
        "</group></group>" & _
        "<main><entry key='KEEP_CYCLING' value='True'/></main>" & _
        "</device>"

    Private Shared s_ExceptionModeSet As Boolean

    Public ReadOnly Form As New Form
    Public ReadOnly Control As CGUIControl
    Public ReadOnly Server As CDeviceServer
    Public ReadOnly InitResult As Boolean
    Private ReadOnly m_Listener As New CTraceCollector

    ''' <summary>Opens a device description (XML text), by default DefaultDevice, on aControl (a host's derived control) or a plain CGUIControl.</summary>
    Public Shared Function Open(Optional ByVal aXml As String = DefaultDevice, Optional ByVal aControl As CGUIControl = Nothing) As CFixture
        Return New CFixture(aXml, If(aControl, New CGUIControl))
    End Function

    Private Sub New(ByVal aXml As String, ByVal aControl As CGUIControl)
        Control = aControl
        If Not s_ExceptionModeSet Then
            s_ExceptionModeSet = True
            Try
                Application.SetUnhandledExceptionMode(UnhandledExceptionMode.ThrowException)
            Catch ex As InvalidOperationException
            End Try
        End If
        Trace.Listeners.Add(m_Listener)
        Server = CDeviceServer.Parse(aXml, IO.Path.GetTempPath())
        Server.Environment.Answer = DialogResult.Yes
        Server.Control = Control
        Control.Dock = DockStyle.Fill
        Form.Size = New Size(800, 600)
        Form.Controls.Add(Control)
        Form.Show()
        InitResult = Gui.Init(Server)
        Pump()
    End Sub

    Public ReadOnly Property Gui() As IGUIControl
        Get
            Return Control
        End Get
    End Property

    ''' <summary>The trace lines written since Open.</summary>
    Public ReadOnly Property Traces() As String
        Get
            Return m_Listener.Text.ToString()
        End Get
    End Property

    ''' <summary>Runs the posted callbacks (BeginInvoke) and pending window messages.</summary>
    Public Sub Pump()
        For i As Integer = 1 To 5
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>The first control of type T inside aParent, at any depth.</summary>
    Public Shared Function Find(Of T As Control)(ByVal aParent As Control) As T
        For Each c As Control In aParent.Controls
            Dim found As T = If(TryCast(c, T), Find(Of T)(c))
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>The navigation tree.</summary>
    Public ReadOnly Property Tree() As TreeView
        Get
            Return Find(Of TreeView)(Control.NavigationArea)
        End Get
    End Property

    ''' <summary>The user clicks the group with this key in the navigation tree.</summary>
    Public Sub SelectGroup(ByVal aKey As String)
        Tree.SelectedNode = Tree.Nodes.Find(aKey, True)(0)
    End Sub

    ''' <summary>The parameter grid's value cell of the parameter with this label.</summary>
    Public Function Cell(ByVal aLabel As String) As DataGridViewCell
        Return Find(Of DataGridView)(Control.ApplicationArea).Rows.Cast(Of DataGridViewRow).First(Function(r) r.Cells(2).Value.ToString().StartsWith(aLabel)).Cells(3)
    End Function

    ''' <summary>
    ''' The user's click on a tool bar button, or on its drop-down arrow and then menu item aItem
    ''' (through the tool bar's own handlers; a shown menu would block).
    ''' </summary>
    Public Sub ClickToolBar(ByVal aKey As String, Optional ByVal aItem As Integer = -1)
        Dim bar As System.Windows.Forms.ToolBar = Find(Of System.Windows.Forms.ToolBar)(Control.ToolBar)
        Dim handler As String = If(aItem < 0, "ToolBar1_ButtonClick", "ToolBar1_ButtonDropDown")
        Dim args As New ToolBarButtonClickEventArgs(bar.Buttons(Control.ToolBar.Buttons(aKey).Index))
        GetType(ToolBar.CToolBar).GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Control.ToolBar, {bar, args})
        If aItem >= 0 Then Control.ToolBar.Buttons(aKey).DropDownMenu.MenuItems(aItem).PerformClick()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Control.AllowFinalPrepareToRelease()
            Control.ExitGUIControl()
        Finally
            Server.Dispose()
            Form.Dispose()
            Trace.Listeners.Remove(m_Listener)
        End Try
    End Sub

    Private Class CTraceCollector
        Inherits TraceListener

        Public ReadOnly Text As New Text.StringBuilder

        Public Overrides Sub Write(ByVal message As String)
            Text.Append(message)
        End Sub

        Public Overrides Sub WriteLine(ByVal message As String)
            Text.AppendLine(message)
        End Sub
    End Class

End Class
