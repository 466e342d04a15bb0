Imports System.Reflection

Public Class Form1Tests

    Private Shared Sub Click(form As Form1, name As String)
        CType(form.Controls(name), Button).PerformClick()
    End Sub

    Private Shared Function Shown(form As Form1, name As String) As String
        Return form.Controls(name).Text
    End Function

    Private Shared Function Field(form As Form1, name As String) As Object
        Return GetType(Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)
    End Function

    Private Shared Sub SetField(form As Form1, name As String, value As Object)
        GetType(Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, value)
    End Sub

    Private Shared Function Lane(form As Form1, name As String) As Form1.spotDetail()
        Return CType(Field(form, name), Form1.spotDetail())
    End Function

    Private Shared Function Image(form As Form1, laneName As String, cellName As String) As String
        Return Lane(form, laneName)(CInt(Field(form, cellName))).dispChar.ImageLocation
    End Function

    Private Shared Sub Tick(form As Form1)
        GetType(Form1).GetMethod("Timer1_Tick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {form, EventArgs.Empty})
    End Sub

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

    Private Shared Sub AssertStartBoard(form As Form1)
        Assert.Equal("jikoma.jpg", Lane(form, "dispElem")(0).dispChar.ImageLocation)
        Assert.Equal("token1.jpg", Image(form, "dispElem", "token1_initialPos"))
        Assert.Equal("hole.jpg", Image(form, "dispElem", "holePos"))
        Assert.Equal("warp.jpg", Image(form, "dispElem", "warp11Pos"))
        Assert.Equal("warp.jpg", Image(form, "dispElem", "warp12Pos"))
        Assert.Equal("token2.jpg", Image(form, "disp2Elem", "token2_initialPos"))
        Assert.Equal("hole.jpg", Image(form, "disp2Elem", "hole2Pos"))
        Assert.Equal("warp.jpg", Image(form, "disp2Elem", "warp21Pos"))
        Assert.Equal("token3.jpg", Image(form, "disp3Elem", "token3_initialPos"))
        Assert.Equal("hole.jpg", Image(form, "disp3Elem", "hole3Pos"))
        Assert.Equal("warp.jpg", Image(form, "disp3Elem", "warp31Pos"))
        Assert.Equal("Not yet in", Shown(form, "Label25"))
        Assert.Equal("undiced", Shown(form, "Label44"))
        Assert.Equal("Mission is not yet over.", Shown(form, "Label10"))
        Assert.Equal("1", Shown(form, "Label8"))
        Assert.Equal("1", Shown(form, "Label7"))
        Assert.Equal("0", Shown(form, "Label2"))
        Assert.Equal("0", Shown(form, "Label4"))
    End Sub

    <Fact>
    Public Sub OpeningTheWindowDrawsTheStartBoard()
        Using form As New Form1()
            form.Show()
            Assert.Equal({38, 24, 16}, {Lane(form, "dispElem").Length, Lane(form, "disp2Elem").Length, Lane(form, "disp3Elem").Length})
            AssertStartBoard(form)
        End Using
    End Sub

    <Fact>
    Public Sub ResetRestoresTheStartBoard()
        Using form As New Form1()
            form.Show()
            Click(form, "Button8")
            Click(form, "Button4")
            SetField(form, "shotForce", 1)
            Tick(form)
            Assert.Equal("empty.jpg", Lane(form, "dispElem")(0).dispChar.ImageLocation)
            Click(form, "Button6")
            AssertStartBoard(form)
            Assert.Equal("empty.jpg", Lane(form, "dispElem")(1).dispChar.ImageLocation)
        End Using
    End Sub
End Class
