Imports HostStandIn
Imports MIDETRA.DTM.GUI.Controls

''' <summary>
''' Read, write, cyclic refresh, print, going offline and closing
''' during a transfer, from the tool bar through CGUIControl to the stand-in host and back.
''' The default device holds MEAS.PV = 1.5 in the cache and 2.5 in the device.
''' </summary>
Public Class CommunicationTests

    ''' <summary>
    ''' Device splices this table in front of the main table. The tests click items 0 and 1 of the
    ''' CyclicRefresh drop-down menu, and item 0 is the 50 ms interval.
    ''' </summary>
    Private Const Intervals As String = "<table name='DeviceCommands'><entry key='CYCLIC_REFRESH_SECONDS' value='0.05D, 1'/></table>"

    ''' <summary>
    ''' Derives a description from DefaultDevice. PV becomes writeable, and the KEEP_CYCLING entry
    ''' is preceded by Intervals and by a Configuration table holding OLD_CYCLIC_REFRESH. Booleans
    ''' concatenate as True or False, so Device(True, False) gives OLD_CYCLIC_REFRESH value='True'
    ''' and KEEP_CYCLING value='False'. Replace matches literal text, so both splices work only
    ''' while DefaultDevice keeps these exact fragments.
    ''' </summary>
    Private Shared Function Device(ByVal aOldCyclic As Boolean, ByVal aKeepCycling As Boolean) As String
        Return CFixture.DefaultDevice.Replace("device='2.5'", "device='2.5' writeable='true'").Replace("<main><entry key='KEEP_CYCLING' value='True'/>", Intervals & _
            "<table name='Configuration'><entry key='OLD_CYCLIC_REFRESH' value='" & aOldCyclic & "'/></table>" & _
            "<main><entry key='KEEP_CYCLING' value='" & aKeepCycling & "'/>")
    End Function

    Private Shared Function Button(ByVal fx As CFixture, ByVal aKey As String) As ToolBar.CToolBarButton
        Return fx.Control.ToolBar.Buttons(aKey)
    End Function

    ''' <summary>
    ''' The tests set this host parameter's DeviceValue to change the device, and read its
    ''' CacheValue to see what the GUI took over.
    ''' </summary>
    Private Shared Function PV(ByVal fx As CFixture) As CDeviceParameter
        Return fx.Server.FindParameter("MEAS.PV")
    End Function

    ''' <summary>The user types a value into the grid.</summary>
    Private Shared Sub Edit(ByVal fx As CFixture, ByVal aLabel As String, ByVal aText As String)
        Dim c As DataGridViewCell = fx.Cell(aLabel)
        c.DataGridView.CurrentCell = c
        ' BeginEdit creates the editing control, and EndEdit commits its text through the grid, so
        ' the GUI sees a committed user edit.
        c.DataGridView.BeginEdit(True)
        c.DataGridView.EditingControl.Text = aText
        c.DataGridView.EndEdit()
    End Sub

    ''' <summary>Pumps the posted callbacks until aDone holds, for at most aMilliseconds.</summary>
    Private Shared Function WaitFor(ByVal fx As CFixture, ByVal aDone As Func(Of Boolean), Optional ByVal aMilliseconds As Integer = 3000) As Boolean
        Dim till As Date = Date.Now.AddMilliseconds(aMilliseconds)
        ' The condition is checked before every wait and once more on return, so a condition that
        ' turns true at the deadline still counts. A False result after a short aMilliseconds is
        ' how the tests show that something does not happen.
        Do Until aDone() OrElse Date.Now > till
            Threading.Thread.Sleep(10)
            fx.Pump()
        Loop
        Return aDone()
    End Function

    ''' <summary>
    ''' All three menu items give the same result. Until Pump runs the done callback, the read is
    ''' pending: the button is pushed, writing is disabled and the cell still shows the cache value
    ''' 1.5. Afterwards it shows the device value 2.5 and both buttons are back.
    ''' </summary>
    <Theory>
    <InlineData(0)>
    <InlineData(1)>
    <InlineData(2)>
    Public Sub ReadCopiesTheDeviceValuesAndReleasesTheButtonOnTheDoneCall(ByVal aItem As Integer)
        Using fx As CFixture = CFixture.Open()
            fx.Gui.SetCommunication(True)
            fx.SelectGroup("MEAS")
            fx.ClickToolBar("ReadParameter", aItem)
            Assert.True(Button(fx, "ReadParameter").Pushed)
            Assert.False(Button(fx, "WriteParameter").Enabled)
            Assert.Equal("1.5", fx.Cell("Pressure").Value)
            fx.Pump()
            Assert.Equal("2.5", fx.Cell("Pressure").Value)
            Assert.False(Button(fx, "ReadParameter").Pushed)
            Assert.True(Button(fx, "WriteParameter").Enabled)
        End Using
    End Sub

    ''' <summary>
    ''' Init leaves the root group shown, so Tag can be edited without selecting a group. The button
    ''' stays pushed until Pump runs the done callback.
    ''' </summary>
    <Fact>
    Public Sub WriteCopiesTheEditedValueToTheDevice()
        Using fx As CFixture = CFixture.Open()
            fx.Gui.SetCommunication(True)
            Edit(fx, "Tag", "PT-9")
            fx.ClickToolBar("WriteParameter", 2)
            Assert.True(Button(fx, "WriteParameter").Pushed)
            fx.Pump()
            Assert.Equal("PT-9", fx.Server.FindParameter("ROOT.TAG").DeviceValue)
            Assert.False(Button(fx, "WriteParameter").Pushed)
        End Using
    End Sub

    ''' <summary>Started from the interval menu (50 ms); an edit during the refresh is kept.</summary>
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub CyclicRefreshShowsEachCycleProtectsAnEditAndStops(ByVal aOldCyclic As Boolean)
        ' Runs with both OLD_CYCLIC_REFRESH values. A changed DeviceValue that reaches the cell
        ' proves a later cycle ran. After the edit to 4.5 the cache must not take 5.5 within 300
        ' ms. After a plain click stops the refresh, the protection is lifted, yet 5.5 still never
        ' arrives because no cycle runs.
        Using fx As CFixture = CFixture.Open(Device(aOldCyclic, False))
            fx.Gui.SetCommunication(True)
            fx.SelectGroup("MEAS")
            fx.ClickToolBar("CyclicRefresh", 0)
            Assert.True(WaitFor(fx, Function() CStr(fx.Cell("Pressure").Value) = "2.5"))
            PV(fx).DeviceValue = "3.5"
            Assert.True(WaitFor(fx, Function() CStr(fx.Cell("Pressure").Value) = "3.5"))
            Edit(fx, "Pressure", "4.5")
            PV(fx).DeviceValue = "5.5"
            Assert.False(WaitFor(fx, Function() PV(fx).CacheValue = "5.5", 300))
            fx.ClickToolBar("CyclicRefresh")
            fx.Pump()
            Assert.False(Button(fx, "CyclicRefresh").Pushed)
            Assert.False(PV(fx).ProtectedByEdit)
            Assert.False(WaitFor(fx, Function() PV(fx).CacheValue = "5.5", 300))
        End Using
    End Sub

    <Theory>
    <InlineData(True, True)>
    <InlineData(True, False)>
    <InlineData(False, True)>
    <InlineData(False, False)>
    Public Sub AGroupChangeRestartsTheRefreshOnlyWithKeepCycling(ByVal aOldCyclic As Boolean, ByVal aKeepCycling As Boolean)
        ' The refresh starts on the root group and the group then changes to MEAS. The cell
        ' reaching 2.5 and the pushed button must both equal aKeepCycling; in the False cases
        ' WaitFor waits the full 3000 ms.
        Using fx As CFixture = CFixture.Open(Device(aOldCyclic, aKeepCycling))
            fx.Gui.SetCommunication(True)
            fx.ClickToolBar("CyclicRefresh", 0)
            fx.Pump()
            fx.SelectGroup("MEAS")
            Assert.Equal(aKeepCycling, WaitFor(fx, Function() CStr(fx.Cell("Pressure").Value) = "2.5"))
            Assert.Equal(aKeepCycling, Button(fx, "CyclicRefresh").Pushed)
        End Using
    End Sub

    ''' <summary>Buttons are found by key past one whose key was cleared; a cleared menu leaves the button.</summary>
    <Fact>
    Public Sub PrintWritesTheGroupOut()
        Using fx As CFixture = CFixture.Open()
            Button(fx, "Separator3").Key = Nothing
            fx.ClickToolBar("PrintParameter", 1)
            ' The last host message names the printed file after the prefix "Printed to ". The
            ' file shows the cache value 1.5, because nothing was read from the device.
            Dim message As String = fx.Server.Environment.Messages.Last()
            Assert.Contains("Pressure = 1.5 bar", IO.File.ReadAllText(message.Replace("Printed to ", "")))
            Assert.False(Button(fx, "PrintParameter").Pushed)
            Dim menu As ContextMenu = Button(fx, "PrintParameter").DropDownMenu
            Button(fx, "PrintParameter").DropDownMenu = Nothing
            Assert.NotSame(menu, CFixture.Find(Of System.Windows.Forms.ToolBar)(fx.Control.ToolBar).Buttons(Button(fx, "PrintParameter").Index).DropDownMenu)
        End Using
    End Sub

    <Fact>
    Public Sub GoingOfflineReleasesTheReadAndStopsTheRefresh()
        Using fx As CFixture = CFixture.Open(Device(False, False))
            fx.Gui.SetCommunication(True)
            fx.SelectGroup("MEAS")
            fx.ClickToolBar("CyclicRefresh", 0)
            fx.ClickToolBar("ReadParameter", 0)
            fx.Gui.SetProcessProgress("", 50, False)
            fx.Gui.SetCommunication(False)
            Assert.False(Button(fx, "ReadParameter").Pushed)
            ' With Or, this passes only when the button is neither pushed nor enabled.
            Assert.False(Button(fx, "CyclicRefresh").Pushed Or Button(fx, "CyclicRefresh").Enabled)
            Assert.True(fx.Control.NavigationArea.Enabled)
            Assert.False(fx.Control.StatusBar.Controls(0).Controls(0).Visible)
            ' Pump runs what was already posted. The 3.5 set afterwards must not reach the cache
            ' within 200 ms, which is four 50 ms cycles, so the cache keeps the 2.5 of the earlier
            ' transfer.
            fx.Pump()
            PV(fx).DeviceValue = "3.5"
            Threading.Thread.Sleep(200)
            fx.Pump()
            Assert.Equal("2.5", PV(fx).CacheValue)
        End Using
    End Sub

    <Fact>
    Public Sub ClosingDuringATransferAsksAndTheGuiStaysOpenOnNo()
        Using fx As CFixture = CFixture.Open()
            fx.Gui.SetCommunication(True)
            fx.ClickToolBar("ReadParameter", 0)
            ' Answering No keeps the GUI open with the read still pushed, and its done call still
            ' delivers 2.5. The later close asks nothing more, since the message count stays 1.
            fx.Server.Environment.Answer = DialogResult.No
            Assert.False(fx.Control.ExitGUIControl())
            Assert.Equal(fx.Server.GetLanguageText("GuiMsgCancelCommAtClose"), fx.Server.Environment.Messages.Last())
            Assert.True(Button(fx, "ReadParameter").Pushed)
            fx.Pump()
            Assert.Equal("2.5", PV(fx).CacheValue)
            Assert.True(fx.Control.ExitGUIControl())
            Assert.Equal(1, fx.Server.Environment.Messages.Count)
        End Using
    End Sub

    ''' <summary>
    ''' Going offline releases a read the host still holds: the host refuses a read of the same id
    ''' and, while busy, a refresh.
    ''' </summary>
    <Fact>
    Public Sub RefusedRequestsLeaveTheButtonsUp()
        Using fx As CFixture = CFixture.Open(Device(False, False))
            fx.Gui.SetCommunication(True)
            ' Going offline and back leaves the first read pending in the host. Each later request
            ' is refused, and the asserts check that a refusal leaves the buttons up and writing
            ' enabled.
            fx.ClickToolBar("ReadParameter", 0)
            fx.Gui.SetCommunication(False)
            fx.Gui.SetCommunication(True)
            fx.ClickToolBar("ReadParameter", 0)
            Assert.False(Button(fx, "ReadParameter").Pushed)
            Assert.True(Button(fx, "WriteParameter").Enabled)
            fx.ClickToolBar("CyclicRefresh")
            Assert.False(Button(fx, "CyclicRefresh").Pushed)
            fx.ClickToolBar("CyclicRefresh", 1)
            Assert.False(Button(fx, "CyclicRefresh").Pushed)
        End Using
    End Sub

    <Fact>
    Public Sub TheDoneCallOfARefreshStoppedByClosingFindsTheGuiClosed()
        Using fx As CFixture = CFixture.Open(Device(False, True))
            fx.Gui.SetCommunication(True)
            ' ExitGUIControl succeeds while the refresh runs, because the fixture answers
            ' questions with Yes. Pump then runs the done call after closing; since the fixture
            ' makes unhandled exceptions throw, a failing done call would surface here.
            fx.ClickToolBar("CyclicRefresh", 0)
            Assert.True(fx.Control.ExitGUIControl())
            fx.Pump()
            Assert.True(fx.Control.ToolBar.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub ARefreshStoppedWithinTheRestartDelayStaysStopped()
        Using fx As CFixture = CFixture.Open(Device(False, True))
            fx.Gui.SetCommunication(True)
            ' KEEP_CYCLING is on, so selecting MEAS would restart the refresh. The click right
            ' after stops it, and Pressure must not reach 2.5 in the next 2000 ms.
            fx.ClickToolBar("CyclicRefresh", 0)
            fx.Pump()
            fx.SelectGroup("MEAS")
            fx.ClickToolBar("CyclicRefresh")
            Assert.False(WaitFor(fx, Function() CStr(fx.Cell("Pressure").Value) = "2.5", 2000))
        End Using
    End Sub

End Class
