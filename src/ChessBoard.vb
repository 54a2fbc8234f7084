''' <summary>
''' One game on the 15 × 15 board: the cells played in order, whose turn it is and how it ended.
''' The stones themselves stand in Module2's Pos.
''' </summary>
Public Class ChessBoard
    ''' <summary>
    ''' Upper bounds of the board arrays.
    ''' </summary>
    Public Const mSize As Byte = 14, nSize As Byte = 14
    ''' <summary>
    ''' Stones recorded so far, so the index of the next move.
    ''' </summary>
    Public Steps As Short
    ''' <summary>
    ''' False while black is to move.
    ''' </summary>
    Public blnTurn As Boolean
    Public IsStart As Boolean
    ''' <summary>
    ''' 1 black won, 2 white won, 0 draw.
    ''' </summary>
    Public GameResult As Byte
    Private StepVals(224) As Short

    ''' <summary>
    ''' The 225 cell indexes, in the order they were played.
    ''' </summary>
    Public Property GetStepVals As Short()
        Get
            Return StepVals
        End Get
        Set(value As Short())
            StepVals = value
        End Set
    End Property

    ''' <summary>
    ''' True once the game has left the opening that the library covers.
    ''' </summary>
    Public ReadOnly Property IsMiddleBattle As Boolean
        Get
            Return Steps > LastLearnStep
        End Get
    End Property

    Public Sub RecSteps(ByVal stepVal As Short)
        StepVals(Steps) = stepVal
        Steps += 1
    End Sub

    Public Function GetStepValue(ByVal i As Short) As Short
        Return StepVals(i)
    End Function

    Public Shared Function ToSteps(ByVal m As Short, ByVal n As Short) As Short
        Return m * 15 + n
    End Function

    ''' <summary>
    ''' True when the stone of colour iColor at Pos(m, n) makes five or more in a row across, down
    ''' or on either diagonal.
    ''' </summary>
    Public Function JudgeQueues(ByVal m As Short, ByVal n As Short, ByVal iColor As Byte) As Boolean
        Dim dm() As Short = {0, 1, 1, 1}, dn() As Short = {1, 0, 1, -1}
        For d As Integer = 0 To 3
            Dim count As Integer = 1
            For sign As Integer = -1 To 1 Step 2
                Dim i As Integer = m + sign * dm(d), j As Integer = n + sign * dn(d)
                Do While i >= 0 AndAlso i <= mSize AndAlso j >= 0 AndAlso j <= nSize AndAlso Pos(i, j) = iColor
                    count += 1
                    i += sign * dm(d) : j += sign * dn(d)
                Loop
            Next
            If count >= 5 Then Return True
        Next
        Return False
    End Function
End Class
