Imports MIDETRA.DTM.GUI.Controls.StatusBar
Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting

''' <summary>
''' The host's state calls, the user role among them, show on the status-bar panels; the
''' StatusBarButtons entries.
''' </summary>
Public Class StatusBarTests

    ''' <summary>
    ''' The on-screen bar is the first child control of the GUI's StatusBar, whose Panels hold the
    ''' state model.
    ''' </summary>
    Private Shared Function Bar(ByVal aFixture As CFixture) As CColoredStatusbar
        Return CType(aFixture.Control.StatusBar.Controls(0), CColoredStatusbar)
    End Function

    ''' <summary>The panel's state, and its text, tool tip and icon on the screen.</summary>
    Private Shared Sub AssertPanel(ByVal aFixture As CFixture, ByVal aPanel As StatusBarPanels, ByVal aState As Integer, ByVal aText As String)
        ' The model's state must match and the shown text must be the given one. The tool tip is
        ' the panel's enum name, and the same Icon object shows that the shown panel takes the
        ' model's icon as it is.
        Dim model As CPanel = aFixture.Control.StatusBar.Panels(aPanel)
        Dim shown As StatusBarPanel = Bar(aFixture).Panels(aPanel)
        Assert.Equal(aState, model.State)
        Assert.Equal(aText, shown.Text)
        Assert.Equal(aPanel.ToString(), shown.ToolTipText)
        Assert.Same(model.Icon, shown.Icon)
    End Sub

    <Fact>
    Public Sub EachStateCallShowsOnItsPanel()
        ' Every call must return True. The state names appear as panel texts, except on the
        ' InstanceDataSet panel, which shows an empty text and an icon.
        Using fx As CFixture = CFixture.Open()
            Assert.True(fx.Gui.SetConnectionState(ConnectionStates.ConfigurationFound))
            Assert.True(fx.Gui.SetDataSourceState(DataSourceStates.InstanceDB))
            Assert.True(fx.Gui.SetInstanceDataSetState(InstanceDataSetStates.SingleInstance))
            Assert.True(fx.Gui.SetUserLevel(UserRoleStates.Maintenance, 1))
            Assert.True(fx.Gui.SetLanguage(1))
            AssertPanel(fx, StatusBarPanels.Connection, ConnectionStates.ConfigurationFound, "ConfigurationFound")
            AssertPanel(fx, StatusBarPanels.DataSource, DataSourceStates.InstanceDB, "InstanceDB")
            AssertPanel(fx, StatusBarPanels.InstanceDataSet, InstanceDataSetStates.SingleInstance, "")
            AssertPanel(fx, StatusBarPanels.UserRole, UserRoleStates.Maintenance, "Maintenance")
            Assert.NotNull(Bar(fx).Panels(StatusBarPanels.InstanceDataSet).Icon)
        End Using
    End Sub

    <Fact>
    Public Sub CommunicationInProgressAnimatesItsIcon()
        Using fx As CFixture = CFixture.Open()
            Assert.True(fx.Gui.SetCommunicationInProgressState(CommunicationInProgressStates.CommunicationInProgress))
            Dim shown As StatusBarPanel = Bar(fx).Panels(StatusBarPanels.CommunicationInProgress)
            ' Polls for at most 3 s, pumping every 20 ms, until the shown Icon is a different
            ' object, which proves the animation swaps icons. Setting None then clears the panel's
            ' text.
            Dim first As Icon = shown.Icon
            Dim until As DateTime = DateTime.Now.AddSeconds(3)
            While shown.Icon Is first AndAlso DateTime.Now < until
                fx.Pump()
                Threading.Thread.Sleep(20)
            End While
            Assert.NotSame(first, shown.Icon)
            Assert.True(fx.Gui.SetCommunicationInProgressState(CommunicationInProgressStates.None))
            AssertPanel(fx, StatusBarPanels.CommunicationInProgress, CommunicationInProgressStates.None, "")
        End Using
    End Sub

    <Fact>
    Public Sub ProgressShowsAndHidesAndIgnoresCyclicProgress()
        Using fx As CFixture = CFixture.Open()
            ' The progress bar is the first child of the status bar. Progress with the cyclic flag
            ' True leaves the value at 40 from the earlier call, and -1 hides the bar.
            Dim progress As ProgressBar = CType(Bar(fx).Controls(0), ProgressBar)
            Assert.True(fx.Gui.SetProcessProgress("1", 40, False))
            Assert.True(progress.Visible)
            Assert.True(fx.Gui.SetProcessProgress("2", 70, True))
            Assert.Equal(40, progress.Value)
            Assert.True(fx.Gui.SetProcessProgress("1", -1, False))
            Assert.False(progress.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub ADeviceDataSourceStateLocksTheGui()
        Using fx As CFixture = CFixture.Open()
            ' A device data source locks the application area's panel, which is found by its name
            ' pnlApplArea.
            Assert.True(fx.Gui.SetDataSourceState(DataSourceStates.REDRIVE_CONNECTED_TO_DEVICE))
            AssertPanel(fx, StatusBarPanels.DataSource, DataSourceStates.REDRIVE_CONNECTED_TO_DEVICE, "REDRIVE_CONNECTED_TO_DEVICE")
            Assert.True(CType(fx.Control.ApplicationArea.Controls("pnlApplArea"), ApplicationArea.CApplPanel).Locked)
        End Using
    End Sub

    ''' <summary>
    ''' Owner-drawn panels (another panel colour, a 3-D border) are painted in the panel colour with
    ''' a sunken border; unknown and unusable entries are traced under their table.
    ''' </summary>
    <Fact>
    Public Sub StatusBarButtonsEntriesTakeEffect()
        ' Builds a StatusBarButtons table with an unknown entry and a PANEL_GAP_WIDTH that is not
        ' a number. The asserts below read the table's effects on the bar and the progress bar.
        Using fx As CFixture = CFixture.Open(CFixture.DefaultDevice.Replace("<main>", "<table name='StatusBarButtons'>" & _
            "<entry key='BACKCOLOR' value='Red'/><entry key='PANEL_BACKCOLOR' value='Yellow'/><entry key='PANEL_PROGRESS_BARCOLOR' value='Blue'/>" & _
            "<entry key='NO_VISUAL_STYLES' value='True'/><entry key='PANEL_3D_VIEW' value='True'/><entry key='PANEL_TOP_WIDTH' value='3'/>" & _
            "<entry key='PANEL_GAP_WIDTH' value='x'/><entry key='NO_SUCH_ENTRY' value='1'/></table><main>"))
            Dim progress As ProgressBar = CType(Bar(fx).Controls(0), ProgressBar)
            Assert.Equal(Color.Red.ToArgb(), Bar(fx).BackColor.ToArgb())
            Assert.Equal(Color.Yellow.ToArgb(), progress.BackColor.ToArgb())
            Assert.Equal(Color.Blue.ToArgb(), progress.ForeColor.ToArgb())
            Assert.Equal(3, Bar(fx).PanelBorderTopWidth)
            ' Uses the client rectangle of the DirectMode panel. At mid height, two pixels inside
            ' its right edge must be painted in the panel colour Yellow, and the pixel just left
            ' of it in ControlDark, the dark edge of the sunken border.
            Dim rc As Rectangle = Bar(fx).GetPanelClientRectangle(Bar(fx).Panels(StatusBarPanels.DirectMode))
            Using image As New Bitmap(Bar(fx).Width, Bar(fx).Height)
                Bar(fx).DrawToBitmap(image, New Rectangle(Point.Empty, image.Size))
                Assert.Equal(Color.Yellow.ToArgb(), image.GetPixel(rc.Right - 2, rc.Y + rc.Height \ 2).ToArgb())
                Assert.Equal(SystemColors.ControlDark.ToArgb(), image.GetPixel(rc.X - 1, rc.Y + rc.Height \ 2).ToArgb())
            End Using
            ' Both problems are traced with the table name in front, and the other entries of the
            ' table still take effect.
            Assert.Matches("StatusBarButtons: unknown entry NO_SUCH_ENTRY", fx.Traces)
            Assert.Matches("StatusBarButtons: entry PANEL_GAP_WIDTH has an invalid value", fx.Traces)
        End Using
    End Sub

End Class
