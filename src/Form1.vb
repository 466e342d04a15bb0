' Animates one step of a shot on a three-lane board each time Timer1 ticks. The piece picked by
' whichCharOnMotion (1 for the koma at currentPos, 2 to 4 for token1 to token3) advances one cell
' along the lane picked by komaLane, whose cells live in dispElem, disp2Elem or disp3Elem. Landing
' on another piece passes the motion to that piece and scales shotForce by recoilFactor. Once
' shotForce is 3 or less, a token on a hole cell drops in and stops the timer, and a piece on a
' warp cell jumps to another lane, pushing any piece already there one cell on. Every tick then
' lowers shotForce, syncs each Old position field, clears the one-tick warp guards and calls
' pictureRefresh. The handler disables the timer when shotForce is no longer positive, so a shot
' needs shotForce, the moving piece and the lane set before Timer1 is enabled.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' One call is one cell of travel for the moving piece, and all state lives in form fields
    ''' shared between ticks. The tail after the outer If block runs on every tick, including the
    ''' tick that stops the timer, so positions, warp guards and the picture are refreshed one last
    ''' time.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' A force of zero or below means the shot has ended. Such a tick moves nothing and only
        ' disables the timer in the Else branch before the common tail.
        If shotForce > 0 Then


            ' The lane fixes the last valid index of its cell array. Lane 1 uses cells 0 to 37,
            ' lane 2 cells 0 to 23 and lane 3 cells 0 to 15, and a position one past the limit
            ' wraps to 0. Any other komaLane value keeps turnStepLimit from the previous tick and
            ' matches no Case below, so nothing moves although the force still drains.
            If komaLane = 1 Then turnStepLimit = 37
            If komaLane = 2 Then turnStepLimit = 23
            If komaLane = 3 Then turnStepLimit = 15


            ' Copy the lane and the mover before branching. Collisions and warps below reassign
            ' komaLane and whichCharOnMotion, and reading only the copies keeps the rest of this
            ' tick in the lane and branch it started in, so those changes take effect from the
            ' next tick. For example, a koma that warps out of lane 1 still finishes this tick
            ' inside the lane 1 branch and moves in lane 2 on the next one.
            komaLaneCntrl = komaLane
            whichCharOnMotionCntrl = whichCharOnMotion


            ' The outer Case picks the cell array (1 is dispElem, 2 is disp2Elem, 3 is disp3Elem).
            ' The inner Case picks the mover and the position field it advances.
            Select Case komaLaneCntrl
                Case 1
                    Select Case whichCharOnMotionCntrl
                        ' Koma in lane 1: step currentPos forward one cell. At the end of the lane
                        ' it wraps, so 37 becomes 38, which is past turnStepLimit, and then
                        ' becomes 0.
                        Case 1
                            currentPos = currentPos + 1
                            If currentPos > turnStepLimit Then currentPos = 0
                            ' Clear the flag at the cell the koma held when the last tick ended,
                            ' then set it at the new cell. This depends on currentPosOld being
                            ' synced to currentPos in the tail of every tick.
                            dispElem(currentPosOld).komaIsHere = False
                            dispElem(currentPos).komaIsHere = True

                            ' Landing on a token hands the motion to that token and multiplies
                            ' shotForce by recoilFactor. The three checks run in order and each
                            ' can fire, so if token1 and token3 share the landing cell,
                            ' whichCharOnMotion ends as 4 and shotForce is multiplied twice. The
                            ' koma flag test always holds here because it was just set.
                            If dispElem(currentPos).komaIsHere = True And dispElem(currentPos).token1IsHere = True Then
                                whichCharOnMotion = 2
                                shotForce = shotForce * recoilFactor
                                ' Every collision sets komaIsHit, whichever pieces meet, and
                                ' nothing in this handler clears it. It drives the extra force
                                ' deduction after the lane Select.
                                komaIsHit = True
                            End If

                            ' A koma landing on token2 passes the motion to token2 (value 3),
                            ' overriding a token1 match above if both tokens share the cell.
                            If dispElem(currentPos).komaIsHere = True And dispElem(currentPos).token2IsHere = True Then
                                whichCharOnMotion = 3
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If

                            ' Token3 is checked last, so a match here wins over both earlier
                            ' matches.
                            If dispElem(currentPos).komaIsHere = True And dispElem(currentPos).token3IsHere = True Then
                                whichCharOnMotion = 4

                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If

                            ' Warping needs a slow piece. shotForce is read after any collision
                            ' scaling above and must be 3 or less, so a piece still at force 4
                            ' rolls straight over the warp cell. newlyFromDifferentLane1 allows
                            ' only one lane change per tick: a warp sets it and the tail resets it
                            ' to False.
                            If shotForce <= 3 And dispElem(currentPos).komaIsHere = True And dispElem(currentPos).warpIsHere = True And newlyFromDifferentLane1 = False Then
                                isWarped = True
                                dispElem(currentPos).komaIsHere = False
                                ' Move the koma flag from this lane's cell to warp21Pos in lane 2.
                                ' Both currentPos and currentPosOld point there, so the next tick
                                ' clears the lane 2 cell and not a stale lane 1 index.
                                disp2Elem(warp21Pos).komaIsHere = True
                                currentPos = warp21Pos
                                currentPosOld = currentPos
                                ' komaLane is the lane of whatever moves next, so this switches
                                ' the whole simulation to lane 2 from the next tick. komaLaneCntrl
                                ' still holds 1, which keeps this tick in the lane 1 branch.
                                komaLane = 2

                                ' Only the koma's warps copy the new lane into komaLaneOfMe; the
                                ' token warps in this handler leave it as it was.
                                komaLaneOfMe = komaLane
                                newlyFromDifferentLane1 = True

                                ' In case that any token is originally there, warp them in the new lane too!
                                If disp2Elem(currentPos).token1IsHere = True Then
                                    ' A token already on the arrival cell is pushed one index
                                    ' forward from its own stored position, clearing its old flag
                                    ' before setting the next one. A token stored at the arrival
                                    ' index therefore ends one cell further on, leaving the koma
                                    ' alone on its cell.
                                    disp2Elem(token1Pos).token1IsHere = False
                                    token1Pos = token1Pos + 1
                                    disp2Elem(token1Pos).token1IsHere = True
                                End If
                                ' Token2 is pushed the same way, after token1, using token2Pos as
                                ' its starting index in disp2Elem.
                                If disp2Elem(currentPos).token2IsHere = True Then
                                    disp2Elem(token2Pos).token2IsHere = False
                                    token2Pos = token2Pos + 1
                                    disp2Elem(token2Pos).token2IsHere = True
                                End If
                                ' Token3 is pushed last. Its Old field is synced to the new index
                                ' in the tail of this tick.
                                If disp2Elem(currentPos).token3IsHere = True Then
                                    disp2Elem(token3Pos).token3IsHere = False
                                    token3Pos = token3Pos + 1
                                    disp2Elem(token3Pos).token3IsHere = True
                                End If
                            End If

                            ' Second exit from lane 1: a warp2IsHere cell sends the koma to
                            ' warp31Pos in lane 3. The lane 2 warp is tested first and sets
                            ' newlyFromDifferentLane1, so at most one of the two fires in a tick.
                            If shotForce <= 3 And dispElem(currentPos).komaIsHere = True And dispElem(currentPos).warp2IsHere = True And newlyFromDifferentLane1 = False Then
                                isWarped = True
                                dispElem(currentPos).komaIsHere = False
                                ' As with the lane 2 warp, currentPosOld follows currentPos so the
                                ' next tick clears the lane 3 cell.
                                disp3Elem(warp31Pos).komaIsHere = True
                                currentPos = warp31Pos
                                currentPosOld = currentPos
                                komaLane = 3

                                komaLaneOfMe = komaLane
                                newlyFromDifferentLane1 = True
                                ' In case that any token is originally there, warp them in the new lane too!
                                If disp3Elem(currentPos).token1IsHere = True Then
                                    ' Any piece already on warp31Pos in lane 3 is pushed one index
                                    ' forward, token1 first, then token2, then token3, each from
                                    ' its own stored position.
                                    disp3Elem(token1Pos).token1IsHere = False
                                    token1Pos = token1Pos + 1
                                    disp3Elem(token1Pos).token1IsHere = True
                                End If
                                If disp3Elem(currentPos).token2IsHere = True Then
                                    disp3Elem(token2Pos).token2IsHere = False
                                    token2Pos = token2Pos + 1
                                    disp3Elem(token2Pos).token2IsHere = True
                                End If
                                If disp3Elem(currentPos).token3IsHere = True Then
                                    disp3Elem(token3Pos).token3IsHere = False
                                    token3Pos = token3Pos + 1
                                    disp3Elem(token3Pos).token3IsHere = True
                                End If

                            End If

                        ' Token1 in lane 1: advance token1Pos with the same wrap to 0 and move its
                        ' flag from token1PosOld to the new cell.
                        Case 2
                            token1Pos = token1Pos + 1
                            If token1Pos > turnStepLimit Then token1Pos = 0
                            dispElem(token1PosOld).token1IsHere = False
                            dispElem(token1Pos).token1IsHere = True

                            ' Token1 meeting the koma hands the motion back to the koma (value 1).
                            ' Meeting token2 or token3 passes it to 3 or 4. Each match multiplies
                            ' shotForce by recoilFactor, and a later match in this list overrides
                            ' the mover picked by an earlier one. The token1IsHere test always
                            ' holds here because the flag was just set.
                            If dispElem(token1Pos).komaIsHere = True And dispElem(token1Pos).token1IsHere = True Then
                                whichCharOnMotion = 1
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If


                            If dispElem(token1Pos).token1IsHere = True And dispElem(token1Pos).token2IsHere = True Then
                                whichCharOnMotion = 3
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If

                            If dispElem(token1Pos).token1IsHere = True And dispElem(token1Pos).token3IsHere = True Then
                                whichCharOnMotion = 4
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If


                            ' A token drops into a hole only when shotForce is 3 or less. Its flag
                            ' is cleared so it leaves the board, token1_holeIn records the result
                            ' and the timer stops. The handler still runs to the end of this tick,
                            ' and the cleared flag makes both warp tests below fail, so a token
                            ' cannot fall in and warp in the same tick.
                            If dispElem(token1Pos).token1IsHere = True And dispElem(token1Pos).holeIsHere = True And shotForce <= 3 Then
                                dispElem(token1Pos).token1IsHere = False
                                Label25.Text = "token1 hole in!!"
                                token1_holeIn = True
                                Timer1.Enabled = False

                            End If

                            ' The token1 warp mirrors the koma's. The token lands on warp21Pos in
                            ' lane 2 with token1PosOld following it. komaLane switches to 2
                            ' because that field is the lane of whichever piece moves, not only of
                            ' the koma.
                            If shotForce <= 3 And dispElem(token1Pos).token1IsHere = True And dispElem(token1Pos).warpIsHere = True And newlyFromDifferentLane1 = False Then
                                isWarped = True
                                dispElem(token1Pos).token1IsHere = False
                                disp2Elem(warp21Pos).token1IsHere = True
                                token1Pos = warp21Pos
                                token1PosOld = token1Pos
                                komaLane = 2
                                newlyFromDifferentLane1 = True
                                ' In case that any token is originally there, warp them in the new lane too!
                                If disp2Elem(token1Pos).komaIsHere = True Then
                                    ' Here the koma is one of the pieces that may already sit on
                                    ' the arrival cell. It is pushed from currentPos one index on
                                    ' within disp2Elem, and then token2 and token3 are checked.
                                    disp2Elem(currentPos).komaIsHere = False
                                    currentPos = currentPos + 1
                                    disp2Elem(currentPos).komaIsHere = True
                                End If
                                ' Token2 on the arrival cell is pushed one index forward from
                                ' token2Pos.
                                If disp2Elem(token1Pos).token2IsHere = True Then
                                    disp2Elem(token2Pos).token2IsHere = False
                                    token2Pos = token2Pos + 1
                                    disp2Elem(token2Pos).token2IsHere = True
                                End If
                                ' Token3 on the arrival cell is pushed the same way.
                                If disp2Elem(token1Pos).token3IsHere = True Then
                                    disp2Elem(token3Pos).token3IsHere = False
                                    token3Pos = token3Pos + 1
                                    disp2Elem(token3Pos).token3IsHere = True
                                End If


                            End If


                            ' Token1's exit to lane 3 at warp31Pos through a warp2IsHere cell. It
                            ' is blocked if the lane 2 warp above already fired this tick.
                            If shotForce <= 3 And dispElem(token1Pos).token1IsHere = True And dispElem(token1Pos).warp2IsHere = True And newlyFromDifferentLane1 = False Then
                                isWarped = True
                                dispElem(token1Pos).token1IsHere = False
                                disp3Elem(warp31Pos).token1IsHere = True
                                token1Pos = warp31Pos
                                token1PosOld = token1Pos
                                komaLane = 3
                                newlyFromDifferentLane1 = True

                                ' In case that any token is originally there, warp them in the new lane too!
                                If disp3Elem(token1Pos).komaIsHere = True Then
                                    ' Koma, then token2, then token3 are pushed off warp31Pos in
                                    ' lane 3 if present, each one index along from its stored
                                    ' position.
                                    disp3Elem(currentPos).komaIsHere = False
                                    currentPos = currentPos + 1
                                    disp3Elem(currentPos).komaIsHere = True
                                End If

                                If disp3Elem(token1Pos).token2IsHere = True Then
                                    disp3Elem(token2Pos).token2IsHere = False
                                    token2Pos = token2Pos + 1
                                    disp3Elem(token2Pos).token2IsHere = True
                                End If

                                If disp3Elem(token1Pos).token3IsHere = True Then
                                    disp3Elem(token3Pos).token3IsHere = False
                                    token3Pos = token3Pos + 1
                                    disp3Elem(token3Pos).token3IsHere = True
                                End If

                            End If


                        ' Token2 in lane 1. Its collision checks run koma, token1, token3, so with
                        ' several pieces on the landing cell the last match takes the motion.
                        Case 3
                            token2Pos = token2Pos + 1
                            If token2Pos > turnStepLimit Then token2Pos = 0
                            dispElem(token2PosOld).token2IsHere = False
                            dispElem(token2Pos).token2IsHere = True

                            If dispElem(token2Pos).komaIsHere = True And dispElem(token2Pos).token2IsHere = True Then
                                whichCharOnMotion = 1
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If

                            ' Meeting token1 hands the motion to token1 (value 2).
                            If dispElem(token2Pos).token1IsHere = True And dispElem(token2Pos).token2IsHere = True Then
                                whichCharOnMotion = 2
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If

                            ' Meeting token3 hands the motion to token3 (value 4) and overrides
                            ' the earlier matches.
                            If dispElem(token2Pos).token2IsHere = True And dispElem(token2Pos).token3IsHere = True Then
                                whichCharOnMotion = 4
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If

                            ' Hole rule for token2, as for token1: force 3 or less, flag cleared,
                            ' token2_holeIn set and the timer stopped, with the warp tests then
                            ' failing on the cleared flag.
                            If dispElem(token2Pos).token2IsHere = True And dispElem(token2Pos).holeIsHere = True And shotForce <= 3 Then
                                dispElem(token2Pos).token2IsHere = False
                                Label25.Text = "token2 hole in!!"
                                token2_holeIn = True
                                Timer1.Enabled = False
                            End If

                            ' Token2 warps to warp21Pos in lane 2. Pieces on the arrival cell are
                            ' checked in the order token1, koma, token3.
                            If shotForce <= 3 And dispElem(token2Pos).token2IsHere = True And dispElem(token2Pos).warpIsHere = True And newlyFromDifferentLane1 = False Then
                                isWarped = True
                                dispElem(token2Pos).token2IsHere = False
                                disp2Elem(warp21Pos).token2IsHere = True
                                token2Pos = warp21Pos
                                token2PosOld = token2Pos
                                komaLane = 2
                                newlyFromDifferentLane1 = True
                                ' In case that any token is originally there, warp them in the new lane too!
                                If disp2Elem(token2Pos).token1IsHere = True Then
                                    ' Token1, found on the arrival cell, moves one index past its
                                    ' stored token1Pos.
                                    disp2Elem(token1Pos).token1IsHere = False
                                    token1Pos = token1Pos + 1
                                    disp2Elem(token1Pos).token1IsHere = True
                                End If

                                If disp2Elem(token2Pos).komaIsHere = True Then
                                    ' The koma, if present, moves one index past currentPos in
                                    ' disp2Elem.
                                    disp2Elem(currentPos).komaIsHere = False
                                    currentPos = currentPos + 1
                                    disp2Elem(currentPos).komaIsHere = True
                                End If

                                If disp2Elem(token2Pos).token3IsHere = True Then
                                    disp2Elem(token3Pos).token3IsHere = False
                                    token3Pos = token3Pos + 1
                                    disp2Elem(token3Pos).token3IsHere = True
                                End If
                            End If

                            ' Lane 3 exit for token2, reached only when no lane 2 warp happened
                            ' this tick.
                            If shotForce <= 3 And dispElem(token2Pos).token2IsHere = True And dispElem(token2Pos).warp2IsHere = True And newlyFromDifferentLane1 = False Then
                                isWarped = True
                                dispElem(token2Pos).token2IsHere = False
                                disp3Elem(warp31Pos).token2IsHere = True
                                token2Pos = warp31Pos
                                token2PosOld = token2Pos
                                komaLane = 3
                                newlyFromDifferentLane1 = True
                                ' In case that any token is originally there, warp them in the new lane too!

                                If disp3Elem(token2Pos).token1IsHere = True Then
                                    ' Token1, then the koma, then token3 are pushed off the lane 3
                                    ' arrival cell.
                                    disp3Elem(token1Pos).token1IsHere = False
                                    token1Pos = token1Pos + 1
                                    disp3Elem(token1Pos).token1IsHere = True
                                End If

                                If disp3Elem(token2Pos).komaIsHere = True Then
                                    disp3Elem(currentPos).komaIsHere = False
                                    currentPos = currentPos + 1
                                    disp3Elem(currentPos).komaIsHere = True
                                End If

                                If disp3Elem(token2Pos).token3IsHere = True Then
                                    disp3Elem(token3Pos).token3IsHere = False
                                    token3Pos = token3Pos + 1
                                    disp3Elem(token3Pos).token3IsHere = True
                                End If
                            End If


                        ' Token3 in lane 1. It can pass the motion to the koma, token1 or token2,
                        ' in that order of checks, with the last match winning.
                        Case 4
                            token3Pos = token3Pos + 1
                            If token3Pos > turnStepLimit Then token3Pos = 0
                            dispElem(token3PosOld).token3IsHere = False
                            dispElem(token3Pos).token3IsHere = True

                            If dispElem(token3Pos).komaIsHere = True And dispElem(token3Pos).token3IsHere = True Then
                                whichCharOnMotion = 1
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If


                            ' Meeting token1 hands the motion to token1 (value 2).
                            If dispElem(token3Pos).token1IsHere = True And dispElem(token3Pos).token3IsHere = True Then
                                whichCharOnMotion = 2
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If

                            If dispElem(token3Pos).token2IsHere = True And dispElem(token3Pos).token3IsHere = True Then
                                whichCharOnMotion = 3
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If


                            ' Token3 drops in under the same force limit, and Label25 names the
                            ' token that dropped.
                            If dispElem(token3Pos).token3IsHere = True And dispElem(token3Pos).holeIsHere = True And shotForce <= 3 Then
                                dispElem(token3Pos).token3IsHere = False
                                Label25.Text = "token3 hole in!!"
                                token3_holeIn = True
                                Timer1.Enabled = False
                            End If


                            ' Token3 warps to warp21Pos in lane 2, pushing token1, token2 and then
                            ' the koma if they are found on the arrival cell.
                            If shotForce <= 3 And dispElem(token3Pos).token3IsHere = True And dispElem(token3Pos).warpIsHere = True And newlyFromDifferentLane1 = False Then
                                isWarped = True
                                dispElem(token3Pos).token3IsHere = False
                                disp2Elem(warp21Pos).token3IsHere = True
                                token3Pos = warp21Pos
                                token3PosOld = token3Pos
                                komaLane = 2
                                newlyFromDifferentLane1 = True
                                ' In case that any token is originally there, warp them in the new lane too!
                                If disp2Elem(token3Pos).token1IsHere = True Then
                                    disp2Elem(token1Pos).token1IsHere = False
                                    token1Pos = token1Pos + 1
                                    disp2Elem(token1Pos).token1IsHere = True
                                End If
                                If disp2Elem(token3Pos).token2IsHere = True Then
                                    disp2Elem(token2Pos).token2IsHere = False
                                    token2Pos = token2Pos + 1
                                    disp2Elem(token2Pos).token2IsHere = True
                                End If

                                If disp2Elem(token3Pos).komaIsHere = True Then
                                    disp2Elem(currentPos).komaIsHere = False
                                    currentPos = currentPos + 1
                                    disp2Elem(currentPos).komaIsHere = True

                                End If

                            End If

                            ' Token3's exit to lane 3 at warp31Pos. It is blocked for the rest of
                            ' the tick once any warp has fired.
                            If shotForce <= 3 And dispElem(token3Pos).token3IsHere = True And dispElem(token3Pos).warp2IsHere = True And newlyFromDifferentLane1 = False Then
                                isWarped = True
                                dispElem(token3Pos).token3IsHere = False
                                disp3Elem(warp31Pos).token3IsHere = True
                                token3Pos = warp31Pos
                                token3PosOld = token3Pos
                                komaLane = 3
                                newlyFromDifferentLane1 = True
                                ' In case that any token is originally there, warp them in the new lane too!
                                If disp3Elem(token3Pos).token1IsHere = True Then
                                    ' Pieces on warp31Pos are pushed in the order token1, token2,
                                    ' koma.
                                    disp3Elem(token1Pos).token1IsHere = False
                                    token1Pos = token1Pos + 1
                                    disp3Elem(token1Pos).token1IsHere = True
                                End If

                                If disp3Elem(token3Pos).token2IsHere = True Then
                                    disp3Elem(token2Pos).token2IsHere = False
                                    token2Pos = token2Pos + 1
                                    disp3Elem(token2Pos).token2IsHere = True
                                End If
                                If disp3Elem(token3Pos).komaIsHere = True Then
                                    disp3Elem(currentPos).komaIsHere = False
                                    currentPos = currentPos + 1
                                    disp3Elem(currentPos).komaIsHere = True
                                End If


                            End If


                    End Select


                ' Lane 2 works on disp2Elem with turnStepLimit 23, so positions run 0 to 23 and 24
                ' wraps to 0. Lane 2 tests only warpIsHere, which leads back to lane 1 at
                ' warp11Pos; it has no warp2IsHere exit.
                Case 2
                    Select Case whichCharOnMotionCntrl
                        ' Koma in lane 2: the same advance, wrap and flag move as in lane 1,
                        ' applied to disp2Elem.
                        Case 1
                            currentPos = currentPos + 1
                            If currentPos > turnStepLimit Then currentPos = 0
                            disp2Elem(currentPosOld).komaIsHere = False
                            disp2Elem(currentPos).komaIsHere = True

                            ' Collision order for the koma is token1, token2, token3, and each
                            ' match multiplies the force, so the last match picks the next mover.
                            If disp2Elem(currentPos).komaIsHere = True And disp2Elem(currentPos).token1IsHere = True Then
                                whichCharOnMotion = 2
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If

                            If disp2Elem(currentPos).komaIsHere = True And disp2Elem(currentPos).token2IsHere = True Then
                                whichCharOnMotion = 3
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If


                            If disp2Elem(currentPos).komaIsHere = True And disp2Elem(currentPos).token3IsHere = True Then
                                whichCharOnMotion = 4

                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If

                            ' The koma warps from lane 2 to lane 1 at warp11Pos. komaLane becomes
                            ' 1 for the next tick, and komaLaneOfMe records it.
                            If shotForce <= 3 And disp2Elem(currentPos).komaIsHere = True And disp2Elem(currentPos).warpIsHere = True And newlyFromDifferentLane1 = False Then
                                isWarped = True
                                disp2Elem(currentPos).komaIsHere = False
                                dispElem(warp11Pos).komaIsHere = True
                                currentPos = warp11Pos
                                currentPosOld = currentPos
                                komaLane = 1

                                komaLaneOfMe = komaLane
                                newlyFromDifferentLane1 = True
                                ' In case that any token is originally there, warp them in the new lane too!

                                If dispElem(currentPos).token1IsHere = True Then
                                    ' Tokens already on warp11Pos in lane 1 are each pushed one
                                    ' index forward from their stored positions, in order 1, 2, 3.
                                    dispElem(token1Pos).token1IsHere = False
                                    token1Pos = token1Pos + 1
                                    dispElem(token1Pos).token1IsHere = True
                                End If

                                If dispElem(currentPos).token2IsHere = True Then
                                    dispElem(token2Pos).token2IsHere = False
                                    token2Pos = token2Pos + 1
                                    dispElem(token2Pos).token2IsHere = True
                                End If

                                If dispElem(currentPos).token3IsHere = True Then
                                    dispElem(token3Pos).token3IsHere = False
                                    token3Pos = token3Pos + 1
                                    dispElem(token3Pos).token3IsHere = True
                                End If
                            End If


                        Case 2

                            ' Token1 in lane 2: advance with the wrap to 0 at 24, moving its flag
                            ' in disp2Elem.
                            token1Pos = token1Pos + 1
                            If token1Pos > turnStepLimit Then token1Pos = 0
                            disp2Elem(token1PosOld).token1IsHere = False
                            disp2Elem(token1Pos).token1IsHere = True

                            ' Token1 passes the motion to the koma, token2 or token3, checked in
                            ' that order.
                            If disp2Elem(token1Pos).komaIsHere = True And disp2Elem(token1Pos).token1IsHere = True Then
                                whichCharOnMotion = 1
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If


                            If disp2Elem(token1Pos).token1IsHere = True And disp2Elem(token1Pos).token2IsHere = True Then
                                whichCharOnMotion = 3
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If

                            If disp2Elem(token1Pos).token1IsHere = True And disp2Elem(token1Pos).token3IsHere = True Then
                                whichCharOnMotion = 4
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If


                            ' Token1 drops into a lane 2 hole when force is 3 or less. The timer
                            ' stops after this tick.
                            If disp2Elem(token1Pos).token1IsHere = True And disp2Elem(token1Pos).holeIsHere = True And shotForce <= 3 Then
                                disp2Elem(token1Pos).token1IsHere = False
                                Label25.Text = "token1 hole in!!"
                                token1_holeIn = True
                                Timer1.Enabled = False

                            End If

                            ' Token1 warps back into lane 1 at warp11Pos. It pushes the koma,
                            ' token2 and token3 off the arrival cell in that order.
                            If shotForce <= 3 And disp2Elem(token1Pos).token1IsHere = True And disp2Elem(token1Pos).warpIsHere = True And newlyFromDifferentLane1 = False Then
                                isWarped = True
                                disp2Elem(token1Pos).token1IsHere = False
                                dispElem(warp11Pos).token1IsHere = True
                                token1Pos = warp11Pos
                                token1PosOld = token1Pos
                                komaLane = 1
                                newlyFromDifferentLane1 = True
                                ' In case that any token is originally there, warp them in the new lane too!
                                If dispElem(token1Pos).komaIsHere = True Then
                                    dispElem(currentPos).komaIsHere = False
                                    currentPos = currentPos + 1
                                    dispElem(currentPos).komaIsHere = True
                                End If
                                If dispElem(token1Pos).token2IsHere = True Then
                                    dispElem(token2Pos).token2IsHere = False
                                    token2Pos = token2Pos + 1
                                    dispElem(token2Pos).token2IsHere = True
                                End If
                                If dispElem(token1Pos).token3IsHere = True Then
                                    dispElem(token3Pos).token3IsHere = False
                                    token3Pos = token3Pos + 1
                                    dispElem(token3Pos).token3IsHere = True
                                End If

                            End If


                        Case 3

                            ' Token2 in lane 2: advance and wrap, then move its flag in disp2Elem.
                            token2Pos = token2Pos + 1
                            If token2Pos > turnStepLimit Then token2Pos = 0
                            disp2Elem(token2PosOld).token2IsHere = False
                            disp2Elem(token2Pos).token2IsHere = True

                            ' Token2 passes the motion to the koma, token1 or token3. The last
                            ' match in this order wins.
                            If disp2Elem(token2Pos).komaIsHere = True And disp2Elem(token2Pos).token2IsHere = True Then
                                whichCharOnMotion = 1
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If

                            If disp2Elem(token2Pos).token1IsHere = True And disp2Elem(token2Pos).token2IsHere = True Then
                                whichCharOnMotion = 2
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If

                            If disp2Elem(token2Pos).token3IsHere = True And disp2Elem(token2Pos).token2IsHere = True Then
                                whichCharOnMotion = 4
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If


                            ' Token2 drops into a lane 2 hole under the usual force limit of 3.
                            If disp2Elem(token2Pos).token2IsHere = True And disp2Elem(token2Pos).holeIsHere = True And shotForce <= 3 Then
                                disp2Elem(token2Pos).token2IsHere = False
                                Label25.Text = "token2 hole in!!"
                                token2_holeIn = True
                                Timer1.Enabled = False
                            End If

                            ' Token2 warps to lane 1 at warp11Pos. Arrival pushes are checked in
                            ' the order token1, koma, token3.
                            If shotForce <= 3 And disp2Elem(token2Pos).token2IsHere = True And disp2Elem(token2Pos).warpIsHere = True And newlyFromDifferentLane1 = False Then
                                isWarped = True
                                disp2Elem(token2Pos).token2IsHere = False
                                dispElem(warp11Pos).token2IsHere = True
                                token2Pos = warp11Pos
                                token2PosOld = token2Pos
                                komaLane = 1
                                newlyFromDifferentLane1 = True
                                ' In case that any token is originally there, warp them in the new lane too!

                                If dispElem(token2Pos).token1IsHere = True Then
                                    dispElem(token1Pos).token1IsHere = False
                                    token1Pos = token1Pos + 1
                                    dispElem(token1Pos).token1IsHere = True
                                End If


                                If dispElem(token2Pos).komaIsHere = True Then
                                    dispElem(currentPos).komaIsHere = False
                                    currentPos = currentPos + 1
                                    dispElem(currentPos).komaIsHere = True
                                End If

                                If dispElem(token2Pos).token3IsHere = True Then
                                    dispElem(token3Pos).token3IsHere = False
                                    token3Pos = token3Pos + 1
                                    dispElem(token3Pos).token3IsHere = True
                                End If
                            End If


                        Case 4
                            ' Token3 in lane 2: advance and wrap, then move its flag in disp2Elem.
                            token3Pos = token3Pos + 1
                            If token3Pos > turnStepLimit Then token3Pos = 0
                            disp2Elem(token3PosOld).token3IsHere = False
                            disp2Elem(token3Pos).token3IsHere = True

                            ' Token3 passes the motion to the koma, token1 or token2, in that
                            ' order.
                            If disp2Elem(token3Pos).komaIsHere = True And disp2Elem(token3Pos).token3IsHere = True Then
                                whichCharOnMotion = 1
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If


                            If disp2Elem(token3Pos).token1IsHere = True And disp2Elem(token3Pos).token3IsHere = True Then
                                whichCharOnMotion = 2
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If

                            If disp2Elem(token3Pos).token3IsHere = True And disp2Elem(token3Pos).token2IsHere = True Then
                                whichCharOnMotion = 3
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If


                            ' Token3 drops into a lane 2 hole under the usual force limit.
                            If disp2Elem(token3Pos).token3IsHere = True And disp2Elem(token3Pos).holeIsHere = True And shotForce <= 3 Then
                                disp2Elem(token3Pos).token3IsHere = False
                                Label25.Text = "token3 hole in!!"
                                token3_holeIn = True
                                Timer1.Enabled = False
                            End If

                            ' Token3 warps to lane 1 at warp11Pos, pushing token1, token2 and then
                            ' the koma off the arrival cell.
                            If shotForce <= 3 And disp2Elem(token3Pos).token3IsHere = True And disp2Elem(token3Pos).warpIsHere = True And newlyFromDifferentLane1 = False Then
                                isWarped = True
                                disp2Elem(token3Pos).token3IsHere = False
                                dispElem(warp11Pos).token3IsHere = True
                                token3Pos = warp11Pos
                                token3PosOld = token3Pos
                                komaLane = 1
                                newlyFromDifferentLane1 = True
                                ' In case that any token is originally there, warp them in the new lane too!
                                If dispElem(token3Pos).token1IsHere = True Then
                                    dispElem(token1Pos).token1IsHere = False
                                    token1Pos = token1Pos + 1
                                    dispElem(token1Pos).token1IsHere = True
                                End If

                                If dispElem(token3Pos).token2IsHere = True Then
                                    dispElem(token2Pos).token2IsHere = False
                                    token2Pos = token2Pos + 1
                                    dispElem(token2Pos).token2IsHere = True
                                End If

                                If dispElem(token3Pos).komaIsHere = True Then
                                    dispElem(currentPos).komaIsHere = False
                                    currentPos = currentPos + 1
                                    dispElem(currentPos).komaIsHere = True
                                End If
                            End If


                    End Select


                ' Lane 3 works on disp3Elem with turnStepLimit 15, so cells run 0 to 15. Its only
                ' exit is warpIsHere, which leads to lane 2 at warp21Pos, the same arrival cell
                ' that lane 1's first exit uses.
                Case 3
                    Select Case whichCharOnMotionCntrl
                        Case 1
                            ' Koma in lane 3: advance, wrap 16 to 0, and move the flag within
                            ' disp3Elem.
                            currentPos = currentPos + 1
                            If currentPos > turnStepLimit Then currentPos = 0
                            disp3Elem(currentPosOld).komaIsHere = False
                            disp3Elem(currentPos).komaIsHere = True


                            ' Koma collisions in lane 3 follow the lane 1 order: token1, token2,
                            ' token3.
                            If disp3Elem(currentPos).komaIsHere = True And disp3Elem(currentPos).token1IsHere = True Then
                                whichCharOnMotion = 2
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If

                            If disp3Elem(currentPos).komaIsHere = True And disp3Elem(currentPos).token2IsHere = True Then
                                whichCharOnMotion = 3
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If


                            If disp3Elem(currentPos).komaIsHere = True And disp3Elem(currentPos).token3IsHere = True Then
                                whichCharOnMotion = 4

                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If

                            ' The koma warps to lane 2 at warp21Pos and komaLaneOfMe records lane
                            ' 2.
                            If shotForce <= 3 And disp3Elem(currentPos).komaIsHere = True And disp3Elem(currentPos).warpIsHere = True And newlyFromDifferentLane1 = False Then
                                isWarped = True
                                disp3Elem(currentPos).komaIsHere = False
                                disp2Elem(warp21Pos).komaIsHere = True
                                currentPos = warp21Pos
                                currentPosOld = currentPos
                                komaLane = 2

                                komaLaneOfMe = komaLane
                                newlyFromDifferentLane1 = True

                                ' In case that any token is originally there, warp them in the new lane too!

                                If disp2Elem(currentPos).token1IsHere = True Then
                                    ' Tokens found on warp21Pos are pushed one index forward,
                                    ' token1 first.
                                    disp2Elem(token1Pos).token1IsHere = False
                                    token1Pos = token1Pos + 1
                                    disp2Elem(token1Pos).token1IsHere = True
                                End If

                                If disp2Elem(currentPos).token2IsHere = True Then
                                    disp2Elem(token2Pos).token2IsHere = False
                                    token2Pos = token2Pos + 1
                                    disp2Elem(token2Pos).token2IsHere = True
                                End If

                                If disp2Elem(currentPos).token3IsHere = True Then
                                    disp2Elem(token3Pos).token3IsHere = False
                                    token3Pos = token3Pos + 1
                                    disp2Elem(token3Pos).token3IsHere = True
                                End If

                            End If

                        Case 2
                            ' Token1 in lane 3: advance and wrap in disp3Elem.
                            token1Pos = token1Pos + 1
                            If token1Pos > turnStepLimit Then token1Pos = 0
                            disp3Elem(token1PosOld).token1IsHere = False
                            disp3Elem(token1Pos).token1IsHere = True

                            ' Token1 passes the motion to the koma, token2 or token3, and a later
                            ' match overrides an earlier one.
                            If disp3Elem(token1Pos).komaIsHere = True And disp3Elem(token1Pos).token1IsHere = True Then
                                whichCharOnMotion = 1
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If


                            If disp3Elem(token1Pos).token1IsHere = True And disp3Elem(token1Pos).token2IsHere = True Then
                                whichCharOnMotion = 3
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If

                            If disp3Elem(token1Pos).token1IsHere = True And disp3Elem(token1Pos).token3IsHere = True Then
                                whichCharOnMotion = 4
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If

                            ' Token1 drops into a lane 3 hole under the usual force limit.
                            If disp3Elem(token1Pos).token1IsHere = True And disp3Elem(token1Pos).holeIsHere = True And shotForce <= 3 Then
                                disp3Elem(token1Pos).token1IsHere = False
                                Label25.Text = "token1 hole in!!"
                                token1_holeIn = True
                                Timer1.Enabled = False

                            End If

                            ' Token1 warps from lane 3 to lane 2 at warp21Pos, pushing the koma,
                            ' token2 and token3 in that order.
                            If shotForce <= 3 And disp3Elem(token1Pos).token1IsHere = True And disp3Elem(token1Pos).warpIsHere = True And newlyFromDifferentLane1 = False Then
                                isWarped = True
                                disp3Elem(token1Pos).token1IsHere = False
                                disp2Elem(warp21Pos).token1IsHere = True
                                token1Pos = warp21Pos
                                token1PosOld = token1Pos
                                komaLane = 2

                                newlyFromDifferentLane1 = True
                                ' In case that any token is originally there, warp them in the new lane too!

                                If disp2Elem(token1Pos).komaIsHere = True Then
                                    disp2Elem(currentPos).komaIsHere = False
                                    currentPos = currentPos + 1
                                    disp2Elem(currentPos).komaIsHere = True
                                End If

                                If disp2Elem(token1Pos).token2IsHere = True Then
                                    disp2Elem(token2Pos).token2IsHere = False
                                    token2Pos = token2Pos + 1
                                    disp2Elem(token2Pos).token2IsHere = True
                                End If

                                If disp2Elem(token1Pos).token3IsHere = True Then
                                    disp2Elem(token3Pos).token3IsHere = False
                                    token3Pos = token3Pos + 1
                                    disp2Elem(token3Pos).token3IsHere = True
                                End If
                            End If

                        Case 3
                            ' Token2 in lane 3: advance and wrap in disp3Elem.
                            token2Pos = token2Pos + 1
                            If token2Pos > turnStepLimit Then token2Pos = 0
                            disp3Elem(token2PosOld).token2IsHere = False
                            disp3Elem(token2Pos).token2IsHere = True

                            ' Token2 passes the motion to the koma, token1 or token3, in that
                            ' order.
                            If disp3Elem(token2Pos).komaIsHere = True And disp3Elem(token2Pos).token2IsHere = True Then
                                whichCharOnMotion = 1
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If


                            If disp3Elem(token2Pos).token1IsHere = True And disp3Elem(token2Pos).token2IsHere = True Then
                                whichCharOnMotion = 2
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If
                            If disp3Elem(token2Pos).token3IsHere = True And disp3Elem(token2Pos).token2IsHere = True Then
                                whichCharOnMotion = 4
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If

                            ' Token2 drops into a lane 3 hole under the usual force limit.
                            If disp3Elem(token2Pos).token2IsHere = True And disp3Elem(token2Pos).holeIsHere = True And shotForce <= 3 Then
                                disp3Elem(token2Pos).token2IsHere = False
                                Label25.Text = "token2 hole in!!"
                                token2_holeIn = True
                                Timer1.Enabled = False
                            End If

                            ' Token2 warps from lane 3 to lane 2. Arrival pushes are checked in
                            ' the order koma, token1, token3.
                            If shotForce <= 3 And disp3Elem(token2Pos).token2IsHere = True And disp3Elem(token2Pos).warpIsHere = True And newlyFromDifferentLane1 = False Then
                                isWarped = True
                                disp3Elem(token2Pos).token2IsHere = False
                                disp2Elem(warp21Pos).token2IsHere = True
                                token2Pos = warp21Pos
                                token2PosOld = token2Pos
                                komaLane = 2
                                newlyFromDifferentLane1 = True
                                ' In case that any token is originally there, warp them in the new lane too!

                                If disp2Elem(token2Pos).komaIsHere = True Then
                                    disp2Elem(currentPos).komaIsHere = False
                                    currentPos = currentPos + 1
                                    disp2Elem(currentPos).komaIsHere = True
                                End If

                                If disp2Elem(token2Pos).token1IsHere = True Then
                                    disp2Elem(token1Pos).token1IsHere = False
                                    token1Pos = token1Pos + 1
                                    disp2Elem(token1Pos).token1IsHere = True
                                End If

                                If disp2Elem(token2Pos).token3IsHere = True Then
                                    disp2Elem(token3Pos).token3IsHere = False
                                    token3Pos = token3Pos + 1
                                    disp2Elem(token3Pos).token3IsHere = True
                                End If
                            End If

                        Case 4
                            ' Token3 in lane 3: advance and wrap in disp3Elem.
                            token3Pos = token3Pos + 1
                            If token3Pos > turnStepLimit Then token3Pos = 0
                            disp3Elem(token3PosOld).token3IsHere = False
                            disp3Elem(token3Pos).token3IsHere = True

                            ' Token3 passes the motion to the koma, token1 or token2.
                            If disp3Elem(token3Pos).komaIsHere = True And disp3Elem(token3Pos).token3IsHere = True Then
                                whichCharOnMotion = 1
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If


                            If disp3Elem(token3Pos).token1IsHere = True And disp3Elem(token3Pos).token3IsHere = True Then
                                whichCharOnMotion = 2
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If


                            If disp3Elem(token3Pos).token3IsHere = True And disp3Elem(token3Pos).token2IsHere = True Then
                                whichCharOnMotion = 3
                                shotForce = shotForce * recoilFactor
                                komaIsHit = True
                            End If


                            ' Token3 drops into a lane 3 hole under the usual force limit.
                            If disp3Elem(token3Pos).token3IsHere = True And disp3Elem(token3Pos).holeIsHere = True And shotForce <= 3 Then
                                disp3Elem(token3Pos).token3IsHere = False
                                Label25.Text = "token3 hole in!!"
                                token3_holeIn = True
                                Timer1.Enabled = False
                            End If

                            ' Token3 warps from lane 3 to lane 2. Arrival pushes are checked in
                            ' the order koma, token2, token1.
                            If shotForce <= 3 And disp3Elem(token3Pos).token3IsHere = True And disp3Elem(token3Pos).warpIsHere = True And newlyFromDifferentLane1 = False Then
                                isWarped = True
                                disp3Elem(token3Pos).token3IsHere = False
                                disp2Elem(warp21Pos).token3IsHere = True
                                token3Pos = warp21Pos
                                token3PosOld = token3Pos
                                komaLane = 2
                                newlyFromDifferentLane1 = True
                                ' In case that any token is originally there, warp them in the new lane too!

                                If disp2Elem(token3Pos).komaIsHere = True Then
                                    disp2Elem(currentPos).komaIsHere = False
                                    currentPos = currentPos + 1
                                    disp2Elem(currentPos).komaIsHere = True

                                End If
                                If disp2Elem(token3Pos).token2IsHere = True Then
                                    disp2Elem(token2Pos).token2IsHere = False
                                    token2Pos = token2Pos + 1
                                    disp2Elem(token2Pos).token2IsHere = True
                                End If
                                If disp2Elem(token3Pos).token1IsHere = True Then
                                    disp2Elem(token1Pos).token1IsHere = False
                                    token1Pos = token1Pos + 1
                                    disp2Elem(token1Pos).token1IsHere = True
                                End If

                            End If
                    End Select


            End Select

            ' remnantForceAfterBump drops by one on every moving tick, whatever happened in the
            ' lanes. This handler does not read it.
            remnantForceAfterBump = remnantForceAfterBump - 1

            ' After a hit, shotForce loses recoilFactor - 1 on top of the usual 1. Because
            ' komaIsHit is not reset in this handler, every later moving tick takes this extra
            ' amount once any collision has set it. For example, with shotForce 10 and
            ' recoilFactor 2, a collision makes it 20, this line subtracts 1 and the next line
            ' another 1, leaving 18.
            If komaIsHit = True Then shotForce = shotForce - (recoilFactor - 1)


            ' Each moving tick costs one unit. A shot of force 5 with no hits moves on ticks
            ' starting at 5, 4, 3, 2 and 1, which is five cells, and stops when the next tick
            ' finds 0. Holes and warps can catch the piece only on the last three of those cells.
            shotForce = shotForce - 1


        Else

            ' The force is spent, so stop the timer. The tail below still runs once on this tick.
            Timer1.Enabled = False
        End If

        ' Sync every Old field to its current position so the next tick clears the cell each piece
        ' holds now. Warps already set the mover's Old field, but pieces pushed aside at a warp
        ' arrival get theirs synced only here.
        currentPosOld = currentPos
        token1PosOld = token1Pos
        token2PosOld = token2Pos
        token3PosOld = token3Pos

        ' The warp guards last a single tick. Clearing them lets a piece that just arrived warp
        ' again on a later tick if it lands on a matching cell. The Lane2 and Lane3 flags are
        ' reset here but are never set in this handler.
        newlyFromDifferentLane1 = False
        newlyFromDifferentLane2 = False
        newlyFromDifferentLane3 = False
        ' Redraw from the updated flags. This runs on every tick, including the one that disables
        ' the timer.
        pictureRefresh()
    End Sub

End Class
