' One test a job of the program, through its window.
Public Class JobTests

    ''' <summary>
    ''' Tests each job of the game through the one shared Form1 from Ui. Every test starts with
    ''' NewGame, which resets the board, picks the sides and the lowest levels and starts play.
    ''' Moves then go through Click or Play on the window's thread. Each test checks the shared
    ''' state afterwards: Pos, cb19, lblChess, the title and the files on disk. Computer moves
    ''' arrive on their own, so tests poll with WaitSteps until the step count is reached.
    ''' </summary>
    Private Shared Function Text() As String
        Return Read(Function() Main().Text)
    End Function

    ''' <summary>
    ''' Flattens the 15 × 15 Pos through Cast and counts cells holding the colour; the tests use 1
    ''' for black, 2 for white and 0 for empty.
    ''' </summary>
    Private Shared Function Stones(color As Byte) As Integer
        Return Pos.Cast(Of Byte).Count(Function(b) b = color)
    End Function

    <Fact>
    Sub Start_ShowsBoardAndLoadsKeysAndLibrary()
        Dim f = Main()
        Assert.Equal(225, Read(Function() PanelBoard.Controls.OfType(Of MyLabel).Count))
        Assert.Equal(29, Read(Function() PanelBoard.Controls.OfType(Of Label).Count(Function(l) TypeOf l IsNot MyLabel)))
        Assert.True(Read(Function() f.GroupBox1.Controls.Count = 5 AndAlso f.GroupBox2.Controls.Count = 5))
        Assert.Equal(225, MyTable.lstZobTable.Count)
        ' XOR of every cell's Empty key must give the starting hash IniZob, and that hash must not
        ' be zero.
        Dim empty As Long = 0
        For Each z In MyTable.lstZobTable
            empty = empty Xor z.Empty
        Next
        Assert.NotEqual(0L, empty)
        Assert.Equal(empty, MyTable.IniZob)
        ' The record Ui wrote to weightB1 before the window opened must have been loaded into the
        ' black library.
        Assert.Contains(lstNodeB1, Function(x) x.Zob = SeedZob)
    End Sub

    <Fact>
    Sub HumanAgainstHuman_FiveInARowWins()
        NewGame(False, False)
        ' Black holds row 7 from column 3 to column 6, and white holds row 8 from column 3 to
        ' column 5; black is to move.
        Play(7, 3, 8, 3, 7, 4, 8, 4, 7, 5, 8, 5, 7, 6)
        Click(7, 6)
        ' A click on the occupied cell (7, 6) records no step and passes no turn.
        Assert.Equal(7, cb19.Steps)
        Play(8, 6, 7, 7)
        Assert.Equal("黑Win", Text())
        Assert.False(cb19.IsStart)
        Assert.Equal(1, cb19.GameResult)
        ' Once the game has ended, a click places nothing.
        Click(0, 0)
        Assert.Equal(0, Pos(0, 0))
    End Sub

    <Fact>
    Sub HumanAgainstComputer_ComputerAnswersWithWhite()
        NewGame(False, True)
        Click(7, 7)
        ' Steps reach 2 only after the computer's white reply.
        WaitSteps(2)
        Assert.Equal(1, Stones(2))
        ' A suggested move for black is answered too, at the level picked.
        Run(Sub() Main().Button1.PerformClick())
        ' The suggested black stone and the computer's answer make four steps.
        WaitSteps(4)
        Assert.Equal(2, Stones(2))
        Assert.Equal(10, conCalDeeps)
    End Sub

    <Fact>
    Sub ComputerAgainstHuman_ComputerOpensNearCentreAndAnswers()
        NewGame(True, False)
        Assert.True(Read(Function() Main().rdoMan2.Checked))
        WaitSteps(1)
        Dim first = cb19.GetStepValue(0)
        ' A step value encodes row * 15 + column, so for example 112 decodes to (7, 7), the
        ' centre.
        Assert.InRange(first \ 15, 6, 8)
        Assert.InRange(first Mod 15, 6, 8)
        Click(0, 0)
        WaitSteps(3)
        Assert.Equal(2, Stones(1))
    End Sub

    <Fact>
    Sub ComputerAgainstComputer_BothSidesPlay()
        Dim titles As New Concurrent.ConcurrentQueue(Of String)
        ' The handler records every title change, so the title shown while a computer is thinking
        ' is caught even though it is brief.
        Dim changed As EventHandler = Sub() titles.Enqueue(Main().Text)
        Run(Sub() AddHandler Main().TextChanged, changed)
        NewGame(True, True)
        WaitSteps(4)
        ' Both computers are stopped before counting, so the counts below cannot change under the
        ' asserts.
        StopComputers()
        Run(Sub() RemoveHandler Main().TextChanged, changed)
        Assert.Contains("电脑1在思考.....", titles)
        Assert.True(Stones(1) >= 2 AndAlso Stones(2) >= 2)
        ' Black moves first, so black has either as many stones as white or one more.
        Assert.InRange(Stones(1) - Stones(2), 0, 1)
    End Sub

    <Fact>
    Sub FullBoard_IsADraw()
        NewGame(False, False)
        ' Runs of at most two in every direction; black's cell (0, 0) stays empty.
        Dim cells = Enumerable.Range(0, 225).Reverse()
        ' A cell is black when (column + 2 × row) Mod 4 < 2. This gives 113 black and 112 white
        ' cells. In reverse order black's last cell is 0, which the loop leaves empty.
        Dim black = cells.Where(Function(i) (i Mod 15 + 2 * (i \ 15)) Mod 4 < 2).ToList()
        Dim white = cells.Except(black).ToList()
        Run(Sub()
                For k = 0 To 111
                    Main().Chess_Click(lblChess(black(k)), EventArgs.Empty)
                    Main().Chess_Click(lblChess(white(k)), EventArgs.Empty)
                Next
            End Sub)
        ' Each loop plays one black and one white stone: 112 pairs, 224 stones.
        Assert.Equal(224, cb19.Steps)
        ' 9 matches none of the results 0, 1 or 2, so reading 0 afterwards shows the final click
        ' set the draw.
        cb19.GameResult = 9
        Click(0, 0)
        Assert.Equal(0, cb19.GameResult)
        Assert.Equal("Draw", Text())
    End Sub

    <Fact>
    Sub Regret_TakesBackTheLastStone()
        NewGame(False, False)
        ' Taking back a move on an empty board must leave the game playable.
        Run(Sub() Main().BtnRegret.PerformClick())
        Play(7, 7, 8, 8)
        Run(Sub() Main().BtnRegret.PerformClick())
        Assert.Equal(0, Pos(8, 8))
        Assert.Null(lblChess(8 * 15 + 8).Image)
        Assert.Equal(1, cb19.Steps)
        ' After the take-back it is white's turn again, so the next click places a white stone.
        Assert.True(cb19.blnTurn)
        Click(3, 3)
        Assert.Equal(2, Pos(3, 3))
    End Sub

    <Fact>
    Sub Suggest_PlaysForTheSideToMove()
        NewGame(False, False)
        Play(7, 7)
        Run(Sub() Main().Button1.PerformClick())
        WaitSteps(2)
        Assert.Equal(1, Stones(2))
        Assert.Equal(20, conCalDeeps)
    End Sub

    <Fact>
    Sub Reset_ClearsBoardAndGame()
        NewGame(False, False)
        Play(7, 7, 8, 8)
        Run(Sub() Main().btnReset.PerformClick())
        Assert.Equal(0, Stones(1) + Stones(2))
        Assert.All(lblChess, Sub(l) Assert.Null(l.Image))
        Assert.Equal(0, cb19.Steps)
        ' Reset also restores the position hash to its empty-board value.
        Assert.Equal(MyTable.IniZob, MyZob)
        Assert.True(Read(Function() Main().btnStart.Enabled))
    End Sub

    <Fact>
    Sub Replay_StepsForwardAndBack()
        NewGame(False, False)
        Play(7, 7, 8, 8, 6, 6)
        Dim f = Main()
        Run(Sub() f.btnReplay.PerformClick())
        Assert.All(lblChess, Sub(l) Assert.Null(l.Image))
        Run(Sub() f.btnForward.PerformClick())
        Run(Sub() f.btnForward.PerformClick())
        Assert.NotNull(lblChess(7 * 15 + 7).Image)
        ' Two forward steps replay black (7, 7) and then white (8, 8) onto Pos.
        Assert.Equal(2, Pos(8, 8))
        Run(Sub() f.btnBackward.PerformClick())
        Assert.Equal(0, Pos(8, 8))
        Assert.Null(lblChess(8 * 15 + 8).Image)
    End Sub

    ' Black wins on row 7 against white on row 8, from column c.
    Private Shared Sub BlackWins(c As Integer)
        NewGame(False, False)
        For i = c To c + 3
            Play(7, i, 8, i)
        Next
        Play(7, c + 4)
    End Sub

    <Fact>
    Sub Save_AppendsTheEndedGameAndListsItFirst()
        BlackWins(2)
        Dim f = Main()
        Dim saved = Function() File.ReadAllLines(FilePath("PosFiles.txt")).Where(Function(l) l <> "").ToList()
        Dim before = saved().Count
        Run(Sub() f.SaveButton.PerformClick())
        Assert.Equal(before + 1, saved().Count)
        Assert.Equal(before + 1, Read(Function() f.BoxPos.Items.Count))
        Dim game = saved().Last().Split("%"c)
        Assert.Equal(Read(Function() f.BoxPos.Items(0)), game(0))
        ' The game is saved as name%cells. The cells start 7*15+2=107, 8*15+2=122 and 7*15+3=108.
        Assert.Equal({"107", "122", "108"}, game.Skip(1).Take(3))
    End Sub

    <Fact>
    Sub Load_PicksASavedGameForReplay()
        BlackWins(5)
        Dim f = Main()
        Run(Sub() f.SaveButton.PerformClick())
        BlackWins(1)
        Run(Sub() f.BoxPos.SelectedIndex = 0)
        ' Selecting the newest saved game loads its steps. Black's first stone (7, 5) is
        ' 7*15+5=110, and the board stays empty until stepped forward.
        Assert.Equal(110, cb19.GetStepValue(0))
        Assert.Equal(0, Stones(1))
        Run(Sub() f.btnForward.PerformClick())
        Assert.Equal(1, Pos(7, 5))
    End Sub

    <Fact>
    Sub DeleteRecords_AfterYesRemovesEverySavedGame()
        BlackWins(3)
        Dim f = Main()
        Run(Sub() f.SaveButton.PerformClick())
        ' The confirmation box blocks the click, so the click is queued with BeginInvoke. The test
        ' then polls the other open forms for the Yes button.
        Dim asked = f.BeginInvoke(New MethodInvoker(Sub() f.DelBtn.PerformClick()))
        Dim yes As Button = Nothing
        Dim limit = Date.Now.AddSeconds(30)
        Do While yes Is Nothing
            Assert.True(Date.Now < limit, "no question asked")
            Thread.Sleep(100)
            yes = Read(Function() Application.OpenForms.Cast(Of Form).Where(Function(x) x IsNot f).
                SelectMany(Function(x) x.Controls.OfType(Of Button)).FirstOrDefault(Function(b) b.Text = "Yes"))
        Loop
        Run(Sub() yes.PerformClick())
        f.EndInvoke(asked)
        Assert.Equal(0, Read(Function() f.BoxPos.Items.Count))
        Assert.Equal(0, New FileInfo(FilePath("PosFiles.txt")).Length)
    End Sub

    <Fact>
    Sub Learning_ComputerPlaysTheLearnedReply()
        NewGame(False, False)
        Dim records = New FileInfo(FilePath("weightW1")).Length
        ' White wins on row 8; black's stones stay apart.
        Play(0, 0, 8, 0, 0, 2, 8, 1, 0, 4, 8, 2, 0, 6, 8, 3, 0, 8, 8, 4)
        Assert.Equal(2, cb19.GameResult)
        ' The white win adds five records of 48 bytes each to weightW1.
        Assert.Equal(records + 5 * 48, New FileInfo(FilePath("weightW1")).Length)
        NewGame(False, True)
        Click(0, 0)
        WaitSteps(2)
        ' With the same black opening, the computer plays white's reply from the won game it
        ' learned.
        Assert.Equal(2, Pos(8, 0))
        Assert.Equal(10, conCalDeeps)
    End Sub
End Class
