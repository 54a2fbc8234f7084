' Learns from finished games. It replays the move list into an XOR hash of each position and finds
' or creates that position's record in the black or white in-memory list. It then adjusts the
' visit counts and score of the move played from that position. Each change is mirrored into
' weightB or weightW, either by rewriting a record in place or by appending one, so the file order
' must match the list order that GenWeight builds on loading. MaxUCB and BestStepVal pick a move
' from a record.
Imports System.IO

Public Class Learn
#Region "学习模式"
    ''' <summary>
    ''' Replays the first min(LastLearnStep, cb19.Steps) moves; e.g. with 40 moves played and
    ''' LastLearnStep 30, only the positions after moves 1 to 30 are scored. Odd step1 values are
    ''' black moves and even ones are white.
    ''' </summary>
    Public Shared Sub Scoring(ByVal IsLearnMode As Boolean, ByVal result As Byte, ByVal lstNodeVal As List(Of Byte()))
        Dim Scorelong As Long                       '当前局势的HashVal
        Dim CurLearnStep As Byte
        Dim Steps As Int16                          '每个状态的胜负步数

        Scorelong = MyTable.IniZob
        If LastLearnStep < cb19.Steps Then CurLearnStep = LastLearnStep Else CurLearnStep = cb19.Steps
        For step1 As Byte = 1 To CurLearnStep
            If step1 Mod 2 = 0 Then
                ' XOR-ing out the cell's Empty key and XOR-ing in the mover's colour key keeps
                ' Scorelong equal to the hash of the board after step1 moves.
                Scorelong = Scorelong Xor MyTable.lstZobTable(cb19.GetStepValue(step1 - 1)).Empty Xor MyTable.lstZobTable(cb19.GetStepValue(step1 - 1)).White
            Else
                Scorelong = Scorelong Xor MyTable.lstZobTable(cb19.GetStepValue(step1 - 1)).Empty Xor MyTable.lstZobTable(cb19.GetStepValue(step1 - 1)).Black
            End If

            Dim index As Long
            Dim ShowStep As Int16
            Dim NodeMsg As List(Of NodeMsg)         '查找学习库中是否有此节点

            ' Distance to the game's end, which shrinks the score change for earlier positions.
            ShowStep = cb19.Steps - step1           '回合数
            ' A position reached after a black move (odd step1) is stored in the white list. The
            ' callee later picks weightB or weightW by the same parity.
            If step1 Mod 2 = 0 Then
                NodeMsg = lstNodeB
            Else
                NodeMsg = lstNodeW
            End If
            index = NodeMsg.FindIndex(Function(x As NodeMsg) x.Zob = Scorelong)
            If index = -1 Then
                ExpandNodeMsg(NodeMsg, result, Scorelong, ShowStep, step1)
            Else
                ReNewNodeMsg(index, NodeMsg, result, ShowStep, step1)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Scans the record's SP candidates for cb19.GetStepValue(LearnStep), the move after the hashed
    ''' ones. On a match it bumps PN and that move's PT, shifts its score by result and side, and
    ''' rewrites the whole record at its file offset. Without a match neither the list nor the file
    ''' changes.
    ''' </summary>
    Private Shared Sub ReNewNodeMsg(ByVal index As Long, ByRef lstNode As List(Of NodeMsg), ByVal result As Byte, ByVal DisStep As Byte, ByVal LearnStep As Byte)
        Dim fs As Object
        Dim Bfbw As Integer
        Dim TempNode As NodeMsg
        If LearnStep Mod 2 = 0 Then
            fs = New FileStream(Application.StartupPath & "weightB", FileMode.OpenOrCreate, IO.FileAccess.Write)
        Else
            fs = New FileStream(Application.StartupPath & "weightW", FileMode.OpenOrCreate, IO.FileAccess.Write)
        End If
        Dim w As New BinaryWriter(fs)
        Try

            Dim FileNodeLen As Long
            For Bfbw = 0 To lstNode(index).SP - 1
                If cb19.GetStepValue(LearnStep) = lstNode(index).StepVal(Bfbw) Then
                    ' NodeMsg is a structure, so this is a copy. Its PN change reaches the list
                    ' only through the remove and insert below, but the arrays are shared
                    ' references, so the PT and Score edits already show in the list element.
                    TempNode = lstNode(index)
                    TempNode.PN += 1                        '增加修改节点的PN,访问次数加1。
                    TempNode.PT(Bfbw) += 1                  '增加策略节点的PT,访问次数加1。
                    If result = 1 Then      '当前局为黑棋胜，且当前步为黑棋步
                        If LearnStep Mod 2 = 0 Then
                            ' The delta is BehaveStep - DisStep / 10, computed in floating point
                            ' and rounded back to Short; e.g. BehaveStep 30 and DisStep 10 add 29.
                            TempNode.Score(Bfbw) += (BehaveStep - DisStep / 10)
                        Else    '当前局为黑棋胜，且当前步为白棋步
                            TempNode.Score(Bfbw) -= (BehaveStep - DisStep / 10)
                        End If
                    ElseIf result = 2 Or result = 0 Then                  '平局
                        If LearnStep Mod 2 = 0 Then
                            TempNode.Score(Bfbw) -= (BehaveStep - DisStep / 10)
                        Else
                            TempNode.Score(Bfbw) += (BehaveStep - DisStep / 10)
                        End If
                    End If
                    lstNode.RemoveAt(index)
                    lstNode.Insert(index, TempNode)
                    '将lstNodeB改变的值，直接修改weightB，不用保存到文件，节省时间
                    For i As Long = 1 To index
                        FileNodeLen += 11 + lstNode(i - 1).SP * 5
                    Next
                    w.BaseStream.Position = FileNodeLen
                    ' SP is unchanged, so the record keeps its length and later records stay in
                    ' place.
                    w.Write(TempNode.Zob)
                    w.Write(TempNode.PN)
                    w.Write(TempNode.SP)
                    w.Write(TempNode.StepVal)
                    For Each Val As Short In TempNode.Score
                        w.Write(Val)
                    Next
                    For Each Val As UShort In TempNode.PT
                        w.Write(Val)
                    Next

                    Exit For
                End If
            Next
        Finally
            w.Close()
            fs.close()
        End Try
    End Sub
    ''' <summary>
    ''' Builds a record for an unseen position from the module-level candidate array
    ''' lstNodeVal(LearnStep), with PN 1 and zero scores, then credits the played move as
    ''' ReNewNodeMsg would. The record is added to the list and appended to the file together, and
    ''' only when the played move is a candidate.
    ''' </summary>
    Private Shared Sub ExpandNodeMsg(ByRef lstNode As List(Of NodeMsg), ByVal result As Byte, ByVal ZobVal As Long, ByVal DisStep As Short, ByVal LearnStep As Byte)
        'lstNode几率文件——扩展文件
        '1:1%3:3  AI电脑传参进来的是lstNodeW几率文件,且传入的ZobVal是玩家落子后的ZobVal
        '0: 0      AI电脑传参进来的是lstNodeB几率文件,且传入的ZobVal是玩家落子后的ZobVal
        'result =1 AI输, =2 AI赢,=0  表示平局

        'UnLearn中的局面lstNode,的starStep记住，扩展记录完之后，用此数覆盖原来的步
        'KundenStepStar从电脑传参进来的没走之前的棋盘，count数组包含当前电脑的步及后面一步
        '学习模式：LeaSta=0,count=1,不要覆盖原来开局库的步
        Dim fs As Object
        Dim TempNodeMsg As NodeMsg
        Dim count As Byte
        If LearnStep Mod 2 = 0 Then
            fs = New FileStream(Application.StartupPath & "weightB", FileMode.Append, IO.FileAccess.Write)
        Else
            fs = New FileStream(Application.StartupPath & "weightW", FileMode.Append, IO.FileAccess.Write)
        End If

        Dim w As New BinaryWriter(fs)

        ' With zero candidates the arrays are empty and nothing is stored.
        count = lstNodeVal(LearnStep).Length
        ReDim TempNodeMsg.Score(count - 1), TempNodeMsg.PT(count - 1)
        TempNodeMsg.Zob = ZobVal
        TempNodeMsg.PN = 1%
        TempNodeMsg.SP = count
        TempNodeMsg.StepVal = lstNodeVal(LearnStep)
        For i As Integer = 0 To count - 1
            If cb19.GetStepValue(LearnStep) = TempNodeMsg.StepVal(i) Then
                TempNodeMsg.PT(i) = 1%   '统计该步前面是重复策略的PT=0,则只加1，重复搜索PT加1
                If result = 1 Then
                    If LearnStep Mod 2 = 0 Then
                        TempNodeMsg.Score(i) += (BehaveStep - DisStep / 10)
                    Else
                        TempNodeMsg.Score(i) -= (BehaveStep - DisStep / 10)
                    End If
                ElseIf result = 2 Or result = 0 Then 'AI平局 0,或者AI无法辨别输赢
                    If LearnStep Mod 2 = 0 Then
                        TempNodeMsg.Score(i) -= (BehaveStep - DisStep / 10)
                    Else
                        TempNodeMsg.Score(i) += (BehaveStep - DisStep / 10)
                    End If
                End If

                lstNode.Add(TempNodeMsg)
                w.Write(TempNodeMsg.Zob)
                w.Write(TempNodeMsg.PN)
                w.Write(TempNodeMsg.SP)
                w.Write(TempNodeMsg.StepVal)
                For Each Val As Short In TempNodeMsg.Score
                    w.Write(Val)
                Next
                For Each Val As UShort In TempNodeMsg.PT
                    w.Write(Val)
                Next
                Exit For
            End If
        Next
        w.Close()
        fs.close()


    End Sub
    ''' <summary>
    ''' 把弈棋库装入内存
    ''' </summary>
    ''' <param name="lstNodeMsgB"></param>
    ''' <param name="lstNodeMsgW"></param>
    ''' <remarks></remarks>
    Public Shared Sub GenWeight(ByRef lstNodeMsgB As List(Of NodeMsg), ByRef lstNodeMsgW As List(Of NodeMsg))
        ' Reads records in sequence until a read throws, which marks the end of the file; a
        ' truncated last record is dropped. Records are appended to the lists in file order, the
        ' order ReNewNodeMsg's offset sum relies on.
        Dim ftemp As Long
        Dim TempNode As New List(Of NodeMsg)
        Dim TempNodeMsg As NodeMsg
        Dim fsB As New FileStream(Application.StartupPath & "weightB", FileMode.OpenOrCreate, IO.FileAccess.Read)
        Dim fsW As New FileStream(Application.StartupPath & "weightW", FileMode.OpenOrCreate, IO.FileAccess.Read)

        Dim rB As New BinaryReader(fsB)
        Dim rW As New BinaryReader(fsW)

        ftemp = 0
        Do
            Try
                TempNodeMsg.Zob = rB.ReadInt64
                TempNodeMsg.PN = rB.ReadUInt16
                TempNodeMsg.SP = rB.ReadByte
                TempNodeMsg.StepVal = rB.ReadBytes(TempNodeMsg.SP)
                ' ReDim and ReadBytes give each record fresh arrays, so reusing TempNodeMsg leaves
                ' no arrays shared between list entries.
                ReDim TempNodeMsg.Score(TempNodeMsg.SP - 1)
                For i As Byte = 0 To TempNodeMsg.SP - 1
                    TempNodeMsg.Score(i) = rB.ReadInt16
                Next
                ReDim TempNodeMsg.PT(TempNodeMsg.SP - 1)
                For j As Byte = 0 To TempNodeMsg.SP - 1
                    TempNodeMsg.PT(j) = rB.ReadUInt16
                Next
                lstNodeMsgB.Add(TempNodeMsg)
            Catch
                Exit Do
            End Try
            ftemp += 1
        Loop
        ftemp = 0
        Do
            Try
                TempNodeMsg.Zob = rW.ReadInt64
                TempNodeMsg.PN = rW.ReadUInt16
                Dim index As Long = TempNodeMsg.PN
                TempNodeMsg.SP = rW.ReadByte
                TempNodeMsg.StepVal = rW.ReadBytes(TempNodeMsg.SP)
                ReDim TempNodeMsg.Score(TempNodeMsg.SP - 1)
                For i As Byte = 0 To TempNodeMsg.SP - 1
                    TempNodeMsg.Score(i) = rW.ReadInt16
                Next
                ReDim TempNodeMsg.PT(TempNodeMsg.SP - 1)
                For j As Byte = 0 To TempNodeMsg.SP - 1
                    TempNodeMsg.PT(j) = rW.ReadUInt16
                Next
                lstNodeMsgW.Add(TempNodeMsg)
            Catch
                Exit Do
            End Try
            ftemp += 1
        Loop
        rB.Close()
        rW.Close()
        fsB.Close()
        fsW.Close()
    End Sub
#End Region

#Region "AI选步"
    ''' <summary>
    ''' 选归一化统计值与UCB最大的点为下一步
    ''' </summary>
    ''' <param name="nodeMsg"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function MaxUCB(ByVal nodeMsg As NodeMsg) As Short
        ' An untried candidate (PT 0) is returned at once. Otherwise each candidate scores its
        ' average Score/PT plus 10*sqrt(ln PN / PT); e.g. PN 9, Score 40 and PT 4 give 10 + 7.4,
        ' which rounds to 17. The earlier candidate wins ties, and -1 means no candidate beat
        ' -1000.
        Dim iMaxVal As Integer = -1000
        Dim iStep As Short = -1
        Dim iTempMax As Short '归一化统计值Qu.:= 子节点得分Score/子节点的探索次数PI
        Dim iTempMax1 As Integer '策略，选择归一化统计值与UCB最大的点为下一步

        For i As Integer = 0 To nodeMsg.SP - 1
            If nodeMsg.PT(i) = 0 Then Return nodeMsg.StepVal(i)
            iTempMax = nodeMsg.Score(i) / nodeMsg.PT(i)
            iTempMax1 = (Math.Sqrt(Math.Log(nodeMsg.PN) / nodeMsg.PT(i)) * 10 + iTempMax)
            If iTempMax1 > iMaxVal Then
                iMaxVal = iTempMax1
                iStep = nodeMsg.StepVal(i)
            End If
        Next
        Return iStep
    End Function

    Public Shared Function BestStepVal(ByVal nodeMsg As NodeMsg) As Short
        ' Uses the raw score and ignores visit counts; the first of equal scores wins.
        Dim iMaxVal As Short = -1000
        Dim iStep As Short = -1
        Dim i As Integer

        For i = 0 To nodeMsg.SP - 1
            If nodeMsg.Score(i) > iMaxVal Then
                iMaxVal = nodeMsg.Score(i)
                iStep = nodeMsg.StepVal(i)
            End If
        Next
        Return iStep
    End Function

#End Region

    ''' <summary>
    ''' One stored position, laid out as on disk: its hash, a visit total, and SP parallel entries
    ''' of move, score and count.
    ''' </summary>
    Public Structure NodeMsg
        Dim Zob As Long            '定义要保存的棋局值64位，8个字节
        Dim PN As UInt16           '当前局面的访问次数
        Dim SP As Byte             '可落子点个数
        Dim StepVal() As Byte      '每一步下的值
        Dim Score() As Short       '每一步下的得分
        Dim PT() As UInt16         '每一步下的访问次数
    End Structure

End Class
