''' <summary>
''' Picks the computer's next stone on the 15×15 board and leaves it in the shared PosM/PosN. The
''' parameterless ChooseOne first looks up learned positions by a running Zobrist hash. It then runs
''' AttackToDeath forcing checks, then a level-by-level parallel search that grows Branch paths,
''' ranks candidate cells with SwapBranch and folds levels back with Cut. When the opponent's check
''' after the chosen move reaches class 12 or more, the search reruns in retry mode and screens each
''' root candidate. The Boolean overload scores every empty cell once, picks at random among the top
''' ones and may defer to Learn.MaxUCB.
''' </summary>
Public Class PcChess
    ''' <summary>
    ''' Backing value for Strategy; the setter converts whatever Object it receives to SByte.
    ''' </summary>
    Private SLevel As SByte
    Public Structure Result '评分结构
        Dim score As Long
        Dim ChessClass As SByte
    End Structure
    ''' <summary>
    ''' mPos is a working copy of Pos where a trial stone is placed and removed around each
    ''' AttackToDeath call; mPos1 stays as the entry position and is the base every branch board is
    ''' rebuilt from.
    ''' </summary>
    Dim mPos(cb19.mSize, cb19.nSize) As Byte, mPos1(cb19.mSize, cb19.nSize) As Byte
    ''' <summary>
    ''' One search path: index d of every array is ply d, with k/j the row and column, z the colour
    ''' placed and score/chessClass its evaluation.
    ''' </summary>
    Public Structure Branch
        Dim k() As SByte, j() As SByte, z() As Byte
        Dim score() As Long, chessClass() As SByte
    End Structure
    Friend Structure Node
        Dim m As Byte, n As Byte
    End Structure
    Public Structure DropPoint
        Dim m As Byte, n As Byte
    End Structure
    ''' <summary>
    ''' 临时算法，弃用
    ''' </summary>
    Public Property Strategy() As Object
        Get
            Return SLevel
        End Get
        Set(ByVal value As Object)
            SLevel = value
        End Set
    End Property
