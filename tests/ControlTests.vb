Imports MIDETRA.DTM.GUI.Controls

' WinForms under Mono wants one UI thread: the tests run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ControlTests

    <Fact>
    Public Sub ConstructsOnAForm()
        Using form As New Form
            Dim control As New CGUIControl
            form.Controls.Add(control)
            form.Show()
            Assert.True(CType(control, MIDETRA.DTM.GUI.Interface.IGUIControl).Disable())
        End Using
    End Sub

End Class
