''' <summary>
''' Evaluates one candidate move on a 15 by 15 byte board, where 0 is an empty cell and 1 and 2 are
''' the two colours, and returns a class code plus two scores. Score places the stone and scans the
''' column, row and both diagonals through it for runs of each colour. Each run goes to BaseScore
''' and each pair of nearby runs goes to DisScore; both change shared ByRef counters and a per-pass
''' direction score through OPLink. Score then removes the stone and repeats every scan with all
''' changes negated, so the incoming counter values shift only by the difference the move makes on
''' those four lines. Strategys compares the updated counters with copies taken before the update,
''' picks the class code and adds the weighted colour totals to both result scores.
''' </summary>
Public Class Score

    ''' <summary>
    ''' Weights BaseScore adds for a single run judged open, by run length: conCB1 for a lone stone,
    ''' conCB2 to conCB4 for two to four stones, and conCB5 for five in a row whatever its free
    ''' room.
    ''' </summary>
    Public Const conCB1 As Long = 10

    Public Const conCB2 As Long = 100

    Public Const conCB3 As Long = 200

    Public Const conCB4 As Long = 1000

    Public Const conCB5 As Long = 2000


    Public Const conCB1Wall As Long = 0

    ''' <summary>
    ''' Weights BaseScore adds for closed runs of two, three and four stones. DisScore also uses
    ''' conCB3Wall and conCB4Wall, together with conCB2 and conCB3, to cancel a run's earlier
    ''' single-run weight when that run becomes part of a five-or-more-stone gapped shape.
    ''' </summary>
    Public Const conCB2Wall As Long = 10


    Public Const conCB3Wall As Long = 80

    Public Const conCB4Wall As Long = 180


    Public Const conEnemyBonus As Long = 4

    ''' <summary>
    ''' Weights DisScore adds for two runs split by a one-cell gap: two lone stones (CB2, or CB2Wall
    ''' when closed), and three stones open, blocked beside the single (_1W) or blocked beside the
    ''' pair (_2W).
    ''' </summary>
    Public Const conD1CB2 As Long = 70

    Public Const conD1CB2Wall As Long = 10

    Public Const conD1CB3 As Long = 150

    Public Const conD1CB3_1W As Long = 120

    Public Const conD1CB3_2W As Long = 100

    ''' <summary>
    ''' Four stones across a one-cell gap: _22 is two pairs with both outer sides open, _22W one
    ''' side blocked, _22WW both blocked; _1W and _3W are a single and a three blocked beside the
    ''' single or beside the three, and _13 is that shape fully open. By these values, blocking
    ''' beside the three costs the most.
    ''' </summary>
    Public Const conD1CB4_22 As Long = 170

    Public Const conD1CB4_22W As Long = 160

    Public Const conD1CB4_22WW As Long = 140

    Public Const conD1CB4_1W As Long = 130

    Public Const conD1CB4_3W As Long = 95

    Public Const conD1CB4_13 As Long = 190


    ''' <summary>
    ''' Weights DisScore adds for two runs split by a two-cell gap: CB2 forms for two lone stones,
    ''' CB3 forms for three or more stones, the W forms when an outer side is blocked. conD2CB2W
    ''' also serves as the ring-one edge penalty in Score and as a multiplier in Strategys.
    ''' </summary>
    Public Const conD2CB2 As Long = 70

    Public Const conD2CB3 As Long = 80

    Public Const conD2CB2W As Long = 30

    Public Const conD2CB3W As Long = 60


    ''' <summary>
    ''' Returned by Score. score and scoreA first receive the edge penalty in Score, then Strategys
    ''' adds a weighted mix of both colour totals plus a fixed offset to each, with weights that
    ''' differ at some depths; ChessClass carries the code Strategys picks.
    ''' </summary>
    Structure Result


        Dim score As Long

        Dim ChessClass As SByte

        Dim scoreA As Long

        Dim ChessClassA As SByte

    End Structure

    ''' <summary>
    ''' One run of same-colour stones on a line. headK and headJ are the board indices of the run's
    ''' head cell, CB the number of further stones after the head (run length minus one, 0 to 4),
    ''' and L and R the count of empty or own cells, up to six each, beyond the head and beyond the
    ''' far end, stopping at the edge or an opposing stone.
    ''' </summary>
    Private Structure ChessType

        Dim headK As Short

        Dim headJ As Short

        Dim CB, L, R As Byte

    End Structure

    ''' <summary>
    ''' Runs on the line with the first index fixed at m0, stored in increasing headJ order because
    ''' the scan walks the second index upward.
    ''' </summary>
    Private ReadOnly Hen As New List(Of ChessType)

    ''' <summary>
    ''' Runs on the line with the second index fixed at n0, stored in increasing headK order.
    ''' </summary>
    Private ReadOnly Su As New List(Of ChessType)

    ''' <summary>
    ''' Runs on the anti-diagonal whose indices sum to m0 + n0, stored in increasing headK order;
    ''' here the head is the run's end with the larger first index.
    ''' </summary>
    Private ReadOnly Pie As New List(Of ChessType)

    ''' <summary>
    ''' Runs on the diagonal where first index minus second equals m0 - n0, stored in increasing
    ''' headK order with the head at the smaller-index end.
    ''' </summary>
    Private ReadOnly Na As New List(Of ChessType)

    ''' <summary>
    ''' Scratch value filled before each Add. ChessType is a structure, so Add stores a copy and
    ''' reusing this one field never alters entries already in the lists.
    ''' </summary>
    Private ChT As New ChessType


    'returns chessClass of the 1st level child node in enemy's perspective
    Public Function Score(lstLink As List(Of Byte), lstElink As List(Of Byte), m0 As Short, n0 As Short, z As Byte, npos As Byte(,), deep As Byte, UScoreMe As Long, UScoreEnemy As Long) As Result

        ' Result starts zeroed; the edge penalty lowers its two scores inside the loops and
        ' Strategys adds the pattern totals, so the fields are final only after the call at the
        ' end.
        Dim Result As Result
        Dim bytClass As SByte

        ' ScoreMe collects the direction scores for colour z and ScoreEnemy those for the other
        ' colour. Both are changed in both outer passes, so each ends as its with-move total minus
        ' its without-move total on the four lines.
        Dim ScoreMe, ScoreEnemy As Long
        Dim LinkM, LinkMD1, LinkS, LinkSD1, LinkSD2, Linky, LinkyD1, LinkD1, LinkPopupD1 As SByte
        Dim LinkL, LinkR As SByte
        Dim LinkD2, LinkU2, LinkUS2, LinkUSD2, LinkU3_1W, LinkU3_2W, LinkD2_2, ULink23S, LinkDF1, LinkU3S, LinkDF3, LinkU2S As SByte

        Dim DLinkM, DLinkMD1, DLinkL, DLinkR, DLinkS, DLinkSD2, DLinkSD1, DLinkD1, DLinkPopupD1, DLinky, DLinkyD1 As SByte
        Dim DLinkD2, DLinkU2, DLinkUS2, DLinkUSD2, DLinkU3_1W, DLinkU3_2W, DLinkD2_2, DULink23S, DLinkDF1, DLinkU3S, DLinkDF3, DLinkU2S As SByte


        ' Each list carries 23 pattern counters for one colour, read by position: lstLink for
        ' colour z, lstElink for the other. The call sites fix the roles of entries 0 to 8: 0
        ' Link1, 1 Link2, 2 Link3, 3 Link4, 4 Link5, 5 Link1W, 6 Link2W, 7 Link3W, 8 Link4W, as
        ' named in BaseScore and Strategys. A list with fewer than 23 entries makes Item throw.
        LinkM = lstLink.Item(0)
        LinkMD1 = lstLink.Item(1)


        LinkL = lstLink.Item(2)
        LinkR = lstLink.Item(3)

        LinkS = lstLink.Item(4)
        LinkSD2 = lstLink.Item(5)
        LinkSD1 = lstLink.Item(6)
        LinkD1 = lstLink.Item(7)

        LinkPopupD1 = lstLink.Item(8)
        Linky = lstLink.Item(9)
        LinkyD1 = lstLink.Item(10)
        ' Entries 9 to 22 serve DisScore's gapped shapes: 9 Link2D1, 10 Link3D1, 11 Link2WD1, 12
        ' Link2D2, 13 Link3D2, 14 Link2WD2, 15 link3D1_1W, 16 link3D1_2W, 17 link4D1_22WW, 18
        ' link4D1_22W, 19 link4D1_22, 20 link4D1_1W, 21 link4D1_3W, 22 Link4D1_13.
        LinkD2 = lstLink.Item(11)


        LinkU2 = lstLink.Item(12)
        LinkUS2 = lstLink.Item(13)
        LinkUSD2 = lstLink.Item(14)

        LinkU3_1W = lstLink.Item(15)
        LinkU3_2W = lstLink.Item(16)


        LinkD2_2 = lstLink.Item(17)
        ULink23S = lstLink.Item(18)

        LinkDF1 = lstLink.Item(19)
        LinkU3S = lstLink.Item(20)
        LinkDF3 = lstLink.Item(21)
        LinkU2S = lstLink.Item(22)


        ' lstElink uses the same index layout for the other colour; these D-prefixed locals are
        ' passed wherever a callee expects its ELink-side parameter.
        DLinkM = lstElink.Item(0)
        DLinkMD1 = lstElink.Item(1)

        DLinkL = lstElink.Item(2)
        DLinkR = lstElink.Item(3)

        DLinkS = lstElink.Item(4)
        DLinkSD2 = lstElink.Item(5)

        DLinkSD1 = lstElink.Item(6)
        DLinkD1 = lstElink.Item(7)

        DLinkPopupD1 = lstElink.Item(8)
        DLinky = lstElink.Item(9)
        DLinkyD1 = lstElink.Item(10)
        DLinkD2 = lstElink.Item(11)

        DLinkU2 = lstElink.Item(12)

        DLinkUS2 = lstElink.Item(13)
        DLinkUSD2 = lstElink.Item(14)

        DLinkU3_1W = lstElink.Item(15)
        DLinkU3_2W = lstElink.Item(16)

        DLinkD2_2 = lstElink.Item(17)
        DULink23S = lstElink.Item(18)

        DLinkDF1 = lstElink.Item(19)
        DLinkU3S = lstElink.Item(20)
        DLinkDF3 = lstElink.Item(21)
        DLinkU2S = lstElink.Item(22)


#Region "backup link"
        ' Copies of counters before the update. Strategys receives them as its U-prefixed
        ' parameters and measures what the move changed by subtraction, for example UElink3 -
        ' Elink3 >= 1 when the move removed an open three of the other colour.
        Dim blkLinkM As SByte = LinkM
        Dim blkLinkMD1 As SByte = LinkMD1
        Dim blkLinky As SByte = Linky
        Dim blkLinkD1 As SByte = LinkD1


        Dim blkDLinkM As SByte = DLinkM
        Dim blkDLinkMD1 As SByte = DLinkMD1
        Dim blkDLinky As SByte = DLinky
        Dim blkDLinkD1 As SByte = DLinkD1

        Dim blkLinkU3_1W As SByte = LinkU3_1W
        Dim blkLinkU3_2W As SByte = LinkU3_2W
        Dim blkLinkU2 As SByte = LinkU2

        Dim blkDLinkU3_1W As SByte = DLinkU3_1W
        Dim blkDLinkU3_2W As SByte = DLinkU3_2W
        Dim blkDLinkU2 As SByte = DLinkU2
        Dim blkDLinkL As SByte = DLinkL
        Dim blkDLinkyD1 As SByte = DLinkyD1

#End Region


        UScoreMe = ScoreMe
        UScoreEnemy = ScoreEnemy
        ScoreMe = UScoreMe

        ScoreEnemy = UScoreEnemy


        ' The move is written into the caller's array for the first outer pass and cleared after
        ' it, so the array is changed during the call and this cell ends at 0 whatever it held on
        ' entry.
        npos(m0, n0) = z

        ' IsMeta False makes every OPLink add; it becomes True for the second outer pass so the
        ' same scans subtract. SubMatrix marks that a run was just paired with the next run and
        ' must not start a new pair.
        Dim IsMeta, SubMatrix As Boolean

        ' Pass y = 0 scores the lines with the stone and adds; pass y = 1 scores them without it
        ' and subtracts. Runs the move does not affect appear in both passes and cancel, leaving
        ' only the move's net effect on every counter and on ScoreMe and ScoreEnemy.
        For y As Byte = 0 To 1

            ' Pass x = 0 scans colour z and writes the Link side and ScoreMe; z is then flipped,
            ' so pass x = 1 scans the other colour and writes the ELink side and ScoreEnemy.
            ' During the first outer pass the new stone blocks the other colour's runs.
            For x As Byte = 0 To 1

                Dim x1, y1 As SByte

                ' Column scan: first index fixed at m0, second index from 0 to 14. A cell of
                ' colour z is a run head only when the cell before it is not z, so each run is
                ' measured once, from its first stone.
                x1 = m0
                y1 = 0

                Do Until y1 > 14

                    If npos(x1, y1) = z Then
                        If y1 > 0 Then
                            If npos(x1, y1 - 1) = z Then GoTo a1_14
                        End If


                        Dim LeftScore, RightScore, CB As Byte
                        LeftScore = 0
                        RightScore = 0
                        CB = 0


                        ' L counts cells back from the head, up to six, that are empty or own
                        ' stones, stopping at the edge or an opposing stone. Own stones there
                        ' belong to an earlier run and count as room.
                        Dim i As Byte
                        For i = 1 To 6
                            If (y1 - i) < 0 Then Exit For


                            If npos(x1, y1 - i) = z Then
                                LeftScore = LeftScore + 1
                            ElseIf npos(x1, y1 - i) = 0 Then
                                LeftScore = LeftScore + 1
                            Else
                                Exit For
                            End If
                        Next i
                        ' CB counts the stones directly after the head, at most four, so a run of
                        ' five gives CB = 4 and a longer run is measured as five.
                        For i = 1 To 4
                            If (y1 + i) > 14 Then Exit For

                            If npos(x1, y1 + i) = z Then
                                CB = CB + 1
                            Else
                                Exit For
                            End If
                        Next i
                        ' R counts empty or own cells after the run's last stone, up to six. The
                        ' outer test stops at the edge measured from the head and the inner test
                        ' skips cells beyond index 14 measured from the run's end.
                        For i = 1 To 6
                            If (y1 + i) > 14 Then Exit For
                            If (y1 + CB + i) <= 14 Then
                                If npos(x1, y1 + CB + i) = z Then
                                    RightScore = RightScore + 1
                                ElseIf npos(x1, y1 + CB + i) = 0 Then
                                    RightScore = RightScore + 1
                                Else
                                    Exit For
                                End If
                            End If
                        Next i
                        ' Keep the run only if it has room for five: CB + 1 stones plus L + R must
                        ' reach 5. Example: column cells 0 to 8 holding empty, empty, z, z, empty,
                        ' z, empty, empty, opponent give a head at 2 with L = 2, CB = 1, R = 4,
                        ' kept; and a head at 5 with L = 5, CB = 0, R = 2, also kept.
                        If CB + LeftScore + RightScore >= 4 Then
                            ChT.L = LeftScore
                            ChT.R = RightScore
                            ChT.CB = CB
                            ChT.headK = x1
                            ChT.headJ = y1
                            Hen.Add(ChT)

                        End If


                    End If

a1_14:              y1 = y1 + 1
                Loop

                ' Row scan: second index fixed at n0, first index from 0 to 14, measured exactly
                ' like the column scan with the indices swapped.
                y1 = n0
                For x1 = 0 To 14
                    If npos(x1, y1) = z Then
                        If x1 > 0 Then
                            If npos(x1 - 1, y1) = z Then GoTo a3_14
                        End If

                        Dim LeftScore, RightScore, CB As Byte

                        LeftScore = 0
                        RightScore = 0
                        CB = 0
                        Dim i As Byte
                        For i = 1 To 6
                            If (x1 - i) < 0 Then Exit For


                            If npos(x1 - i, y1) = z Then
                                LeftScore = LeftScore + 1
                            ElseIf npos(x1 - i, y1) = 0 Then
                                LeftScore = LeftScore + 1
                            Else
                                Exit For
                            End If
                        Next i
                        For i = 1 To 4
                            If (x1 + i) > 14 Then Exit For

                            If npos(x1 + i, y1) = z Then
                                CB = CB + 1
                            Else
                                Exit For
                            End If
                        Next i

                        For i = 1 To 6
                            If (x1 + i) > 14 Then Exit For
                            If (x1 + CB + i) <= 14 Then
                                If npos(x1 + CB + i, y1) = z Then
                                    RightScore = RightScore + 1
                                ElseIf npos(x1 + CB + i, y1) = 0 Then
                                    RightScore = RightScore + 1
                                Else
                                    Exit For
                                End If
                            End If
                        Next i

                        If CB + LeftScore + RightScore >= 4 Then
                            ChT.L = LeftScore
                            ChT.R = RightScore
                            ChT.CB = CB
                            ChT.headK = x1
                            ChT.headJ = y1
                            Su.Add(ChT)

                            ' Resets the scratch value after its copy was added; every field is
                            ' assigned again before the next Add.
                            ChT = Nothing
                        End If

                    End If

a3_14:
                Next x1


                Dim D2 As SByte
                ' Anti-diagonal through the move: cells whose indices sum to m0 + n0. Only sums 4
                ' to 24 are scanned because the other anti-diagonals hold fewer than five cells;
                ' the sum 3 line, for example, has four.
                D2 = m0 + n0


                If D2 >= 4 AndAlso D2 <= 24 Then
                    For x1 = 0 To 14

                        ' For x1 values whose partner index leaves 0 to 14 the cell is off the
                        ' board, so it is skipped.
                        y1 = D2 - x1

                        If y1 < 0 Then Continue For
                        If y1 > 14 Then Continue For

                        If npos(x1, y1) = z Then
                            If x1 < 14 Then
                                If y1 > 0 Then
                                    ' The head is the run's end with the larger first index: a
                                    ' cell counts only when its neighbour at (x1 + 1, y1 - 1) is
                                    ' not z. Scanning x1 upward meets the head after the rest of
                                    ' its run, so entries still come out in increasing headK.
                                    If npos(x1 + 1, y1 - 1) = z Then GoTo a4_14

                                End If
                            End If

                            Dim LeftScore, RightScore, CB As Byte
                            LeftScore = 0
                            RightScore = 0
                            CB = 0
                            Dim i As Byte
                            ' L runs toward larger first index, beyond the head; CB and R run
                            ' toward smaller first index, so each Pie entry's stones and R room
                            ' lie on the lower-x side of its head.
                            For i = 1 To 6
                                If (x1 + i) > 14 OrElse (y1 - i) < 0 Then Exit For

                                If npos(x1 + i, y1 - i) = z Then
                                    LeftScore = LeftScore + 1
                                ElseIf npos(x1 + i, y1 - i) = 0 Then
                                    LeftScore = LeftScore + 1
                                Else
                                    Exit For
                                End If


                            Next i


                            For i = 1 To 4
                                If (y1 + i) > 14 OrElse (x1 - i) < 0 Then Exit For

                                If npos(x1 - i, y1 + i) = z Then
                                    CB = CB + 1
                                Else
                                    Exit For
                                End If
                            Next i


                            For i = 1 To 6
                                If (y1 + i) > 14 OrElse (x1 - i) < 0 Then Exit For
                                ' Second bound check, measured from the run's far end rather than
                                ' the head, so R stops at the board edge.
                                If (x1 - CB - i) < 0 OrElse (y1 + CB + i) > 14 Then Exit For
                                If npos(x1 - CB - i, y1 + CB + i) = z Then
                                    RightScore = RightScore + 1
                                ElseIf npos(x1 - CB - i, y1 + CB + i) = 0 Then
                                    RightScore = RightScore + 1
                                Else
                                    Exit For
                                End If

                            Next i


                            If CB + LeftScore + RightScore >= 4 Then
                                ChT.L = LeftScore
                                ChT.R = RightScore
                                ChT.CB = CB
                                ChT.headK = x1
                                ChT.headJ = y1
                                Pie.Add(ChT)
                            End If

                        End If

a4_14:
                    Next


                End If

                ' Diagonal through the move: cells where first index minus second equals m0 - n0.
                ' Every offset is scanned here; a short diagonal simply has no run that passes the
                ' room-for-five test.
                D2 = m0 - n0
                For x1 = 0 To 14

                    y1 = x1 - D2

                    If y1 < 0 Then Continue For
                    If y1 > 14 Then Continue For

                    If npos(x1, y1) = z Then
                        If x1 > 0 Then
                            If y1 > 0 Then

                                ' The head is the end with the smaller indices, met first in the
                                ' upward x1 scan, and L, CB and R are counted as in the row scan
                                ' but along both indices.
                                If npos(x1 - 1, y1 - 1) = z Then GoTo a41_14


                            End If
                        End If

                        Dim LeftScore, RightScore, CB As Byte
                        LeftScore = 0
                        RightScore = 0
                        CB = 0
                        Dim i As Byte
                        For i = 1 To 6
                            If (x1 - i) < 0 OrElse (y1 - i) < 0 Then Exit For

                            If npos(x1 - i, y1 - i) = z Then
                                LeftScore = LeftScore + 1
                            ElseIf npos(x1 - i, y1 - i) = 0 Then
                                LeftScore = LeftScore + 1
                            Else
                                Exit For
                            End If


                        Next i


                        For i = 1 To 4
                            If (y1 + i) > 14 OrElse (x1 + i) > 14 Then Exit For

                            If npos(x1 + i, y1 + i) = z Then
                                CB = CB + 1
                            Else
                                Exit For
                            End If
                        Next i


                        For i = 1 To 6
                            If (y1 + i) > 14 OrElse (x1 + i) > 14 Then Exit For
                            If (x1 + CB + i) > 14 OrElse (y1 + CB + i) > 14 Then Exit For
                            If npos(x1 + CB + i, y1 + CB + i) = z Then
                                RightScore = RightScore + 1
                            ElseIf npos(x1 + CB + i, y1 + CB + i) = 0 Then
                                RightScore = RightScore + 1
                            Else
                                Exit For
                            End If

                        Next i


                        If CB + LeftScore + RightScore >= 4 Then
                            ChT.L = LeftScore
                            ChT.R = RightScore
                            ChT.CB = CB
                            ChT.headK = x1
                            ChT.headJ = y1
                            Na.Add(ChT)
                        End If

                    End If

a41_14:
                Next


                ' ScoreDirection gathers everything BaseScore and DisScore add for this colour in
                ' this pass; it is moved into ScoreMe or ScoreEnemy and zeroed further down.
                Dim ScoreDirection As Long
                Dim ChessL, ChessR, ChessCB As Byte

                ' Every stored run is scored alone first, with x selecting the Link or ELink side.
                ' A run that later joins a gapped pair keeps these counts unless DisScore takes
                ' some back.
                For Each chs In Hen
                    ChessL = chs.L
                    ChessR = chs.R
                    ChessCB = chs.CB

                    BaseScore(IsMeta, ChessCB, ChessL, ChessR, ScoreDirection, x, LinkSD2, DLinkSD2, LinkM, DLinkM, LinkSD1, DLinkSD1, LinkMD1, DLinkMD1, LinkL, DLinkL, LinkD1, DLinkD1, LinkPopupD1, DLinkPopupD1, LinkR, DLinkR, LinkS, DLinkS)

                Next


                For Each chs In Su
                    ChessL = chs.L
                    ChessR = chs.R
                    ChessCB = chs.CB

                    BaseScore(IsMeta, ChessCB, ChessL, ChessR, ScoreDirection, x, LinkSD2, DLinkSD2, LinkM, DLinkM, LinkSD1, DLinkSD1, LinkMD1, DLinkMD1, LinkL, DLinkL, LinkD1, DLinkD1, LinkPopupD1, DLinkPopupD1, LinkR, DLinkR, LinkS, DLinkS)

                Next


                For Each chs In Pie
                    ChessL = chs.L
                    ChessR = chs.R
                    ChessCB = chs.CB

                    BaseScore(IsMeta, ChessCB, ChessL, ChessR, ScoreDirection, x, LinkSD2, DLinkSD2, LinkM, DLinkM, LinkSD1, DLinkSD1, LinkMD1, DLinkMD1, LinkL, DLinkL, LinkD1, DLinkD1, LinkPopupD1, DLinkPopupD1, LinkR, DLinkR, LinkS, DLinkS)

                Next



                For Each chs In Na
                    ChessL = chs.L
                    ChessR = chs.R

                    ChessCB = chs.CB

                    BaseScore(IsMeta, ChessCB, ChessL, ChessR, ScoreDirection, x, LinkSD2, DLinkSD2, LinkM, DLinkM, LinkSD1, DLinkSD1, LinkMD1, DLinkMD1, LinkL, DLinkL, LinkD1, DLinkD1, LinkPopupD1, DLinkPopupD1, LinkR, DLinkR, LinkS, DLinkS)

                Next


                ' d holds the list size, abs the index of the first run in the pair under test,
                ' and dX the gap between two neighbouring runs.
                Dim d, abs As Short
                Dim dX As Byte
                Dim ThisChessX, ThisChessY, CB1, CB2, CB1and2 As Short

#Region "Hen"
                ' Pair neighbouring column runs across a gap. Entries are in head order, so entry
                ' abs + 1 is the next run along the same line.
                If Hen IsNot Nothing Then
                    If Hen.Count > 1 Then
                        d = Hen.Count

                        If d >= 2 Then
                            For abs = 0 To d - 2 Step 1
                                ' The flag set when the previous index formed a pair skips this
                                ' index and clears itself, so each run joins at most one pair.
                                If SubMatrix = True Then SubMatrix = False : Continue For


                                ' dX is the number of cells between the last stone of run abs and
                                ' the head of run abs + 1. In the worked column it is 5 - 1 - 2 -
                                ' 1 = 1.
                                dX = Hen(abs + 1).headJ - 1 - Hen(abs).headJ - Hen(abs).CB
                                ' The pair counts only if the gap lies inside run abs's R room,
                                ' which holds only empty or own cells, so no opposing stone
                                ' separates them. With R = 4 and dX = 1 the worked pair proceeds.
                                If dX < Hen(abs).R Then

                                    ' When a third run follows, run abs + 1 could pair either way.
                                    ' dC is the gap to that third run, or 100 when that gap is not
                                    ' inside the R room of abs + 1, so any real dX beats it.
                                    If abs + 3 <= d Then
                                        Dim dC As Byte = Hen(abs + 2).headJ - 1 - Hen(abs + 1).headJ - Hen(abs + 1).CB
                                        If dC < Hen(abs + 1).R Then
                                        Else
                                            dC = 100
                                        End If


                                        ' The closer neighbour wins; on an equal gap the pair with
                                        ' abs is kept when run abs is at least as long as the
                                        ' third run. Otherwise nothing is scored at this index and
                                        ' the next one pairs abs + 1 with abs + 2; for example dX
                                        ' = 2 against dC = 1 skips this pair.
                                        If dX < dC OrElse (dX = dC AndAlso Hen(abs).CB >= Hen(abs + 2).CB) Then
                                            SubMatrix = True
                                            ' L0 for DisScore is the free room outside the pair on
                                            ' the first run's side and R0 the room beyond the
                                            ' second run; CB1 and CB2 are each run's CB. The
                                            ' worked column gives L0 = 2, R0 = 2, CB1 = 1, CB2 =
                                            ' 0.
                                            ThisChessX = Hen(abs).L


                                            ThisChessY = Hen(abs + 1).R
                                            CB1 = Hen(abs).CB
                                            CB2 = Hen(abs + 1).CB


                                            CB1and2 = CB1 + CB2

                                            DisScore(IsMeta, CB1and2, CB1, CB2, ThisChessX, ThisChessY, dX, x, ScoreDirection, DLinky, DLinkyD1, DLinkD2, Linky, LinkyD1, LinkD2, DLinkU2, DLinkUS2, DLinkUSD2, LinkU2, LinkUS2, LinkUSD2, LinkU3_1W, DLinkU3_1W, LinkU3_2W, DLinkU3_2W, LinkD2_2, DLinkD2_2, ULink23S, DULink23S, LinkDF1, DLinkDF1, LinkU3S, DLinkU3S, LinkDF3, DLinkDF3, LinkU2S, DLinkU2S, LinkMD1, LinkL, DLinkMD1, DLinkL, LinkD1, DLinkD1, LinkPopupD1, DLinkPopupD1)

                                        End If
                                    Else
                                        ' With no third run the connected neighbour is paired
                                        ' directly.
                                        SubMatrix = True

                                        ThisChessX = Hen(abs).L
                                        ThisChessY = Hen(abs + 1).R
                                        CB1 = Hen(abs).CB
                                        CB2 = Hen(abs + 1).CB


                                        CB1and2 = CB1 + CB2

                                        DisScore(IsMeta, CB1and2, CB1, CB2, ThisChessX, ThisChessY, dX, x, ScoreDirection, DLinky, DLinkyD1, DLinkD2, Linky, LinkyD1, LinkD2, DLinkU2, DLinkUS2, DLinkUSD2, LinkU2, LinkUS2, LinkUSD2, LinkU3_1W, DLinkU3_1W, LinkU3_2W, DLinkU3_2W, LinkD2_2, DLinkD2_2, ULink23S, DULink23S, LinkDF1, DLinkDF1, LinkU3S, DLinkU3S, LinkDF3, DLinkDF3, LinkU2S, DLinkU2S, LinkMD1, LinkL, DLinkMD1, DLinkL, LinkD1, DLinkD1, LinkPopupD1, DLinkPopupD1)

                                    End If


                                End If

                            Next
                        End If

                        ' Cleared so a flag set at the last index of this direction cannot skip
                        ' the first pair of the next direction.
                        SubMatrix = False

                    End If
                End If
#End Region
#Region "Su"
                ' Row runs advance in the first index, so the same pairing rule is applied with
                ' headK in place of headJ.
                If Su IsNot Nothing Then
                    If Su.Count > 1 Then
                        d = Su.Count
                        If d >= 2 Then
                            For abs = 0 To d - 2 Step 1
                                If SubMatrix = True Then SubMatrix = False : Continue For


                                dX = Su(abs + 1).headK - 1 - Su(abs).headK - Su(abs).CB
                                If dX < Su(abs).R Then

                                    If abs + 3 <= d Then
                                        Dim dC As Byte = Su(abs + 2).headK - 1 - Su(abs + 1).headK - Su(abs + 1).CB
                                        If dC < Su(abs + 1).R Then

                                        Else
                                            dC = 100

                                        End If


                                        If dX < dC OrElse (dX = dC AndAlso Su(abs).CB >= Su(abs + 2).CB) Then
                                            SubMatrix = True
                                            ThisChessX = Su(abs).L


                                            ThisChessY = Su(abs + 1).R
                                            CB1 = Su(abs).CB
                                            CB2 = Su(abs + 1).CB


                                            CB1and2 = CB1 + CB2

                                            DisScore(IsMeta, CB1and2, CB1, CB2, ThisChessX, ThisChessY, dX, x, ScoreDirection, DLinky, DLinkyD1, DLinkD2, Linky, LinkyD1, LinkD2, DLinkU2, DLinkUS2, DLinkUSD2, LinkU2, LinkUS2, LinkUSD2, LinkU3_1W, DLinkU3_1W, LinkU3_2W, DLinkU3_2W, LinkD2_2, DLinkD2_2, ULink23S, DULink23S, LinkDF1, DLinkDF1, LinkU3S, DLinkU3S, LinkDF3, DLinkDF3, LinkU2S, DLinkU2S, LinkMD1, LinkL, DLinkMD1, DLinkL, LinkD1, DLinkD1, LinkPopupD1, DLinkPopupD1)

                                        End If
                                    Else
                                        SubMatrix = True

                                        ThisChessX = Su(abs).L
                                        ThisChessY = Su(abs + 1).R
                                        CB1 = Su(abs).CB
                                        CB2 = Su(abs + 1).CB


                                        CB1and2 = CB1 + CB2

                                        DisScore(IsMeta, CB1and2, CB1, CB2, ThisChessX, ThisChessY, dX, x, ScoreDirection, DLinky, DLinkyD1, DLinkD2, Linky, LinkyD1, LinkD2, DLinkU2, DLinkUS2, DLinkUSD2, LinkU2, LinkUS2, LinkUSD2, LinkU3_1W, DLinkU3_1W, LinkU3_2W, DLinkU3_2W, LinkD2_2, DLinkD2_2, ULink23S, DULink23S, LinkDF1, DLinkDF1, LinkU3S, DLinkU3S, LinkDF3, DLinkDF3, LinkU2S, DLinkU2S, LinkMD1, LinkL, DLinkMD1, DLinkL, LinkD1, DLinkD1, LinkPopupD1, DLinkPopupD1)

                                    End If


                                End If

                            Next
                        End If

                        SubMatrix = False

                    End If
                End If
#End Region
#Region "Pie"
                If Pie IsNot Nothing Then
                    If Pie.Count > 1 Then
                        d = Pie.Count
                        If d >= 2 Then
                            For abs = 0 To d - 2 Step 1
                                If SubMatrix = True Then SubMatrix = False : Continue For


                                ' Pie entries come in increasing headK but each run extends toward
                                ' lower x and higher second index. The gap is therefore measured
                                ' from the far end of run abs + 1 to the head of run abs, and it
                                ' must lie inside the R room of abs + 1.
                                dX = Pie(abs).headJ - 1 - Pie(abs + 1).headJ - Pie(abs + 1).CB
                                If dX < Pie(abs + 1).R Then

                                    If abs + 3 <= d Then
                                        Dim dC As Byte = Pie(abs + 1).headJ - 1 - Pie(abs + 2).headJ - Pie(abs + 2).CB
                                        If dC < Pie(abs + 2).R Then
                                        Else
                                            dC = 100
                                        End If


                                        If dX < dC OrElse (dX = dC AndAlso Pie(abs).CB >= Pie(abs + 2).CB) Then
                                            SubMatrix = True
                                            ' Roles swap to match: abs + 1 acts as the first run,
                                            ' so its L is the outer room and its CB becomes CB1,
                                            ' while abs supplies R as the far outer room and CB2.
                                            ' The tie rule still compares abs with abs + 2 by
                                            ' length.
                                            ThisChessY = Pie(abs).R
                                            ThisChessX = Pie(abs + 1).L


                                            CB2 = Pie(abs).CB
                                            CB1 = Pie(abs + 1).CB


                                            CB1and2 = CB1 + CB2

                                            DisScore(IsMeta, CB1and2, CB1, CB2, ThisChessX, ThisChessY, dX, x, ScoreDirection, DLinky, DLinkyD1, DLinkD2, Linky, LinkyD1, LinkD2, DLinkU2, DLinkUS2, DLinkUSD2, LinkU2, LinkUS2, LinkUSD2, LinkU3_1W, DLinkU3_1W, LinkU3_2W, DLinkU3_2W, LinkD2_2, DLinkD2_2, ULink23S, DULink23S, LinkDF1, DLinkDF1, LinkU3S, DLinkU3S, LinkDF3, DLinkDF3, LinkU2S, DLinkU2S, LinkMD1, LinkL, DLinkMD1, DLinkL, LinkD1, DLinkD1, LinkPopupD1, DLinkPopupD1)

                                        End If
                                    Else
                                        SubMatrix = True
                                        ThisChessY = Pie(abs).R
                                        ThisChessX = Pie(abs + 1).L

                                        CB2 = Pie(abs).CB
                                        CB1 = Pie(abs + 1).CB


                                        CB1and2 = CB1 + CB2

                                        DisScore(IsMeta, CB1and2, CB1, CB2, ThisChessX, ThisChessY, dX, x, ScoreDirection, DLinky, DLinkyD1, DLinkD2, Linky, LinkyD1, LinkD2, DLinkU2, DLinkUS2, DLinkUSD2, LinkU2, LinkUS2, LinkUSD2, LinkU3_1W, DLinkU3_1W, LinkU3_2W, DLinkU3_2W, LinkD2_2, DLinkD2_2, ULink23S, DULink23S, LinkDF1, DLinkDF1, LinkU3S, DLinkU3S, LinkDF3, DLinkDF3, LinkU2S, DLinkU2S, LinkMD1, LinkL, DLinkMD1, DLinkL, LinkD1, DLinkD1, LinkPopupD1, DLinkPopupD1)

                                    End If


                                End If

                            Next
                        End If

                        SubMatrix = False

                    End If
                End If

#End Region
#Region "Na"
                If Na IsNot Nothing Then
                    If Na.Count > 1 Then
                        d = Na.Count
                        If d >= 2 Then
                            For abs = 0 To d - 2 Step 1
                                If SubMatrix = True Then SubMatrix = False : Continue For


                                ' Diagonal runs are ordered and oriented like row runs, so the gap
                                ' is measured with headK the same way.
                                dX = Na(abs + 1).headK - 1 - Na(abs).headK - Na(abs).CB
                                If dX < Na(abs).R Then

                                    If abs + 3 <= d Then
                                        Dim dC As Byte = Na(abs + 2).headK - 1 - Na(abs + 1).headK - Na(abs + 1).CB
                                        If dC < Na(abs + 1).R Then
                                        Else
                                            dC = 100
                                        End If


                                        If dX < dC OrElse (dX = dC AndAlso Na(abs).CB >= Na(abs + 2).CB) Then
                                            SubMatrix = True
                                            ThisChessX = Na(abs).L


                                            ThisChessY = Na(abs + 1).R
                                            CB1 = Na(abs).CB
                                            CB2 = Na(abs + 1).CB


                                            CB1and2 = CB1 + CB2


                                            DisScore(IsMeta, CB1and2, CB1, CB2, ThisChessX, ThisChessY, dX, x, ScoreDirection, DLinky, DLinkyD1, DLinkD2, Linky, LinkyD1, LinkD2, DLinkU2, DLinkUS2, DLinkUSD2, LinkU2, LinkUS2, LinkUSD2, LinkU3_1W, DLinkU3_1W, LinkU3_2W, DLinkU3_2W, LinkD2_2, DLinkD2_2, ULink23S, DULink23S, LinkDF1, DLinkDF1, LinkU3S, DLinkU3S, LinkDF3, DLinkDF3, LinkU2S, DLinkU2S, LinkMD1, LinkL, DLinkMD1, DLinkL, LinkD1, DLinkD1, LinkPopupD1, DLinkPopupD1)

                                        End If
                                    Else
                                        SubMatrix = True
                                        ThisChessX = Na(abs).L
                                        ThisChessY = Na(abs + 1).R

                                        CB1 = Na(abs).CB
                                        CB2 = Na(abs + 1).CB


                                        CB1and2 = CB1 + CB2

                                        DisScore(IsMeta, CB1and2, CB1, CB2, ThisChessX, ThisChessY, dX, x, ScoreDirection, DLinky, DLinkyD1, DLinkD2, Linky, LinkyD1, LinkD2, DLinkU2, DLinkUS2, DLinkUSD2, LinkU2, LinkUS2, LinkUSD2, LinkU3_1W, DLinkU3_1W, LinkU3_2W, DLinkU3_2W, LinkD2_2, DLinkD2_2, ULink23S, DULink23S, LinkDF1, DLinkDF1, LinkU3S, DLinkU3S, LinkDF3, DLinkDF3, LinkU2S, DLinkU2S, LinkMD1, LinkL, DLinkMD1, DLinkL, LinkD1, DLinkD1, LinkPopupD1, DLinkPopupD1)

                                    End If


                                End If

                            Next
                        End If

                        SubMatrix = False

                    End If
                End If
#End Region


                ' Edge penalty, checked in order so the first matching ring decides: 40 for index
                ' 0, conD2CB2W (30) for 1, 20 for 2, 10 for 3. It sits inside both loops and runs
                ' four times per call, so a move at (0, 7) lowers score and scoreA by 160 each.
                ' For (1, 3), m0 = 1 matches before n0 = 3 is tested.
                If m0 = 0 OrElse n0 = 0 Then
                    Result.score -= 40
                    Result.scoreA -= 40
                ElseIf m0 = 1 OrElse n0 = 1 Then
                    Result.score -= conD2CB2W
                    Result.scoreA -= conD2CB2W
                ElseIf m0 = 2 OrElse n0 = 2 Then
                    Result.score -= 20
                    Result.scoreA -= 20
                ElseIf m0 = 3 OrElse n0 = 3 Then
                    Result.score -= 10
                    Result.scoreA -= 10
                End If

                ' Move this pass's total to its colour: x = 0 is colour z given by the caller and
                ' x = 1 the other colour. In the subtracting outer pass ScoreDirection is negative
                ' and lowers the total.
                If x = 1 Then
                    ScoreEnemy += ScoreDirection
                    ScoreDirection = 0

                ElseIf x = 0 Then
                    ScoreMe += ScoreDirection
                    ScoreDirection = 0

                End If

                ' Flip the colour for the next inner pass; two flips restore z, so the second
                ' outer pass scans colours in the same order. A z other than 1 or 2 is not
                ' flipped, and then both inner passes scan that same value.
                If z = 1 Then
                    z = 2
                ElseIf z = 2 Then
                    z = 1
                End If

                ' The run lists are instance fields shared by every pass and call; clearing them
                ' here keeps one pass's runs out of the next.
                Hen.Clear()
                Su.Clear()
                Pie.Clear()
                Na.Clear()

            Next


            ' Remove the stone so the subtracting pass scans the four lines as they were without
            ' the move.
            npos(m0, n0) = 0

            ' From here every OPLink subtracts, so counts found both with and without the stone
            ' cancel.
            IsMeta = True

        Next


        ' Strategys receives the updated counters, the copies from before the update, the class
        ' code by reference, and both result scores by reference so it can add the pattern totals
        ' to the edge penalty.
        Strategys(bytClass, Result.score, Result.scoreA, deep, ScoreMe, ScoreEnemy, UScoreMe, LinkS, DLinkR, DLinkU2S, DLinkPopupD1, DLinkU3S, DLinkDF3, DLinkDF1, DULink23S, DLinkD2_2, LinkR, LinkPopupD1, LinkU2S, LinkU3S, LinkDF3, LinkDF1, LinkD2_2, ULink23S, LinkL, LinkyD1, DLinkL, DLinkyD1, DLinkD1, DLinkU3_1W, DLinkU3_2W, DLinkMD1, DLinky, blkDLinkL, blkDLinkyD1, blkDLinkM, DLinkM, blkDLinkMD1, blkDLinky, blkDLinkU2, blkDLinkU3_1W, blkDLinkU3_2W, blkDLinkD1, DLinkU2, LinkMD1, Linky, LinkU2, LinkD1, LinkU3_1W, LinkU3_2W, blkLinkMD1, blkLinky, blkLinkU2, blkLinkD1, blkLinkU3_1W, blkLinkU3_2W, LinkM, blkLinkM)
        Result.ChessClass = bytClass
        Return Result

    End Function

    ''' <summary>
    ''' Adds num when IsMeta is False and subtracts it when True. A negative num reverses the
    ''' direction, which is how callers take back a count recorded earlier: OPLink(Link2, False, -1)
    ''' lowers Link2 by one.
    ''' </summary>
    Friend Shared Sub OPLink(ByRef Link As SByte, IsMeta As Boolean, num As SByte)
        If IsMeta Then
            Link -= num
        Else
            Link += num
        End If

    End Sub
    ''' <summary>
    ''' Same add-or-subtract rule for Long scores. Calls that pass Not IsMeta subtract a weight in
    ''' the adding pass, cancelling a single-run weight that BaseScore gave a run now scored inside
    ''' a larger shape.
    ''' </summary>
    Friend Shared Sub OPLink(ByRef Score0 As Long, IsMeta As Boolean, conNum As Long)
        If IsMeta Then
            Score0 -= conNum
        Else
            Score0 += conNum
        End If
    End Sub

    ''' <summary>
    ''' Scores one run. CB is the run length minus one, and L and R are its free space. The filter
    ''' in Score.Score guarantees L + R &gt;= 4 - CB, so the two branches of each case cover every run that
    ''' reaches it. More room than that minimum counts as open unless one side is 0. Exactly the
    ''' minimum leaves exactly five cells, so there is only one way to make five, and it is scored
    ''' as closed. i = 0 writes the Link side; any other value writes the ELink side.
    ''' </summary>
    Friend Shared Sub BaseScore(IsMeta As Boolean, CB As Byte, L As Byte, R As Byte, ByRef Score0 As Long, i As Byte, ByRef Link1W As SByte, ByRef ELink1W As SByte, ByRef Link1 As SByte, ByRef Elink1 As SByte, ByRef Link2W As SByte, ByRef ELink2W As SByte, ByRef Link2 As SByte, ByRef Elink2 As SByte, ByRef Link3 As SByte, ByRef Elink3 As SByte, ByRef Link3W As SByte, ByRef ELink3W As SByte, ByRef Link4W As SByte, ByRef Elink4W As SByte, ByRef Link4 As SByte, ByRef Elink4 As SByte, ByRef Link5 As SByte, ByRef Elink5 As SByte)

        ' CB is 0 to 4 because the run scan caps it, and there is no Case Else. Example: CB = 2
        ' with L = 2, R = 1 adds conCB3 (200) and one Link3; L = 0, R = 3 adds conCB3Wall (80) and
        ' one Link3W; L = 1, R = 1 is the minimum room and also gets the closed weight.
        Select Case CB
            Case 0
#Region "No.1"
                If (L + R) > 4 Then
                    If L = 0 OrElse R = 0 Then
                        ' A closed lone stone still counts in Link1W but adds no score.
                        OPLink(Score0, IsMeta, 0)
                        If i = 0 Then
                            OPLink(Link1W, IsMeta, 1)
                        Else
                            OPLink(ELink1W, IsMeta, 1)
                        End If

                    Else
                        OPLink(Score0, IsMeta, conCB1)
                        If i = 0 Then
                            OPLink(Link1, IsMeta, 1)
                        Else
                            OPLink(Elink1, IsMeta, 1)
                        End If

                    End If

                ElseIf (L + R) = 4 Then
                    OPLink(Score0, IsMeta, 0)
                    If i = 0 Then
                        OPLink(Link1W, IsMeta, 1)
                    Else
                        OPLink(ELink1W, IsMeta, 1)
                    End If
                End If
#End Region
            Case 1
#Region "No.2"
                If (L + R) > 3 Then
                    If L = 0 OrElse R = 0 Then
                        OPLink(Score0, IsMeta, conCB2Wall)

                        If i = 0 Then
                            OPLink(Link2W, IsMeta, 1)
                        Else
                            OPLink(ELink2W, IsMeta, 1)
                        End If

                    Else
                        OPLink(Score0, IsMeta, conCB2)

                        If i = 0 Then
                            OPLink(Link2, IsMeta, 1)
                        Else
                            OPLink(Elink2, IsMeta, 1)
                        End If

                    End If
                ElseIf (L + R) = 3 Then
                    OPLink(Score0, IsMeta, conCB2Wall)

                    If i = 0 Then
                        OPLink(Link2W, IsMeta, 1)
                    Else
                        OPLink(ELink2W, IsMeta, 1)
                    End If
                End If

#End Region
            Case 2
#Region "No.3"
                If (L + R) > 2 Then
                    If L = 0 OrElse R = 0 Then
                        OPLink(Score0, IsMeta, conCB3Wall)

                        If i = 0 Then
                            OPLink(Link3W, IsMeta, 1)
                        Else
                            OPLink(ELink3W, IsMeta, 1)
                        End If

                    Else
                        OPLink(Score0, IsMeta, conCB3)

                        If i = 0 Then
                            OPLink(Link3, IsMeta, 1)
                        Else
                            OPLink(Elink3, IsMeta, 1)
                        End If
                    End If
                ElseIf (L + R) = 2 Then
                    OPLink(Score0, IsMeta, conCB3Wall)
                    If i = 0 Then
                        OPLink(Link3W, IsMeta, 1)
                    Else
                        OPLink(ELink3W, IsMeta, 1)
                    End If

                End If
#End Region
            Case 3
#Region "No.4"
                If (L + R) > 1 Then
                    If L = 0 OrElse R = 0 Then
                        OPLink(Score0, IsMeta, conCB4Wall)

                        If i = 0 Then
                            OPLink(Link4W, IsMeta, 1)
                        Else
                            OPLink(Elink4W, IsMeta, 1)
                        End If

                    Else
                        OPLink(Score0, IsMeta, conCB4)

                        If i = 0 Then
                            OPLink(Link4, IsMeta, 1)
                        Else
                            OPLink(Elink4, IsMeta, 1)
                        End If
                    End If
                ElseIf (L + R) = 1 Then
                    OPLink(Score0, IsMeta, conCB4Wall)

                    If i = 0 Then
                        OPLink(Link4W, IsMeta, 1)
                    Else
                        OPLink(Elink4W, IsMeta, 1)
                    End If

                End If
#End Region
            Case 4
#Region "No.5"
                ' Five in a row: L and R are not tested, so any stored five adds conCB5 and one
                ' Link5.
                OPLink(Score0, IsMeta, conCB5)
                If i = 0 Then
                    OPLink(Link5, IsMeta, 1)
                Else
                    OPLink(Elink5, IsMeta, 1)
                End If
#End Region
        End Select


    End Sub


    ''' <summary>
    ''' Scores two runs of one colour separated by bytDistance empty cells as one shape. Combo is
    ''' CB1 + CB2, so the shape holds Combo + 2 stones; ComboL and ComboR are each run's CB and L0,
    ''' R0 the free room outside the first and the second run. It adds a weight to Score0, counts
    ''' the shape in one gapped counter, and for some shapes lowers single-run counters that
    ''' BaseScore raised for the parts. Gaps other than 1 or 2 add nothing.
    ''' </summary>
    Public Shared Sub DisScore(IsMeta As Boolean, Combo As Byte, ComboL As Byte, ComboR As Byte, L0 As Byte, R0 As Byte, bytDistance As Byte, i As Byte, ByRef Score0 As Long, ByRef ELink2D1 As SByte, ByRef ELink3D1 As SByte, ByRef ELink2WD1 As SByte, ByRef Link2D1 As SByte, ByRef Link3D1 As SByte, ByRef Link2WD1 As SByte, ByRef ELink2D2 As SByte, ByRef ELink3D2 As SByte, ByRef ELink2WD2 As SByte, ByRef Link2D2 As SByte, ByRef Link3D2 As SByte, ByRef Link2WD2 As SByte, ByRef link3D1_1W As SByte, ByRef Elink3D1_1W As SByte, ByRef link3D1_2W As SByte, ByRef Elink3D1_2W As SByte, ByRef link4D1_22WW As SByte, ByRef Elink4D1_22WW As SByte, ByRef link4D1_22W As SByte, ByRef Elink4D1_22W As SByte, ByRef link4D1_22 As SByte, ByRef Elink4D1_22 As SByte, ByRef link4D1_1W As SByte, ByRef Elink4D1_1W As SByte, ByRef link4D1_3W As SByte, ByRef Elink4D1_3W As SByte, ByRef Link4D1_13 As SByte, ByRef ELink4D1_13 As SByte, ByRef Link2 As SByte, ByRef Link3 As SByte, ByRef Elink2 As SByte, ByRef Elink3 As SByte, ByRef Link3W As SByte, ByRef Elink3W As SByte, ByRef Link4W As SByte, ByRef Elink4W As SByte)
        ' Only shapes with room for five are scored: stones plus gap plus outer room must reach 5.
        ' The worked column gives 3 + 2 + 2 + 1 = 8.
        If (Combo + 2) + L0 + R0 + bytDistance >= 5 Then
            Select Case bytDistance
                Case 1
                    Select Case Combo
                        Case 0
#Region "No.6"
                            ' Two lone stones one apart are closed when an outer side has no room
                            ' or the total is exactly five cells. Example: L0 = 1, R0 = 1 gives 2
                            ' + 1 + 1 + 1 = 5, so conD1CB2Wall (10) and one Link2WD1.
                            If L0 = 0 OrElse R0 = 0 OrElse ((Combo + 2) + L0 + R0 + bytDistance) = 5 Then
                                OPLink(Score0, IsMeta, conD1CB2Wall)

                                If i = 0 Then
                                    OPLink(Link2WD1, IsMeta, 1)
                                Else
                                    OPLink(ELink2WD1, IsMeta, 1)
                                End If

                            Else
                                OPLink(Score0, IsMeta, conD1CB2)
                                If i = 0 Then
                                    OPLink(Link2D1, IsMeta, 1)


                                Else
                                    OPLink(ELink2D1, IsMeta, 1)
                                End If

                            End If
#End Region
                        Case 1
#Region "No.7"

                            ' Three stones as a pair and a single. One of ComboL, ComboR is 0 and
                            ' the other 1, so with a blocked side exactly one of the two inner
                            ' tests holds.
                            If L0 = 0 OrElse R0 = 0 Then


                                ' AndAlso binds tighter than OrElse: the test reads (L0 = 0 and
                                ' ComboL = 0) or (R0 = 0 and ComboR = 0), meaning the single is
                                ' against the blocked side.
                                If L0 = 0 AndAlso ComboL = 0 OrElse R0 = 0 AndAlso ComboR = 0 Then

                                    OPLink(Score0, IsMeta, conD1CB3_1W)

                                    If i = 0 Then

                                        OPLink(link3D1_1W, IsMeta, 1)

                                        ' When the outer room adds up to at least two cells, one
                                        ' Link2 count is taken back through a -1 in OPLink.
                                        If L0 + R0 >= 2 Then
                                            OPLink(Link2, IsMeta, -1)
                                        End If
                                    Else
                                        OPLink(Elink3D1_1W, IsMeta, 1)

                                        If L0 + R0 >= 2 Then
                                            OPLink(Elink2, IsMeta, -1)
                                        End If

                                    End If

                                ElseIf L0 = 0 AndAlso ComboL = 1 OrElse R0 = 0 AndAlso ComboR = 1 Then
                                    OPLink(Score0, IsMeta, conD1CB3_2W)

                                    If i = 0 Then
                                        OPLink(link3D1_2W, IsMeta, 1)

                                    Else
                                        OPLink(Elink3D1_2W, IsMeta, 1)

                                    End If
                                End If

                            Else
                                ' Both outer sides free. The worked column lands here, adding
                                ' conD1CB3 (150) and one Link3D1 and taking back one Link2.
                                OPLink(Score0, IsMeta, conD1CB3)
                                If i = 0 Then
                                    OPLink(Link3D1, IsMeta, 1)

                                    If L0 + R0 >= 2 Then OPLink(Link2, IsMeta, -1)

                                Else
                                    OPLink(ELink3D1, IsMeta, 1)

                                    If L0 + R0 >= 2 Then OPLink(Elink2, IsMeta, -1)
                                End If

                            End If
#End Region
                        Case 2
#Region "No.8"

                            ' Four stones: equal ComboL and ComboR means two pairs of two;
                            ' otherwise a single and a three, as 0 and 2 in either order. Two open
                            ' pairs take back two Link2 counts, one blocked side takes back one,
                            ' and both blocked take back none.
                            If ComboL = ComboR Then

                                If L0 = 0 AndAlso R0 = 0 Then
                                    OPLink(Score0, IsMeta, conD1CB4_22WW)
                                    If i = 0 Then
                                        OPLink(link4D1_22WW, IsMeta, 1)

                                    Else
                                        OPLink(Elink4D1_22WW, IsMeta, 1)

                                    End If

                                ElseIf L0 = 0 OrElse R0 = 0 Then
                                    OPLink(Score0, IsMeta, conD1CB4_22W)
                                    If i = 0 Then
                                        OPLink(link4D1_22W, IsMeta, 1)

                                        If L0 + R0 >= 1 Then
                                            OPLink(Link2, IsMeta, -1)
                                        End If
                                    Else
                                        OPLink(Elink4D1_22W, IsMeta, 1)

                                        If L0 + R0 >= 1 Then
                                            OPLink(Elink2, IsMeta, -1)
                                        End If
                                    End If

                                Else
                                    OPLink(Score0, IsMeta, conD1CB4_22)
                                    If i = 0 Then
                                        OPLink(link4D1_22, IsMeta, 1)
                                        OPLink(Link2, IsMeta, -2)

                                    Else
                                        OPLink(Elink4D1_22, IsMeta, 1)
                                        OPLink(Elink2, IsMeta, -2)

                                    End If

                                End If
                            Else
                                If L0 = 0 OrElse R0 = 0 Then

                                    ' Blocked beside the three gives conD1CB4_3W (95) and drops
                                    ' one Link3W; blocked beside the single gives conD1CB4_1W
                                    ' (130) and drops one Link3. When both sides are blocked the
                                    ' first test holds, because one of the runs is the three.
                                    If L0 = 0 AndAlso ComboL = 2 OrElse R0 = 0 AndAlso ComboR = 2 Then
                                        OPLink(Score0, IsMeta, conD1CB4_3W)
                                        If i = 0 Then
                                            OPLink(link4D1_3W, IsMeta, 1)
                                            OPLink(Link3W, IsMeta, -1)

                                        Else
                                            OPLink(Elink4D1_3W, IsMeta, 1)
                                            OPLink(Elink3W, IsMeta, -1)

                                        End If
                                    ElseIf L0 = 0 AndAlso ComboL = 0 OrElse R0 = 0 AndAlso ComboR = 0 Then

                                        OPLink(Score0, IsMeta, conD1CB4_1W)
                                        If i = 0 Then
                                            OPLink(link4D1_1W, IsMeta, 1)

                                            If L0 + R0 >= 1 Then
                                                OPLink(Link3, IsMeta, -1)
                                            End If
                                        Else
                                            OPLink(Elink4D1_1W, IsMeta, 1)

                                            If L0 + R0 >= 1 Then
                                                OPLink(Elink3, IsMeta, -1)
                                            End If


                                        End If

                                    End If

                                Else
                                    ' Both outer sides free: conD1CB4_13 (190), the largest
                                    ' gapped-four weight, and one Link3 taken back.
                                    OPLink(Score0, IsMeta, conD1CB4_13)
                                    If i = 0 Then
                                        OPLink(Link4D1_13, IsMeta, 1)
                                        OPLink(Link3, IsMeta, -1)


                                    Else
                                        OPLink(ELink4D1_13, IsMeta, 1)
                                        OPLink(Elink3, IsMeta, -1)


                                    End If
                                End If

                            End If

#End Region
                        Case Else
#Region "No.9"

                            ' Five or more stones across a one-cell gap; Combo is at least 3 in
                            ' this branch, so the test always holds. Example in the adding pass
                            ' with ComboL = 1, L0 = 2, ComboR = 2, R0 = 0: +180, then -100 and one
                            ' Link2 off, then -80 and one Link3W off, net 0, and Link4W gains one
                            ' below.
                            If Combo >= 3 Then

                                OPLink(Score0, IsMeta, conCB4Wall)

                                ' A blocked side cancels the closed weight of a three or four on
                                ' that side; a run of one or two there is left alone.
                                If L0 = 0 Then
                                    If ComboL = 2 Then
                                        OPLink(Score0, Not IsMeta, conCB3Wall)

                                        If i = 0 Then
                                            OPLink(Link3W, IsMeta, -1)

                                        Else
                                            OPLink(Elink3W, IsMeta, -1)

                                        End If
                                    ElseIf ComboL = 3 Then
                                        OPLink(Score0, Not IsMeta, conCB4Wall)

                                        If i = 0 Then
                                            OPLink(Link4W, IsMeta, -1)

                                        Else
                                            OPLink(Elink4W, IsMeta, -1)

                                        End If
                                    End If
                                End If

                                ' A side with room cancels the open weight of a two or three on
                                ' that side; a lone stone or a four there is left alone.
                                If L0 > 0 Then
                                    If ComboL = 1 Then
                                        OPLink(Score0, Not IsMeta, conCB2)

                                        If i = 0 Then
                                            OPLink(Link2, IsMeta, -1)

                                        Else
                                            OPLink(Elink2, IsMeta, -1)

                                        End If
                                    ElseIf ComboL = 2 Then
                                        OPLink(Score0, Not IsMeta, conCB3)

                                        If i = 0 Then
                                            OPLink(Link3, IsMeta, -1)

                                        Else
                                            OPLink(Elink3, IsMeta, -1)

                                        End If
                                    End If
                                End If


                                If R0 = 0 Then
                                    If ComboR = 2 Then
                                        OPLink(Score0, Not IsMeta, conCB3Wall)

                                        If i = 0 Then
                                            OPLink(Link3W, IsMeta, -1)

                                        Else
                                            OPLink(Elink3W, IsMeta, -1)
                                        End If
                                    ElseIf ComboR = 3 Then
                                        OPLink(Score0, Not IsMeta, conCB4Wall)
                                        If i = 0 Then
                                            OPLink(Link4W, IsMeta, -1)

                                        Else
                                            OPLink(Elink4W, IsMeta, -1)
                                        End If
                                    End If
                                End If

                                If R0 > 0 Then
                                    If ComboR = 1 Then
                                        OPLink(Score0, Not IsMeta, conCB2)
                                        If i = 0 Then
                                            OPLink(Link2, IsMeta, -1)

                                        Else
                                            OPLink(Elink2, IsMeta, -1)

                                        End If
                                    ElseIf ComboR = 2 Then
                                        OPLink(Score0, Not IsMeta, conCB3)
                                        If i = 0 Then
                                            OPLink(Link3, IsMeta, -1)

                                        Else
                                            OPLink(Elink3, IsMeta, -1)
                                        End If
                                    End If
                                End If

                            End If

                            ' Counts the shape in Link4W, except when the first run is four stones
                            ' with room on its side and the second run is not also four stones
                            ' with room.
                            If L0 > 0 Then
                                If ComboL = 3 AndAlso Not (R0 > 0 AndAlso ComboR = 3) Then

                                Else
                                    If i = 0 Then
                                        OPLink(Link4W, IsMeta, 1)
                                    Else
                                        OPLink(Elink4W, IsMeta, 1)
                                    End If
                                End If
                            Else
                                If i = 0 Then
                                    OPLink(Link4W, IsMeta, 1)
                                Else
                                    OPLink(Elink4W, IsMeta, 1)
                                End If
                            End If

#End Region
                    End Select


                Case 2
#Region "No.10"
                    Select Case Combo
                        ' Gap of two cells with two lone stones: conD2CB2W (30) and Link2WD2 if an
                        ' outer side is blocked, otherwise conD2CB2 (70) and Link2D2.
                        Case 0

                            If L0 = 0 OrElse R0 = 0 Then


                                OPLink(Score0, IsMeta, conD2CB2W)
                                If i = 0 Then
                                    OPLink(Link2WD2, IsMeta, 1)

                                Else
                                    OPLink(ELink2WD2, IsMeta, 1)

                                End If

                            Else
                                OPLink(Score0, IsMeta, conD2CB2)
                                If i = 0 Then
                                    OPLink(Link2D2, IsMeta, 1)

                                Else
                                    OPLink(ELink2D2, IsMeta, 1)

                                End If


                            End If
                        ' Three or more stones across a two-cell gap: the weight is conD2CB3W (60)
                        ' or conD2CB3 (80) by blocking, but the count always goes to Link3D2, and
                        ' no single-run counts are taken back.
                        Case Else
                            Dim LongScore As Long

                            If L0 = 0 OrElse R0 = 0 Then
                                LongScore = conD2CB3W
                                OPLink(Score0, IsMeta, LongScore)
                            Else
                                LongScore = conD2CB3
                                OPLink(Score0, IsMeta, LongScore)
                            End If

                            If i = 0 Then
                                OPLink(Link3D2, IsMeta, 1)
                            Else
                                OPLink(ELink3D2, IsMeta, 1)
                            End If


                    End Select
#End Region

            End Select
        End If


    End Sub


    ''' <summary>
    ''' Reports whether cell (k, j) holds a stone: 1 for any non-zero value, 0 for an empty cell or
    ''' for coordinates outside 0 to 14, so neighbours of edge cells can be probed without separate
    ''' bounds checks.
    ''' </summary>
    Public Shared Function MposResult(k As Short, j As Short, npos(,) As Byte) As Short

        If k < 0 OrElse j < 0 OrElse k > 14 OrElse j > 14 Then
            Return 0
        Else

            If npos(k, j) = 0 Then Return 0 Else Return 1
        End If

    End Function


    ''' <summary>
    ''' Picks the class code from the counters, first matching rule wins, then adds weighted colour
    ''' totals to Score and ScoreA. Plain parameters are updated counters and U-prefixed ones the
    ''' copies from before; Link names are colour z, ELink names the other colour. ScoreMe is passed
    ''' by value, so bonuses added to it below change only this call's sums. Being Overridable, a
    ''' derived class can replace the whole rule set.
    ''' </summary>
    Friend Overridable Sub Strategys(ByRef bytClass As SByte, ByRef Score As Long, ByRef ScoreA As Long, deep As Byte, ScoreMe As Long, ScoreEnemy As Long, UScoreMe As Long, link5 As SByte, Elink4 As SByte, ELink4D1_13 As SByte, ELink4W As SByte, Elink4d1_1W As SByte, ELink4D1_3W As SByte, ELink4D1_22 As SByte, Elink4D1_22W As SByte, ELink4D1_22WW As SByte, Link4 As SByte, Link4W As SByte, Link4D1_13 As SByte, Link4D1_1W As SByte, Link4D1_3W As SByte, Link4D1_22 As SByte, Link4D1_22WW As SByte, Link4D1_22W As SByte, Link3 As SByte, Link3D1 As SByte, Elink3 As SByte, Elink3D1 As SByte, ELink3W As SByte, Elink3D1_1W As SByte, ELink3D1_2W As SByte, Elink2 As SByte, Elink2D1 As SByte, UElink3 As SByte, UELink3D1 As SByte, UElink1 As SByte, Elink1 As SByte, UELink2 As SByte, UElink2D1 As SByte, UElink2D2 As SByte, UELink3D1_1W As SByte, UELink3D1_2W As SByte, UElink3W As SByte, ELink2D2 As SByte, Link2 As SByte, Link2D1 As SByte, Link2D2 As SByte, Link3W As SByte, link3D1_1W As SByte, link3D1_2W As SByte, ULink2 As SByte, Ulink2D1 As SByte, Ulink2D2 As SByte, Ulink3W As SByte, ULink3D1_1W As SByte, ULink3D1_2W As SByte, Link1 As SByte, ULink1 As SByte)

        ' Own five present: 30, the highest code.
        If link5 > 0 Then
#Region "No.11"
            bytClass = 30
#End Region

        ElseIf Elink4 > 0 OrElse ELink4D1_13 > 0 OrElse ELink4W > 0 OrElse Elink4d1_1W > 0 OrElse ELink4D1_3W > 0 OrElse ELink4D1_22 > 0 OrElse Elink4D1_22W > 0 OrElse ELink4D1_22WW > 0 Then
#Region "No.12"

            ' Any four-stone shape of the other colour, open, closed or gapped, outranks
            ' everything except an own five: code 2.
            bytClass = 2

#End Region

        ElseIf Link4 > 0 Then
#Region "No.13"
            ' Own open four: 29.
            bytClass = 29

#End Region

        ElseIf Link4W + Link4D1_13 + Link4D1_1W + Link4D1_3W + Link4D1_22 + Link4D1_22W + Link4D1_22WW > 1 Then
#Region "No.14"

            ' Two or more of the other own four shapes together also give 29.
            bytClass = 29

#End Region

        ElseIf Link3 + Link3D1 > 0 AndAlso (Link4W + Link4D1_13 + Link4D1_1W + Link4D1_3W + Link4D1_22 + Link4D1_22W + Link4D1_22WW > 0) Then

#Region "No.15"
            ' Exactly one own non-open four shape here, since two or more were caught above, plus
            ' an own open or gapped open three: 16 while the other colour holds any three shape,
            ' else 28.
            If (Elink3 + Elink3D1 + ELink3W + Elink3D1_1W + ELink3D1_2W) > 0 Then
                bytClass = 16
            Else
                bytClass = 28
            End If
#End Region

        ElseIf Elink3 + Elink3D1 > 0 Then
#Region "No.16"

            ' The other colour has an open or gapped open three: 16 if colour z has a four shape,
            ' else 3.
            If Link4W + Link4D1_13 + Link4D1_1W + Link4D1_3W + Link4D1_22 + Link4D1_22W + Link4D1_22WW > 0 Then
                bytClass = 16
            Else
                bytClass = 3
            End If

#End Region

        ElseIf Link3 + Link3D1 > 1 Then
#Region "No.17"
            ' Two or more own open threes: 16 when the other colour holds more than one two or
            ' closed three and at least one of those is a closed three or a gapped two, else 27.
            If Elink2 + Elink2D1 + ELink3W + Elink3D1_1W + ELink3D1_2W > 1 AndAlso (ELink3W + Elink3D1_1W + ELink3D1_2W + Elink2D1 >= 1) Then

                bytClass = 16
            Else
                bytClass = 27
            End If
#End Region

        ElseIf UElink3 - Elink3 >= 1 OrElse UELink3D1 - Elink3D1 >= 1 Then
#Region "No.18"
            ' Compared with the copies from before, the other colour lost at least one open or
            ' gapped open three.
            bytClass = 16
#End Region

        ElseIf UElink1 - Elink1 >= 3 Then
#Region "No.19"
            ' The other colour lost three or more Link1 counts, the open lone-stone count from
            ' BaseScore.
            bytClass = 16
#End Region

        Else
            Dim blnCheck As Boolean

            ' Holds when IsReTry is set at even deep, when cb19.blnTurn is set at even deep, or
            ' when it is clear at odd deep. Then the rule looks at what the other colour lost;
            ' otherwise it looks at what colour z gained.
            If ((IsReTry AndAlso deep Mod 2 = 0) OrElse (cb19.blnTurn AndAlso deep Mod 2 = 0) OrElse (cb19.blnTurn = False AndAlso deep Mod 2 <> 0)) Then
#Region "No.20"
                ' The other colour's twos and closed threes before, minus the same sum after; at
                ' least one fewer gives 16.
                If UELink2 + UElink2D1 + UElink2D2 + UELink3D1_1W + UELink3D1_2W + UElink3W - Elink2 - Elink2D1 - ELink2D2 - Elink3D1_1W - ELink3D1_2W - ELink3W >= 1 Then
                    bytClass = 16


                ElseIf UElink1 - Elink1 >= 2 Then
                    bytClass = 16

                Else
                    blnCheck = True
                End If
#End Region

            ElseIf Link2 + Link2D1 + Link2D2 + Link3W + link3D1_1W + link3D1_2W - ULink2 - Ulink2D1 - Ulink2D2 - Ulink3W - ULink3D1_1W - ULink3D1_2W >= 1 Then
                ' Colour z gained at least one two or closed three.
                bytClass = 16

            ElseIf Link1 - ULink1 >= 3 AndAlso ScoreMe - UScoreMe >= 35 AndAlso
                   Elink3 + Elink3D1 = 0 AndAlso Elink2 + Elink2D1 + ELink3W + Elink3D1_1W + ELink3D1_2W + ELink2D2 <= 1 AndAlso Link3W >= 1 Then
                ' Three more own lone-stone counts, ScoreMe at least 35 above UScoreMe, no open
                ' three of the other colour, at most one of its twos or closed threes, and at
                ' least one own Link3W give 16.
                bytClass = 16

            ElseIf Link2 + Link2D1 + Link2D2 + Link3W + link3D1_1W + link3D1_2W - ULink2 - Ulink2D1 - Ulink2D2 - Ulink3W - ULink3D1_1W - ULink3D1_2W + UELink2 + UElink2D1 + UElink2D2 + UElink3W + UELink3D1_1W + UELink3D1_2W - Elink2 - Elink2D1 - ELink2D2 - ELink3W - Elink3D1_1W - ELink3D1_2W >= 1 Then
                ' Own gain plus the other colour's loss in twos and closed threes, taken together,
                ' reaching one.
                bytClass = 16

            Else
                blnCheck = True
            End If

            If blnCheck Then
#Region "No.21"
                ' Fallback codes: without IsReTry an own three or four shape gives 16 under the
                ' first two tests, and certain gains add a bonus to ScoreMe before choosing 16;
                ' when nothing applies, or with IsReTry set, the code is 10.
                If IsReTry = False Then
                    If Link3 + Link3D1 + Link4W + Link4D1_13 + Link4D1_1W + Link4D1_3W + Link4D1_22 + Link4D1_22W + Link4D1_22WW > 0 AndAlso Link2 + Link2D1 + Link2D2 + Link3W + link3D1_1W + link3D1_2W - ULink2 - Ulink2D1 - Ulink2D2 - Ulink3W - ULink3D1_1W - ULink3D1_2W >= 0 Then
                        bytClass = 16
                    ElseIf Link3 + Link3D1 + Link4W + Link4D1_13 + Link4D1_1W + Link4D1_3W + Link4D1_22 + Link4D1_22W + Link4D1_22WW > 0 AndAlso Link2 + Link2D1 + Link2D2 + Link3W + link3D1_1W + link3D1_2W >= 0 Then
                        bytClass = 16
                    ElseIf Elink2 + Elink2D1 + ELink3W + Elink3D1_1W + ELink3D1_2W <= 1 AndAlso Link3W - Ulink3W >= 1 AndAlso Link1 - ULink1 = 3 AndAlso ScoreMe - UScoreMe >= 98 Then
                        ' Adds conD1CB4_22W (160) to this call's ScoreMe, which raises the score
                        ' sums computed below and nothing outside.
                        ScoreMe += conD1CB4_22W
                        bytClass = 16
                    ElseIf Link4W >= 1 AndAlso Link1 - ULink1 = 3 AndAlso ScoreMe - UScoreMe >= 128 Then
                        ' Flat bonus of 100, this time requiring an own Link4W and a gain of at
                        ' least 128 over UScoreMe.
                        ScoreMe += 100
                        bytClass = 16
                    ElseIf UElink1 - Elink1 >= 1 Then
                        bytClass = 16
                    Else
                        bytClass = 10
                    End If
                Else
                    bytClass = 10
                End If
#End Region
            End If

        End If

        ' Both scores get a 10000000 offset plus a mix of the colour totals. Without IsReTry, at
        ' deep equal to conCutLen or conCalDeeps, the turn-and-parity test picks ScoreMe * 5 -
        ' ScoreEnemy or -ScoreEnemy * 3 for both fields. Example: ScoreMe 300, ScoreEnemy 100 and
        ' an edge penalty of -40 give -40 + 1500 - 100 + 10000000 = 10001360.
        If IsReTry = False Then
            If deep = conCutLen OrElse deep = conCalDeeps Then
                ' AndAlso binds tighter than OrElse: (blnTurn clear and deep even) or (blnTurn set
                ' and deep odd), the opposite parity pairing to the class test above.
                If cb19.blnTurn = False AndAlso deep Mod 2 = 0 OrElse (cb19.blnTurn AndAlso deep Mod 2 <> 0) Then
                    Score += ScoreMe * 5 - ScoreEnemy + 10000000
                    ScoreA += ScoreMe * 5 - ScoreEnemy + 10000000
                Else
                    Score += -ScoreEnemy * 3 + 10000000
                    ScoreA += -ScoreEnemy * 3 + 10000000
                End If

            Else
                If cb19.blnTurn = False AndAlso deep Mod 2 = 0 OrElse (cb19.blnTurn AndAlso deep Mod 2 <> 0) Then
                    ' At other depths the two fields differ. ScoreEnemy * 1.2 makes the expression
                    ' Double, converted back to Long on the add; with ScoreMe 300 and ScoreEnemy
                    ' 100, score gains 180 + 10000000 and scoreA 500 + 10000000.
                    Score += (ScoreMe - ScoreEnemy * 1.2) + 10000000
                    ScoreA += ScoreMe * 2 - ScoreEnemy + 10000000
                Else
                    Score += -ScoreEnemy * 3 + 10000000
                    ' score keeps -3 * ScoreEnemy while scoreA gets ScoreMe - 1.5 * ScoreEnemy,
                    ' again through Double arithmetic.
                    ScoreA += (ScoreMe - ScoreEnemy * 1.5) + 10000000
                End If

            End If

        Else

            ' With IsReTry the split is by deep parity alone; at even deep ScoreEnemy is
            ' multiplied by conD2CB2W, which is 30.
            If deep Mod 2 = 0 Then
                Score += -ScoreEnemy * conD2CB2W + 10000000
                ScoreA += -ScoreEnemy * conD2CB2W + 10000000
            Else
                Score += ScoreMe * 2 - ScoreEnemy + 10000000
                ScoreA += ScoreMe * 2 - ScoreEnemy + 10000000
            End If

        End If

    End Sub

End Class
