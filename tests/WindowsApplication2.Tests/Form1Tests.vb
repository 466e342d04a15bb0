Public Class Form1Tests

    Private Shared Sub Click(form As Form1, name As String)
        CType(form.Controls(name), Button).PerformClick()
    End Sub

    Private Shared Function Shown(form As Form1, name As String) As String
        Return form.Controls(name).Text
    End Function

    <Fact>
    Public Sub StrengthAndRecoilButtonsShowTheirValues()
        Using form As New Form1()
            form.Show()
            Click(form, "Button9")
            Assert.Equal("3", Shown(form, "Label8"))
            Click(form, "Button7")
            Assert.Equal("5", Shown(form, "Label8"))
            Click(form, "Button3")
            Assert.Equal("3", Shown(form, "Label7"))
            Click(form, "Button5")
            Assert.Equal("1", Shown(form, "Label7"))
        End Using
    End Sub
End Class
