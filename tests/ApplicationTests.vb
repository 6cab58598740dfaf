Imports HostStandIn
Imports ICS.DTM.GUI.ParameterGrid
Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting

''' <summary>The parameter grid of the application area, its edits and actions, external controls.</summary>
Public Class ApplicationTests

    ''' <summary>
    ''' Looks up the parameter grid inside the application area, so each helper and test reads the
    ''' grid the GUI is showing right now.
    ''' </summary>
    Private Shared Function Grid(ByVal aFixture As CFixture) As CSimpleParametersView
        Return CFixture.Find(Of CSimpleParametersView)(aFixture.Control.ApplicationArea)
    End Function

    ''' <summary>The user types into the value cell, not yet committed.</summary>
    Private Shared Sub Type(ByVal aFixture As CFixture, ByVal aLabel As String, ByVal aText As String)
        ' Making the cell current before BeginEdit(True) starts the edit in the labelled row. The
        ' assertion fails if the grid refuses to edit, for example on a read-only cell. The text
        ' stays in the editing control until EndEdit or Validate commits it.
        Dim g As CSimpleParametersView = Grid(aFixture)
        g.CurrentCell = aFixture.Cell(aLabel)
        Assert.True(g.BeginEdit(True))
        g.EditingControl.Text = aText
    End Sub

    Private Shared Sub Click(ByVal aFixture As CFixture, ByVal aLabel As String)
        ' Calls DataGridView's protected OnCellContentClick through reflection, as a real content
        ' click would, for column index 3 of the row labelled aLabel.
        GetType(DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic) _
            .Invoke(Grid(aFixture), {New DataGridViewCellEventArgs(3, aFixture.Cell(aLabel).RowIndex)})
    End Sub

    <Fact>
    Public Sub EditReachesTheMirrorAndARefusedValueIsNotKept()
        Using fx As CFixture = CFixture.Open()
            fx.SelectGroup("SETUP")
            fx.Pump()
            Dim g As CSimpleParametersView = Grid(fx)
            ' The test reads the server's parameter directly, so it checks what reached the mirror
            ' and not only what the grid shows.
            Dim range As CDeviceParameter = fx.Server.FindGroup("SETUP").GetParameter("RANGE")
            Type(fx, "Range", "20")
            g.EndEdit()
            Assert.Equal("20", range.CacheValue)
            Assert.Equal(ParameterState.ValidModified, range.State)
            ' "abc" is not a valid value here. The cache keeps "20", and the cell goes back to the
            ' last accepted value instead of keeping the typed text.
            Type(fx, "Range", "abc")
            g.EndEdit()
            Assert.Equal("20", range.CacheValue)
            Assert.Equal("20", fx.Cell("Range").Value)
        End Using
    End Sub

    ''' <summary>Also: a done call with another id, SetDoWriteAction from the host, no action while offline.</summary>
    <Fact>
    Public Sub ActionRunsThroughTheMirrorAndTheGuiWaitsForTheDoneCallWithItsId()
        ' Adds writeable='true' to the parameter whose value is 1.5 in the default device, so that
        ' the ReadOnly checks below can see an editable cell.
        Using fx As CFixture = CFixture.Open(CFixture.DefaultDevice.Replace("value='1.5'", "value='1.5' writeable='true'"))
            fx.Gui.SetCommunication(True)
            fx.SelectGroup("MEAS")
            fx.Pump()
            Click(fx, "Zero point")
            ' While the action runs, the grid waits for the done call and keeps the cell
            ' read-only.
            Assert.True(fx.Cell("Pressure").ReadOnly)
            fx.Gui.SetDoWriteAction()
            ' A done call with another id does not end the wait. Only the call that arrives on the
            ' following Pump does, and it also brings the action's result "0".
            fx.Gui.SetDoneWriteAction("another")
            Assert.True(fx.Cell("Pressure").ReadOnly)
            fx.Pump()
            Assert.False(fx.Cell("Pressure").ReadOnly)
            Assert.Equal("0", fx.Cell("Pressure").Value)

            ' An action started from the host locks the grid in the same way. A done call with an
            ' empty id ends that wait at once.
            fx.Gui.SetDoWriteAction()
            Assert.True(fx.Cell("Pressure").ReadOnly)
            fx.Gui.SetDoneWriteAction("")
            Assert.False(fx.Cell("Pressure").ReadOnly)

            ' Offline, clicking the action does not start it, so the cell stays editable.
            fx.Gui.SetCommunication(False)
            Click(fx, "Zero point")
            Assert.False(fx.Cell("Pressure").ReadOnly)
        End Using
    End Sub

    <Fact>
    Public Sub ValidateCommitsPendingInputAndUpdateStateRefreshesTheNodeStates()
        Using fx As CFixture = CFixture.Open()
            Dim root As TreeNode = fx.Tree.Nodes(0)
            Dim image As Integer = root.ImageIndex
            ' Typed but not committed; Validate must commit it before "PT-1" reaches the root's
            ' TAG parameter.
            Type(fx, "Tag", "PT-1")
            fx.Gui.Validate()
            Assert.Equal("PT-1", fx.Server.Root.GetParameter("TAG").CacheValue)
            ' UpdateState(False) redraws the node states. The root's image index changes because
            ' the root now holds a modified value.
            fx.Gui.UpdateState(False)
            Assert.NotEqual(image, root.ImageIndex)
        End Using
    End Sub

    ''' <summary>A host GUI that creates its own control for a control group.</summary>
    Private Class CControlGui
        Inherits CGUIControl
        ''' <summary>
        ''' CreateExternalControl returns whatever is stored here. Setting it to Nothing makes the
        ''' next control group find no external control.
        ''' </summary>
        Public Shown As IGUIDataControl
        Protected Overrides Function CreateExternalControl(ByVal aIExternalControl As IGUIExternalControl) As IGUIDataControl
            Return Shown
        End Function
    End Class

    ''' <summary>
    ''' A minimal external control: a panel that is its own form control and always agrees to close.
    ''' </summary>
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
        ' Both groups are marked as control groups, so each selection asks CreateExternalControl
        ' for a control.
        Using fx As CFixture = CFixture.Open(CFixture.DefaultDevice.Replace("key='SETUP'", "key='SETUP' control='true'").Replace("key='MEAS'", "key='MEAS' control='true'"), gui)
            fx.SelectGroup("SETUP")
            fx.Pump()
            Dim extern As Control = CType(gui.Shown, Control)
            Dim splitter As Splitter = CFixture.Find(Of Splitter)(fx.Control.ApplicationArea)
            ' Layout: the grid's panel is docked at the top, the splitter lies directly under it,
            ' and the external control's panel fills the space below the splitter.
            Assert.Equal(DockStyle.Fill, extern.Parent.Dock)
            Assert.Equal(DockStyle.Top, Grid(fx).Parent.Dock)
            Assert.Equal(Grid(fx).Parent.Bottom, splitter.Top)
            Assert.Equal(splitter.Bottom, extern.Parent.Top)

            gui.Shown = Nothing
            fx.SelectGroup("MEAS")
            fx.Pump()
            ' Changing groups disposes the previous external control. With none available, a panel
            ' named pnlExternControl shows a visible label with the "Cannot access extern control"
            ' notice.
            Assert.True(extern.IsDisposed)
            Assert.Contains(fx.Control.ApplicationArea.Controls.Cast(Of Control), _
                            Function(p) p.Name = "pnlExternControl" AndAlso CFixture.Find(Of Label)(p).Visible AndAlso CFixture.Find(Of Label)(p).Text.StartsWith("Cannot access extern control"))
        End Using
    End Sub

End Class
