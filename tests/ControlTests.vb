Imports MIDETRA.DTM.GUI.Controls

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