#Disable Warning
    ''' <summary>
    ''' Picks a uniformly random empty cell: counts zeros in Pos, draws an ordinal from 1 to that
    ''' count, then walks the board row by row until that many empty cells are passed. On a full
    ''' board the draw is 1 but nothing decrements it, so PosM/PosN stay unchanged.
    ''' </summary>
    Public Shared Sub GetOne() '随便找个空子走一下
        Dim Nums As Short
        For Each t As Byte In Pos
            If t = 0 Then Nums += 1
        Next
        Dim Randoms As New Random
        Randomize()
        Nums = Randoms.Next(1, Nums + 1)
        For i As Byte = 0 To 14
            For J As Byte = 0 To 14
                If Pos(i, J) = 0 Then Nums -= 1
                If Nums = 0 Then
                    PosM = i
                    PosN = J
                    Exit Sub
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' 第一个子靠近别人，好研究AI
    ''' </summary>
    Sub ComputerFirstChess()
        ' intRandom is 0..7, split into row offset intRandom \ 3 and column offset intRandom Mod
        ' 3, so the stone lands in rows/columns 6..8 except (8,8); e.g. 5 gives offsets 1 and 2,
        ' cell (7,8).
        Dim intRandom As SByte, R As New Random, M, N As Byte
        Randomize()
        intRandom = R.Next(0, 8)
        M = intRandom \ 3
        N = intRandom Mod (3)
        Dim firstVal As Byte() = {1}
        lstNodeVal.Add(firstVal)
        PosM = M + 6 : PosN = N + 6
    End Sub
    ''' <summary>
    ''' 电脑选择棋盘
    ''' </summary>
#Enable Warning
    Sub ChooseOne()
        ' Saved because both retry paths shrink conCalWidth/conCalDeeps; Finish restores them.
        Dim w As Byte = conCalWidth, d As Byte = conCalDeeps
        '记录历史走过的点
        If cb19.Steps <= 30 AndAlso cb19.Steps > 0 Then
            If cb19.Steps Mod 2 = 0 Then
                MyZob = MyZob Xor MyTable.lstZobTable(cb19.GetStepValue(cb19.Steps - 1)).Empty Xor MyTable.lstZobTable(cb19.GetStepValue(cb19.Steps - 1)).White
            Else
                MyZob = MyZob Xor MyTable.lstZobTable(cb19.GetStepValue(cb19.Steps - 1)).Empty Xor MyTable.lstZobTable(cb19.GetStepValue(cb19.Steps - 1)).Black
            End If
            Dim lstNodeB As List(Of LearnBest.NodeMsg)
            If cb19.Steps Mod 2 = 0 Then
                lstNodeB = lstNodeB1
            Else
                lstNodeB = lstNodeW1
            End If
            ' Find returns a default NodeMsg with StepVal Nothing when no hash matches, which
            ' skips the book.
            Dim nodeBest = lstNodeB.Find(Function(x) x.Zob = MyZob)
            If nodeBest.StepVal IsNot Nothing Then
                Dim StepVal As Short = LearnBest.BestStepVal(nodeBest)
                If StepVal >= 0 Then
                    ' A step value is row*15+column, e.g. 112 gives row 7, column 7; a negative
                    ' value means no book move.
                    PosM = StepVal \ 15
                    PosN = StepVal Mod 15
                    GoTo Finish
                End If
            End If
        End If
        IsPcThinking = True
        Dim lstbranch As New List(Of Branch), lstBra1 = New List(Of Branch), lstBraA As New List(Of Branch)
        Dim dd As Byte, Z As Byte
        Dim lstBra2 As List(Of Branch), MyColor As Byte
        ' mPos1 is only read afterwards, so each parallel worker clones it and replays its own
        ' path.
        mPos = CType(Pos.Clone, Byte(,))
        mPos1 = CType(Pos.Clone, Byte(,))
        lstBra2 = New List(Of Branch)
        If cb19.blnTurn = False Then
            dd = 1
        Else
            dd = 2
        End If
        MyColor = dd

        ' Our forcing check comes first: a top result of class 12 or more is taken as a winning
        ' line and its first cell becomes the move.
        lstBraA = AttackToDeath.ChooseOne(20, 4, 4, MyColor, mPos, False)
        If lstBraA(0).chessClass(0) >= 12 Then
            intShowScore = lstBraA(0).score(0)
            PosM = lstBraA(0).k(0) : PosN = lstBraA(0).j(0)
            Dim EnemyColor As Byte
            If dd = 1 Then EnemyColor = 2 Else EnemyColor = 1
            ' The stone sits on mPos only for the opponent's check and is removed right after,
            ' keeping mPos equal to Pos.
            mPos(PosM, PosN) = MyColor
            Dim lstBra3 = AttackToDeath.ChooseOne(16, 4, 4, EnemyColor, mPos, True) '阻止别人下一步杀他
            mPos(PosM, PosN) = 0
            ' If the opponent also has a class-12 line, the forcing move is dropped and control
            ' falls through to Restart as a narrow retry (width 6, depth 2).
            If lstBra3(0).chessClass(0) >= 12 Then
                conCalWidth = 6
                conCalDeeps = 2
                lstbranch.Clear()
                IsReTry = True
            Else
                ' Otherwise the forcing move stands; class 27+ and lower classes post different
                ' messages, and both skip the search.
                If lstBraA(0).chessClass(0) >= 27 Then
                    '你输了
                    FormHandle.invoke(New Wt1(Sub(x) FormHandle.Weituo1(x)), "你输了")
                    GoTo Finish
                End If
                '你马上输了
                FormHandle.invoke(New Wt1(Sub(x) FormHandle.Weituo1(x)), "小心了你很危险")
                GoTo Finish
            End If
        End If
Restart:
        ' dd flips at every level after the first so levels alternate sides, while MyColor keeps
        ' the side to move. Every start, a retry too, begins from the side to move.
        dd = MyColor
        ' Each pass expands every path in lstbranch by one ply (index j); lstBra1 collects the
        ' children and becomes lstbranch for the next pass.
        For j As Byte = 0 To conCalDeeps Step 1 '一步
            If j > 0 Then
                If dd = 1 Then
                    dd = 2
                Else
                    dd = 1
                End If
            End If
            lstBra1 = New List(Of Branch)
            ' The root is one empty path with length-1 arrays, so the first pass expands a single
            ' branch.
            If j = 0 Then
                Dim x1 = New Branch With {
                    .chessClass = New SByte(j) {},
                    .score = New Long(j) {},
                    .k = New SByte(j) {},
                    .j = New SByte(j) {},
                    .z = New Byte(j) {}
                    }
                lstbranch.Add(x1)
            End If
            lstBra1.AsParallel()
            Dim loopPar As ParallelLoopResult = New ParallelLoopResult
            Dim DeepClass As Byte = j
            ' Workers run concurrently, so children enter lstBra1 under SyncLock and in no fixed
            ' order; ranking later comes from Cut's sort.
            loopPar = Parallel.ForEach(lstbranch.Cast(Of Branch), Sub(bra As Branch, state As ParallelLoopState)
                If DeepClass > 0 Then
                    ' A path whose previous ply reached class 27+ or 3- is finished: it gets one
                    ' more slot holding the flipped extreme (27+ becomes 1, 3- becomes 30), so it
                    ' still has the same length as its siblings.
                    If bra.chessClass(DeepClass - 1) >= 27 OrElse bra.chessClass(DeepClass - 1) <= 3 Then
                        ReDim Preserve bra.chessClass(DeepClass)
                        ReDim Preserve bra.score(DeepClass)
                        ReDim Preserve bra.k(DeepClass)
                        ReDim Preserve bra.j(DeepClass)
                        ReDim Preserve bra.z(DeepClass)
                        If bra.chessClass(DeepClass - 1) >= 27 Then
                            bra.chessClass(DeepClass) = 1
                        ElseIf bra.chessClass(DeepClass - 1) <= 3 Then
                            bra.chessClass(DeepClass) = 30
                        End If
                        SyncLock lstBra1
                            lstBra1.Add(bra)
                        End SyncLock
                        Return
                    End If
                End If
                ' This path's board: the entry position plus the stones of plies 0..DeepClass-1.
                Dim pos1 As Byte(,) = CType(mPos1.Clone, Byte(,))
                If DeepClass > 0 Then
                    For c As Byte = 1 To DeepClass
                        pos1(bra.k(c - 1), bra.j(c - 1)) = bra.z(c - 1)
                    Next
                End If
                Dim lst1 As New List(Of Branch), lst2 As New List(Of Branch)
                lst1.AsParallel()
                lst2.AsParallel()
                Dim width As Byte
                If DeepClass = 0 Then
                    width = 6
                Else
                    width = conCalWidth
                End If
                ' Builds width+1 slots per list, each copying the parent's plies plus an empty
                ' slot for this ply; slots 0..width-1 hold the best cells so far and slot width is
                ' scratch.
                For c As Byte = 0 To width
                    Dim b1 As New Branch, b2 As New Branch
                    b1.chessClass = New SByte(DeepClass) {}
                    b1.score = New Long(DeepClass) {}
                    b1.k = New SByte(DeepClass) {}
                    b1.j = New SByte(DeepClass) {}
                    b1.z = New Byte(DeepClass) {}
                    For t As Integer = 0 To DeepClass - 1
                        If DeepClass > 0 Then
                            b1.chessClass(t) = bra.chessClass(t)
                            b1.score(t) = bra.score(t)
                            b1.k(t) = bra.k(t)
                            b1.j(t) = bra.j(t)
                            b1.z(t) = bra.z(t)
                        End If
                    Next
                    lst1.Add(b1)
                    ' lst2 gets its own array copies so writing scoreA there leaves lst1
                    ' untouched.
                    b2.chessClass = CType(b1.chessClass.Clone, SByte())
                    b2.k = CType(b1.k.Clone, SByte())
                    b2.j = CType(b1.j.Clone, SByte())
                    b2.z = CType(b1.z.Clone, Byte())
                    b2.score = CType(b1.score.Clone, Long())
                    lst2.Add(b2)
                Next
                Dim lstA As New List(Of Byte), lstB As New List(Of Byte)
                Dim maxScore, minScore As Long, IsKill As Boolean
                Dim ScoreData As New ScoreMeta
                ' Precomputes data for colour dd (lstA, lstB, the score range, IsKill) reused by
                ' every Score call below.
                ScoreData.Score(lstA, lstB, dd, pos1, maxScore, minScore, IsKill)
                Dim mm As Byte = 0, nn As Byte = 0
                Dim s As New Score
                Dim res As Score.Result
                For cnt As Integer = 0 To 224
                    If pos1(mm, nn) = 0 Then
                        res = s.Score(lstA, lstB, mm, nn, dd, pos1, DeepClass, maxScore, minScore)
                        ' Each new cell overwrites the scratch slot's arrays; the backward
                        ' SwapBranch pass bubbles it to its rank and leaves the weakest of width+1
                        ' entries in scratch for the next cell. List items passed ByRef are
                        ' written back, so the swaps stick.
                        lst1(width).score(DeepClass) = res.score
                        lst1(width).k(DeepClass) = mm
                        lst1(width).j(DeepClass) = nn
                        lst1(width).z(DeepClass) = dd
                        lst1(width).chessClass(DeepClass) = res.ChessClass
                        ' The same cell, ranked by scoreA, enters lst2 through its middle slot (3
                        ' when width is 6) and is bubbled the same way.
                        lst2(CInt(width / 2)).score(DeepClass) = res.scoreA
                        lst2(CInt(width / 2)).k(DeepClass) = mm
                        lst2(CInt(width / 2)).j(DeepClass) = nn
                        lst2(CInt(width / 2)).z(DeepClass) = dd
                        lst2(CInt(width / 2)).chessClass(DeepClass) = res.ChessClass
                        For e As SByte = width To 1 Step -1
                            SwapBranch(lst1(e - 1), lst1(e), DeepClass)
                        Next
                        For e As SByte = width To 1 Step -1
                            SwapBranch(lst2(e - 1), lst2(e), DeepClass)
                        Next
                    End If
                    nn += 1
                    If nn > 14 Then nn = 0 : mm += 1
                Next
                ' And binds tighter than OrElse: outside retry mode, the last ply and any positive
                ' multiple of conCutLen keep only each parent's single best child.
                If DeepClass = conCalDeeps And IsReTry = False OrElse DeepClass Mod conCutLen = 0 AndAlso IsReTry = False AndAlso DeepClass > 0 Then
                    lst1.RemoveRange(1, lst1.Count - 1)
                Else
                    ' Otherwise the scratch slot is dropped; in retry mode all width candidates
                    ' stay unfiltered.
                    lst1.RemoveAt(width)
                    If IsReTry = False Then
                        lst2.RemoveAt(width)
                        ' Only children tied with the best child's class survive; minClass holds
                        ' that top class.
                        Dim minClass As SByte = lst1(0).chessClass(DeepClass)
                        For c As Integer = width - 1 To 0 Step -1
                            If lst1(c).chessClass(DeepClass) < minClass Then
                                lst1.RemoveAt(c)
                            End If
                        Next
                        For c As Integer = width - 1 To 0 Step -1
                            If lst2(c).chessClass(DeepClass) < minClass Then
                                lst2.RemoveAt(c)
                            End If
                        Next
                        ' If every slot tied, lst1 is cut to half the width rounded up (6 keeps 3,
                        ' 7 keeps 4) and lst2's tied cells not already present are appended.
                        If lst1.Count >= width Then
                            If width Mod 2 = 0 Then
                                lst1 = lst1.Take(CInt(width / 2)).ToList
                            Else
                                lst1 = lst1.Take(CInt((width + 1) / 2)).ToList
                            End If
                            For Each cu As Branch In lst2
                                For cv As SByte = lst1.Count - 1 To 0 Step -1
                                    ' Scans from the end: a match exits, and reaching index 0
                                    ' without one adds cu.
                                    If cu.k(DeepClass) = lst1(cv).k(DeepClass) AndAlso cu.j(DeepClass) = lst1(cv).j(DeepClass) Then Exit For
                                    If cv = 0 Then lst1.Add(cu)
                                Next
                            Next
                        End If
                    End If
                End If
                SyncLock lstBra1
                    lstBra1.AddRange(lst1)
                End SyncLock
                ' At the root, a decisive top class, a lone survivor or IsKill stops the loop; the
                ' top child is put first in lstBra1 and state.Stop makes IsCompleted False.
                If DeepClass = 0 Then
                    If lst1(0).chessClass(0) >= 27 OrElse lst1(0).chessClass(0) <= 3 OrElse lst1.Count = 1 OrElse IsKill Then
                        SyncLock lstBra1
                            lstBra1(0) = lst1(0)
                        End SyncLock
                        state.Stop()
                    End If
                End If
            End Sub)
            ' An early stop plays lstBra1(0) directly, skipping Cut and the after-move safety
            ' check.
            If loopPar.IsCompleted = False Then
                intShowScore = lstBra1(0).score(0)
                PosM = lstBra1(0).k(0)
                PosN = lstBra1(0).j(0)
                GoTo Finish
            End If
            ' At intermediate cut plies outside retry mode, Cut with depth conCutLen reduces the
            ' path list before the next expansion.
            If j Mod conCutLen = 0 AndAlso j < conCalDeeps AndAlso IsReTry = False AndAlso j > 0 Then lstBra1 = CType(Cut(lstBra1, conCutLen), List(Of Branch))
            lstbranch.Clear() : lstbranch.AddRange(lstBra1)
        Next j
        ' Outside retry mode Cut folds the whole tree; its sorted first entry supplies the move
        ' and intShowScore.
        If IsReTry = False Then
            lstBra1 = CType(Cut(lstBra1, conCalDeeps), List(Of Branch))
            intShowScore = lstBra1(0).score(0)
            PosM = lstBra1(0).k(0) : PosN = lstBra1(0).j(0)
        End If
        If MyColor = 1 Then
            Z = 2
        Else
            Z = 1
        End If
        ' Retry screening: each root candidate is tried on mPos against a small opponent forcing
        ' check, and the first leaving the opponent below class 12 is played.
        If IsReTry = True Then
            Dim lstBj2 = New List(Of Branch), lstBj3 As New List(Of Branch)
            ' lstBra2 holds the earlier opponent check's results when the retry came from the Norm
            ' path, and is empty when it came from the forcing-move path.
            lstBra1.AddRange(lstBra2)
            For Each candidate As Branch In lstBra1
                mPos(candidate.k(0), candidate.j(0)) = MyColor
                lstBj3 = AttackToDeath.ChooseOne(10, 2, 2, Z, mPos, True)  '阻止下一步杀
                mPos(candidate.k(0), candidate.j(0)) = 0

                If lstBj3(0).chessClass(0) < 12 Then
                    FormHandle.invoke(New Wt1(Sub(x) FormHandle.Weituo1(x)), "恢复正常走子")
                    PosM = candidate.k(0)
                    PosN = candidate.j(0)
                    GoTo Finish
                End If
                ' The opponent's record is relabelled with our candidate's cell so the next loop
                ' can choose candidates by the opponent's class.
                lstBj3(0).k(0) = candidate.k(0)
                lstBj3(0).j(0) = candidate.j(0)
                lstBj2.Add(lstBj3(0))
            Next
            ' A candidate after which the opponent's best class is 12..24 is preferred; if all
            ' reach 25+, lstBra1(0) is played anyway.
            For Each reply As Branch In lstBj2
                If reply.chessClass(0) >= 12 AndAlso reply.chessClass(0) < 25 Then
                    FormHandle.invoke(New Wt1(Sub(x) FormHandle.Weituo1(x)), "还是极度危险")
                    PosM = reply.k(0)
                    PosN = reply.j(0)
                    GoTo Finish
                End If
            Next
            FormHandle.invoke(New Wt1(Sub(x) FormHandle.Weituo1(x)), "i am a dead man")
            PosM = lstBra1(0).k(0)
            PosN = lstBra1(0).j(0)
            GoTo Finish
        End If
Weituo: If IsReTry = True Then GoTo Finish
Norm:   FormHandle.invoke(New Wt1(Sub(x) FormHandle.Weituo1(x)), "正常走子")
        ' Normal-mode safety check: the chosen move is placed on mPos and the opponent gets a
        ' forcing check.
        mPos(PosM, PosN) = MyColor
        lstBra2 = AttackToDeath.ChooseOne(16, 4, 4, Z, mPos, False)
        mPos(PosM, PosN) = 0
        ' Opponent class 12..24, like 25+ below, switches to retry with width 6 and depth 0,
        ' scoring only root candidates; IsReTry sends the rerun to Finish, so the restart happens
        ' at most once.
        If lstBra2(0).chessClass(0) >= 12 AndAlso lstBra2(0).chessClass(0) < 25 Then
Weituo1:
            FormHandle.invoke(New Wt1(Sub(x) FormHandle.Weituo1(x)), "我得防守了")
            conCalDeeps = 0
            conCalWidth = 6
            lstbranch.Clear()
            IsReTry = True
            GoTo Restart
        End If
        If lstBra2(0).chessClass(0) >= 25 Then
            FormHandle.invoke(New Wt1(Sub(x) FormHandle.Weituo1(x)), "极度危险")
            lstbranch.Clear()
            IsReTry = True
            conCalWidth = 6 : conCalDeeps = 0
            GoTo Restart
        End If
Finish:
        ' Every exit ends here: retry state and saved settings are reset, then Chess_Click runs on
        ' the form's thread with the move in PosM/PosN.
        IsReTry = False
        conCalWidth = w : conCalDeeps = d '恢复
        IsPcThinking = False
        FormHandle.Invoke(New MethodInvoker(Sub() FormHandle.Chess_Click(Nothing, Nothing)))
    End Sub
    ''' <summary>
    ''' 纯AI活动
    ''' </summary>
    ''' <param name="IsLearn"></param>
    Sub ChooseOne(ByVal IsLearn As Boolean)
        ' One-ply variant: every empty cell is scored for the side to move and the move is drawn
        ' at random among the top-ranked cells.
        IsPcThinking = True
        Dim Z As Byte
        If cb19.blnTurn = False Then
            Z = 1
        Else
            Z = 2
        End If
        mPos = CType(Pos.Clone, Byte(,))
        Dim result As Score.Result
        Dim lstBranch As New List(Of Branch), lstA As New List(Of Byte), lstB As New List(Of Byte)
        Dim DeepWidth As Byte = 7, ScoreData As New ScoreMeta, maxScore, minScore As Long
        Dim IsKill As Boolean
        ScoreData.Score(lstA, lstB, Z, mPos, maxScore, minScore, IsKill)
        Dim i As Byte = 0, j As Byte = 0
        Debug.Print("开始 " & System.DateTime.Now.ToOADate)
        Dim s As Score = New Score
        Dim tempBranch As Branch
        ' Eight slots 0..7; slot 7 is scratch, each scored cell replaces it with fresh arrays and
        ' SwapBranch bubbles it up, leaving the best seven in 0..6.
        For c As Integer = 0 To DeepWidth
            tempBranch.k = New SByte(0) {}
            tempBranch.j = New SByte(0) {}
            tempBranch.chessClass = New SByte(0) {}
            tempBranch.score = New Long(0) {}
            lstBranch.Add(tempBranch)
        Next
        For c As Integer = 0 To 224
            If mPos(i, j) = 0 Then
                result = s.Score(lstA, lstB, i, j, Z, mPos, 0I, 0, 0)
                tempBranch.k = New SByte() {i}
                tempBranch.j = New SByte() {j}
                tempBranch.chessClass = New SByte() {result.ChessClass}
                tempBranch.score = New Long() {result.score}
                lstBranch(DeepWidth) = tempBranch
                For e As SByte = DeepWidth To 1 Step -1
                    SwapBranch(lstBranch(e - 1), lstBranch(e), 0)
                Next
            End If
            j += 1
            If j > 14 Then j = 0 : i += 1
        Next
        lstBranch.RemoveAt(DeepWidth)
        ' Keeps only cells tied with the top class.
        Dim minChessclass As SByte = lstBranch(0).chessClass(0)
        For c As Int32 = DeepWidth - 1 To 0 Step -1
            If lstBranch(c).chessClass(0) < minChessclass Then
                lstBranch.RemoveAt(c)
            End If
        Next
        Dim intNodeVal As Byte() = New Byte(lstBranch.Count - 1) {}
        Dim intNodeCount As UInt16 = 0
        ' Fewer than seven ties: their step values become this step's record and one is drawn at
        ' random. lstNodeVal is written at index cb19.Steps only when it has exactly that many
        ' entries (insert) or more (replace).
        If lstBranch.Count < DeepWidth Then
            For Each v As Branch In lstBranch
                intNodeVal(intNodeCount) = ChessBoard.ToSteps(v.k(0), v.j(0))
                intNodeCount += 1
            Next
            If lstNodeVal.Count = cb19.Steps Then
                lstNodeVal.Insert(cb19.Steps, intNodeVal)
            ElseIf lstNodeVal.Count > cb19.Steps Then
                lstNodeVal(cb19.Steps) = intNodeVal
            End If
            Dim r As New Random
            Randomize()
            i = r.Next(0, lstBranch.Count)
            PosM = lstBranch(i).k(0)
            PosN = lstBranch(i).j(0)
        Else
            ' Seven ties: a random empty cell is drawn from the stones' bounding box widened by 3.
            ' maxK/maxJ end up holding the smallest row/column and minK/minJ the largest; minK =
            ' 100 marks that no stone has been seen yet.
            Dim minK As SByte = 100, maxK As SByte, minJ As SByte, maxJ As SByte
            For k As Byte = 0 To 14
                For ii As Byte = 0 To 14
                    If mPos(k, ii) <> 0 Then
                        If minK = 100 Then minK = k : maxK = k : minJ = ii : maxJ = ii : Continue For
                        If k < maxK Then
                            maxK = k
                        ElseIf k > minK Then
                            minK = k
                        End If
                        If ii < maxJ Then
                            maxJ = ii
                        ElseIf ii > minJ Then
                            minJ = ii
                        End If
                    End If
                Next
            Next
            ' Widen and clamp to the board, e.g. stones on rows 6..8 and columns 5..9 give rows
            ' 3..11 and columns 2..12.
            minK += 3 : If minK > 14 Then minK = 14
            maxK -= 3 : If maxK < 0 Then maxK = 0
            minJ += 3 : If minJ > 14 Then minJ = 14
            maxJ -= 3 : If maxJ < 0 Then maxJ = 0
            Dim newNode As New List(Of Node), reNode As Node
            For k As SByte = maxK To minK
                For II = maxJ To minJ
                    If mPos(k, II) = 0 Then
                        reNode.m = k
                        reNode.n = II
                        newNode.Add(reNode)
                    End If
                Next
            Next
            Dim X As Byte = 0
            ReDim intNodeVal(newNode.Count - 1)
            For Each v As Node In newNode
                intNodeVal(X) = ChessBoard.ToSteps(v.m, v.n)
                X += 1
            Next
            If lstNodeVal.Count = cb19.Steps Then
                lstNodeVal.Insert(cb19.Steps, intNodeVal)
            ElseIf lstNodeVal.Count > cb19.Steps Then
                lstNodeVal(cb19.Steps) = intNodeVal
            End If
            Dim r As New Random, Ran As Byte
            Ran = r.Next(0, newNode.Count)
            PosM = newNode(Ran).m
            PosN = newNode(Ran).n
        End If
        IsPcThinking = False
        ' MyZob absorbs the previous move here with no 30-step limit, before the learned lookup.
        If cb19.Steps > 0 Then '记录历史走过的点
            If cb19.Steps Mod 2 = 0 Then
                MyZob = MyZob Xor MyTable.lstZobTable(cb19.GetStepValue(cb19.Steps - 1)).Empty Xor MyTable.lstZobTable(cb19.GetStepValue(cb19.Steps - 1)).White
            Else
                MyZob = MyZob Xor MyTable.lstZobTable(cb19.GetStepValue(cb19.Steps - 1)).Empty Xor MyTable.lstZobTable(cb19.GetStepValue(cb19.Steps - 1)).Black
            End If
        End If
        ' In learning mode a non-negative Learn.MaxUCB result overrides the random pick, and
        ' Form1.Chess_Click is called directly rather than through Invoke; otherwise the method
        ' only sets PosM/PosN.
        If IsLearn = True Then
            Dim lstNodeL As List(Of Learn.NodeMsg)
            If cb19.Steps Mod 2 = 0 Then
                lstNodeL = lstNodeB
            Else
                lstNodeL = lstNodeW
            End If
            Dim nodeBest = lstNodeL.Find(Function(x) x.Zob = MyZob)
            Dim StepVal = Learn.MaxUCB(nodeBest)
            If StepVal >= 0 Then
                PosM = StepVal \ 15
                PosN = StepVal Mod 15
            End If
            Form1.Chess_Click(Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Puts the larger path at ply deep into big: higher chessClass wins, equal class falls back to
    ''' higher score, and exact ties leave both in place.
    ''' </summary>
    Shared Sub SwapBranch(ByRef big As Branch, ByRef small As Branch, ByVal deep As Byte)
        If big.chessClass(deep) < small.chessClass(deep) Then
            Dim tempBra = big
            big = small : small = tempBra
        ElseIf big.chessClass(deep) = small.chessClass(deep) AndAlso big.score(deep) < small.score(deep) Then
            Dim tempBra = big
            big = small : small = tempBra
        End If
    End Sub
    ''' <summary>
    ''' Sorts by ply 0 best first, comparing each position with every later one and swapping into
    ''' place.
    ''' </summary>
    Friend Shared Sub Sortlist(ByRef lst As List(Of Branch))
        For c As Byte = 0 To lst.Count - 1 - 1
            For d As Integer = c + 1 To lst.Count - 1
                SwapBranch(lst(c), lst(d), 0)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Folds paths from ply deep0 toward ply 0. Each level's values are copied one ply up, then
    ''' paths sharing cells on plies 0..deep0-1 merge, keeping the maximum when deep0 has
    ''' conCalDeeps' parity and the minimum otherwise. E.g. with conCalDeeps 2, two paths from root
    ''' cell A with ply-2 classes 20 and 8 merge at deep0 1 into the one with 8, and root cells are
    ''' ranked by that.
    ''' </summary>
    Friend Shared Function Cut(lstBra1 As List(Of Branch), deep0 As Byte) As Object
        Dim temp As New List(Of Branch)
        If deep0 = 0 Then Return lstBra1
        For Each e In lstBra1
            e.chessClass(deep0 - 1) = e.chessClass(deep0)
            e.score(deep0 - 1) = e.score(deep0)
        Next
        deep0 -= 1
        While deep0 > 0
            For Each e In lstBra1
                ' Branch is a structure but its arrays are shared, so these writes change the
                ' listed paths themselves.
                e.chessClass(deep0 - 1) = e.chessClass(deep0)
                e.score(deep0 - 1) = e.score(deep0)
                If temp.Count = 0 Then temp.Add(e) : Continue For
                ' A path replaces a stored path with the same prefix when it ranks better (worse
                ' on the other parity); with no matching prefix it starts a new group.
                If conCalDeeps Mod 2 = deep0 Mod 2 Then '相同就用最好的覆盖次好的！
                    For c As Int16 = 0 To temp.Count - 1
                        For d As SByte = 1 To deep0
                            If e.k(deep0 - d) <> temp(c).k(deep0 - d) OrElse
                            e.j(deep0 - d) <> temp(c).j(deep0 - d) Then GoTo Label1
                        Next
                        If e.chessClass(deep0) > temp(c).chessClass(deep0) OrElse
                            (e.chessClass(deep0) = temp(c).chessClass(deep0) AndAlso e.score(deep0) > temp(c).score(deep0)) Then
                            temp.Remove(temp(c)) : temp.Add(e)
                        End If
                        GoTo Label2
Label1:
                    Next
                    temp.Add(e)
Label2:
                Else
                    For c As Integer = 0 To temp.Count - 1
                        For d As SByte = 1 To deep0
                            If e.k(deep0 - d) <> temp(c).k(deep0 - d) OrElse
                            e.j(deep0 - d) <> temp(c).j(deep0 - d) Then GoTo Label3
                        Next
                        If e.chessClass(deep0) < temp(c).chessClass(deep0) OrElse
                            (e.chessClass(deep0) = temp(c).chessClass(deep0) AndAlso e.score(deep0) < temp(c).score(deep0)) Then
                            temp.Remove(temp(c)) : temp.Add(e)
                        End If
                        GoTo Label4
Label3:
                    Next
                    temp.Add(e)
Label4:

                End If
            Next
            lstBra1.Clear()
            lstBra1.AddRange(temp) : temp = New List(Of Branch)
            deep0 -= 1
        End While
        ' Ply 0 now holds each survivor's folded value; the list is sorted best first and reversed
        ' when conCalDeeps is odd.
        Sortlist(lstBra1)
        If conCalDeeps Mod 2 <> 0 Then lstBra1.Reverse()
        Return lstBra1
    End Function
End Class
