' Keeps a second learning table with fixed eight-slot records per position in weightB1 and
' weightW1, which GenWeight loads into lstNodeB1 and lstNodeW1. Scoring replays the game through
' the same XOR hash as Learn. ReNewNodeMsg moves the played move's score by 10 and frees slots
' that fall to zero, while ExpandNodeMsg adds records only where the played move would gain. Fixed
' 48-byte records let an update seek straight to its position in the file. ZobTable supplies the
' per-cell keys and the starting hash.
Imports System.IO
Public Class LearnBest

    ''' <summary>
    ''' Unlike Learn.NodeMsg it has no visit total or slot count; every record built here has eight
    ''' slots, and StepVal 0 marks a free one.
    ''' </summary>
    Public Structure NodeMsg
        Dim Zob As Long            '定义要保存的棋局值64位，8个字节
        Dim StepVal() As Byte      '每一步下的值
        Dim Score() As Short       '每一步下的得分
        Dim PT() As UInt16         '每一步下的访问次数
    End Structure


#Region "弈棋库"
    ''' <summary>
    ''' 把弈棋库装入内存
    ''' </summary>
    ''' <param name="lstNodeMsgB"></param>
    ''' <param name="lstNodeMsgW"></param>
    ''' <remarks></remarks>
    Public Shared Sub GenWeight(ByRef lstNodeMsgB As List(Of NodeMsg), ByRef lstNodeMsgW As List(Of NodeMsg))
        Dim TempNode As New List(Of NodeMsg)
        Dim TempNodeMsg As NodeMsg
        ' Reading stops at the first failed read, so a partial trailing record is ignored.
        Dim fsB As New FileStream(Application.StartupPath & "\weightB1", FileMode.OpenOrCreate, IO.FileAccess.Read)
        Dim fsW As New FileStream(Application.StartupPath & "\weightW1", FileMode.OpenOrCreate, IO.FileAccess.Read)

        Dim rB As New BinaryReader(fsB)
        Dim rW As New BinaryReader(fsW)

        Do
            Try
                TempNodeMsg.Zob = rB.ReadInt64
                TempNodeMsg.StepVal = rB.ReadBytes(8)
                ReDim TempNodeMsg.Score(7), TempNodeMsg.PT(7)
                For j As Byte = 0 To 7
                    TempNodeMsg.Score(j) = rB.ReadInt16
                Next
                For j As Byte = 0 To 7
                    TempNodeMsg.PT(j) = rB.ReadUInt16
                Next
                lstNodeMsgB.Add(TempNodeMsg)
            Catch
                Exit Do
            End Try
        Loop
        Do
            Try
                TempNodeMsg.Zob = rW.ReadInt64
                TempNodeMsg.StepVal = rW.ReadBytes(8)
                ReDim TempNodeMsg.Score(7), TempNodeMsg.PT(7)
                For j As Byte = 0 To 7
                    TempNodeMsg.Score(j) = rW.ReadInt16
                Next
                For j As Byte = 0 To 7
                    TempNodeMsg.PT(j) = rW.ReadUInt16
                Next
                lstNodeMsgW.Add(TempNodeMsg)
            Catch
                Exit Do
            End Try
        Loop
        rB.Close()
        rW.Close()
        fsB.Close()
        fsW.Close()
    End Sub

    Public Shared Function BestStepVal(ByVal nodeMsg As NodeMsg) As Short
        Dim ReturnStep As Short = -1
        Dim BestVal As Short = -1000

        ' Picks the slot with the highest average Score/PT; e.g. Score 30 over PT 3 gives 10. The
        ' first of equal averages wins, and -1 means none beat -1000.
        For i As Integer = 0 To 7
            If nodeMsg.Score(i) / nodeMsg.PT(i) > BestVal Then
                BestVal = nodeMsg.Score(i) / nodeMsg.PT(i)
                ReturnStep = nodeMsg.StepVal(i)
            End If
        Next
        Return ReturnStep
    End Function
    Public Shared Sub Scoring(ByVal result As Byte, lstNodeVal As List(Of Byte()))
        Dim Scorelong As Long                       '当前局势的HashVal
        Dim CurLearnStep As Byte
        Dim index As Long

        Dim NodeMsg As List(Of NodeMsg)         '查找学习库中是否有此节点

        ' Same replay as Learn.Scoring but with no distance term, so every scored position moves
        ' by the same 10.
        Scorelong = MyTable.IniZob
        If LastLearnStep < cb19.Steps Then CurLearnStep = LastLearnStep Else CurLearnStep = cb19.Steps
        For step1 As Byte = 1 To CurLearnStep
            If step1 Mod 2 = 0 Then
                Scorelong = Scorelong Xor MyTable.lstZobTable(cb19.GetStepValue(step1 - 1)).Empty Xor MyTable.lstZobTable(cb19.GetStepValue(step1 - 1)).White
            Else
                Scorelong = Scorelong Xor MyTable.lstZobTable(cb19.GetStepValue(step1 - 1)).Empty Xor MyTable.lstZobTable(cb19.GetStepValue(step1 - 1)).Black
            End If
            If step1 Mod 2 = 0 Then
                NodeMsg = lstNodeB1
            Else
                NodeMsg = lstNodeW1
            End If
            index = NodeMsg.FindIndex(Function(x As NodeMsg) x.Zob = Scorelong)
            If index = -1 Then  'result计算的是该步的结果，若直接对下一步函数传参，则不需要取反
                ExpandNodeMsg(NodeMsg, result, Scorelong, step1)
            Else
                ReNewNodeMsg(index, NodeMsg, result, step1)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Updates every slot holding cb19.GetStepValue(LearnStep): PT rises by one and Score moves 10
    ''' up or down by result and side. A slot driven to 0 or below is zeroed to free it, and bFind
    ''' keeps that slot from being refilled in the same call.
    ''' </summary>
    Private Shared Sub ReNewNodeMsg(ByVal index As Long, ByRef lstNode As List(Of NodeMsg), ByVal result As Byte, LearnStep As Byte)
        Dim fs As Object
        If LearnStep Mod 2 = 0 Then
            fs = New FileStream(Application.StartupPath + "\weightB1", FileMode.OpenOrCreate, IO.FileAccess.Write)
        Else
            fs = New FileStream(Application.StartupPath + "\weightW1", FileMode.OpenOrCreate, IO.FileAccess.Write)
        End If
        Dim w As New BinaryWriter(fs)
        Try
            Dim TempNodeMsg As NodeMsg

            ' This copies the structure, but the arrays are shared with the list element; the
            ' remove and insert below store the copy itself.
            TempNodeMsg = lstNode(index)
            Dim bFind As Boolean
            For i As Integer = 0 To 7
                If cb19.GetStepValue(LearnStep) = lstNode(index).StepVal(i) Then
                    'lstNode一个元素1000字节，却表示一个局面,2个字节记录次胜，前1个字节记录步数，后1个字节记录胜负（255胜，0负）
                    'Score是胜负之差，为正则这一步导致更多玩家输的局面
                    bFind = True
                    TempNodeMsg.PT(i) += 1                  '增加策略节点的PT,访问次数加1。输，赢时，只加1
                    ' Gains come with result 1 on an even LearnStep or any other result on an odd
                    ' one, and the other pairings lose 10. E.g. Score 10 on a losing pairing drops
                    ' to 0 and the slot is freed.
                    If result = 1 Then      '当前局为AI胜
                        If LearnStep Mod 2 = 0 Then    '当前步为白棋AI步
                            TempNodeMsg.Score(i) += 10 '白棋AI赢，当前步为白棋AI步，加10
                        Else    '当前局黑赢，且当前步为黑棋步
                            TempNodeMsg.Score(i) -= 10
                            If TempNodeMsg.Score(i) <= 0 Then   '把局面经验该死的重新假如
                                TempNodeMsg.Score(i) = 0
                                TempNodeMsg.PT(i) = 0
                                TempNodeMsg.StepVal(i) = 0
                            End If
                        End If
                    ElseIf result <> 1 Then ' AI平局 0,或者AI无法辨别输赢 result:输，赢时，只加1，走第二步时，加2
                        If LearnStep Mod 2 <> 0 Then
                            TempNodeMsg.Score(i) += 10
                        Else
                            TempNodeMsg.Score(i) -= 10
                            If TempNodeMsg.Score(i) <= 0 Then   '把局面经验该死的重新假如
                                TempNodeMsg.Score(i) = 0
                                TempNodeMsg.PT(i) = 0
                                TempNodeMsg.StepVal(i) = 0
                            End If
                        End If
                    End If
                End If
            Next
            If bFind = False Then   '可能在该棋局中Zob找到了，但在该Zob节点下step下的所有几率加起来没有该节点的step
                For j As Integer = 0 To 7
                    ' The first free slot takes the move with Score 10 and PT 1. With no free slot the
                    ' move is not recorded, though the node is still rewritten.
                    If TempNodeMsg.StepVal(j) = 0 Then   '把局面经验该死的重新假如
                        TempNodeMsg.StepVal(j) = cb19.GetStepVals(LearnStep)
                        TempNodeMsg.Score(j) = 10
                        TempNodeMsg.PT(j) = 1%
                        Exit For
                    End If
                Next
            End If
            lstNode.RemoveAt(index)
            lstNode.Insert(index, TempNodeMsg)
            ' E.g. index 3 starts at byte 144; the file order must match the list order.
            Dim indexLen As Long = 48 * index
            w.BaseStream.Position = indexLen
            '48 = 8(zob64)+8个byte value+8个score(short)+8个PT(ushort)
            w.Write(TempNodeMsg.Zob)
            w.Write(TempNodeMsg.StepVal)
            For Each Val As Short In TempNodeMsg.Score
                w.Write(Val)
            Next
            For Each Val As UShort In TempNodeMsg.PT
                w.Write(Val)
            Next
        Finally
            w.Close()
            fs.close()
        End Try

    End Sub
    ''' <summary>
    ''' Stores a new position only on the pairings ReNewNodeMsg treats as gains, with the played
    ''' move in slot 0 (Score 10, PT 1) and seven free slots. Append mode creates the file even when
    ''' nothing is written.
    ''' </summary>
    Private Shared Sub ExpandNodeMsg(ByRef lstNode As List(Of NodeMsg), ByVal result As Byte, ByVal ZobVal As Long, LearnStep As Byte)
        'lstNode几率文件——扩展文件
        '1:1%3:3  AI电脑传参进来的是lstNodeW几率文件,且传入的ZobVal是玩家落子后的ZobVal
        '0: 0      AI电脑传参进来的是lstNodeB几率文件,且传入的ZobVal是玩家落子后的ZobVal
        'result =1 AI输, =2 AI赢,=0  表示平局

        'UnLearn中的局面lstNode,的starStep记住，扩展记录完之后，用此数覆盖原来的步
        'KundenStepStar从电脑传参进来的没走之前的棋盘，count数组包含当前电脑的步及后面一步
        '若是AI输一步，或赢下一步，电脑求解所有步时，只扩展第0步。相等的走法一个节省时间，一个节省空间
        Dim fs As Object
        Dim TempNodeMsg As NodeMsg
        If LearnStep Mod 2 = 0 Then
            fs = New FileStream(Application.StartupPath + "\weightB1", FileMode.Append, IO.FileAccess.Write)
        Else
            fs = New FileStream(Application.StartupPath + "\weightW1", FileMode.Append, IO.FileAccess.Write)
        End If

        Dim w As New BinaryWriter(fs)
        If (result = 1 AndAlso LearnStep Mod 2 = 0) OrElse (result <> 1 AndAlso LearnStep Mod 2 <> 0) Then
            ReDim TempNodeMsg.Score(7), TempNodeMsg.PT(7), TempNodeMsg.StepVal(7)
            TempNodeMsg.Zob = ZobVal
            TempNodeMsg.StepVal(0) = cb19.GetStepVals(LearnStep)
            TempNodeMsg.Score(0) = 10
            TempNodeMsg.PT(0) = 1%   '统计该步前面是重复策略的PT=0,则只加1，重复搜索PT加1

            lstNode.Add(TempNodeMsg)
            w.Write(TempNodeMsg.Zob)
            w.Write(TempNodeMsg.StepVal)
            For Each Val As Short In TempNodeMsg.Score
                w.Write(Val)
            Next
            For Each Val As UShort In TempNodeMsg.PT
                w.Write(Val)
            Next
        End If
        w.Close()
        fs.close()
    End Sub
