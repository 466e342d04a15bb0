''' <summary>
''' Drives Form1 through its buttons and through reflection on its non-public fields, its Timer1
''' property and its Timer1_Tick handler, then checks the board by each lane cell's image path and
''' by label texts. Each test opens a fresh form with Show inside a Using block and sets any start
''' state through SetField or PlaceKoma. It then calls Tick directly, so each motion step runs at
''' once instead of waiting for the timer. Field, SetField, Lane and Image look members up by string
''' name, so renaming a Form1 field breaks these tests only at run time.
''' </summary>
Public Class Form1Tests

    Private Shared Sub Click(form As Form1, name As String)
        ' The string indexer searches only the form's direct children and gives Nothing when no
        ' control has the name, so this line then throws NullReferenceException; a control that is
        ' not a Button throws InvalidCastException.
        CType(form.Controls(name), Button).PerformClick()
    End Sub

    Private Shared Function Shown(form As Form1, name As String) As String
        Return form.Controls(name).Text
    End Function

    Private Shared Function Field(form As Form1, name As String) As Object
        ' GetField returns Nothing for an unknown name, so a misspelt name fails here with
        ' NullReferenceException; value-type fields come back boxed.
        Return GetType(Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)
    End Function

    Private Shared Sub SetField(form As Form1, name As String, value As Object)
        ' SetValue does not narrow, so callers pass the field's exact type, such as CByte(2) for
        ' whichCharOnMotion and 3.0F for shotForce; passing 2 or 3.0 would throw
        ' ArgumentException.
        GetType(Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, value)
    End Sub

    Private Shared Function Lane(form As Form1, name As String) As Form1.spotDetail()
        ' The array is a reference type, so element writes through the result, as in PlaceKoma,
        ' DropToken1 and the redraw test, change the form's own cells.
        Return CType(Field(form, name), Form1.spotDetail())
    End Function

    Private Shared Function Image(form As Form1, laneName As String, cellName As String) As String
        ' Reads the cell index from a named Integer field, then that cell's picture path;
        ' Image(form, "dispElem", "holePos") gives the path shown at the lane 1 hole.
        Return Lane(form, laneName)(CInt(Field(form, cellName))).dispChar.ImageLocation
    End Function

    Private Shared Sub Tick(form As Form1)
        ' Runs exactly one step with the form as sender, whether or not the timer is enabled,
        ' which keeps every test synchronous.
        GetType(Form1).GetMethod("Timer1_Tick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {form, EventArgs.Empty})
    End Sub

    Private Shared Function Running(form As Form1) As Boolean
        Return CType(GetType(Form1).GetProperty("Timer1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), Timer).Enabled
    End Function

    ' Moves the koma from its start cell to another cell of lane 1, as if an earlier shot left it there.
    Private Shared Sub PlaceKoma(form As Form1, cell As Integer)
        Dim cells = Lane(form, "dispElem")
        ' Clears cell 0 because a fresh board keeps the koma there, as AssertStartBoard checks.
        cells(0).komaIsHere = False
        cells(cell).komaIsHere = True
        SetField(form, "currentPos", cell)
        SetField(form, "currentPosOld", cell)
    End Sub

    ' Sets token1 one cell before the lane 1 hole, in motion with force 3, and moves it one tick.
    Private Shared Sub DropToken1(form As Form1)
        Dim cells = Lane(form, "dispElem")
        ' One cell short of the hole, so a single step with force 3 lands the token on it.
        Dim cell = CInt(Field(form, "holePos")) - 1
        ' Clears the old cell first so token1 is not flagged in two cells.
        cells(CInt(Field(form, "token1Pos"))).token1IsHere = False
        cells(cell).token1IsHere = True
        SetField(form, "token1Pos", cell)
        SetField(form, "token1PosOld", cell)
        ' Value 2 is what whichCharOnMotion holds once the koma's hit hands motion to token1, as
        ' the hit test shows.
        SetField(form, "whichCharOnMotion", CByte(2))
        SetField(form, "shotForce", 3.0F)
        Tick(form)
    End Sub

    <Fact>
    Public Sub StrengthAndRecoilButtonsShowTheirValues()
        Using form As New Form1()
            ' PerformClick fires only on a selectable control, which needs the form visible, so
            ' every test shows the form first.
            form.Show()
            ' Button9 sets strength 3 and Button7 strength 5, shown in Label8; Button3 and Button5
            ' set recoil 3 and 1, shown in Label7.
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
            ' The three lanes hold 38, 24 and 16 cells.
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
            ' Force 1 makes the next tick move the koma exactly one cell, leaving cell 0 empty
            ' before the reset.
            SetField(form, "shotForce", 1.0F)
            Tick(form)
            Assert.Equal("empty.jpg", Lane(form, "dispElem")(0).dispChar.ImageLocation)
            Click(form, "Button6")
            AssertStartBoard(form)
            ' The reset also clears cell 1, where that step left the koma.
            Assert.Equal("empty.jpg", Lane(form, "dispElem")(1).dispChar.ImageLocation)
        End Using
    End Sub

    <Fact>
    Public Sub ShootMovesTheKomaByDieTimesStrength()
        Using form As New Form1()
            form.Show()
            ' Button10 sets strength 2 before Button1 shoots, so the expected force is twice the
            ' die; a die of 4 shows 8 in Label2.
            Click(form, "Button10")
            Click(form, "Button1")
            Dim dice = CInt(Shown(form, "Label44"))
            Assert.InRange(dice, 1, 6)
            Assert.Equal(Convert.ToString(2 * dice), Shown(form, "Label2"))
            Assert.Equal("1", Shown(form, "Label4"))
            Assert.True(Running(form))
            Dim ticks = 0
            ' The 100-tick cap ends the loop even if the timer never stops.
            While Running(form) And ticks < 100
                Tick(form)
                ticks = ticks + 1
            End While
            Assert.False(Running(form))
            ' If a hit passed motion to another piece, the koma's final cell is not checked.
            Assert.True(CInt(Field(form, "currentPos")) = 2 * dice Or CByte(Field(form, "whichCharOnMotion")) <> 1)
        End Using
    End Sub

    <Fact>
    Public Sub TickRedrawsFiveChangedCellsInEachLane()
        Using form As New Form1()
            form.Show()
            ' Five free cells of each lane gain a token between two redraws.
            Dim laneNames = {"dispElem", "disp2Elem", "disp3Elem"}
            Dim cells = {New Integer() {30, 31, 32, 33, 34}, New Integer() {17, 18, 19, 20, 21}, New Integer() {0, 1, 2, 4, 5}}
            For lanes = 0 To 2
                For Each cell In cells(lanes)
                    Lane(form, laneNames(lanes))(cell).token1IsHere = True
                Next
            Next
            ' One tick must redraw all fifteen flagged cells at once.
            Tick(form)
            For lanes = 0 To 2
                For Each cell In cells(lanes)
                    Assert.Equal("token1.jpg", Lane(form, laneNames(lanes))(cell).dispChar.ImageLocation)
                Next
            Next
        End Using
    End Sub

    <Fact>
    Public Sub HitHandsTheMotionToTheTokenAndScalesTheForceByTheRecoil()
        Using form As New Form1()
            form.Show()
            Click(form, "Button4")
            ' The koma sits just before token1's start cell, so the first step is a hit.
            PlaceKoma(form, CInt(Field(form, "token1_initialPos")) - 1)
            SetField(form, "shotForce", 10.0F)
            Tick(form)
            ' 10 times recoil 2 on the hit, less recoil - 1 for the hit, less 1 for the step.
            Assert.Equal(18.0F, Field(form, "shotForce"))
            ' Value 2 shows that token1, not the koma, now moves.
            Assert.Equal(CByte(2), Field(form, "whichCharOnMotion"))
            Dim koma = CInt(Field(form, "currentPos"))
            Tick(form)
            ' On the next tick the koma stays put while token1 advances one cell and is drawn
            ' there.
            Assert.Equal(koma, Field(form, "currentPos"))
            Assert.Equal(koma + 1, Field(form, "token1Pos"))
            Assert.Equal("token1.jpg", Lane(form, "dispElem")(koma + 1).dispChar.ImageLocation)
        End Using
    End Sub

    <Fact>
    Public Sub ChainOfHitsWithRecoilThreeRunsPastAnIntegerForceUntilReset()
        Using form As New Form1()
            form.Show()
            ' Button3 sets recoil 3, so each hit turns force f into 3f minus 3: 30 becomes 87,
            ' then 258, passing Integer.MaxValue after enough hits.
            Click(form, "Button3")
            PlaceKoma(form, CInt(Field(form, "token1_initialPos")) - 1)
            Click(form, "Button1")
            SetField(form, "shotForce", 30.0F)
            ' 800 ticks give the chain of hits room to grow the force that far.
            For ticks = 1 To 800
                Tick(form)
            Next
            Assert.True(CSng(Field(form, "shotForce")) > Integer.MaxValue)
            Click(form, "Button6")
            ' After the reset one more tick must leave the timer stopped.
            Tick(form)
            Assert.False(Running(form))
        End Using
    End Sub

    <Fact>
    Public Sub WarpTakesAPieceWithForceThreeOrLessToTheOtherLane()
        Using form As New Form1()
            form.Show()
            Dim warp = CInt(Field(form, "warp11Pos"))
            PlaceKoma(form, warp - 1)
            ' With force 4 the koma lands on the warp but stays in lane 1.
            SetField(form, "shotForce", 4.0F)
            Tick(form)
            Assert.Equal(1, Field(form, "komaLane"))
            Assert.Equal(warp, Field(form, "currentPos"))
            Click(form, "Button6")
            PlaceKoma(form, warp - 1)
            ' With force 3 the same step sends it to warp21Pos in lane 2, while the lane 1 warp
            ' cell still shows warp.jpg.
            SetField(form, "shotForce", 3.0F)
            Tick(form)
            Assert.Equal(2, Field(form, "komaLane"))
            Assert.Equal(Field(form, "warp21Pos"), Field(form, "currentPos"))
            Assert.Equal("jikoma.jpg", Image(form, "disp2Elem", "warp21Pos"))
            Assert.Equal("warp.jpg", Image(form, "dispElem", "warp11Pos"))
        End Using
    End Sub

    <Fact>
    Public Sub TokenWithForceThreeOrLessDropsIntoTheHole()
        Using form As New Form1()
            form.Show()
            DropToken1(form)
            Assert.Equal("token1 hole in!!", Shown(form, "Label25"))
            ' The hole-in stops the timer and the hole cell goes back to showing hole.jpg, not the
            ' token.
            Assert.False(Running(form))
            Assert.Equal("hole.jpg", Image(form, "dispElem", "holePos"))
            Assert.Equal("Mission is not yet over.", Shown(form, "Label10"))
        End Using
    End Sub

    <Fact>
    Public Sub ThirdHoleInEndsTheMission()
        Using form As New Form1()
            form.Show()
            ' Two earlier hole-ins make this drop the third.
            SetField(form, "totalNumOfHoleIn", 2)
            DropToken1(form)
            Assert.Equal("Mission is all over!!", Shown(form, "Label10"))
        End Using
    End Sub

    <Fact>
    Public Sub ShotAfterTheKomaWarpedMovesItInItsOwnLane()
        Using form As New Form1()
            form.Show()
            PlaceKoma(form, CInt(Field(form, "warp11Pos")) - 1)
            SetField(form, "shotForce", 1.0F)
            ' Force 1 carries the koma one step onto the lane 1 warp, which moves it to lane 2.
            Tick(form)
            ' A token's warp back into lane 1 rewrites komaLane and leaves that token in motion.
            SetField(form, "komaLane", 1)
            SetField(form, "whichCharOnMotion", CByte(3))
            ' The shot then moves the koma one cell past warp21Pos inside lane 2, even though
            ' komaLane was set to 1.
            Click(form, "Button1")
            Tick(form)
            Dim cell = CInt(Field(form, "warp21Pos")) + 1
            Assert.Equal(cell, Field(form, "currentPos"))
            Assert.True(Lane(form, "disp2Elem")(cell).komaIsHere)
        End Using
    End Sub
End Class
