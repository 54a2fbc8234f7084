''' <summary>
''' Scores a 15×15 board position for two sides: first for the stone value z, then for the other
''' value. It finds every straight run of own stones in four directions and weights each run by its
''' length and by the empty-or-own room around it. Score walks the board cell by cell and scores
''' each run head on the spot into Score0 and the counters. Groups with enough room go into the
''' per-direction lists Hen, Su, Pie and Na, which are then sorted line by line so that neighbouring
''' groups split by a one- or two-cell gap reach DisScore. DisScore adds scores for these split
''' patterns and takes back counters the run scoring already gave. The lists and the scratch value
''' ChT are fields shared by both passes and are cleared at the end of each pass.
''' </summary>
Public Class ScoreMeta
    Inherits Score
    ''' <summary>
    ''' Horizontal groups: one entry per run head along a row whose run plus room spans at least
    ''' five cells, appended in row-major scan order.
    ''' </summary>
    Dim Hen As New List(Of ChessType)
    ''' <summary>
    ''' Vertical groups, filled the same way, with the head as the topmost stone of the run.
    ''' </summary>
    Dim Su As New List(Of ChessType)
    ''' <summary>
    ''' Anti-diagonal groups whose runs go up and to the right; the head is the run's lower-left
    ''' stone.
    ''' </summary>
    Dim Pie As New List(Of ChessType)
    ''' <summary>
    ''' Main-diagonal groups whose runs go down and to the right from the head.
    ''' </summary>
    Dim Na As New List(Of ChessType)
    ''' <summary>
    ''' Scratch value filled before each Add; because ChessType is a Structure, each Add stores a
    ''' copy, so reusing ChT does not alter entries already in the lists.
    ''' </summary>
    Dim ChT As New ChessType

    ''' <summary>
    ''' Expects npos indexed (row, column) over 0 to 14, with 0 for an empty cell and z for own
    ''' stones; any other nonzero value acts as a blocking stone. Pass 0 scores z and writes
    ''' ScoreMe; pass 1 scores the swapped value and writes ScoreEnemy. HaveElink4 is only ever set
    ''' to True here, so the caller's value stands when no opponent four is found. The 23 own and 23
    ''' opponent counters are appended to lstLink and lstElink after both passes.
    ''' </summary>
    Sub Score(ByRef lstLink As List(Of Byte), ByRef lstElink As List(Of Byte), ByVal z As Byte, ByVal npos( , ) As Byte, ByRef ScoreMe As Long, ByRef ScoreEnemy As Long, ByRef HaveElink4 As Boolean)
        ' Own-side counters: LinkN counts runs of N stones with room on both sides, the W forms
        ' count runs with one side closed, and the D1/D2 forms count split patterns with a gap of
        ' one or two cells, tallied by DisScore.
        Dim Link1 As Byte = 0
        Dim Link2 As Byte = 0
        Dim Link3 As Byte = 0
        Dim Link4 As Byte = 0
        Dim Link5 As Byte = 0
        Dim Link1W As Byte = 0
        Dim Link2W As Byte = 0
        Dim Link3W As Byte = 0
        Dim link4W As Byte = 0
        Dim Link2D1 As Byte = 0
        Dim Link3D1 As Byte = 0
        Dim Link2WD1 As Byte = 0
        Dim Link2D2 As Byte = 0
        Dim Link3D2 As Byte = 0
        Dim Link2WD2 As Byte = 0

        ' Opponent-side copies of the counters above, incremented only while intTurn is 1.
        Dim Elink1 As Byte = 0
        Dim Elink2 As Byte = 0
        Dim Elink3 As Byte = 0
        Dim Elink4 As Byte = 0
        Dim Elink5 As Byte = 0
        Dim Elink1W As Byte = 0
        Dim Elink2W As Byte = 0
        Dim Elink3W As Byte = 0
        Dim ELink4W As Byte = 0
        Dim ELink2D1 As Byte = 0
        Dim ELink3D1 As Byte = 0
        Dim ELink2WD1 As Byte = 0
        Dim ELink2D2 As Byte = 0
        Dim ELink3D2 As Byte = 0
        Dim ELink2WD2 As Byte = 0

        ' Counters for split patterns named by their group sizes; only DisScore changes them,
        ' through its ByRef arguments.
        Dim link3D1_1W As Byte = 0
        Dim Elink3D1_1W As Byte = 0
        Dim link3D1_2W As Byte = 0
        Dim Elink3D1_2W As Byte = 0
        Dim link4D1_22WW As Byte = 0
        Dim Elink4D1_22WW As Byte = 0
        Dim link4D1_22W As Byte = 0
        Dim Elink4D1_22W As Byte = 0
        Dim link4D1_22 As Byte = 0
        Dim Elink4D1_22 As Byte = 0
        Dim link4D1_1W As Byte = 0
        Dim Elink4D1_1W As Byte = 0
        Dim link4D1_3W As Byte = 0
        Dim Elink4D1_3W As Byte = 0
        Dim Link4D1_13 As Byte = 0
        Dim ELink4D1_13 As Byte = 0

        ' Scan position; both start at 0 and are advanced by hand at the end of each cell, not by
        ' the For counter.
        Dim CurrentRow As Short
        Dim CurrentCol As Short

        ' Per-stone measurements for the four directions: CB is the number of extra own stones
        ' after the head, L and R are the empty-or-own room before the head and after the run.
        ' They are reset after every own stone.
        Dim HenCB As Byte = 0
        Dim SuCB As Byte = 0
        Dim PieCB As Byte = 0
        Dim NaCB As Byte = 0
        Dim HenL As Byte = 0
        Dim HenR As Byte = 0
        Dim SuL As Byte = 0
        Dim SuR As Byte = 0
        Dim PieL As Byte = 0
        Dim PieR As Byte = 0
        Dim NaL As Byte = 0
        Dim NaR As Byte = 0

        ' HaveNeat is set when the current stone heads a run in at least one direction. Score0 is
        ' the running score of the current pass.
        Dim HaveNeat As Boolean = False
        Dim Score0 As Long

        ' Holds each line's groups at its front during grouping. It is never cleared, so older
        ' entries sit behind the current J entries and are not read again, since only indices
        ' below J are used.
        Dim lstOneScorePaiXing As New List(Of ChessType)
        Dim intTurn As Byte = 0   '当前轮到谁计算
        ' J counts the groups moved to the front of lstOneScorePaiXing for the current line; K
        ' indexes pairs among them.
        Dim J As Short = 0
        Dim K As Short
        ' Describe the pair passed to DisScore: first group's CB, second group's CB, room before
        ' the first group and room after the second.
        Dim CBFirst, CBSecond, CBLPosFirst, CBRPosFirst As Short
        ' Set when a pair is scored, so that the next pair, which would reuse the same group, is
        ' skipped.
        Dim HaveJump As Boolean = False
        ' Pass 0 uses z as given; pass 1 runs after z has been swapped between 1 and 2 at the end
        ' of pass 0.
        For intTurn = 0 To 1
            Dim intChessUG As Short
            ' Visits all 225 cells in row-major order; the cell comes from CurrentRow and
            ' CurrentCol, which wrap after column 14.
            For intChessUG = 0 To 224
                ' Only own stones are examined; empty and opposing cells just advance the
                ' position.
                If npos(CurrentRow, CurrentCol) = z Then

                    ' The stone heads a horizontal run only if the cell to its left is off the
                    ' board or not own, so each run is measured once, from its leftmost stone.
                    If CurrentCol = 0 OrElse npos(CurrentRow, CurrentCol - 1) <> z Then
                        HaveNeat = True
                        Dim p As Byte = 1
                        ' L walks left up to six cells, counting empty or own cells, and stops at
                        ' an opposing stone or the edge. The cell next to the head is never own,
                        ' so L is 0 whenever that cell is blocked.
                        For p = 1 To 6
                            If CurrentCol - p < 0 OrElse (npos(CurrentRow, CurrentCol - p) <> z AndAlso npos(CurrentRow, CurrentCol - p) <> 0) Then
                                Exit For
                            End If
                            HenL += 1
                        Next

                        Dim q As Byte = 1
                        ' CB counts consecutive own stones right of the head, capped at four, so
                        ' CB = 4 means five in a row.
                        For q = 1 To 4
                            If CurrentCol + q > 14 OrElse npos(CurrentRow, CurrentCol + q) <> z Then
                                Exit For
                            End If
                            HenCB += 1
                        Next

                        Dim r As Byte = 1
                        ' R counts empty or own cells past the run's last stone, up to six,
                        ' stopping at an opposing stone; cells beyond column 14 are not counted.
                        For r = 1 To 6
                            If CurrentCol + r > 14 Then
                                Exit For
                            End If
                            If CurrentCol + HenCB + r <= 14 Then
                                If npos(CurrentRow, CurrentCol + HenCB + r) <> z AndAlso npos(CurrentRow, CurrentCol + HenCB + r) <> 0 Then
                                    Exit For
                                End If
                                HenR += 1
                            End If
                        Next

                        ' Only groups whose run (CB + 1 stones) plus room covers at least five
                        ' cells are kept for gap pairing. Example: two own stones with an opposing
                        ' stone on the left and one empty cell then an opposing stone on the right
                        ' give L = 0, CB = 1, R = 1, a total of 2, so the group is dropped.
                        If HenCB + HenL + HenR >= 4 Then
                            ChT.L = HenL
                            ChT.R = HenR
                            ChT.CB = HenCB
                            ChT.headK = CurrentRow  '关键是记录棋组首个子的row、col（row优势坐标），以备不时之需
                            ChT.headJ = CurrentCol
                            Hen.Add(ChT)
                        End If

                    End If

                    ' Same measurement down the column: the head is the topmost stone, L looks up,
                    ' and CB and R look down.
                    If CurrentRow = 0 OrElse npos(CurrentRow - 1, CurrentCol) <> z Then
                        HaveNeat = True
                        Dim p As Byte = 1
                        For p = 1 To 6
                            If CurrentRow - p < 0 OrElse (npos(CurrentRow - p, CurrentCol) <> z AndAlso npos(CurrentRow - p, CurrentCol) <> 0) Then
                                Exit For
                            End If
                            SuL += 1
                        Next

                        Dim q As Byte = 1
                        For q = 1 To 4
                            If CurrentRow + q > 14 OrElse npos(CurrentRow + q, CurrentCol) <> z Then
                                Exit For
                            End If
                            SuCB += 1
                        Next

                        Dim r As Byte = 1
                        For r = 1 To 6
                            If CurrentRow + r > 14 Then
                                Exit For
                            End If
                            If CurrentRow + SuCB + r <= 14 Then
                                If npos(CurrentRow + SuCB + r, CurrentCol) <> z AndAlso npos(CurrentRow + SuCB + r, CurrentCol) <> 0 Then
                                    Exit For
                                End If
                                SuR += 1
                            End If
                        Next

                        If SuCB + SuL + SuR >= 4 Then
                            ChT.L = SuL
                            ChT.R = SuR
                            ChT.CB = SuCB
                            ChT.headK = CurrentRow
                            ChT.headJ = CurrentCol
                            Su.Add(ChT)
                            ' Resets the scratch value; every field is assigned again before the
                            ' next Add, so the other directions do not rely on this reset.
                            ChT = New ChessType
                        End If
                    End If

                    ' Anti-diagonal: the head is the stone whose lower-left neighbour is off the
                    ' board or not own; L walks down-left, and CB and R walk up-right.
                    If CurrentRow = 14 OrElse CurrentCol = 0 OrElse npos(CurrentRow + 1, CurrentCol - 1) <> z Then
                        HaveNeat = True
                        Dim p As Byte = 1
                        For p = 1 To 6
                            If CurrentRow + p > 14 OrElse CurrentCol - p < 0 OrElse (npos(CurrentRow + p, CurrentCol - p) <> z AndAlso npos(CurrentRow + p, CurrentCol - p) <> 0) Then
                                Exit For
                            End If
                            PieL += 1
                        Next

                        Dim q As Byte = 1
                        For q = 1 To 4
                            If CurrentCol + q > 14 OrElse CurrentRow - q < 0 OrElse npos(CurrentRow - q, CurrentCol + q) <> z Then
                                Exit For
                            End If
                            PieCB += 1
                        Next

                        Dim r As Byte = 1
                        For r = 1 To 6
                            ' Stops when the step from the head or the step past the run leaves
                            ' the board, or when an opposing stone is reached.
                            If CurrentCol + r > 14 OrElse CurrentRow - r < 0 OrElse CurrentRow - PieCB - r < 0 OrElse CurrentCol + PieCB + r > 14 OrElse (npos(CurrentRow - PieCB - r, CurrentCol + PieCB + r) <> z AndAlso npos(CurrentRow - PieCB - r, CurrentCol + PieCB + r) <> 0) Then
                                Exit For
                            End If
                            PieR += 1
                        Next

                        If PieCB + PieL + PieR >= 4 Then
                            ChT.L = PieL
                            ChT.R = PieR
                            ChT.CB = PieCB
                            ChT.headK = CurrentRow
                            ChT.headJ = CurrentCol
                            Pie.Add(ChT)
                        End If
                    End If

                    ' Main diagonal: the head's upper-left neighbour is off the board or not own;
                    ' L walks up-left, and CB and R walk down-right.
                    If CurrentRow = 0 OrElse CurrentCol = 0 OrElse npos(CurrentRow - 1, CurrentCol - 1) <> z Then
                        HaveNeat = True
                        Dim p As Byte = 1
                        For p = 1 To 6
                            If CurrentRow - p < 0 OrElse CurrentCol - p < 0 OrElse (npos(CurrentRow - p, CurrentCol - p) <> z AndAlso npos(CurrentRow - p, CurrentCol - p) <> 0) Then
                                Exit For
                            End If
                            NaL += 1   'DuoYuan方向倒序=Left
                        Next

                        Dim q As Byte = 1
                        For q = 1 To 4
                            If CurrentCol + q > 14 OrElse CurrentRow + q > 14 OrElse npos(CurrentRow + q, CurrentCol + q) <> z Then
                                Exit For
                            End If
                            NaCB += 1
                        Next

                        Dim r As Byte = 1
                        For r = 1 To 6
                            If CurrentCol + r > 14 OrElse CurrentRow + r > 14 OrElse CurrentRow + NaCB + r > 14 OrElse CurrentCol + NaCB + r > 14 OrElse (npos(CurrentRow + NaCB + r, CurrentCol + NaCB + r) <> z AndAlso npos(CurrentRow + NaCB + r, CurrentCol + NaCB + r) <> 0) Then
                                Exit For
                            End If
                            NaR += 1     'DuoYuan方向正序=Right
                        Next

                        If NaCB + NaL + NaR >= 4 Then
                            ChT.L = NaL
                            ChT.R = NaR
                            ChT.CB = NaCB
                            ChT.headK = CurrentRow
                            ChT.headJ = CurrentCol
                            Na.Add(ChT)
                        End If

                    End If

                    ' Scores the run in each direction where this stone is a head, adding to
                    ' Score0 and raising one counter per direction for the side of this pass.
                    If HaveNeat Then
                        Dim ChessTypeScore As Byte = 0
                        ' A direction where the stone is not a head keeps CB, L and R at 0,
                        ' matches no case below and adds nothing.
                        For ChessTypeScore = 0 To 3    ' 0Hen 1Su 2Pie 3Na
                            Dim L1NOB As Byte
                            Dim B As Byte
                            Dim R1NOB As Byte
                            Select Case ChessTypeScore
                                Case 0
                                    L1NOB = HenL
                                    R1NOB = HenR
                                    B = HenCB
                                Case 1
                                    L1NOB = SuL
                                    R1NOB = SuR
                                    B = SuCB
                                Case 2
                                    L1NOB = PieL
                                    R1NOB = PieR
                                    B = PieCB
                                Case 3
                                    L1NOB = NaL
                                    R1NOB = NaR
                                    B = NaCB
                            End Select
                            ' Each run length needs L + R of at least 4 − B to score, the same
                            ' five-cell threshold used for the lists; a side with no room gives
                            ' the W form. Example: three own stones with two empty cells on each
                            ' side give B = 2 and L + R = 4 with both sides nonzero, so Link3 and
                            ' conCB4. With the left blocked by an opposing stone, L + R = 2, which
                            ' gives Link3W and 80.
                            Select Case B  '成型数值评估
                                Case 0  'Combo=0表示第一粒子 没有任何B
                                    Select Case L1NOB + R1NOB
                                        Case Is > 4
                                            If L1NOB = 0 OrElse R1NOB = 0 Then
                                                ' A lone stone with one closed side only adds to the
                                                ' count, not to the score.
                                                Score0 += 0
                                                If intTurn = 0 Then
                                                    Link1W += 1
                                                Else
                                                    Elink1W += 1
                                                End If
                                            Else
                                                Score0 += 10
                                                If intTurn = 0 Then
                                                    Link1 += 1
                                                Else
                                                    Elink1 += 1
                                                End If
                                            End If
                                        Case 4
                                            Score0 += 0
                                            If intTurn = 0 Then
                                                Link1W += 1
                                            Else
                                                Elink1W += 1
                                            End If
                                    End Select

                                ' Two stones: open on both sides with L + R above 3 gives Link2
                                ' and 100; L + R of exactly 3, or a closed side, gives Link2W and
                                ' 10.
                                Case 1
                                    Select Case L1NOB + R1NOB
                                        Case Is > 3
                                            If L1NOB = 0 OrElse R1NOB = 0 Then
                                                Score0 += 10
                                                If intTurn = 0 Then
                                                    Link2W += 1
                                                Else
                                                    Elink2W += 1
                                                End If
                                            Else
                                                Score0 += 100
                                                If intTurn = 0 Then
                                                    Link2 += 1
                                                Else
                                                    Elink2 += 1
                                                End If
                                            End If
                                        Case 3
                                            Score0 += 10
                                            If intTurn = 0 Then
                                                Link2W += 1
                                            Else
                                                Elink2W += 1
                                            End If
                                    End Select

                                ' Three stones: the closed form scores 80; the open form needs L +
                                ' R above 2 and adds conCB4 rather than a literal.
                                Case 2
                                    Select Case L1NOB + R1NOB
                                        Case Is > 2
                                            If L1NOB = 0 OrElse R1NOB = 0 Then
                                                Score0 += 80
                                                If intTurn = 0 Then
                                                    Link3W += 1
                                                Else
                                                    Elink3W += 1
                                                End If
                                            Else
                                                Score0 += conCB4
                                                If intTurn = 0 Then
                                                    Link3 += 1
                                                Else
                                                    Elink3 += 1
                                                End If
                                            End If
                                        Case 2
                                            Score0 += 80
                                            If intTurn = 0 Then
                                                Link3W += 1
                                            Else
                                                Elink3W += 1
                                            End If
                                    End Select

                                ' Four stones need only L + R of 1, since the run plus one empty
                                ' cell already spans five. With room on both sides the run scores
                                ' 10000; with a closed side it scores 180.
                                Case 3
                                    Select Case L1NOB + R1NOB
                                        Case Is > 1
                                            If L1NOB = 0 OrElse R1NOB = 0 Then
                                                Score0 += 180
                                                If intTurn = 0 Then
                                                    link4W += 1
                                                Else
                                                    ELink4W += 1
                                                End If
                                            Else
                                                Score0 += 10000
                                                If intTurn = 0 Then
                                                    Link4 += 1
                                                Else
                                                    Elink4 += 1
                                                End If
                                            End If
                                        Case 1
                                            Score0 += 180
                                            If intTurn = 0 Then
                                                link4W += 1
                                            Else
                                                ELink4W += 1
                                            End If
                                    End Select

                                ' Five in a row scores 100000, whatever room is around it.
                                Case 4
                                    Score0 += 100000
                                    If intTurn = 0 Then
                                        Link5 += 1
                                    Else
                                        Elink5 += 1
                                    End If

                            End Select

                        Next
                    End If
                    ' All per-stone measurements are reset here because the loops above add to
                    ' them; without this, one stone's counts would carry into the next.
                    HaveNeat = False
                    HenCB = 0
                    SuCB = 0
                    PieCB = 0
                    NaCB = 0
                    HenL = 0
                    HenR = 0
                    SuL = 0
                    SuR = 0
                    PieL = 0
                    PieR = 0
                    NaL = 0
                    NaR = 0
                End If
                ' Row-major advance: after column 14 the scan moves to column 0 of the next row.
                CurrentCol += 1
                If CurrentCol > 14 Then
                    CurrentCol = 0
                    CurrentRow += 1
                End If
            Next

            ' Gap pairing needs at least two horizontal groups; a single entry is left in Hen and
            ' removed by the Clear at the end of the pass.
            If Hen IsNot Nothing AndAlso Hen.Count > 1 Then
                Dim t As Byte = 0
                ' Each t is one row, and every row is visited, so Hen is empty after this loop.
                For t = 0 To 14
                    ' Walking Hen backwards and inserting at index 0 leaves the row's groups at
                    ' the front of lstOneScorePaiXing in ascending column order, because Hen was
                    ' filled in scan order.
                    For M As SByte = Hen.Count - 1 To 0 Step -1
                        If Hen(M).headK = t Then
                            lstOneScorePaiXing.Insert(0, Hen(M))  '排序
                            ' J counts this line's groups, which occupy indices 0 to J − 1.
                            J += 1
                            Hen.RemoveAt(M)
                        End If
                    Next
                    ' A line needs two groups before any gap can be scored.
                    If J >= 2 Then
                        For K = 0 To J - 2
                            Dim M1, M2 As Byte
                            ' When the previous pair was scored, this pair would reuse its second
                            ' group, so it is skipped and the flag cleared.
                            If HaveJump Then
                                HaveJump = False
                                Continue For
                            End If
                            ' M1 is the number of cells between the last stone of group K and the
                            ' head of group K+1. Example: heads at columns 3 and 6 with CB = 1 for
                            ' the first give 6 − 1 − 3 − 1 = 1 empty cell, at column 5.
                            M1 = lstOneScorePaiXing(K + 1).headJ - 1 - lstOneScorePaiXing(K).headJ - lstOneScorePaiXing(K).CB
                            ' Group K's R reaches past the gap only if no opposing stone sits in
                            ' it, so M1 < R means the two groups can link.
                            If M1 < lstOneScorePaiXing(K).R Then
                                ' K + 3 <= J means a group K+2 exists; the pair with the smaller
                                ' gap is preferred.
                                If K + 3 <= J Then  '可以,是根号6长跳.  长跳优先,长跳相持续算第一个
                                    M2 = lstOneScorePaiXing(K + 2).headJ - 1 - lstOneScorePaiXing(K + 1).headJ - lstOneScorePaiXing(K + 1).CB
                                    ' Setting 100 makes a second pair that cannot link lose every
                                    ' comparison, so the first pair is scored.
                                    If M2 >= lstOneScorePaiXing(K + 1).R Then
                                        M2 = 100
                                    End If
                                    ' A tie on the gap goes to the first pair when group K has at
                                    ' least as many stones as group K+2; otherwise nothing is
                                    ' scored now and the loop tries pair K+1, K+2 next. Example:
                                    ' heads at columns 0, 2 and 5 with CBs 0, 0 and 1 give M1 = 1
                                    ' and M2 = 2, so the first pair wins.
                                    If M1 < M2 OrElse (M1 = M2 AndAlso lstOneScorePaiXing(K).CB >= lstOneScorePaiXing(K + 2).CB) Then
                                        HaveJump = True
                                        CBLPosFirst = lstOneScorePaiXing(K).L
                                        CBRPosFirst = lstOneScorePaiXing(K + 1).R
                                        CBFirst = lstOneScorePaiXing(K).CB
                                        CBSecond = lstOneScorePaiXing(K + 1).CB
                                        ' DisScore receives the total extra stones, both CBs, the
                                        ' outer room (L of the first group, R of the second) and
                                        ' the gap, and updates Score0 and the counters through
                                        ' ByRef.
                                        DisScore(CBFirst + CBSecond, CBFirst, CBSecond, CBLPosFirst, CBRPosFirst, M1, intTurn, Score0, ELink2D1, ELink3D1, ELink2WD1, Link2D1, Link3D1, Link2WD1, ELink2D2, ELink3D2, ELink2WD2, Link2D2, Link3D2, Link2WD2, link3D1_1W, Elink3D1_1W, link3D1_2W, Elink3D1_2W, link4D1_22WW, Elink4D1_22WW, link4D1_22W, Elink4D1_22W, link4D1_22, Elink4D1_22, link4D1_1W, Elink4D1_1W, link4D1_3W, Elink4D1_3W, Link4D1_13, ELink4D1_13, Link2, Link3, Elink2, Elink3, Link3W, Elink3W, link4W, ELink4W)

                                    End If
                                Else
                                    ' With no third group to compare against, the linkable pair is
                                    ' scored directly.
                                    HaveJump = True
                                    CBLPosFirst = lstOneScorePaiXing(K).L
                                    CBRPosFirst = lstOneScorePaiXing(K + 1).R
                                    CBFirst = lstOneScorePaiXing(K).CB
                                    CBSecond = lstOneScorePaiXing(K + 1).CB
                                    DisScore(CBFirst + CBSecond, CBFirst, CBSecond, CBLPosFirst, CBRPosFirst, M1, intTurn, Score0, ELink2D1, ELink3D1, ELink2WD1, Link2D1, Link3D1, Link2WD1, ELink2D2, ELink3D2, ELink2WD2, Link2D2, Link3D2, Link2WD2, link3D1_1W, Elink3D1_1W, link3D1_2W, Elink3D1_2W, link4D1_22WW, Elink4D1_22WW, link4D1_22W, Elink4D1_22W, link4D1_22, Elink4D1_22, link4D1_1W, Elink4D1_1W, link4D1_3W, Elink4D1_3W, Link4D1_13, ELink4D1_13, Link2, Link3, Elink2, Elink3, Link3W, Elink3W, link4W, ELink4W)

                                End If
                            End If

                        Next
                    End If
                    ' Per-line state is cleared so the next row starts with no pending skip and no
                    ' count.
                    HaveJump = False
                    J = 0
                Next
            End If

            ' Vertical groups are grouped by column (headJ), and gaps are measured in rows. Su was
            ' filled in row-major order, so each column's groups come out in ascending row order.
            If Su IsNot Nothing AndAlso Su.Count > 1 Then
                Dim t As Byte = 0
                For t = 0 To 14
                    For M As Integer = Su.Count - 1 To 0 Step -1
                        If Su(M).headJ = t Then
                            lstOneScorePaiXing.Insert(0, Su(M))  '排序
                            J += 1
                            Su.RemoveAt(M)
                        End If
                    Next
                    If J >= 2 Then
                        For K = 0 To J - 2
                            Dim M1, M2 As Byte
                            If HaveJump Then
                                HaveJump = False
                                Continue For
                            End If
                            ' The same gap as horizontally, counted in rows. Example: heads at
                            ' rows 2 and 5 with CB = 0 for the first give 5 − 1 − 2 − 0 = 2.
                            M1 = lstOneScorePaiXing(K + 1).headK - 1 - lstOneScorePaiXing(K).headK - lstOneScorePaiXing(K).CB
                            If M1 < lstOneScorePaiXing(K).R Then
                                If K + 3 <= J Then  '可以,是根号6长跳.  长跳优先,长跳相持续算第一个
                                    M2 = lstOneScorePaiXing(K + 2).headK - 1 - lstOneScorePaiXing(K + 1).headK - lstOneScorePaiXing(K + 1).CB
                                    If M2 >= lstOneScorePaiXing(K + 1).R Then
                                        M2 = 100
                                    End If
                                    If M1 < M2 OrElse (M1 = M2 AndAlso lstOneScorePaiXing(K).CB >= lstOneScorePaiXing(K + 2).CB) Then
                                        HaveJump = True
                                        CBLPosFirst = lstOneScorePaiXing(K).L
                                        CBRPosFirst = lstOneScorePaiXing(K + 1).R
                                        CBFirst = lstOneScorePaiXing(K).CB
                                        CBSecond = lstOneScorePaiXing(K + 1).CB
                                        DisScore(CBFirst + CBSecond, CBFirst, CBSecond, CBLPosFirst, CBRPosFirst, M1, intTurn, Score0, ELink2D1, ELink3D1, ELink2WD1, Link2D1, Link3D1, Link2WD1, ELink2D2, ELink3D2, ELink2WD2, Link2D2, Link3D2, Link2WD2, link3D1_1W, Elink3D1_1W, link3D1_2W, Elink3D1_2W, link4D1_22WW, Elink4D1_22WW, link4D1_22W, Elink4D1_22W, link4D1_22, Elink4D1_22, link4D1_1W, Elink4D1_1W, link4D1_3W, Elink4D1_3W, Link4D1_13, ELink4D1_13, Link2, Link3, Elink2, Elink3, Link3W, Elink3W, link4W, ELink4W)
                                    End If
                                Else
                                    HaveJump = True
                                    CBLPosFirst = lstOneScorePaiXing(K).L
                                    CBRPosFirst = lstOneScorePaiXing(K + 1).R
                                    CBFirst = lstOneScorePaiXing(K).CB
                                    CBSecond = lstOneScorePaiXing(K + 1).CB
                                    DisScore(CBFirst + CBSecond, CBFirst, CBSecond, CBLPosFirst, CBRPosFirst, M1, intTurn, Score0, ELink2D1, ELink3D1, ELink2WD1, Link2D1, Link3D1, Link2WD1, ELink2D2, ELink3D2, ELink2WD2, Link2D2, Link3D2, Link2WD2, link3D1_1W, Elink3D1_1W, link3D1_2W, Elink3D1_2W, link4D1_22WW, Elink4D1_22WW, link4D1_22W, Elink4D1_22W, link4D1_22, Elink4D1_22, link4D1_1W, Elink4D1_1W, link4D1_3W, Elink4D1_3W, Link4D1_13, ELink4D1_13, Link2, Link3, Elink2, Elink3, Link3W, Elink3W, link4W, ELink4W)

                                End If
                            End If
                        Next
                    End If
                    HaveJump = False
                    J = 0
                Next
            End If

            ' Anti-diagonals are keyed by row + column. Only sums 4 to 24 are visited, which are
            ' the lines with at least five cells; a group on a shorter line cannot meet the
            ' five-cell threshold.
            If Pie IsNot Nothing AndAlso Pie.Count > 1 Then
                Dim t As Byte = 4  '  1 + 3
                For t = 4 To 24
                    For M As Integer = Pie.Count - 1 To 0 Step -1
                        ' Groups come out in ascending row order, so group K lies up and to the
                        ' right of group K+1, and the run of K+1 points toward K.
                        If Pie(M).headK + Pie(M).headJ = t Then
                            lstOneScorePaiXing.Insert(0, Pie(M))  '排序
                            J += 1
                            Pie.RemoveAt(M)
                        End If
                    Next
                    If J >= 2 Then
                        For K = 0 To J - 2
                            Dim M1, M2 As Byte
                            If HaveJump Then
                                HaveJump = False
                                Continue For
                            End If
                            ' The gap runs from the end of K+1's run to K's head, counted in
                            ' columns. Example: K+1 at head (7,3) with CB = 1 and K at head (4,6)
                            ' give 6 − 1 − 3 − 1 = 1 empty cell, at (5,5).
                            M1 = lstOneScorePaiXing(K).headJ - 1 - lstOneScorePaiXing(K + 1).headJ - lstOneScorePaiXing(K + 1).CB
                            ' Because K+1's run points toward K, it is K+1's R that must reach
                            ' across the gap.
                            If M1 < lstOneScorePaiXing(K + 1).R Then
                                If K + 3 <= J Then  '可以,是根号6长跳.  长跳优先,长跳相持续算第一个
                                    M2 = lstOneScorePaiXing(K + 1).headJ - 1 - lstOneScorePaiXing(K + 2).headJ - lstOneScorePaiXing(K + 2).CB
                                    If M2 >= lstOneScorePaiXing(K + 2).R Then
                                        M2 = 100
                                    End If
                                    If M1 < M2 OrElse (M1 = M2 AndAlso lstOneScorePaiXing(K).CB >= lstOneScorePaiXing(K + 2).CB) Then
                                        HaveJump = True
                                        ' Roles are swapped so that DisScore's first group is the
                                        ' lower-left one (K+1, with its L) and its second group is
                                        ' K (with its R), matching the order used in the other
                                        ' directions.
                                        CBRPosFirst = lstOneScorePaiXing(K).R
                                        CBLPosFirst = lstOneScorePaiXing(K + 1).L
                                        CBSecond = lstOneScorePaiXing(K).CB
                                        CBFirst = lstOneScorePaiXing(K + 1).CB
                                        DisScore(CBFirst + CBSecond, CBFirst, CBSecond, CBLPosFirst, CBRPosFirst, M1, intTurn, Score0, ELink2D1, ELink3D1, ELink2WD1, Link2D1, Link3D1, Link2WD1, ELink2D2, ELink3D2, ELink2WD2, Link2D2, Link3D2, Link2WD2, link3D1_1W, Elink3D1_1W, link3D1_2W, Elink3D1_2W, link4D1_22WW, Elink4D1_22WW, link4D1_22W, Elink4D1_22W, link4D1_22, Elink4D1_22, link4D1_1W, Elink4D1_1W, link4D1_3W, Elink4D1_3W, Link4D1_13, ELink4D1_13, Link2, Link3, Elink2, Elink3, Link3W, Elink3W, link4W, ELink4W)

                                    End If
                                Else
                                    HaveJump = True
                                    CBRPosFirst = lstOneScorePaiXing(K).R
                                    CBLPosFirst = lstOneScorePaiXing(K + 1).L
                                    CBSecond = lstOneScorePaiXing(K).CB
                                    CBFirst = lstOneScorePaiXing(K + 1).CB
                                    DisScore(CBFirst + CBSecond, CBFirst, CBSecond, CBLPosFirst, CBRPosFirst, M1, intTurn, Score0, ELink2D1, ELink3D1, ELink2WD1, Link2D1, Link3D1, Link2WD1, ELink2D2, ELink3D2, ELink2WD2, Link2D2, Link3D2, Link2WD2, link3D1_1W, Elink3D1_1W, link3D1_2W, Elink3D1_2W, link4D1_22WW, Elink4D1_22WW, link4D1_22W, Elink4D1_22W, link4D1_22, Elink4D1_22, link4D1_1W, Elink4D1_1W, link4D1_3W, Elink4D1_3W, Link4D1_13, ELink4D1_13, Link2, Link3, Elink2, Elink3, Link3W, Elink3W, link4W, ELink4W)

                                End If
                            End If
                        Next
                    End If
                    HaveJump = False
                    J = 0
                Next
            End If

            ' Main diagonals are keyed by row − column. The range −10 to 10 covers the diagonals
            ' with at least five cells, and groups come out in ascending row order.
            If Na IsNot Nothing AndAlso Na.Count > 1 Then
                Dim t As Short = -10    ' -10,0,10
                For t = -10 To 10
                    For M As Integer = Na.Count - 1 To 0 Step -1
                        If Na(M).headK - Na(M).headJ = t Then
                            lstOneScorePaiXing.Insert(0, Na(M))  '排序
                            J += 1
                            Na.RemoveAt(M)
                        End If
                    Next
                    If J >= 2 Then
                        For K = 0 To J - 2
                            Dim M1, M2 As Byte
                            If HaveJump Then
                                HaveJump = False
                                Continue For
                            End If
                            ' The gap is counted in rows along the diagonal. Example: heads at
                            ' (2,2) and (5,5) with CB = 1 for the first give 5 − 1 − 2 − 1 = 1
                            ' empty cell, at (4,4).
                            M1 = lstOneScorePaiXing(K + 1).headK - 1 - lstOneScorePaiXing(K).headK - lstOneScorePaiXing(K).CB
                            If M1 < lstOneScorePaiXing(K).R Then
                                If K + 3 <= J Then  '可以,是根号6长跳.  长跳优先,长跳相持续算第一个
                                    M2 = lstOneScorePaiXing(K + 2).headK - 1 - lstOneScorePaiXing(K + 1).headK - lstOneScorePaiXing(K + 1).CB
                                    If M2 >= lstOneScorePaiXing(K + 1).R Then
                                        M2 = 100
                                    End If
                                    If M1 < M2 OrElse (M1 = M2 AndAlso lstOneScorePaiXing(K).CB >= lstOneScorePaiXing(K + 2).CB) Then
                                        HaveJump = True
                                        CBLPosFirst = lstOneScorePaiXing(K).L
                                        CBRPosFirst = lstOneScorePaiXing(K + 1).R
                                        CBFirst = lstOneScorePaiXing(K).CB
                                        CBSecond = lstOneScorePaiXing(K + 1).CB
                                        DisScore(CBFirst + CBSecond, CBFirst, CBSecond, CBLPosFirst, CBRPosFirst, M1, intTurn, Score0, ELink2D1, ELink3D1, ELink2WD1, Link2D1, Link3D1, Link2WD1, ELink2D2, ELink3D2, ELink2WD2, Link2D2, Link3D2, Link2WD2, link3D1_1W, Elink3D1_1W, link3D1_2W, Elink3D1_2W, link4D1_22WW, Elink4D1_22WW, link4D1_22W, Elink4D1_22W, link4D1_22, Elink4D1_22, link4D1_1W, Elink4D1_1W, link4D1_3W, Elink4D1_3W, Link4D1_13, ELink4D1_13, Link2, Link3, Elink2, Elink3, Link3W, Elink3W, link4W, ELink4W)

                                    End If
                                Else
                                    HaveJump = True
                                    CBLPosFirst = lstOneScorePaiXing(K).L
                                    CBRPosFirst = lstOneScorePaiXing(K + 1).R
                                    CBFirst = lstOneScorePaiXing(K).CB
                                    CBSecond = lstOneScorePaiXing(K + 1).CB
                                    DisScore(CBFirst + CBSecond, CBFirst, CBSecond, CBLPosFirst, CBRPosFirst, M1, intTurn, Score0, ELink2D1, ELink3D1, ELink2WD1, Link2D1, Link3D1, Link2WD1, ELink2D2, ELink3D2, ELink2WD2, Link2D2, Link3D2, Link2WD2, link3D1_1W, Elink3D1_1W, link3D1_2W, Elink3D1_2W, link4D1_22WW, Elink4D1_22WW, link4D1_22W, Elink4D1_22W, link4D1_22, Elink4D1_22, link4D1_1W, Elink4D1_1W, link4D1_3W, Elink4D1_3W, Link4D1_13, ELink4D1_13, Link2, Link3, Elink2, Elink3, Link3W, Elink3W, link4W, ELink4W)

                                End If
                            End If

                        Next
                    End If
                    HaveJump = False
                    J = 0
                Next
            End If

            ' The position goes back to (0, 0) so the second pass scans the whole board again.
            CurrentRow = Nothing
            CurrentCol = Nothing
            ' Swaps the side to score; since z is ByVal, the caller's value is unchanged.
            If z = 1 Then
                z = 2
            ElseIf z = 2 Then
                z = 1
            End If
            ' Score0 holds only this pass's total; it is stored for the side and cleared so the
            ' next pass starts at 0.
            If intTurn = 0 Then
                ScoreMe = Score0
                Score0 = Nothing
            Else
                ScoreEnemy = Score0
                Score0 = Nothing
            End If

            ' The direction lists are fields, so leftovers, such as a lone group that was never
            ' sorted, must not carry into the next pass or the next call.
            Hen.Clear()
            Su.Clear()
            Pie.Clear()
            Na.Clear()
        Next intTurn

        ' Flags an opponent four, either from the plain run counters or from the split-pattern
        ' counters tested here.
        If Elink4 > 0 OrElse ELink4W > 0 OrElse Elink4D1_3W > 0 OrElse Elink4D1_1W > 0 OrElse Elink4D1_22 > 0 OrElse Elink4D1_22W > 0 OrElse Elink4D1_22WW > 0 Then
            HaveElink4 = True
        End If

        ' This order defines each index for readers of lstLink: five run counts, four
        ' one-side-closed runs, six gap counters, then eight split-pattern counters. lstElink uses
        ' the same order.
        lstLink.Add(Link1)
        lstLink.Add(Link2)
        lstLink.Add(Link3)
        lstLink.Add(Link4)
        lstLink.Add(Link5)
        lstLink.Add(Link1W)
        lstLink.Add(Link2W)
        lstLink.Add(Link3W)
        lstLink.Add(link4W)
        lstLink.Add(Link2D1)
        lstLink.Add(Link3D1)
        lstLink.Add(Link2WD1)
        lstLink.Add(Link2D2)
        lstLink.Add(Link3D2)
        lstLink.Add(Link2WD2)
        lstLink.Add(link3D1_1W)
        lstLink.Add(link3D1_2W)
        lstLink.Add(link4D1_22WW)
        lstLink.Add(link4D1_22W)
        lstLink.Add(link4D1_22)
        lstLink.Add(link4D1_1W)
        lstLink.Add(link4D1_3W)
        lstLink.Add(Link4D1_13)

        lstElink.Add(Elink1)
        lstElink.Add(Elink2)
        lstElink.Add(Elink3)
        lstElink.Add(Elink4)
        lstElink.Add(Elink5)
        lstElink.Add(Elink1W)
        lstElink.Add(Elink2W)
        lstElink.Add(Elink3W)
        lstElink.Add(ELink4W)
        lstElink.Add(ELink2D1)
        lstElink.Add(ELink3D1)
        lstElink.Add(ELink2WD1)
        lstElink.Add(ELink2D2)
        lstElink.Add(ELink3D2)
        lstElink.Add(ELink2WD2)
        lstElink.Add(Elink3D1_1W)
        lstElink.Add(Elink3D1_2W)
        lstElink.Add(Elink4D1_22WW)
        lstElink.Add(Elink4D1_22W)
        lstElink.Add(Elink4D1_22)
        lstElink.Add(Elink4D1_1W)
        lstElink.Add(Elink4D1_3W)
        lstElink.Add(ELink4D1_13)
    End Sub


    ''' <summary>
    ''' Scores a pair of groups on one line with a gap between them, and corrects the counters the
    ''' per-stone pass already gave each group. Combo is the sum of the two CBs, so the pair has
    ''' Combo + 2 stones. ComboL and ComboR are the first and second group's CB, L0 is the room
    ''' before the first, R0 the room after the second, bytDistance the number of empty cells
    ''' between them, and i the pass (0 own, 1 opponent).
    ''' </summary>
    Shared Sub DisScore(ByVal Combo As Byte, ByVal ComboL As Byte, ByVal ComboR As Byte, ByVal L0 As Byte, ByVal R0 As Byte, ByVal bytDistance As Byte, ByVal i As Byte, ByRef Score0 As Long, ByRef ELink2D1 As Byte, ByRef ELink3D1 As Byte, ByRef ELink2WD1 As Byte, ByRef Link2D1 As Byte, ByRef Link3D1 As Byte, ByRef Link2WD1 As Byte, ByRef ELink2D2 As Byte, ByRef ELink3D2 As Byte, ByRef ELink2WD2 As Byte, ByRef Link2D2 As Byte, ByRef Link3D2 As Byte, ByRef Link2WD2 As Byte, ByRef link3D1_1W As Byte, ByRef Elink3D1_1W As Byte, ByRef link3D1_2W As Byte, ByRef Elink3D1_2W As Byte, ByRef link4D1_22WW As Byte, ByRef Elink4D1_22WW As Byte, ByRef link4D1_22W As Byte, ByRef Elink4D1_22W As Byte, ByRef link4D1_22 As Byte, ByRef Elink4D1_22 As Byte, ByRef link4D1_1W As Byte, ByRef Elink4D1_1W As Byte, ByRef link4D1_3W As Byte, ByRef Elink4D1_3W As Byte, ByRef Link4D1_13 As Byte, ByRef ELink4D1_13 As Byte, ByRef Link2 As Byte, ByRef Link3 As Byte, ByRef Elink2 As Byte, ByRef Elink3 As Byte, ByRef Link3W As Byte, ByRef Elink3W As Byte, ByRef link4W As Byte, ByRef ELink4W As Byte)
        '横斜分开,横奇跳与横连(有间隙)一样算
        'x0的Qishu也叫连珠数(非通死数)
        If Combo + 2 + L0 + R0 + bytDistance >= 5 Then
            ' Nothing is added unless stones, gap and outer room together span at least five
            ' cells. Only gaps of one or two cells are scored; wider gaps fall through.
            Select Case bytDistance 'Qishu  以距离拆分

                Case 1
                    Select Case Combo   'qishu   连珠数,不含跳
                        ' Two lone stones around one empty cell: a closed side, or a span of
                        ' exactly five, gives the weaker form. Example: L0 = R0 = 1 gives 0 + 2 +
                        ' 1 + 1 + 1 = 5, so Link2WD1 and 10.
                        Case 0  ' 自身为0
                            If L0 = 0 OrElse R0 = 0 OrElse Combo + 2 + L0 + R0 + bytDistance = 5 Then     '增加L0 R0 单跳可能出现没有L O R的情况,Combo无法拆分
                                Score0 += 10
                                If i = 0 Then
                                    Link2WD1 += 1
                                Else
                                    ELink2WD1 += 1
                                End If
                            Else
                                Score0 += 70
                                If i = 0 Then
                                    Link2D1 += 1
                                Else
                                    ELink2D1 += 1
                                End If
                            End If
                        ' Three stones split as a pair plus a single; the group against the closed
                        ' side decides between the 120 and 100 forms.
                        Case 1  '自身为1
                            If L0 = 0 OrElse R0 = 0 Then
                                If L0 = 0 AndAlso ComboL = 0 OrElse R0 = 0 AndAlso ComboR = 0 Then
                                    Score0 += 120 '一侧为空,可以形成冲四
                                    If i = 0 Then
                                        link3D1_1W += 1
                                        ' When the outer room totals at least two, one Link2 from
                                        ' the per-stone pass is taken back.
                                        If L0 + R0 >= 2 Then
                                            Link2 -= 1  '二三之一破掉
                                        End If
                                    Else
                                        Elink3D1_1W += 1
                                        If L0 + R0 >= 2 Then
                                            Elink2 -= 1

                                        End If
                                    End If
                                ElseIf L0 = 0 AndAlso ComboL = 1 OrElse R0 = 0 AndAlso ComboR = 1 Then
                                    Score0 += 100
                                    If i = 0 Then
                                        link3D1_2W += 1
                                    Else
                                        Elink3D1_2W += 1
                                    End If
                                End If

                            Else

                                ' Open on both sides gives the strongest pair-plus-single form,
                                ' 150.
                                Score0 += 150
                                If i = 0 Then
                                    Link3D1 += 1
                                    If L0 + R0 >= 2 Then
                                        Link2 -= 1  '二三之一破掉
                                    End If
                                Else
                                    ELink3D1 += 1
                                    If L0 + R0 >= 2 Then
                                        Elink2 -= 1

                                    End If
                                End If
                            End If
                        Case 2  '自身为2
                            ' Equal CBs here mean two pairs around the gap; the number of closed
                            ' outer sides picks 140, 160 or 170.
                            If ComboL = ComboR Then ' 2连两侧相等
                                If L0 = 0 AndAlso R0 = 0 Then
                                    Score0 += 140
                                    If i = 0 Then
                                        link4D1_22WW += 1
                                    Else
                                        Elink4D1_22WW += 1
                                    End If
                                ElseIf L0 = 0 OrElse R0 = 0 Then
                                    Score0 += 160
                                    If i = 0 Then
                                        link4D1_22W += 1
                                        If L0 + R0 >= 1 Then
                                            Link2 -= 1  '二二之一破掉
                                        End If
                                    Else
                                        Elink4D1_22W += 1
                                        If L0 + R0 >= 1 Then
                                            Elink2 -= 1

                                        End If
                                    End If
                                Else
                                    Score0 += 170
                                    If i = 0 Then
                                        link4D1_22 += 1
                                        Link2 -= 2     '破2XX2阳连,所以減2
                                    Else
                                        Elink4D1_22 += 1
                                        Elink2 -= 2
                                    End If
                                End If

                            Else    '2连两侧不相等
                                ' Three plus one: a closed side next to the three gives 95 and
                                ' removes a Link3W; a closed side next to the single gives 130 and
                                ' may remove a Link3.
                                If L0 = 0 OrElse R0 = 0 Then
                                    If L0 = 0 AndAlso ComboL = 2 OrElse R0 = 0 AndAlso ComboR = 2 Then
                                        Score0 += 95
                                        If i = 0 Then
                                            link4D1_3W += 1
                                            Link3W -= 1
                                        Else
                                            Elink4D1_3W += 1
                                            Elink3W -= 1
                                        End If
                                    ElseIf L0 = 0 AndAlso ComboL = 0 OrElse R0 = 0 AndAlso ComboR = 0 Then
                                        Score0 += 130
                                        If i = 0 Then
                                            link4D1_1W += 1
                                            If L0 + R0 >= 1 Then
                                                Link3 -= 1
                                            End If
                                        Else
                                            Elink4D1_1W += 1
                                            If L0 + R0 >= 1 Then
                                                Elink3 -= 1

                                            End If
                                        End If
                                    End If
                                Else
                                    ' Open on both sides gives 190, and the three's Link3 is taken
                                    ' back.
                                    Score0 += 190
                                    If i = 0 Then
                                        Link4D1_13 += 1
                                        Link3 -= 1
                                    Else
                                        ELink4D1_13 += 1
                                        Elink3 -= 1

                                    End If
                                End If
                            End If
                        ' Five or more stones across a one-cell gap score a flat 180. Each side's
                        ' group then loses its earlier run credit, according to whether its outer
                        ' side is closed (W forms) or open.
                        Case Is >= 3    '三字连跳,XX-X,XXX,XXX-X,XXX-XX
                            Score0 += 180
                            ' A closed left side: a three loses its Link3W credit (−80) and a four
                            ' its link4W credit (−180).
                            If L0 = 0 Then '对冲4的克制6Jump
                                If ComboL = 2 Then
                                    '留白的克制,三细节变四的化解
                                    Score0 -= 80
                                    If i = 0 Then
                                        Link3W -= 1
                                    Else
                                        Elink3W -= 1

                                    End If
                                ElseIf ComboL = 3 Then
                                    Score0 -= 180
                                    If i = 0 Then
                                        link4W -= 1
                                    Else
                                        ELink4W -= 1

                                    End If
                                End If
                            End If
                            ' An open left side: a pair loses its Link2 (−100) and a three its
                            ' Link3 (−200).
                            If L0 > 0 Then
                                If ComboL = 1 Then
                                    Score0 -= 100
                                    If i = 0 Then
                                        Link2 -= 1
                                    Else
                                        Elink2 -= 1

                                    End If
                                ElseIf ComboL = 2 Then
                                    Score0 -= 200

                                    If i = 0 Then
                                        Link3 -= 1
                                    Else
                                        Elink3 -= 1

                                    End If
                                End If
                            End If

                            ' The right side is handled the same way, with ComboR and R0.
                            If R0 = 0 Then  '对冲4的克制6Jump

                                If ComboR = 2 Then
                                    '留白的克制,三细节变四的化解
                                    Score0 -= 80
                                    If i = 0 Then
                                        Link3W -= 1
                                    Else
                                        Elink3W -= 1

                                    End If
                                ElseIf ComboR = 3 Then
                                    Score0 -= 180
                                    If i = 0 Then
                                        link4W -= 1
                                    Else
                                        ELink4W -= 1
                                    End If
                                End If
                            End If
                            If R0 > 0 Then
                                If ComboR = 1 Then
                                    Score0 -= 100
                                    If i = 0 Then
                                        Link2 -= 1
                                    Else
                                        Elink2 -= 1
                                    End If
                                ElseIf ComboR = 2 Then
                                    Score0 -= 200

                                    If i = 0 Then
                                        Link3 -= 1
                                    Else
                                        Elink3 -= 1

                                    End If
                                End If
                            End If
                            ' Example: ComboL = 2, ComboR = 1, L0 = 0 and R0 = 1 give 180 − 80 −
                            ' 100 = 0 to the score, remove one Link3W and one Link2, and add
                            ' link4W because L0 is 0. The link4W credit is withheld only when the
                            ' left group is an open four and the right group is not.
                            If Not (L0 > 0 AndAlso ComboL = 3 AndAlso (R0 <= 0 OrElse ComboR <> 3)) Then
                                If i = 0 Then
                                    link4W += 1
                                Else
                                    ELink4W += 1
                                End If
                            End If
                    End Select

                ' Two-cell gap: lower scores, and no counter is taken back.
                Case 2  '间隔1,X-X,X-X,X
                    Select Case Combo
                        Case 0   '自身为0
                            ' Lone stones two cells apart score 30 with a closed side and 70 when
                            ' open.
                            If L0 = 0 OrElse R0 = 0 Then
                                Score0 += 30
                                If i = 0 Then
                                    Link2WD2 += 1
                                Else
                                    ELink2WD2 += 1
                                End If
                            Else
                                Score0 += 70
                                If i = 0 Then
                                    Link2D2 += 1
                                Else
                                    ELink2D2 += 1
                                End If
                            End If

                        ' Any larger group across a two-cell gap counts as Link3D2, scoring 60 or
                        ' 80 depending on the outer room.
                        Case Else '自身1或以上
                            If L0 = 0 OrElse R0 = 0 Then
                                Score0 += 60
                            Else
                                Score0 += 80
                            End If

                            If i = 0 Then
                                Link3D2 += 1
                            Else
                                ELink3D2 += 1
                            End If
                    End Select
            End Select
        End If
    End Sub
    ''' <summary>
    ''' One group: the head position, the run's extra stones and the room on each side, as measured
    ''' by Score.
    ''' </summary>
    Private Structure ChessType
        ''' <summary>
        ''' Row of the head stone.
        ''' </summary>
        Public headK As Short
        ''' <summary>
        ''' Column of the head stone.
        ''' </summary>
        Public headJ As Short
        ''' <summary>
        ''' Own stones after the head, 0 to 4.
        ''' </summary>
        Public CB As Byte
        ''' <summary>
        ''' Empty or own cells before the head, up to 6.
        ''' </summary>
        Public L As Byte
        ''' <summary>
        ''' Empty or own cells after the run, up to 6.
        ''' </summary>
        Public R As Byte
    End Structure
End Class