#End Region
End Class

''' <summary>
''' IniZob stays 0 until GetiniZob runs after the constructor has read the table.
''' </summary>
Public Class ZobTable
    Dim iniZobVal As Long
    Friend ReadOnly Property IniZob As Long
        Get
            Return iniZobVal
        End Get
    End Property
    Public Sub New()
        ReadZobTable()
    End Sub
    ''' <summary>
    ''' XORs the Empty keys of cells 0 to 224, so the table needs at least 225 entries. XOR cancels
    ''' itself, so a second call restores the previous value.
    ''' </summary>
    Public Sub GetiniZob()
        For i As Byte = 0 To 224
            iniZobVal = iniZobVal Xor lstZobTable(i).Empty
        Next
    End Sub
    ''' <summary>
    ''' Reads 25-byte entries (one byte, then three Int64 keys) until a read fails; FileMode.Open
    ''' makes a missing file throw from the constructor.
    ''' </summary>
    Public Sub ReadZobTable()
        Dim fs As New FileStream(Application.StartupPath & "\ZobTable.txt", FileMode.Open, IO.FileAccess.Read)
        Dim w As New BinaryReader(fs)
        Dim oneZob As New ZobState
        Me.lstZobTable = New List(Of ZobState)
        Do
            Try
                oneZob.i = w.ReadByte
                oneZob.Empty = w.ReadInt64
                oneZob.Black = w.ReadInt64
                oneZob.White = w.ReadInt64
                Me.lstZobTable.Add(oneZob)
            Catch
                Exit Do
            End Try
        Loop
        w.Close()
        fs.Close()
    End Sub
    Public lstZobTable As List(Of ZobState)

    Public Structure ZobState
        Dim i As Byte              '前14个自己与最后一个的与位
        Dim Empty As Long
        Dim Black As Long
        Dim White As Long
    End Structure
End Class
