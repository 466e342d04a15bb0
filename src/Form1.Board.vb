' Runs a three-lane board game on the form. Each lane is an array of spotDetail cells with one
' PictureBox each, and a parallel buffer array keeps the flags as they were last drawn. Form1_Load
' allocates the arrays and makeLane creates the pictures. The reset handler then places koma,
' tokens, holes and warps, paints every cell through pictureInitRefresh, and copies the flags into
' the buffers. Button1 rolls a die, sets the force and starts Timer1. pictureRefresh redraws only
' the cells whose occupants differ from the buffer, brings the buffer level, plays sounds and
' counts hole-ins.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set to the not-yet-in text on each reset; nothing else in this file writes it.
    ''' </summary>
    Friend WithEvents Label25 As System.Windows.Forms.Label
    ''' <summary>
    ''' Shows the last die roll, or the undiced text after a reset.
    ''' </summary>
    Friend WithEvents Label44 As System.Windows.Forms.Label
    ''' <summary>
    ''' Shows the shot force, die times shotFactor, and 0 after a reset.
    ''' </summary>
    Friend WithEvents Label2 As System.Windows.Forms.Label
    ''' <summary>
    ''' Shows totalShots after each Button1 press and 0 after a reset.
    ''' </summary>
    Friend WithEvents Label4 As System.Windows.Forms.Label
    ''' <summary>
    ''' Shows recoilFactor as chosen by Button5, Button4 or Button3; reset puts 1 here.
    ''' </summary>
    Friend WithEvents Label7 As System.Windows.Forms.Label
    ''' <summary>
    ''' Shows shotFactor as chosen by Button11 through Button7; reset puts 1 here.
    ''' </summary>
    Friend WithEvents Label8 As System.Windows.Forms.Label
    ''' <summary>
    ''' Mission status: the not-over text on reset, and the all-over text once pictureRefresh has
    ''' counted three hole-ins.
    ''' </summary>
    Friend WithEvents Label10 As System.Windows.Forms.Label

    ''' <summary>
    ''' Lane 1, 38 cells after Form1_Load (indices 0 to 37); every loop over this lane hard-codes
    ''' 37, so a resize must change those bounds too.
    ''' </summary>
    Private dispElem() As spotDetail
    ''' <summary>
    ''' Lane 2, 24 cells, indices 0 to 23, with its loops bound to 23.
    ''' </summary>
    Private disp2Elem() As spotDetail
    ''' <summary>
    ''' Lane 3, 16 cells, indices 0 to 15, with its loops bound to 15.
    ''' </summary>
    Private disp3Elem() As spotDetail
    ''' <summary>
    ''' Flags of lane 1 as last drawn, compared against dispElem by pictureRefresh; only the seven
    ''' flags are ever copied in, and its dispChar is never set.
    ''' </summary>
    Private bufferElem() As spotDetail
    ''' <summary>
    ''' Same role for lane 2, and buffer3Elem for lane 3.
    ''' </summary>
    Private buffer2Elem() As spotDetail
    Private buffer3Elem() As spotDetail
    Private token1Pos As Integer  ' Defining token1 that can be moved passively
    Private token1PosOld As Integer  ' Keeping the previous value of the token position
    ''' <summary>
    ''' Copied into token1Pos on every reset, so it must be a valid index of dispElem.
    ''' </summary>
    Private token1_initialPos As Integer ' Starting position of the token
    ''' <summary>
    ''' Indexes disp2Elem, not dispElem.
    ''' </summary>
    Private token2Pos As Integer  ' Same for token2
    Private token2PosOld As Integer ' Same for token2
    Private token2_initialPos As Integer ' Starting position of the token2
    ''' <summary>
    ''' Indexes disp3Elem.
    ''' </summary>
    Private token3Pos As Integer  ' Same for token3
    Private token3PosOld As Integer ' Same for token3
    Private token3_initialPos As Integer ' Starting position of the token3
    ''' <summary>
    ''' Cell index of the hole in lane 1; hole2Pos and hole3Pos index lanes 2 and 3.
    ''' </summary>
    Private holePos As Integer
    Private hole2Pos As Integer
    Private hole3Pos As Integer
    ''' <summary>
    ''' Lane 1 has two warp cells: warp11Pos sets warpIsHere and warp12Pos sets warp2IsHere.
    ''' warp21Pos and warp31Pos are the single warp cells of lanes 2 and 3.
    ''' </summary>
    Private warp11Pos As Integer
    Private warp12Pos As Integer
    Private warp21Pos As Integer
    Private warp31Pos As Integer
    ''' <summary>
    ''' Strength 1 to 5 from the strength buttons; Button1_Click multiplies the die by it.
    ''' </summary>
    Private shotFactor As Integer
    ''' <summary>
    ''' Holds 0 after a reset and otherwise the die-times-strength product set by Button1_Click, 1
    ''' to 30.
    ''' </summary>
    Private shotForce As Single
    ''' <summary>
    ''' 1.0, 2.0 or 3.0 from Button5, Button4 and Button3.
    ''' </summary>
    Private recoilFactor As Single
    ''' <summary>
    ''' Reset puts this at 0, the lane 1 cell where the koma starts, and sets currentPosOld equal to
    ''' it.
    ''' </summary>
    Private currentPos As Integer
    Private currentPosOld As Integer
    Private remnantForceAfterBump As Integer
    Private turnStepLimit As Integer
    ''' <summary>
    ''' Reset sets this to 1, and Button1_Click restores it from komaLaneOfMe before each shot.
    ''' </summary>
    Private komaLane As Integer
    Private komaLaneCntrl As Integer
    Private komaLaneOfMe As Integer
    ''' <summary>
    ''' All three are cleared on every reset.
    ''' </summary>
    Private newlyFromDifferentLane1 As Boolean
    Private newlyFromDifferentLane2 As Boolean
    Private newlyFromDifferentLane3 As Boolean
    ''' <summary>
    ''' Set to 1 on reset and again at the start of each shot, just before Timer1 is enabled.
    ''' </summary>
    Private whichCharOnMotion As Byte
    Private whichCharOnMotionCntrl As Byte
    ''' <summary>
    ''' Button1_Click adds one per press and reset sets it to 0.
    ''' </summary>
    Private totalShots As Integer   ' total number of koma shots meaning the number of mouse clicks
    ''' <summary>
    ''' pictureRefresh reads these three together once per call, plays the hole-in sound, counts one
    ''' hole-in and then clears them all.
    ''' </summary>
    Private token1_holeIn As Boolean
    Private token2_holeIn As Boolean
    Private token3_holeIn As Boolean
    ''' <summary>
    ''' pictureRefresh plays the hit sound when this is set, then clears it.
    ''' </summary>
    Private komaIsHit As Boolean
    ''' <summary>
    ''' pictureRefresh plays the warp sound when this is set, then clears it.
    ''' </summary>
    Private isWarped As Boolean
    ''' <summary>
    ''' Incremented by at most 1 per pictureRefresh call, even if two token flags are set at once;
    ''' at exactly 3 the mission label changes.
    ''' </summary>
    Private totalNumOfHoleIn As Integer
    ''' <summary>
    ''' Paints every cell of all three lanes from its flags; the reset uses it because the buffers
    ''' are not yet in step with the screen. The If blocks are not exclusive, so each true block
    ''' loads its image and a later block overwrites an earlier one. Example: a lane 1 cell with
    ''' only holeIsHere first matches the empty test and loads empty.jpg, then matches the hole test
    ''' and ends as hole.jpg. A cell holding both koma and token1 matches no block and keeps its old
    ''' image.
    ''' </summary>
    Public Sub pictureInitRefresh()
        Dim hold As Integer
        Dim hold2 As Integer
        Dim hold3 As Integer
        ' The bound 37 matches ReDim dispElem(37).
        For hold = 0 To 37
            If (dispElem(hold).komaIsHere And (dispElem(hold).token1IsHere = False) And (dispElem(hold).token2IsHere = False) And (dispElem(hold).token3IsHere = False)) Then
                dispElem(hold).dispChar.ImageLocation = "jikoma.jpg"
                dispElem(hold).dispChar.Load()
            End If
            If (dispElem(hold).token1IsHere And (dispElem(hold).komaIsHere = False) And (dispElem(hold).token2IsHere = False) And (dispElem(hold).token3IsHere = False)) Then
                dispElem(hold).dispChar.ImageLocation = "token1.jpg"
                dispElem(hold).dispChar.Load()
            End If
            If (dispElem(hold).token2IsHere And (dispElem(hold).komaIsHere = False) And (dispElem(hold).token1IsHere = False) And (dispElem(hold).token3IsHere = False)) Then
                dispElem(hold).dispChar.ImageLocation = "token2.jpg"
                dispElem(hold).dispChar.Load()
            End If
            If (dispElem(hold).token3IsHere And (dispElem(hold).komaIsHere = False) And (dispElem(hold).token1IsHere = False) And (dispElem(hold).token2IsHere = False)) Then
                dispElem(hold).dispChar.ImageLocation = "token3.jpg"
                dispElem(hold).dispChar.Load()
            End If
            ' Also true for hole and warp cells, so the hole and warp blocks must stay below this
            ' one to replace empty.jpg.
            If ((dispElem(hold).komaIsHere = False) And (dispElem(hold).token1IsHere = False) And (dispElem(hold).token2IsHere = False) And (dispElem(hold).token3IsHere = False)) Then
                dispElem(hold).dispChar.ImageLocation = "empty.jpg"
                dispElem(hold).dispChar.Load()
            End If
            If (dispElem(hold).holeIsHere And (dispElem(hold).komaIsHere = False) And (dispElem(hold).token1IsHere = False) And (dispElem(hold).token2IsHere = False)) Then
                dispElem(hold).dispChar.ImageLocation = "hole.jpg"
                dispElem(hold).dispChar.Load()
            End If
            ' warpIsHere and warp2IsHere each select warp.jpg in this block and the next; a cell
            ' with both set matches neither and keeps empty.jpg.
            If (dispElem(hold).warpIsHere And (dispElem(hold).warp2IsHere = False) And (dispElem(hold).komaIsHere = False) And (dispElem(hold).token1IsHere = False) And (dispElem(hold).token2IsHere = False)) Then
                dispElem(hold).dispChar.ImageLocation = "warp.jpg"
                dispElem(hold).dispChar.Load()
            End If
            If ((dispElem(hold).warpIsHere = False) And dispElem(hold).warp2IsHere And (dispElem(hold).komaIsHere = False) And (dispElem(hold).token1IsHere = False) And (dispElem(hold).token2IsHere = False)) Then
                dispElem(hold).dispChar.ImageLocation = "warp.jpg"
                dispElem(hold).dispChar.Load()
            End If
        Next hold
        ' Lanes 2 and 3 test only warpIsHere, so a warp2IsHere flag there would get no warp image.
        For hold2 = 0 To 23
            If (disp2Elem(hold2).komaIsHere And (disp2Elem(hold2).token1IsHere = False) And (disp2Elem(hold2).token2IsHere = False) And (disp2Elem(hold2).token3IsHere = False)) Then
                disp2Elem(hold2).dispChar.ImageLocation = "jikoma.jpg"
                disp2Elem(hold2).dispChar.Load()
            End If
                If (disp2Elem(hold2).token1IsHere And (disp2Elem(hold2).komaIsHere = False) And (disp2Elem(hold2).token2IsHere = False) And (disp2Elem(hold2).token3IsHere = False)) Then
                    disp2Elem(hold2).dispChar.ImageLocation = "token1.jpg"
                    disp2Elem(hold2).dispChar.Load()
                End If
                If (disp2Elem(hold2).token2IsHere And (disp2Elem(hold2).komaIsHere = False) And (disp2Elem(hold2).token1IsHere = False) And (disp2Elem(hold2).token3IsHere = False)) Then
                    disp2Elem(hold2).dispChar.ImageLocation = "token2.jpg"
                    disp2Elem(hold2).dispChar.Load()
                End If
                If ((disp2Elem(hold2).token2IsHere = False) And (disp2Elem(hold2).komaIsHere = False) And (disp2Elem(hold2).token1IsHere = False) And disp2Elem(hold2).token3IsHere) Then
                    disp2Elem(hold2).dispChar.ImageLocation = "token3.jpg"
                    disp2Elem(hold2).dispChar.Load()
                End If
                If ((disp2Elem(hold2).komaIsHere = False) And (disp2Elem(hold2).token1IsHere = False) And (disp2Elem(hold2).token2IsHere = False) And (disp2Elem(hold2).token3IsHere = False)) Then
                    disp2Elem(hold2).dispChar.ImageLocation = "empty.jpg"
                    disp2Elem(hold2).dispChar.Load()
                End If
                If (disp2Elem(hold2).holeIsHere And (disp2Elem(hold2).komaIsHere = False) And (disp2Elem(hold2).token1IsHere = False) And (disp2Elem(hold2).token2IsHere = False) And (disp2Elem(hold2).token3IsHere = False)) Then
                    disp2Elem(hold2).dispChar.ImageLocation = "hole.jpg"
                    disp2Elem(hold2).dispChar.Load()
                End If
                If (disp2Elem(hold2).warpIsHere And (disp2Elem(hold2).komaIsHere = False) And (disp2Elem(hold2).token1IsHere = False) And (disp2Elem(hold2).token3IsHere = False)) Then
                    disp2Elem(hold2).dispChar.ImageLocation = "warp.jpg"
                    disp2Elem(hold2).dispChar.Load()
            End If
        Next hold2
        ' Same sequence for the 16 cells of lane 3.
        For hold3 = 0 To 15
            If (disp3Elem(hold3).komaIsHere And (disp3Elem(hold3).token1IsHere = False) And (disp3Elem(hold3).token2IsHere = False) And (disp3Elem(hold3).token3IsHere = False)) Then
                disp3Elem(hold3).dispChar.ImageLocation = "jikoma.jpg"
                disp3Elem(hold3).dispChar.Load()
            End If
            If (disp3Elem(hold3).token1IsHere And (disp3Elem(hold3).komaIsHere = False) And (disp3Elem(hold3).token2IsHere = False) And (disp3Elem(hold3).token3IsHere = False)) Then
                disp3Elem(hold3).dispChar.ImageLocation = "token1.jpg"
                disp3Elem(hold3).dispChar.Load()
            End If
            If (disp3Elem(hold3).token2IsHere And (disp3Elem(hold3).komaIsHere = False) And (disp3Elem(hold3).token1IsHere = False) And (disp3Elem(hold3).token3IsHere = False)) Then
                disp3Elem(hold3).dispChar.ImageLocation = "token2.jpg"
                disp3Elem(hold3).dispChar.Load()
            End If
            If ((disp3Elem(hold3).token2IsHere = False) And (disp3Elem(hold3).komaIsHere = False) And (disp3Elem(hold3).token1IsHere = False) And disp3Elem(hold3).token3IsHere) Then
                disp3Elem(hold3).dispChar.ImageLocation = "token3.jpg"
                disp3Elem(hold3).dispChar.Load()
            End If
            If ((disp3Elem(hold3).komaIsHere = False) And (disp3Elem(hold3).token1IsHere = False) And (disp3Elem(hold3).token2IsHere = False) And (disp3Elem(hold3).token3IsHere = False)) Then
                disp3Elem(hold3).dispChar.ImageLocation = "empty.jpg"
                disp3Elem(hold3).dispChar.Load()
            End If
            If (disp3Elem(hold3).holeIsHere And (disp3Elem(hold3).komaIsHere = False) And (disp3Elem(hold3).token1IsHere = False) And (disp3Elem(hold3).token2IsHere = False) And (disp3Elem(hold3).token3IsHere = False)) Then
                disp3Elem(hold3).dispChar.ImageLocation = "hole.jpg"
                disp3Elem(hold3).dispChar.Load()
            End If
            If (disp3Elem(hold3).warpIsHere And (disp3Elem(hold3).komaIsHere = False) And (disp3Elem(hold3).token1IsHere = False) And (disp3Elem(hold3).token3IsHere = False)) Then
                disp3Elem(hold3).dispChar.ImageLocation = "warp.jpg"
                disp3Elem(hold3).dispChar.Load()
            End If
        Next hold3
    End Sub
    ''' <summary>
    ''' Redraws only the cells whose occupants changed since the last putInBuffer, then brings the
    ''' buffers level and plays the sounds for this step. The diff looks only at komaIsHere and the
    ''' three token flags, so a change to a hole or warp flag alone is not redrawn. Unlike
    ''' pictureInitRefresh, its empty test also requires no hole and no warp, so a cell with only a
    ''' hole loads once instead of first as empty.
    ''' </summary>
    Public Sub pictureRefresh()
        ' dispElem holds the current image status as for hole, warp, token, koma movement and all.
        ' bufferElem holds the previous image status before the koma moves.   
        Dim elemToChangeCount As Integer
        Dim elem2ToChangeCount As Integer
        Dim elem3ToChangeCount As Integer
        Dim hold As Integer
        Dim hold2 As Integer
        Dim hold3 As Integer
        Dim elemToChange(5) As Integer  ' only 6 members can be processed for every shot.
        Dim elem2ToChange(5) As Integer
        Dim elem3ToChange(5) As Integer
        elemToChangeCount = 0
        ' Example: the koma stepping from cell 3 to cell 4 flips komaIsHere on both, so
        ' elemToChange gets 3 then 4 and elemToChangeCount ends at 2.
        For hold = 0 To 37
            If ((bufferElem(hold).komaIsHere <> dispElem(hold).komaIsHere) Or (bufferElem(hold).token1IsHere <> dispElem(hold).token1IsHere) Or (bufferElem(hold).token2IsHere <> dispElem(hold).token2IsHere) Or (bufferElem(hold).token3IsHere <> dispElem(hold).token3IsHere)) Then
                ' At most six cells per lane may differ from the buffer in one call; a seventh
                ' would index elemToChange(6) and throw IndexOutOfRangeException.
                elemToChange(elemToChangeCount) = hold
                elemToChangeCount = elemToChangeCount + 1
            End If
        Next hold
        elem2ToChangeCount = 0
        For hold2 = 0 To 23
            If ((buffer2Elem(hold2).komaIsHere <> disp2Elem(hold2).komaIsHere) Or (buffer2Elem(hold2).token1IsHere <> disp2Elem(hold2).token1IsHere) Or (buffer2Elem(hold2).token2IsHere <> disp2Elem(hold2).token2IsHere) Or (buffer2Elem(hold2).token3IsHere <> disp2Elem(hold2).token3IsHere)) Then
                elem2ToChange(elem2ToChangeCount) = hold2
                elem2ToChangeCount = elem2ToChangeCount + 1
            End If
        Next hold2
        elem3ToChangeCount = 0
        For hold3 = 0 To 15
            If ((buffer3Elem(hold3).komaIsHere <> disp3Elem(hold3).komaIsHere) Or (buffer3Elem(hold3).token1IsHere <> disp3Elem(hold3).token1IsHere) Or (buffer3Elem(hold3).token2IsHere <> disp3Elem(hold3).token2IsHere) Or (buffer3Elem(hold3).token3IsHere <> disp3Elem(hold3).token3IsHere)) Then
                elem3ToChange(elem3ToChangeCount) = hold3
                elem3ToChangeCount = elem3ToChangeCount + 1
            End If
        Next hold3
        ' Runs zero times when nothing in the lane changed.
        For hold = 0 To elemToChangeCount - 1
            ' Only a cell with no occupant, hole or warp left, such as a plain cell the koma has
            ' just left, becomes empty.jpg.
            If ((dispElem(elemToChange(hold)).komaIsHere = False) And (dispElem(elemToChange(hold)).token1IsHere = False) And (dispElem(elemToChange(hold)).token2IsHere = False) And (dispElem(elemToChange(hold)).token3IsHere = False) And (dispElem(elemToChange(hold)).holeIsHere = False) And (dispElem(elemToChange(hold)).warpIsHere = False) And (dispElem(elemToChange(hold)).warp2IsHere = False)) Then
                dispElem(elemToChange(hold)).dispChar.ImageLocation = "empty.jpg"
                dispElem(elemToChange(hold)).dispChar.Load()
            End If
            ' A hole shows again once its occupant leaves, because komaIsHere and the token flags
            ' are then all false.
            If (dispElem(elemToChange(hold)).holeIsHere And (dispElem(elemToChange(hold)).komaIsHere = False) And (dispElem(elemToChange(hold)).token1IsHere = False) And (dispElem(elemToChange(hold)).token2IsHere = False) And (dispElem(elemToChange(hold)).token3IsHere = False)) Then
                dispElem(elemToChange(hold)).dispChar.ImageLocation = "hole.jpg"
                dispElem(elemToChange(hold)).dispChar.Load()
            End If
            If (dispElem(elemToChange(hold)).warpIsHere And (dispElem(elemToChange(hold)).warp2IsHere = False) And (dispElem(elemToChange(hold)).komaIsHere = False) And (dispElem(elemToChange(hold)).token1IsHere = False) And (dispElem(elemToChange(hold)).token2IsHere = False) And (dispElem(elemToChange(hold)).token3IsHere = False)) Then
                dispElem(elemToChange(hold)).dispChar.ImageLocation = "warp.jpg"
                dispElem(elemToChange(hold)).dispChar.Load()
            End If
            If ((dispElem(elemToChange(hold)).warpIsHere = False) And dispElem(elemToChange(hold)).warp2IsHere And (dispElem(elemToChange(hold)).komaIsHere = False) And (dispElem(elemToChange(hold)).token1IsHere = False) And (dispElem(elemToChange(hold)).token2IsHere = False) And (dispElem(elemToChange(hold)).token3IsHere = False)) Then
                dispElem(elemToChange(hold)).dispChar.ImageLocation = "warp.jpg"
                dispElem(elemToChange(hold)).dispChar.Load()
            End If
            ' A koma on a hole or warp cell shows jikoma.jpg, because the hole and warp blocks
            ' above require no koma.
            If (dispElem(elemToChange(hold)).komaIsHere And (dispElem(elemToChange(hold)).token1IsHere = False) And (dispElem(elemToChange(hold)).token2IsHere = False) And (dispElem(elemToChange(hold)).token3IsHere = False)) Then
                dispElem(elemToChange(hold)).dispChar.ImageLocation = "jikoma.jpg"
                dispElem(elemToChange(hold)).dispChar.Load()
            End If
            If (dispElem(elemToChange(hold)).token1IsHere And (dispElem(elemToChange(hold)).komaIsHere = False) And (dispElem(elemToChange(hold)).token2IsHere = False) And (dispElem(elemToChange(hold)).token3IsHere = False)) Then
                dispElem(elemToChange(hold)).dispChar.ImageLocation = "token1.jpg"
                dispElem(elemToChange(hold)).dispChar.Load()
            End If
            If (dispElem(elemToChange(hold)).token2IsHere And (dispElem(elemToChange(hold)).komaIsHere = False) And (dispElem(elemToChange(hold)).token1IsHere = False) And (dispElem(elemToChange(hold)).token3IsHere = False)) Then
                dispElem(elemToChange(hold)).dispChar.ImageLocation = "token2.jpg"
                dispElem(elemToChange(hold)).dispChar.Load()
            End If
            If ((dispElem(elemToChange(hold)).token2IsHere = False) And (dispElem(elemToChange(hold)).komaIsHere = False) And (dispElem(elemToChange(hold)).token1IsHere = False) And dispElem(elemToChange(hold)).token3IsHere) Then
                dispElem(elemToChange(hold)).dispChar.ImageLocation = "token3.jpg"
                dispElem(elemToChange(hold)).dispChar.Load()
            End If
        Next hold
        ' Lanes 2 and 3 test only warpIsHere, so they have one warp block.
        For hold2 = 0 To elem2ToChangeCount - 1
            If ((disp2Elem(elem2ToChange(hold2)).komaIsHere = False) And (disp2Elem(elem2ToChange(hold2)).token1IsHere = False) And (disp2Elem(elem2ToChange(hold2)).token2IsHere = False) And (disp2Elem(elem2ToChange(hold2)).token3IsHere = False) And (disp2Elem(elem2ToChange(hold2)).holeIsHere = False) And (disp2Elem(elem2ToChange(hold2)).warpIsHere = False) And (disp2Elem(elem2ToChange(hold2)).warp2IsHere = False)) Then
                disp2Elem(elem2ToChange(hold2)).dispChar.ImageLocation = "empty.jpg"
                disp2Elem(elem2ToChange(hold2)).dispChar.Load()
            End If
            If (disp2Elem(elem2ToChange(hold2)).holeIsHere And (disp2Elem(elem2ToChange(hold2)).komaIsHere = False) And (disp2Elem(elem2ToChange(hold2)).token1IsHere = False) And (disp2Elem(elem2ToChange(hold2)).token2IsHere = False) And (disp2Elem(elem2ToChange(hold2)).token3IsHere = False)) Then
                disp2Elem(elem2ToChange(hold2)).dispChar.ImageLocation = "hole.jpg"
                disp2Elem(elem2ToChange(hold2)).dispChar.Load()
            End If
            If (disp2Elem(elem2ToChange(hold2)).warpIsHere And (disp2Elem(elem2ToChange(hold2)).komaIsHere = False) And (disp2Elem(elem2ToChange(hold2)).token1IsHere = False) And (disp2Elem(elem2ToChange(hold2)).token2IsHere = False) And (disp2Elem(elem2ToChange(hold2)).token3IsHere = False)) Then
                disp2Elem(elem2ToChange(hold2)).dispChar.ImageLocation = "warp.jpg"
                disp2Elem(elem2ToChange(hold2)).dispChar.Load()
            End If
            If (disp2Elem(elem2ToChange(hold2)).komaIsHere And (disp2Elem(elem2ToChange(hold2)).token1IsHere = False) And (disp2Elem(elem2ToChange(hold2)).token2IsHere = False) And (disp2Elem(elem2ToChange(hold2)).token3IsHere = False)) Then
                disp2Elem(elem2ToChange(hold2)).dispChar.ImageLocation = "jikoma.jpg"
                disp2Elem(elem2ToChange(hold2)).dispChar.Load()
            End If
            If (disp2Elem(elem2ToChange(hold2)).token1IsHere And (disp2Elem(elem2ToChange(hold2)).komaIsHere = False) And (disp2Elem(elem2ToChange(hold2)).token2IsHere = False) And (disp2Elem(elem2ToChange(hold2)).token3IsHere = False)) Then
                disp2Elem(elem2ToChange(hold2)).dispChar.ImageLocation = "token1.jpg"
                disp2Elem(elem2ToChange(hold2)).dispChar.Load()
            End If
            If (disp2Elem(elem2ToChange(hold2)).token2IsHere And (disp2Elem(elem2ToChange(hold2)).komaIsHere = False) And (disp2Elem(elem2ToChange(hold2)).token1IsHere = False) And (disp2Elem(elem2ToChange(hold2)).token3IsHere = False)) Then
                disp2Elem(elem2ToChange(hold2)).dispChar.ImageLocation = "token2.jpg"
                disp2Elem(elem2ToChange(hold2)).dispChar.Load()
            End If
            If ((disp2Elem(elem2ToChange(hold2)).token2IsHere = False) And (disp2Elem(elem2ToChange(hold2)).komaIsHere = False) And (disp2Elem(elem2ToChange(hold2)).token1IsHere = False) And disp2Elem(elem2ToChange(hold2)).token3IsHere) Then
                disp2Elem(elem2ToChange(hold2)).dispChar.ImageLocation = "token3.jpg"
                disp2Elem(elem2ToChange(hold2)).dispChar.Load()
            End If
        Next hold2
        For hold3 = 0 To elem3ToChangeCount - 1
            If ((disp3Elem(elem3ToChange(hold3)).komaIsHere = False) And (disp3Elem(elem3ToChange(hold3)).token1IsHere = False) And (disp3Elem(elem3ToChange(hold3)).token2IsHere = False) And (disp3Elem(elem3ToChange(hold3)).token3IsHere = False) And (disp3Elem(elem3ToChange(hold3)).holeIsHere = False) And (disp3Elem(elem3ToChange(hold3)).warpIsHere = False) And (disp3Elem(elem3ToChange(hold3)).warp2IsHere = False)) Then
                disp3Elem(elem3ToChange(hold3)).dispChar.ImageLocation = "empty.jpg"
                disp3Elem(elem3ToChange(hold3)).dispChar.Load()
            End If
            If (disp3Elem(elem3ToChange(hold3)).holeIsHere And (disp3Elem(elem3ToChange(hold3)).komaIsHere = False) And (disp3Elem(elem3ToChange(hold3)).token1IsHere = False) And (disp3Elem(elem3ToChange(hold3)).token2IsHere = False) And (disp3Elem(elem3ToChange(hold3)).token3IsHere = False)) Then
                disp3Elem(elem3ToChange(hold3)).dispChar.ImageLocation = "hole.jpg"
                disp3Elem(elem3ToChange(hold3)).dispChar.Load()
            End If
            If (disp3Elem(elem3ToChange(hold3)).warpIsHere And (disp3Elem(elem3ToChange(hold3)).komaIsHere = False) And (disp3Elem(elem3ToChange(hold3)).token1IsHere = False) And (disp3Elem(elem3ToChange(hold3)).token2IsHere = False) And (disp3Elem(elem3ToChange(hold3)).token3IsHere = False)) Then
                disp3Elem(elem3ToChange(hold3)).dispChar.ImageLocation = "warp.jpg"
                disp3Elem(elem3ToChange(hold3)).dispChar.Load()
            End If
            If (disp3Elem(elem3ToChange(hold3)).komaIsHere And (disp3Elem(elem3ToChange(hold3)).token1IsHere = False) And (disp3Elem(elem3ToChange(hold3)).token2IsHere = False) And (disp3Elem(elem3ToChange(hold3)).token3IsHere = False)) Then
                disp3Elem(elem3ToChange(hold3)).dispChar.ImageLocation = "jikoma.jpg"
                disp3Elem(elem3ToChange(hold3)).dispChar.Load()
            End If
            If (disp3Elem(elem3ToChange(hold3)).token1IsHere And (disp3Elem(elem3ToChange(hold3)).komaIsHere = False) And (disp3Elem(elem3ToChange(hold3)).token2IsHere = False) And (disp3Elem(elem3ToChange(hold3)).token3IsHere = False)) Then
                disp3Elem(elem3ToChange(hold3)).dispChar.ImageLocation = "token1.jpg"
                disp3Elem(elem3ToChange(hold3)).dispChar.Load()
            End If
            If (disp3Elem(elem3ToChange(hold3)).token2IsHere And (disp3Elem(elem3ToChange(hold3)).komaIsHere = False) And (disp3Elem(elem3ToChange(hold3)).token1IsHere = False) And (disp3Elem(elem3ToChange(hold3)).token3IsHere = False)) Then
                disp3Elem(elem3ToChange(hold3)).dispChar.ImageLocation = "token2.jpg"
                disp3Elem(elem3ToChange(hold3)).dispChar.Load()
            End If
            If ((disp3Elem(elem3ToChange(hold3)).token2IsHere = False) And (disp3Elem(elem3ToChange(hold3)).komaIsHere = False) And (disp3Elem(elem3ToChange(hold3)).token1IsHere = False) And disp3Elem(elem3ToChange(hold3)).token3IsHere) Then
                disp3Elem(elem3ToChange(hold3)).dispChar.ImageLocation = "token3.jpg"
                disp3Elem(elem3ToChange(hold3)).dispChar.Load()
            End If
        Next hold3
        ' Must come after the redraw: the buffer becomes the baseline for the next call, so cells
        ' changed now are not redrawn again.
        putInBuffer()
        ' Here do the sounds
        My.Computer.Audio.Play("koma_move.wav")
        ' Any of the three flags adds one hole-in, so two tokens dropping in during the same step
        ' count as 1.
        If (token1_holeIn Or token2_holeIn Or token3_holeIn) Then
            My.Computer.Audio.Play("hole_in.wav")
            totalNumOfHoleIn = totalNumOfHoleIn + 1
        End If
        ' Compared with =, so it fires on the call where the count reaches 3, for example after
        ' counts of 1 and 2 on earlier steps.
        If (totalNumOfHoleIn = 3) Then
            Label10.Text = "Mission is all over!!"
        End If
        If (komaIsHit) Then
            My.Computer.Audio.Play("koma_hit.wav")
        End If
        If (isWarped) Then
            My.Computer.Audio.Play("warp.wav")
        End If
        ' Then reset the hole_in indicators
        token1_holeIn = False
        token2_holeIn = False
        token3_holeIn = False
        ' Then reset the koma_hit indicator
        komaIsHit = False
        ' Then reset the warp indicator
        isWarped = False
    End Sub
    ''' <summary>
    ''' Copies the seven flags of each cell from the display arrays into the buffers, making the
    ''' current board the baseline that pictureRefresh diffs against. Only flags are copied, so the
    ''' buffers' dispChar stays unset. Both pictureRefresh and the reset call it after drawing.
    ''' </summary>
    Public Sub putInBuffer()
        Dim hold As Integer
        Dim hold2 As Integer
        Dim hold3 As Integer
        For hold = 0 To 37
            bufferElem(hold).komaIsHere = dispElem(hold).komaIsHere
            bufferElem(hold).token1IsHere = dispElem(hold).token1IsHere
            bufferElem(hold).token2IsHere = dispElem(hold).token2IsHere
            bufferElem(hold).token3IsHere = dispElem(hold).token3IsHere
            bufferElem(hold).holeIsHere = dispElem(hold).holeIsHere
            bufferElem(hold).warpIsHere = dispElem(hold).warpIsHere
            bufferElem(hold).warp2IsHere = dispElem(hold).warp2IsHere
        Next hold
        For hold2 = 0 To 23
            buffer2Elem(hold2).komaIsHere = disp2Elem(hold2).komaIsHere
            buffer2Elem(hold2).token1IsHere = disp2Elem(hold2).token1IsHere
            buffer2Elem(hold2).token2IsHere = disp2Elem(hold2).token2IsHere
            buffer2Elem(hold2).token3IsHere = disp2Elem(hold2).token3IsHere
            buffer2Elem(hold2).holeIsHere = disp2Elem(hold2).holeIsHere
            buffer2Elem(hold2).warpIsHere = disp2Elem(hold2).warpIsHere
            buffer2Elem(hold2).warp2IsHere = disp2Elem(hold2).warp2IsHere
        Next hold2
        For hold3 = 0 To 15
            buffer3Elem(hold3).komaIsHere = disp3Elem(hold3).komaIsHere
            buffer3Elem(hold3).token1IsHere = disp3Elem(hold3).token1IsHere
            buffer3Elem(hold3).token2IsHere = disp3Elem(hold3).token2IsHere
            buffer3Elem(hold3).token3IsHere = disp3Elem(hold3).token3IsHere
            buffer3Elem(hold3).holeIsHere = disp3Elem(hold3).holeIsHere
            buffer3Elem(hold3).warpIsHere = disp3Elem(hold3).warpIsHere
            buffer3Elem(hold3).warp2IsHere = disp3Elem(hold3).warp2IsHere
        Next hold3
    End Sub
    Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
    ''' <summary>
    ''' Strength buttons: Button11 through Button7 set shotFactor to 1 through 5 and show it in
    ''' Label8; the value holds until another one is pressed or a reset.
    ''' </summary>
    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        shotFactor = 1
        Label8.Text = Convert.ToString(shotFactor)
    End Sub
    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        shotFactor = 2
        Label8.Text = Convert.ToString(shotFactor)
    End Sub
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        shotFactor = 3
        Label8.Text = Convert.ToString(shotFactor)
    End Sub
    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        shotFactor = 4
        Label8.Text = Convert.ToString(shotFactor)
    End Sub
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        shotFactor = 5
        Label8.Text = Convert.ToString(shotFactor)
    End Sub
    ''' <summary>
    ''' Recoil buttons: Button5, Button4 and Button3 set recoilFactor to 1.0, 2.0 and 3.0 and show
    ''' it in Label7.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        recoilFactor = 1.0
        Label7.Text = Convert.ToString(recoilFactor)
    End Sub
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        recoilFactor = 2.0
        Label7.Text = Convert.ToString(recoilFactor)
    End Sub
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        recoilFactor = 3.0
        Label7.Text = Convert.ToString(recoilFactor)
    End Sub
    ''' <summary>
    ''' Starts one shot: the die times the strength is the force, the koma moves first on its own
    ''' lane, and Timer1_Tick moves the pieces until the force is spent or a token drops in.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim dice As Integer
        ' Rnd() returns a value in [0, 1), so Int(6 * Rnd()) is 0 to 5 and dice is 1 to 6; for
        ' example Rnd 0.95 gives 5.7, Int gives 5, and dice is 6.
        dice = CInt(Int(6 * Rnd())) + 1
        Label44.Text = Convert.ToString(dice)
        ' Example: dice 4 with shotFactor 3 gives shotForce 12; the full range is 1 to 30.
        shotForce = dice * shotFactor
        Label2.Text = Convert.ToString(shotForce)
        ' Counts presses, not steps of the move.
        totalShots = totalShots + 1
        Label4.Text = Convert.ToString(totalShots)
        ' A token's warp rewrites komaLane, so the koma's own lane is taken back here.
        komaLane = komaLaneOfMe
        whichCharOnMotion = 1
        ' Enabling Timer1 hands the rest of the shot to its Tick handler, and this method returns
        ' at once.
        Timer1.Enabled = True
    End Sub
    ''' <summary>
    ''' Rebuilds the start board. Every flag in all six arrays is cleared first, so pieces placed by
    ''' earlier shots cannot survive; then the pieces go onto their start cells, pictureInitRefresh
    ''' paints every cell, and putInBuffer makes that the baseline. Form1_Load calls it directly, so
    ''' the arrays, their PictureBoxes and the start positions must exist before.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        ' Reset all
        Dim hold As Integer
        Dim hold2 As Integer
        Dim hold3 As Integer
        Label25.Text = "Not yet in"
        totalNumOfHoleIn = 0
        Label44.Text = "undiced"
        komaLane = 1
        ' This is the lane that Button1_Click copies back into komaLane before each shot.
        komaLaneOfMe = komaLane
        newlyFromDifferentLane1 = False
        newlyFromDifferentLane2 = False
        newlyFromDifferentLane3 = False
        For hold = 0 To 37
            dispElem(hold).komaIsHere = False
            dispElem(hold).token1IsHere = False
            dispElem(hold).token2IsHere = False
            dispElem(hold).token3IsHere = False
            dispElem(hold).holeIsHere = False
            dispElem(hold).warpIsHere = False
            dispElem(hold).warp2IsHere = False
        Next hold
        For hold2 = 0 To 23
            disp2Elem(hold2).komaIsHere = False
            disp2Elem(hold2).token1IsHere = False
            disp2Elem(hold2).token2IsHere = False
            disp2Elem(hold2).token3IsHere = False
            disp2Elem(hold2).holeIsHere = False
            disp2Elem(hold2).warpIsHere = False
            disp2Elem(hold2).warp2IsHere = False
        Next hold2
        For hold3 = 0 To 15
            disp3Elem(hold3).komaIsHere = False
            disp3Elem(hold3).token1IsHere = False
            disp3Elem(hold3).token2IsHere = False
            disp3Elem(hold3).token3IsHere = False
            disp3Elem(hold3).holeIsHere = False
            disp3Elem(hold3).warpIsHere = False
            disp3Elem(hold3).warp2IsHere = False
        Next hold3
        For hold = 0 To 37
            bufferElem(hold).komaIsHere = False
            bufferElem(hold).token1IsHere = False
            bufferElem(hold).token2IsHere = False
            bufferElem(hold).token3IsHere = False
            bufferElem(hold).holeIsHere = False
            bufferElem(hold).warpIsHere = False
            bufferElem(hold).warp2IsHere = False
        Next hold
        For hold2 = 0 To 23
            buffer2Elem(hold2).komaIsHere = False
            buffer2Elem(hold2).token1IsHere = False
            buffer2Elem(hold2).token2IsHere = False
            buffer2Elem(hold2).token3IsHere = False
            buffer2Elem(hold2).holeIsHere = False
            buffer2Elem(hold2).warpIsHere = False
            buffer2Elem(hold2).warp2IsHere = False
        Next hold2
        For hold3 = 0 To 15
            buffer3Elem(hold3).komaIsHere = False
            buffer3Elem(hold3).token1IsHere = False
            buffer3Elem(hold3).token2IsHere = False
            buffer3Elem(hold3).token3IsHere = False
            buffer3Elem(hold3).holeIsHere = False
            buffer3Elem(hold3).warpIsHere = False
            buffer3Elem(hold3).warp2IsHere = False
        Next hold3
        ' The koma always starts on lane 1 cell 0, and currentPos and currentPosOld both point
        ' there.
        dispElem(0).komaIsHere = True
        currentPos = 0
        currentPosOld = currentPos
        token1Pos = token1_initialPos
        token2Pos = token2_initialPos
        token3Pos = token3_initialPos
        ' Each token goes into its own lane's array (token1 in dispElem, token2 in disp2Elem,
        ' token3 in disp3Elem), and each Old copy starts equal to the position.
        dispElem(token1Pos).token1IsHere = True
        token1PosOld = token1Pos
        dispElem(holePos).holeIsHere = True
        dispElem(warp11Pos).warpIsHere = True
        ' Lane 1's second warp uses warp2IsHere, which both refresh methods draw as warp.jpg as
        ' long as warpIsHere is not also set on that cell.
        dispElem(warp12Pos).warp2IsHere = True
        disp2Elem(token2Pos).token2IsHere = True
        token2PosOld = token2Pos
        disp2Elem(hole2Pos).holeIsHere = True
        disp2Elem(warp21Pos).warpIsHere = True
        disp3Elem(token3Pos).token3IsHere = True
        token3PosOld = token3Pos
        disp3Elem(hole3Pos).holeIsHere = True
        disp3Elem(warp31Pos).warpIsHere = True
        ' Fix the images
        pictureInitRefresh()
        putInBuffer()
        Label10.Text = "Mission is not yet over."
        Label8.Text = "1"
        Label7.Text = "1"
        ' Strength and recoil return to 1, matching the labels set just above.
        shotFactor = 1
        recoilFactor = 1.0
        remnantForceAfterBump = 0
        shotForce = 0
        Label2.Text = "0"
        whichCharOnMotion = 1
        totalShots = 0
        Label4.Text = Convert.ToString(totalShots)
        ' Cleared so that the first pictureRefresh does not play sounds or count hole-ins left
        ' over from before the reset.
        token1_holeIn = False
        token2_holeIn = False
        token3_holeIn = False
        komaIsHit = False
        isWarped = False
    End Sub
    ''' <summary>
    ''' Makes the cells of the three lanes, one PictureBox a cell and one row a lane (lane 1 on
    ''' top), sets the start layout, then builds the start board through the reset button.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' An upper bound of 37 makes 38 cells; these bounds must match the loop limits hard-coded
        ' throughout this file.
        ReDim dispElem(37)
        ReDim disp2Elem(23)
        ReDim disp3Elem(15)
        ReDim bufferElem(37)
        ReDim buffer2Elem(23)
        ReDim buffer3Elem(15)
        ' Tops 10, 46 and 82 put the rows 36 pixels apart with 24-pixel pictures, leaving 12
        ' pixels between lanes.
        makeLane(dispElem, 10)
        makeLane(disp2Elem, 46)
        makeLane(disp3Elem, 82)
        ' Each value stays inside its own lane, no two share a cell, none is on lane 1 cell 0 where
        ' the koma starts, and no warp is on its lane's last cell.
        token1_initialPos = 5
        holePos = 20
        warp11Pos = 12
        warp12Pos = 28
        token2_initialPos = 4
        hole2Pos = 16
        warp21Pos = 10
        token3_initialPos = 3
        hole3Pos = 11
        warp31Pos = 7
        ' Seeds Rnd from the system timer before the first roll.
        Randomize()
        ' Calling the reset handler directly builds the start board, using the arrays, pictures
        ' and positions set above.
        Button6_Click(Me, EventArgs.Empty)
    End Sub
    ''' <summary>
    ''' Gives each cell of a lane a new PictureBox in one row. The array is passed ByVal, but that
    ''' copies only the array reference, so the assignments land in the caller's dispElem, disp2Elem
    ''' or disp3Elem.
    ''' </summary>
    Private Sub makeLane(ByVal lane() As spotDetail, ByVal top As Integer)
        Dim hold As Integer
        For hold = 0 To lane.Length - 1
            lane(hold).dispChar = New System.Windows.Forms.PictureBox()
            ' Under Mono an asynchronous load would still be running at the next Load() and throw.
            lane(hold).dispChar.WaitOnLoad = True
            ' Cells are 24 pixels square at x = 12 + index × 26, leaving a 2-pixel gap; for
            ' example, index 37 of lane 1 spans x 974 to 998.
            lane(hold).dispChar.SetBounds(12 + hold * 26, top, 24, 24)
            ' Adding it to Controls makes the picture appear on the form.
            Controls.Add(lane(hold).dispChar)
        Next hold
    End Sub
    ''' <summary>
    ''' Because this is a Structure, each array element holds its fields inline. Writing through the
    ''' element, as in dispElem(hold).komaIsHere = True, changes the stored cell, while a copy taken
    ''' into a local would change only the copy.
    ''' </summary>
    Public Structure spotDetail
        ''' <summary>
        ''' The only reference member: makeLane sets one for each cell of the display arrays, and
        ''' the buffers leave it unset.
        ''' </summary>
        Public dispChar As System.Windows.Forms.PictureBox
        ''' <summary>
        ''' komaIsHere and the three token flags are what pictureRefresh compares; the hole and warp
        ''' flags only choose the image.
        ''' </summary>
        Public komaIsHere As Boolean
        Public token1IsHere As Boolean
        Public token2IsHere As Boolean
        Public token3IsHere As Boolean
        Public holeIsHere As Boolean
        Public warpIsHere As Boolean
        Public warp2IsHere As Boolean
    End Structure
End Class
