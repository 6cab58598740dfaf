Imports MIDETRA.DTM.GUI.Controls

' WinForms under Mono wants one UI thread: the tests run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The control and its areas joined through the mediator: one area's refusal reaches the caller.
''' </summary>
Public Class ControlTests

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
