Imports System.IO
Imports System.Reflection
Imports HostStandIn
Imports MIDETRA.DTM.GUI.Controls
Imports MIDETRA.DTM.GUI.Controls.ToolBar
Imports MIDETRA.DTM.GUI.Interface

''' <summary>
''' Identification area, tool bar and action area driven by the stand-in host and by clicks
''' (the tool bar's own click handlers; a menu is never shown).
''' </summary>
Public Class BarsTests

    ''' <summary>
    ''' Scripts, the picture and the marker file all live in the temp folder. The device XML refers
    ''' to them by bare file names.
    ''' </summary>
    Private Shared ReadOnly s_Dir As String = Path.GetTempPath()
    ''' <summary>
    ''' Each script appends its own name here when it is launched. The tests delete this file first
    ''' and then read it through Opened.
    ''' </summary>
    Private Shared ReadOnly s_Marker As String = Path.Combine(s_Dir, "bars_opened.txt")

    ''' <summary>
    ''' A device with a writeable parameter for level 2 in a sub-group and the additional information
    ''' line; aExtra goes before the help entry, aIdent into the identification element.
    ''' </summary>
    Private Shared Function Device(Optional ByVal aExtra As String = "", Optional ByVal aIdent As String = "", Optional ByVal aRoot As String = "", Optional ByVal aLevel As Integer = 1) As String
        ' The 40 x 32 picture is written only once and shared by all tests. The width check of 40
        ' then proves that the identification area really loaded it.
        If Not File.Exists(Path.Combine(s_Dir, "bars.png")) Then
            Using picture As New Bitmap(40, 32)
                picture.Save(Path.Combine(s_Dir, "bars.png"), Imaging.ImageFormat.Png)
            End Using
        End If
        ' aLevel sets the device's userLevel, aIdent adds attributes to the identification
        ' element, and aRoot adds attributes to the ROOT group. aExtra (tables, dictionary
        ' entries) goes just before the help entry. RANGE needs level 2 to be written.
        ' ADDITIONAL_INFO_LINE holds a cached 2.5 and a device value of 3.5, so a read changes the
        ' shown value.
        Return "<device userLevel='" & aLevel & "'><identification line1='PT-100' line2='PT-4711' deviceImage='bars.png' companyImage='bars.png' " & aIdent & "/>" & _
            "<group key='ROOT' label='Device' " & aRoot & "><parameter name='TAG' label='Tag' value='PT'/>" & _
            "<group key='SETUP' label='Setup'><parameter name='RANGE' label='Range' type='Double' value='10' writeable='true' level='2'/></group>" & _
            "</group><group key='_MAIN' label='Main'><parameter name='ADDITIONAL_INFO_LINE' label='Pressure' short='P' unit='bar' type='Double' value='2.5' device='3.5' source='CONFIGURATION'/></group>" & _
            aExtra & "<help name='Manual' file='bars_help.sh'/></device>"
    End Function

    ''' <summary>An executable script in the temp folder that notes its own name when it is opened.</summary>
    Private Shared Function Script(ByVal aName As String) As String
        Dim file As String = Path.Combine(s_Dir, aName)
        ' A shell script that appends its name to the marker file. It needs /bin/sh, and echo >>
        ' creates the marker on the first launch.
        IO.File.WriteAllText(file, "#!/bin/sh" & vbLf & "echo " & aName & " >> " & s_Marker & vbLf)
        ' chmod +x makes the script launchable. WaitForExit ensures the mode is set before the
        ' path is handed to the device XML.
        Process.Start("chmod", "+x " & file).WaitForExit()
        Return file
    End Function

    ''' <summary>What the scripts noted (waiting up to 3 s for the first).</summary>
    Private Shared Function Opened() As String
        ' Polls every 50 ms for up to 3 s for the marker to appear. Then it waits another 200 ms
        ' so that a second launch can still add its line. It returns "" if nothing was launched.
        Dim until As DateTime = DateTime.Now.AddSeconds(3)
        While Not File.Exists(s_Marker) AndAlso DateTime.Now < until
            Threading.Thread.Sleep(50)
        End While
        Threading.Thread.Sleep(200)
        Return If(File.Exists(s_Marker), File.ReadAllText(s_Marker), "")
    End Function

    ''' <summary>A Friend or Private member of an area.</summary>
    Private Shared Function Part(Of T)(ByVal aArea As Object, ByVal aName As String) As T
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        ' Looks for a non-public instance property first, then for a field. If neither exists,
        ' GetField returns Nothing, and the call on it throws.
        Dim prop As PropertyInfo = aArea.GetType().GetProperty(aName, flags)
        If prop IsNot Nothing Then Return CType(prop.GetValue(aArea), T)
        Return CType(aArea.GetType().GetField(aName, flags).GetValue(aArea), T)
    End Function

    ''' <summary>Runs an area's private event handler as its control's event does.</summary>
    Private Shared Sub Raise(ByVal aArea As Object, ByVal aHandler As String, Optional ByVal aSender As Object = Nothing, Optional ByVal aArgs As EventArgs = Nothing)
        ' Passes sender and args as a control event would. Missing args become EventArgs.Empty,
        ' since the handlers take (sender, e).
        aArea.GetType().GetMethod(aHandler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(aArea, New Object() {aSender, If(aArgs, EventArgs.Empty)})
    End Sub

    <Fact>
    Public Sub ShowIdentAreaHidesAndShowsTheAreaAndItsBorder()
        Using fx As CFixture = CFixture.Open(Device("<table name='Configuration'><entry key='HOR_AREA_SPACE' value='6'/></table>"))
            ' The button starts pushed because the identification area is shown at start. Each
            ' click toggles the area, its bottom border and the pushed state together.
            Dim button As CToolBarButton = fx.Control.ToolBar.Buttons("ShowIdentArea")
            Assert.True(button.Pushed)
            fx.ClickToolBar("ShowIdentArea")
            Assert.False(fx.Control.IdentificationArea.Visible)
            Assert.False(fx.Control.IdentificationAreaBottomBorder.Visible)
            Assert.False(button.Pushed)
            fx.ClickToolBar("ShowIdentArea")
            Assert.True(fx.Control.IdentificationArea.Visible)
            Assert.True(fx.Control.IdentificationAreaBottomBorder.Visible)
            Assert.True(button.Pushed)
        End Using
    End Sub

    <Fact>
    Public Sub HelpAndPictureLinksOpenWhenPrivateDialogsAreEnabled()
        ' The marker is deleted first, so Opened sees only launches from this test. The help
        ' script's name matches the help entry in Device.
        File.Delete(s_Marker)
        Script("bars_help.sh")
        ' The device link is an executable script, while the company link names a file that does
        ' not exist.
        Using fx As CFixture = CFixture.Open(Device(aIdent:="deviceUrl='" & Script("bars_link.sh") & "' companyUrl='bars_none.txt'"))
            Assert.Equal(40, fx.Control.IdentificationArea.DeviceImage.Image.Width)
            Assert.True(fx.Control.ToolBar.Buttons("OpenHelp").Enabled)
            fx.ClickToolBar("OpenHelp", 0)
            Assert.Equal("bars_help.sh", Opened().Trim())
            File.Delete(s_Marker)
            Raise(fx.Control.IdentificationArea, "pictDevice_Click")
            Assert.Equal("bars_link.sh", Opened().Trim())
            ' A link to a missing file is reported as an exception trace.
            Raise(fx.Control.IdentificationArea, "pictCompany_Click")
            ' A missing link target is traced as an exception and is not shown to the user as a
            ' message.
            Assert.Contains("FileNotFoundException", fx.Traces)
            Assert.Empty(fx.Server.Environment.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub WithoutPrivateDialogsHelpAndLinksOnlyShowTheNotice()
        File.Delete(s_Marker)
        Script("bars_help.sh")
        ' privateDialogs='false' plus a dictionary text for the notice.
        Using fx As CFixture = CFixture.Open(Device("<dictionary key='GuiMsgPrivateDialogNotYetEnable' value='Not yet'/>", _
                                                    "deviceUrl='" & Script("bars_link.sh") & "' privateDialogs='false'"))
            fx.ClickToolBar("OpenHelp", 0)
            Raise(fx.Control.IdentificationArea, "pictDevice_Click")
            ' Both the help and the picture link show only the notice, once each, in this order.
            Assert.Equal(New String() {"Not yet", "Not yet"}, fx.Server.Environment.Messages.ToArray())
            ' After 300 ms there is still no marker, so neither script was launched.
            Threading.Thread.Sleep(300)
            Assert.False(File.Exists(s_Marker))
        End Using
    End Sub

    <Fact>
    Public Sub UserLevelChangesWhatIsEnabledAndEditable()
        Using fx As CFixture = CFixture.Open(Device())
            Dim write As CToolBarButton = fx.Control.ToolBar.Buttons("WriteParameter")
            fx.Gui.SetCommunication(True)
            Assert.True(fx.Control.ToolBar.Buttons("ReadParameter").Enabled)
            Assert.False(write.Enabled)
            Assert.True(Part(Of Button)(fx.Control.ActionArea, "cmdClose").Visible)
            ' The mirror's level and the GUI's user level are changed together. At level 2 the
            ' RANGE parameter becomes writable, and the action area swaps Close for Apply.
            fx.Server.DeviceMirror.Level = 2
            fx.Gui.SetUserLevel(UserRoleStates.Maintenance, 2)
            Assert.True(write.Enabled)
            Assert.True(Part(Of Button)(fx.Control.ActionArea, "cmdApply").Visible)
            Assert.False(Part(Of Button)(fx.Control.ActionArea, "cmdClose").Visible)
            fx.Server.DeviceMirror.Level = 1
            fx.Gui.SetUserLevel(UserRoleStates.Maintenance, 1)
            Assert.False(write.Enabled)
            Assert.True(Part(Of Button)(fx.Control.ActionArea, "cmdClose").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub LanguageRereadsTheDictionaryTexts()
        Dim texts As String = "<dictionary key='GuiIdDevNameLabel' value='Device'/><dictionary key='GuiIdDevNameLabel' value='Gerät' language='1031'/>" & _
            "<dictionary key='GuiTbReadParameterToolTip' value='Lesen' language='1031'/><dictionary key='GuiAcBtnCloseTxt' value='Schließen' language='1031'/>" & _
            "<dictionary key='GuiTbCyclicRefreshStopToolTip' value='Anhalten' language='1031'/>"
        Using fx As CFixture = CFixture.Open(Device(texts))
            Dim info As IdentificationArea.CIdentAreaInformation = fx.Control.IdentificationArea.DeviceInformation
            Assert.Equal("Device", info.Line1.Label)
            fx.Gui.SetCommunication(True)
            ' The cyclic refresh is started before the language change, so the button shows its
            ' stop tooltip. That tooltip ends with the interval in use, here "(2 sec)".
            fx.ClickToolBar("CyclicRefresh")
            fx.Server.Language = 1031
            Assert.True(fx.Gui.SetLanguage(1031))
            Assert.Equal("Gerät", info.Line1.Label)
            Assert.Equal("Lesen", fx.Control.ToolBar.Buttons("ReadParameter").ToolTipText)
            Assert.Equal("Schließen", Part(Of Button)(fx.Control.ActionArea, "cmdClose").Text)
            Assert.Equal("Anhalten (2 sec)", fx.Control.ToolBar.Buttons("CyclicRefresh").ToolTipText)
            ' The third line still shows the additional information.
            Assert.Equal("Pressure (P)", info.Line3.Label)
            Assert.Equal("2.5 [bar]", info.Line3.Text)
            ' A host without a dictionary leaves the texts as they are, also when the refresh stops.
            fx.Server.HasDictionary = False
            Assert.True(fx.Gui.SetLanguage(1033))
            fx.ClickToolBar("CyclicRefresh")
            Assert.False(fx.Control.ToolBar.Buttons("CyclicRefresh").Pushed)
            Assert.Equal("Lesen", fx.Control.ToolBar.Buttons("ReadParameter").ToolTipText)
        End Using
    End Sub

    <Fact>
    Public Sub LockAndDisableStopAndRestoreInput()
        Using fx As CFixture = CFixture.Open(Device(aLevel:=2))
            Dim read As CToolBarButton = fx.Control.ToolBar.Buttons("ReadParameter")
            Dim apply As Button = Part(Of Button)(fx.Control.ActionArea, "cmdApply")
            fx.Gui.SetCommunication(True)
            Assert.True(read.Enabled And apply.Enabled)
            ' Lock is not counted: two Lock calls are undone by one UnLock.
            fx.Gui.Lock()
            fx.Gui.Lock()
            Assert.False(read.Enabled Or apply.Enabled)
            fx.Gui.UnLock()
            Assert.True(read.Enabled And apply.Enabled)
            ' Disable is counted: after two Disable calls and one Enable, input stays off. Only
            ' the second Enable brings it back.
            fx.Gui.Disable()
            fx.Gui.Disable()
            fx.Gui.Enable()
            Assert.False(read.Enabled Or fx.Control.ActionArea.Enabled)
            fx.Gui.Enable()
            Assert.True(read.Enabled And fx.Control.ActionArea.Enabled)
        End Using
    End Sub

    ''' <summary>A derived GUI that gives the action area's buttons a meaning.</summary>
    Private Class CActionGUI
        Inherits CGUIControl
        ''' <summary>
        ''' Collects each button value that reaches ActionUpdateGUI, so the test can check it was
        ''' called exactly once and with which button.
        ''' </summary>
        Public ReadOnly Clicked As New List(Of ActionAreaButton)
        Protected Overrides Sub ActionUpdateGUI(ByVal aActionAreaButton As ActionAreaButton)
            Clicked.Add(aActionAreaButton)
        End Sub
    End Class

    <Fact>
    Public Sub ActionAreaButtonsFollowDirectModeAndReachActionUpdateGUI()
        ' Runs the same check in both modes. With direct='false' the area shows OK and hides
        ' Close; with direct='true' it does the opposite.
        For Each direct As String In New String() {"false", "true"}
            Dim gui As New CActionGUI
            Using fx As CFixture = CFixture.Open(Device(aRoot:="direct='" & direct & "'", aLevel:=2), gui)
                Dim ok As Button = Part(Of Button)(gui.ActionArea, "cmdOk")
                Dim close As Button = Part(Of Button)(gui.ActionArea, "cmdClose")
                Assert.Equal(direct = "false", ok.Visible)
                Assert.Equal(direct = "true", close.Visible)
                If ok.Visible Then ok.PerformClick() Else close.PerformClick()
                Assert.Equal(If(ok.Visible, ActionAreaButton.OK, ActionAreaButton.Close_), gui.Clicked.Single())
            End Using
        Next
    End Sub

    <Fact>
    Public Sub ConfigurationOfTheAreasTakesEffectAndErrorsAreTracedNotFatal()
        ' Mixes valid values (a colour name, an RGB triple, a hex code, a list of visible buttons)
        ' with invalid values and unknown keys in each table.
        Dim tables As String = _
            "<table name='Companies'><entry key='BACKCOLOR' value='Yellow'/><entry key='ADD_INFO_UPDATE_FLASH_FORECOLOR' value='no colour'/><entry key='C_UNKNOWN' value='1'/></table>" & _
            "<table name='DeviceCommands'><entry key='BACKCOLOR' value='0,0,255'/><entry key='BUTTON_VISIBLE' value='ShowIdentArea, ReadParameter, CyclicRefresh'/>" & _
            "<entry key='CYCLIC_REFRESH_SECONDS' value='0'/><entry key='IGNORE_DISABLING' value='yes'/><entry key='T_UNKNOWN' value='1'/></table>" & _
            "<table name='Configuration'><entry key='FRAME_WIDTH' value='wide'/></table>" & _
            "<table name='ActionAreaButtons'><entry key='BACKCOLOR' value='#00FF00'/><entry key='BUTTON_FORECOLOR' value='bad'/><entry key='A_UNKNOWN' value='1'/></table>"
        Using fx As CFixture = CFixture.Open(Device(tables))
            ' Bad entries do not make initialisation fail. Valid entries still take effect.
            Assert.True(fx.InitResult)
            Assert.Equal(Color.Yellow.ToArgb(), fx.Control.IdentificationArea.BackColor.ToArgb())
            Assert.Equal(Color.Blue.ToArgb(), fx.Control.ToolBar.BackColor.ToArgb())
            Assert.Equal(Color.Lime.ToArgb(), fx.Control.ActionArea.BackColor.ToArgb())
            Dim shown As New List(Of String)
            For Each button As CToolBarButton In fx.Control.ToolBar.Buttons
                If button.Visible Then shown.Add(button.Key)
            Next
            ' BUTTON_VISIBLE leaves exactly the listed buttons visible, in tool bar order.
            Assert.Equal(New String() {"ShowIdentArea", "ReadParameter", "CyclicRefresh"}, shown.ToArray())
            For Each entry As String In New String() {"Companies.*ADD_INFO_UPDATE_FLASH_FORECOLOR", "Companies.*C_UNKNOWN", "DeviceCommands.*CYCLIC_REFRESH_SECONDS", _
                                                      "DeviceCommands.*IGNORE_DISABLING", "DeviceCommands.*T_UNKNOWN", "ActionAreaButtons.*BUTTON_FORECOLOR", _
                                                      "ActionAreaButtons.*A_UNKNOWN", "Configuration.*FRAME_WIDTH"}
                ' Each rejected entry is traced as "MIDETRADTMGUIControls SetConfiguration:Table",
                ' followed by the table name and then the key. A refresh time of 0, "yes" for a
                ' flag and unknown keys are all rejected.
                Assert.Matches("MIDETRADTMGUIControls SetConfiguration:Table " & entry, fx.Traces)
            Next
        End Using
        ' "1, 2D, 5" yields the menu texts 1 sec, 2 sec and 5 sec. The "2D" entry is the one
        ' checked, giving a 2000 ms interval. A flag value with surrounding spaces is accepted.
        tables = "<table name='DeviceCommands'><entry key='CYCLIC_REFRESH_SECONDS' value='1, 2D, 5'/><entry key='IGNORE_DISABLING' value=' true '/></table>"
        Using fx As CFixture = CFixture.Open(Device(tables))
            Dim cyclic As CToolBarButton = fx.Control.ToolBar.Buttons("CyclicRefresh")
            Assert.Equal(New String() {"1 sec", "2 sec", "5 sec"}, cyclic.DropDownMenu.MenuItems.Cast(Of MenuItem).Select(Function(m) m.Text).ToArray())
            Assert.True(cyclic.DropDownMenu.MenuItems(1).Checked)
            Assert.Equal(2000, fx.Control.ToolBar.GetCyclicRefreshInterval())
            fx.Gui.SetCommunication(True)
            fx.Gui.Disable()
            ' With IGNORE_DISABLING accepted, Disable leaves the tool bar's Read button enabled.
            Assert.True(fx.Control.ToolBar.Buttons("ReadParameter").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub AdditionalInfoLineShowsValueAndUnitAndFlashesOnChange()
        Using fx As CFixture = CFixture.Open(Device("<table name='Companies'><entry key='ADD_INFO_UPDATE_FLASH_FORECOLOR' value='Red'/></table>"))
            Dim info As IdentificationArea.CIdentAreaInformation = fx.Control.IdentificationArea.DeviceInformation
            Dim text As Label = Part(Of Label)(fx.Control.IdentificationArea, "lblLine3Text")
            ' The third line's label joins the label with the short name in brackets. The text
            ' joins the value with the unit in square brackets.
            Assert.Equal("Pressure (P)", info.Line3.Label)
            Assert.Equal("2.5 [bar]", info.Line3.Text)
            fx.Gui.SetCommunication(True)
            ' Reading from the device replaces the cached 2.5 with the device value 3.5. The new
            ' value flashes in the configured colour.
            fx.ClickToolBar("ReadParameter", 0)
            fx.Pump()
            Assert.Equal("3.5 [bar]", info.Line3.Text)
            Assert.Equal(Color.Red, text.ForeColor)
            Dim until As DateTime = DateTime.Now.AddSeconds(3)
            ' Pumps messages for up to 3 s until the flash ends. The label must then return to the
            ' area's own fore colour.
            While text.ForeColor = Color.Red AndAlso DateTime.Now < until
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            End While
            Assert.Equal(fx.Control.IdentificationArea.ForeColor, text.ForeColor)
        End Using
    End Sub

End Class
