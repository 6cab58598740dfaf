Imports MIDETRA.DTM.GUI.Controls
Imports MIDETRA.DTM.GUI.Interface

' WinForms under Mono wants one UI thread: the tests run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The control and its areas joined through the mediator, before any data server is handed in.
''' </summary>
Public Class ControlTests

    <Fact>
    Public Sub DisableIsCountedAndReachesTheAreas()
        Using form As New Form
            Dim control As New CGUIControl
            form.Controls.Add(control)
            form.Show()
            Dim gui As IGUIControl = control
            Assert.True(gui.Disable())
            Assert.False(control.ActionArea.Enabled)
            Assert.True(gui.Disable())
            Assert.False(gui.Enable())
            Assert.False(control.ActionArea.Enabled)
            Assert.True(gui.Enable())
            Assert.True(control.ActionArea.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub LockIsNotCounted()
        Using form As New Form
            Dim control As New CGUIControl
            form.Controls.Add(control)
            form.Show()
            Dim gui As IGUIControl = control
            Assert.True(gui.Lock())
            Assert.True(gui.Lock())
            Assert.True(gui.UnLock())
            Assert.True(gui.UnLock())
        End Using
    End Sub

    <Fact>
    Public Sub AnAreaThatRefusesToCloseKeepsTheGuiOpen()
        Using fx As CFixture = CFixture.Open(CFixture.DefaultDevice.Replace("value='PT-4711'", "value='PT-4711' state='InvalidModified'"))
            Assert.False(fx.Control.ExitGUIControl())
            Assert.NotNull(fx.Control.ApplicationArea.Mediator)
            fx.Control.AllowFinalPrepareToRelease()
            Assert.True(fx.Control.ExitGUIControl())
            Assert.Null(fx.Control.ApplicationArea.Mediator)
        End Using
    End Sub

End Class
