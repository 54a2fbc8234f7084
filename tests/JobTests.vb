' One test a job of the program, through its window.
Public Class JobTests

    Private Shared Function Text() As String
        Return Read(Function() Main().Text)
    End Function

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
        Dim empty As Long = 0
        For Each z In MyTable.lstZobTable
            empty = empty Xor z.Empty
        Next
        Assert.NotEqual(0L, empty)
        Assert.Equal(empty, MyTable.IniZob)
        Assert.Contains(lstNodeB1, Function(x) x.Zob = SeedZob)
    End Sub

    <Fact>
    Sub HumanAgainstHuman_FiveInARowWins()
        NewGame(False, False)
        Play(7, 3, 8, 3, 7, 4, 8, 4, 7, 5, 8, 5, 7, 6)
        Click(7, 6)
        Assert.Equal(7, cb19.Steps)
        Play(8, 6, 7, 7)
        Assert.Equal("黑Win", Text())
        Assert.False(cb19.IsStart)
        Assert.Equal(1, cb19.GameResult)
        Click(0, 0)
        Assert.Equal(0, Pos(0, 0))
    End Sub

    <Fact>
    Sub HumanAgainstComputer_ComputerAnswersWithWhite()
        NewGame(False, True)
        Click(7, 7)
        WaitSteps(2)
        Assert.Equal(1, Stones(2))
        Assert.Equal(10, conCalDeeps)
    End Sub

    <Fact>
    Sub ComputerAgainstHuman_ComputerOpensNearCentreAndAnswers()
        NewGame(True, False)
        Assert.True(Read(Function() Main().rdoMan2.Checked))
        WaitSteps(1)
        Dim first = cb19.GetStepValue(0)
        Assert.InRange(first \ 15, 6, 8)
        Assert.InRange(first Mod 15, 6, 8)
        Click(0, 0)
        WaitSteps(3)
        Assert.Equal(2, Stones(1))
    End Sub
End Class
