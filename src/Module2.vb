''' <summary>
''' Holds the program-wide state shared by the learning and search code. This covers the board cb19,
''' the hash table MyTable, the four learning lists that Learn and LearnBest load and update, search
''' limits, UI panels and labels, and delegates for passing updates between the forms and the board.
''' </summary>
Module Module2
#Region "必须字段和属性"
    Public cb19 As New ChessBoard
    ''' <summary>
    ''' 传递给棋桌重绘消息的句柄
    ''' </summary>
    ''' <remarks></remarks>
    Public FormHandle As Object
    ''' <summary>
    ''' 查看执行棋步时，搜索过程中得到的最佳路线
    ''' </summary>
    ''' <remarks></remarks>
    Public intShowScore As Long
#End Region


    Public Const MyWidth As Byte = 6
    ''' <summary>
    ''' AI搜索层数
    ''' </summary>
    ''' <remarks></remarks>
    Public conCalDeeps As Byte

    ''' <summary>
    ''' AI每层宽度
    ''' </summary>
    ''' <remarks></remarks>
    Public conCalWidth As Byte

    ''' <summary>
    ''' 从电脑搜索过程中，显示层数的深度
    ''' </summary>
    ''' <remarks></remarks>
    Public PosM, PosN As Byte

    ''' <summary>
    ''' 搜索树深度，达到4层添加一步棋，扩大搜索区域，用来切断搜索的层数
    ''' </summary>
    ''' <remarks></remarks>
    Public conCutLen As Byte = 6

    ''' <summary>
    ''' 搜索树深度，到达10层不再进行下一层搜索，将评价结果带到界面上
    ''' </summary>
    ''' <remarks></remarks>
    Public conCutLenKill As Byte = 10

    Public Pos(ChessBoard.mSize, ChessBoard.nSize) As Byte
    ''' <summary>
    ''' 225 labels, one per cell, the same number of cells GetiniZob hashes.
    ''' </summary>
    Public lblChess(224) As MyLabel
    Public IsPcThinking As Boolean = False
    Public IsPCPKMode As Boolean, IsPCManMode As Boolean
    Public PanelBoard As New MyPanel

    Public blnPC2Turn As Boolean, blnPCTurn As Boolean
    Public PcChess1 As PcChess, PcChess2 As PcChess
    Public IsReTry As Boolean
    Public IsReplay As Boolean

    Public MyZob As Long
    ''' <summary>
    ''' 本方是否学习
    ''' </summary>
    ''' <remarks></remarks>
    Public LearnStep() As Byte = {1}
    Public IsLearnMode As Boolean = True
    Public AutoLearnMode As Boolean
    Public MyTable As New ZobTable

#Region "弈棋库"
    '主库
    Public lstNodeB As New List(Of Learn.NodeMsg)
    Public lstNodeW As New List(Of Learn.NodeMsg)
    '扩展库
    Public lstNodeB1 As New List(Of LearnBest.NodeMsg)
    Public lstNodeW1 As New List(Of LearnBest.NodeMsg)
#End Region

    ''' <summary>
    ''' Caps how many moves of a finished game each Scoring replays.
    ''' </summary>
    Public LastLearnStep As Byte = 30
    ''' <summary>
    ''' Base score change in Learn, from which a tenth of the distance to the game's end is
    ''' subtracted.
    ''' </summary>
    Public BehaveStep As Short = 30
    Public lstNodeVal As New List(Of Byte())

    Public AiMode As Boolean = True

#Region "窗体控件与棋盘的消息传递"
    Public Delegate Sub Wt1(str1 As String)
    Public Delegate Sub wt(i As Short, m As Short, n As Short)
#End Region

End Module
