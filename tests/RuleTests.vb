' The rules the jobs rest on: five in a row, the move record, the opening library, saved games and
' the search.
Public Class RuleTests

    ' Puts count stones of the colour on Pos from (m, n), stepping by (dm, dn).
    Private Shared Sub Line(m As Integer, n As Integer, dm As Integer, dn As Integer, count As Integer, color As Byte)
        For k = 0 To count - 1
            Pos(m + k * dm, n + k * dn) = color
        Next
    End Sub

    <Fact>
    Sub JudgeQueues_FiveOrMoreInAnyDirection()
        Dim b As New ChessBoard
        ' Across, down and both diagonals, each touching the board's edge.
        For Each d In {({14, 10, 0, 1}), ({0, 0, 1, 0}), ({10, 10, 1, 1}), ({0, 14, 1, -1})}
            ReDim Pos(14, 14)
            Line(d(0), d(1), d(2), d(3), 5, 2)
            Assert.True(b.JudgeQueues(d(0) + 2 * d(2), d(1) + 2 * d(3), 2))
            Assert.False(b.JudgeQueues(d(0) + 2 * d(2), d(1) + 2 * d(3), 1))
        Next
        ReDim Pos(14, 14)
        Line(7, 3, 0, 1, 4, 1)
        Assert.False(b.JudgeQueues(7, 5, 1))
        Pos(7, 7) = 2
        Assert.False(b.JudgeQueues(7, 6, 1))
        Pos(7, 7) = 1 : Pos(7, 8) = 1
        Assert.True(b.JudgeQueues(7, 8, 1))
        ' Cells that follow each other in number but wrap to the next row are no line.
        ReDim Pos(14, 14)
        Line(3, 12, 0, 1, 3, 1) : Line(4, 0, 0, 1, 2, 1)
        Assert.False(b.JudgeQueues(3, 14, 1))
        ReDim Pos(14, 14)
    End Sub

    <Fact>
    Sub Steps_RecordTheCellsInOrder()
        Dim b As New ChessBoard
        b.RecSteps(ChessBoard.ToSteps(2, 7))
        b.RecSteps(ChessBoard.ToSteps(14, 14))
        Assert.Equal(2, b.Steps)
        Assert.Equal(37, b.GetStepValue(0))
        Assert.Equal(224, b.GetStepVals(1))
    End Sub

    <Fact>
    Sub BestStepVal_TakesTheBestMeanAndNoFreeSlot()
        Dim node As New LearnBest.NodeMsg With {.StepVal = New Byte(7) {}, .Score = New Short(7) {}, .PT = New UShort(7) {}}
        Assert.Equal(-1, LearnBest.BestStepVal(node))
        node.StepVal(1) = 40 : node.Score(1) = 30 : node.PT(1) = 3
        node.StepVal(2) = 41 : node.Score(2) = 20 : node.PT(2) = 1
        Assert.Equal(41, LearnBest.BestStepVal(node))
    End Sub

    <Fact>
    Sub LearnBest_AGameWonAgainUpdatesItsRecordsInPlace()
        Dim path = FilePath("weightW1")
        ' White wins on row 14; the position after black's (0, 14) is learned with white's reply.
        Dim whiteWins = {0, 14, 14, 10, 0, 12, 14, 11, 0, 10, 14, 12, 0, 8, 14, 13, 0, 6, 14, 14}
        NewGame(False, False)
        Play(whiteWins)
        Dim length = New FileInfo(path).Length
        NewGame(False, False)
        Play(whiteWins)
        Assert.Equal(length, New FileInfo(path).Length)
        Dim zob = MyTable.IniZob Xor MyTable.lstZobTable(14).Empty Xor MyTable.lstZobTable(14).Black
        Dim index = lstNodeW1.FindIndex(Function(x) x.Zob = zob)
        Dim bytes = File.ReadAllBytes(path)
        Assert.Equal(zob, BitConverter.ToInt64(bytes, 48 * index))
        Assert.Equal(220, CInt(bytes(48 * index + 8)))
        Assert.Equal(20, CInt(BitConverter.ToInt16(bytes, 48 * index + 16)))
        Assert.Equal(2, CInt(BitConverter.ToUInt16(bytes, 48 * index + 32)))
        ' Another reply from the same position takes one free slot only.
        NewGame(False, False)
        Play(0, 14, 13, 10, 0, 12, 13, 11, 0, 10, 13, 12, 0, 8, 13, 13, 0, 6, 13, 14)
        Assert.Equal(1, lstNodeW1(index).StepVal.Count(Function(v) v = 13 * 15 + 10))
    End Sub

    <Fact>
    Sub PosFiles_ReadLatestFirstWithoutTheTrailingField()
        File.WriteAllText(FilePath("PosFiles.txt"), vbCrLf & "A%1%2%" & vbCrLf & "B%3%")
        Dim games = New PosFiles().ReadPosFiles()
        Assert.Equal({"B", "3"}, CType(games(0), String()))
        Assert.Equal({"A", "1", "2"}, CType(games(1), String()))
    End Sub

    <Fact>
    Sub AttackToDeath_CompletesItsFourAndBlocksTheOthers()
        Dim board(14, 14) As Byte
        For n = 3 To 6
            board(7, n) = 1
        Next
        board(0, 0) = 2 : board(0, 2) = 2 : board(0, 4) = 2
        Dim best = AttackToDeath.ChooseOne(20, 4, 4, 1, board, False)(0)
        Assert.Equal(7, best.k(0))
        Assert.Contains(CInt(best.j(0)), {2, 7})
        board(7, 2) = 2
        best = AttackToDeath.ChooseOne(20, 4, 4, 2, board, False)(0)
        Assert.Equal({7, 7}, {CInt(best.k(0)), CInt(best.j(0))})
        ' A search of the root ply alone returns its best move.
        Dim one(14, 14) As Byte
        one(7, 7) = 1 : one(7, 8) = 2
        best = Assert.Single(AttackToDeath.ChooseOne(0, 4, 4, 1, one, False))
        Assert.Equal(0, one(best.k(0), best.j(0)))
    End Sub

    ' Scores colour 1 playing at (m, n), as the search does.
    Private Shared Function Rate(board As Byte(,), m As Integer, n As Integer) As Long
        Dim lstA As New List(Of Byte), lstB As New List(Of Byte), mx, mn As Long, kill As Boolean
        Call New ScoreMeta().Score(lstA, lstB, 1, board, mx, mn, kill)
        Return New Score().Score(lstA, lstB, m, n, 1, board, 0, mx, mn).score
    End Function

    <Fact>
    Sub Score_AShapeScoresAlikeOnBothDiagonals()
        ' Along an up-right diagonal: two stones, a white stone, one stone, a gap, then the move.
        Dim up(14, 14) As Byte, down(14, 14) As Byte
        For Each p In {2, 3, 4, 5}
            up(12 - p, 2 + p) = If(p = 4, 2, 1)
            down(12 - p, 12 - p) = up(12 - p, 2 + p)
        Next
        Assert.Equal(Rate(up, 5, 9), Rate(down, 5, 5))
    End Sub

    <Fact>
    Sub DisScore_TwoRunsTwoCellsApartScoreAsAThree()
        Dim total As Long, c(35) As SByte
        Score.DisScore(False, 1, 1, 0, 2, 2, 2, 0, total, c(0), c(1), c(2), c(3), c(4), c(5), c(6), c(7), c(8), c(9), c(10), c(11), c(12), c(13), c(14), c(15), c(16), c(17), c(18), c(19), c(20), c(21), c(22), c(23), c(24), c(25), c(26), c(27), c(28), c(29), c(30), c(31), c(32), c(33), c(34), c(35))
        Assert.Equal(Score.conD2CB3, total)
    End Sub

    <Fact>
    Sub Search_CompletesItsFourAndBlocksTheOthers()
        Dim f = Main()
        NewGame(False, False)
        Play(7, 3, 0, 0, 7, 4, 0, 2, 7, 5, 0, 4, 7, 6, 0, 6)
        Run(Sub() f.Button1.PerformClick())
        WaitFor(Function() Not cb19.IsStart)
        Assert.Equal(1, cb19.GameResult)
        NewGame(False, False)
        Play(7, 3, 7, 2, 7, 4, 0, 0, 7, 5, 0, 2, 7, 6)
        Run(Sub() f.Button1.PerformClick())
        WaitSteps(8)
        Assert.Equal(2, Pos(7, 7))
    End Sub
End Class
