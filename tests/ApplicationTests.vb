Imports HostStandIn
Imports ICS.DTM.GUI.ParameterGrid
Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting

''' <summary>Jobs 3, 8, 16 and 18: the parameter grid of the application area, its edits and actions, external controls.</summary>
Public Class ApplicationTests

    Private Shared Function Find(Of T As Control)(ByVal aParent As Control) As T
        For Each c As Control In aParent.Controls
            Dim found As T = If(TryCast(c, T), Find(Of T)(c))
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    Private Shared Function Grid(ByVal aFixture As CFixture) As CSimpleParametersView
        Return Find(Of CSimpleParametersView)(aFixture.Control.ApplicationArea)
    End Function

    ''' <summary>The user clicks a group under the root in the navigation tree.</summary>
    Private Shared Sub SelectGroup(ByVal aFixture As CFixture, ByVal aLabel As String)
        Dim tree As TreeView = Find(Of TreeView)(aFixture.Control.NavigationArea)
        tree.SelectedNode = tree.Nodes(0).Nodes.Cast(Of TreeNode).First(Function(n) n.Text = aLabel)
        aFixture.Pump()
    End Sub

    ''' <summary>The value cell of the parameter row with this label.</summary>
    Private Shared Function Cell(ByVal aGrid As CSimpleParametersView, ByVal aLabel As String) As DataGridViewCell
        Return aGrid.Rows.Cast(Of DataGridViewRow).First(Function(r) r.Cells(2).Value.ToString().StartsWith(aLabel)).Cells(3)
    End Function

    ''' <summary>The user types into the value cell, not yet committed.</summary>
    Private Shared Sub Type(ByVal aGrid As CSimpleParametersView, ByVal aLabel As String, ByVal aText As String)
        aGrid.CurrentCell = Cell(aGrid, aLabel)
        Assert.True(aGrid.BeginEdit(True))
        aGrid.EditingControl.Text = aText
    End Sub

    Private Shared Sub Click(ByVal aGrid As CSimpleParametersView, ByVal aLabel As String)
        GetType(DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic) _
            .Invoke(aGrid, {New DataGridViewCellEventArgs(3, Cell(aGrid, aLabel).RowIndex)})
    End Sub

    <Fact>
    Public Sub EditReachesTheMirrorAndARefusedValueIsNotKept()
        Using fx As CFixture = CFixture.Open()
            SelectGroup(fx, "Setup")
            Dim g As CSimpleParametersView = Grid(fx)
            Dim range As CDeviceParameter = fx.Server.FindGroup("SETUP").GetParameter("RANGE")
            Type(g, "Range", "20")
            g.EndEdit()
            Assert.Equal("20", range.CacheValue)
            Assert.Equal(ParameterState.ValidModified, range.State)
            Type(g, "Range", "abc")
            g.EndEdit()
            Assert.Equal("20", range.CacheValue)
            Assert.Equal("20", Cell(g, "Range").Value)
        End Using
    End Sub

    ''' <summary>Also: a done call with another id, SetDoWriteAction from the host, no action while offline.</summary>
    <Fact>
    Public Sub ActionRunsThroughTheMirrorAndTheGuiWaitsForTheDoneCallWithItsId()
        Using fx As CFixture = CFixture.Open(CFixture.DefaultDevice.Replace("value='1.5'", "value='1.5' writeable='true'"))
            fx.Gui.SetCommunication(True)
            SelectGroup(fx, "Measurement")
            Dim g As CSimpleParametersView = Grid(fx)
            Click(g, "Zero point")
            Assert.True(Cell(g, "Pressure").ReadOnly)
            fx.Gui.SetDoWriteAction()
            fx.Gui.SetDoneWriteAction("another")
            Assert.True(Cell(g, "Pressure").ReadOnly)
            fx.Pump()
            Assert.False(Cell(g, "Pressure").ReadOnly)
            Assert.Equal("0", Cell(g, "Pressure").Value)

            fx.Gui.SetDoWriteAction()
            Assert.True(Cell(g, "Pressure").ReadOnly)
            fx.Gui.SetDoneWriteAction("")
            Assert.False(Cell(g, "Pressure").ReadOnly)

            fx.Gui.SetCommunication(False)
            Click(g, "Zero point")
            Assert.False(Cell(g, "Pressure").ReadOnly)
        End Using
    End Sub

    <Fact>
    Public Sub ValidateCommitsPendingInputAndUpdateStateRefreshesTheNodeStates()
        Using fx As CFixture = CFixture.Open()
            Dim root As TreeNode = Find(Of TreeView)(fx.Control.NavigationArea).Nodes(0)
            Dim image As Integer = root.ImageIndex
            Type(Grid(fx), "Tag", "PT-1")
            fx.Gui.Validate()
            Assert.Equal("PT-1", fx.Server.Root.GetParameter("TAG").CacheValue)
            fx.Gui.UpdateState(False)
            Assert.NotEqual(image, root.ImageIndex)
        End Using
    End Sub

    ''' <summary>A host GUI that creates its own control for a control group.</summary>
    Private Class CControlGui
        Inherits CGUIControl
        Public Shown As IGUIDataControl
        Protected Overrides Function CreateExternalControl(ByVal aIExternalControl As IGUIExternalControl) As IGUIDataControl
            Return Shown
        End Function
    End Class

    Private Class CExternControl
        Inherits Panel
        Implements IGUIDataControl
        Public ReadOnly Property IsExternal() As Boolean Implements IGUIDataControl.IsExternal
            Get
                Return True
            End Get
        End Property
        Public ReadOnly Property FormControl() As Control Implements IGUIDataControl.FormControl
            Get
                Return Me
            End Get
        End Property
        Public Function Close() As Boolean Implements IGUIDataControl.Close
            Return True
        End Function
        Public Sub UpdateData() Implements IGUIDataControl.UpdateData
        End Sub
        Public Sub SetLanguage(ByVal aLanguage As String) Implements IGUIDataControl.SetLanguage
        End Sub
    End Class

    <Fact>
    Public Sub AControlGroupShowsTheExternalControlUnderTheGridOrSaysThereIsNone()
        Dim gui As New CControlGui With {.Shown = New CExternControl}
        Using fx As CFixture = CFixture.Open(CFixture.DefaultDevice.Replace("key='SETUP'", "key='SETUP' control='true'").Replace("key='MEAS'", "key='MEAS' control='true'"), gui)
            SelectGroup(fx, "Setup")
            Dim extern As Control = CType(gui.Shown, Control)
            Dim splitter As Splitter = Find(Of Splitter)(fx.Control.ApplicationArea)
            Assert.Equal(DockStyle.Fill, extern.Parent.Dock)
            Assert.Equal(DockStyle.Top, Grid(fx).Parent.Dock)
            Assert.Equal(Grid(fx).Parent.Bottom, splitter.Top)
            Assert.Equal(splitter.Bottom, extern.Parent.Top)

            gui.Shown = Nothing
            SelectGroup(fx, "Measurement")
            Assert.True(extern.IsDisposed)
            Assert.Contains(fx.Control.ApplicationArea.Controls.Cast(Of Control), _
                            Function(p) p.Name = "pnlExternControl" AndAlso Find(Of Label)(p).Visible AndAlso Find(Of Label)(p).Text.StartsWith("Cannot access extern control"))
        End Using
    End Sub

End Class
