Imports MIDETRA.DTM.GUI.Controls
Imports MIDETRA.DTM.GUI.Controls.NavigationArea

''' <summary>Select a group in the navigation tree; hide and show the tree.</summary>
Public Class NavigationTests

    <Fact>
    Public Sub InitSelectsTheRootAndAClickedGroupReachesTheOtherAreas()
        Using fx As CFixture = CFixture.Open()
            Assert.True(fx.InitResult)
            ' The nodes show the group labels in the order of the description. Setting
            ' SelectedNode in code triggers the same selection path as a click.
            Dim root As TreeNode = fx.Tree.Nodes(0)
            Assert.Same(root, fx.Tree.SelectedNode)
            Assert.Equal("Device|Measurement|Setup", root.Text & "|" & root.Nodes(0).Text & "|" & root.Nodes(1).Text)
            fx.Tree.SelectedNode = root.Nodes(0)
            fx.Pump()
            ' The recording starts only after every area took NavigationSelectedNodeInfo.
            Assert.EndsWith(".MEAS", fx.Control.GetGuiNodeId())
            ' The shown group's id ends in its key, and the host's mirror records under that same
            ' id.
            Assert.Equal(fx.Control.GetGuiNodeId(), fx.Server.DeviceMirror.RecordingId)
        End Using
    End Sub

    <Fact>
    Public Sub ASelectionIsRefusedWhileTheShownGroupHasPendingEdits()
        ' Tag is marked InvalidModified, so the root group has pending edits. The selection of
        ' Setup is undone after Pump, and the root stays shown.
        Using fx As CFixture = CFixture.Open(CFixture.DefaultDevice.Replace("value='PT-4711'", "value='PT-4711' state='InvalidModified'"))
            Dim root As TreeNode = fx.Tree.Nodes(0)
            fx.Tree.SelectedNode = root.Nodes(1)
            fx.Pump()
            Assert.Same(root, fx.Tree.SelectedNode)
            Assert.EndsWith(".ROOT", fx.Control.GetGuiNodeId())
            ' NavigationUpdateNodeStates after the selection redrew the root with the state of its
            ' parameters.
            Assert.Equal(CInt(TreeNodeStates.ExpandedInvalidModified), root.ImageIndex)
        End Using
    End Sub

    <Fact>
    Public Sub TheShowNavigationAreaButtonTogglesTheAreaAndTheSplitter()
        Using fx As CFixture = CFixture.Open()
            ' The button starts pushed with the area shown. The loop clicks it twice and checks
            ' after each click that area, splitter and button agree: first hidden, then shown
            ' again.
            Dim button As ToolBar.CToolBarButton = fx.Control.ToolBar.Buttons(ToolBar.ToolBarButtons.ShowNavigationArea.ToString)
            Assert.True(button.Pushed)
            For Each shown As Boolean In New Boolean() {False, True}
                fx.ClickToolBar(button.Key)
                fx.Pump()
                Assert.Equal(shown, fx.Control.NavigationArea.Visible)
                Assert.Equal(shown, fx.Control.Splitter.Visible)
                Assert.Equal(shown, button.Pushed)
            Next
        End Using
    End Sub

End Class
