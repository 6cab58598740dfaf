Imports HostStandIn

''' <summary>A host shows a device through Init; traces.</summary>
Public Class HostTests

    <Fact>
    Public Sub InitShowsTheDevice()
        ' Open returns only after Init, so InitResult and the areas are already set. The
        ' identification lines come from the description's identification element.
        Using fx As CFixture = CFixture.Open()
            Assert.True(fx.InitResult)
            Dim info = fx.Control.IdentificationArea.DeviceInformation
            Assert.Equal("Pressure transmitter PT-100", info.Line1.Text)
            Assert.Equal("Tag: PT-4711", info.Line2.Text)
            Assert.True(fx.Control.ToolBar.Visible)
            Assert.True(fx.Control.StatusBar.Panels.Count > 0)
        End Using
    End Sub

    <Fact>
    Public Sub ConfigurationEntriesTakeEffectAndAnUnknownOneIsTraced()
        ' Inserts a Configuration table in front of main. Init still succeeds with the unknown
        ' entry, which only leaves a trace line: a non-blank word, then SetConfiguration:, then
        ' the entry name.
        Dim xml As String = CFixture.DefaultDevice.Replace("<main>", _
            "<table name='Configuration'><entry key='BACKCOLOR' value='Red'/><entry key='FRAME_WIDTH' value='7'/>" & _
            "<entry key='SPLITTER_WIDTH' value='9'/><entry key='HOR_AREA_SPACE' value='5'/><entry key='NO_SUCH_ENTRY' value='1'/></table><main>")
        Using fx As CFixture = CFixture.Open(xml)
            Assert.True(fx.InitResult)
            Assert.Equal(Color.Red.ToArgb(), fx.Control.BackColor.ToArgb())
            Assert.Equal(7, fx.Control.DockPadding.All)
            Assert.Equal(9, fx.Control.Splitter.Width)
            Assert.Equal(5, fx.Control.IdentificationAreaBottomBorder.Height)
            Assert.Matches("\S+ SetConfiguration:.*NO_SUCH_ENTRY", fx.Traces)
        End Using
    End Sub

End Class
