''' <summary>
''' Searches a 15-by-15 board a set number of plies ahead for a forcing attack and returns the
''' candidate lines it keeps. ChooseOne grows the tree one ply at a time. It expands every line in
''' parallel, ranks each node's empty cells with ScoreMeta and ScoreAttack, and keeps the best few
''' children through SwapBranch insertion. Every conCutLenKill plies and after the last ply, Cut
''' backs values up to ply 0 and merges siblings, and Sortlist orders what survives. Each line is a
''' PcChess.Branch whose arrays hold one entry per ply. A line ended by a decisive class carries a z
''' of 100, so Cut passes it through.
''' </summary>
Public Class AttackToDeath
    Private MyStrategy As SByte
    Public Property Strategy As SByte
        Get
            Return MyStrategy
        End Get
        Set(value As SByte)
            MyStrategy = value
        End Set
    End Property
    Structure Result
        Public score As Long
        Public ChessClass As SByte
    End Structure
    ''' <summary>
    ''' Caldeeps is the last ply index searched, so Caldeeps + 1 plies run. z is the side to move at
    ''' ply 0 and flips at each later ply. Ply 0 uses CalWidth + 1 slots and later plies use
    ''' conCalWidth + 1, the extra slot being scratch for insertion. When a ply-0 candidate is
    ''' already decisive, the function returns early with only the ply-0 list.
    ''' </summary>
    Public Shared Function ChooseOne(Caldeeps As Byte, CalWidth As Byte, conCalWidth As Byte, z As Byte, mpos As Byte(,), IsContinueAttack As Boolean) As List(Of PcChess.Branch)
        Dim pos(Module2.cb19.mSize, cb19.nSize), cutCount As Byte
        Dim AllBranch As New List(Of PcChess.Branch), lstAllBr As New List(Of PcChess.Branch)

        ' This assigns the reference, not a copy. Each node works on its own Clone at the start of
        ' the parallel body, so moves replayed there do not reach mpos.
        pos = mpos
        lstAllBr.AsParallel()

        Dim loopPar As New ParallelLoopResult
        ' Each pass turns AllBranch, the lines that survived the previous ply, into lstAllBr, the
        ' lines one ply longer. lstAllBr then becomes the next AllBranch.
        For deep As Byte = 0 To Caldeeps
            If deep > 0 Then
                If z = 1 Then
                    z = 2
                Else
                    z = 1
                End If
            End If
            lstAllBr = New List(Of PcChess.Branch)
            ' Ply 0 starts from one empty line whose single-entry arrays receive the first move.
            If deep = 0 Then
                Dim Branch0 As New PcChess.Branch
                ReDim Branch0.chessClass(0)
                ReDim Branch0.score(0)
                ReDim Branch0.k(0)
                ReDim Branch0.j(0)
                ReDim Branch0.z(0)
                AllBranch.Add(Branch0)
            End If

            ' Nodes are expanded concurrently, so lstAllBr is only touched inside SyncLock. The
            ' state object lets a decisive ply-0 result stop the loop.
            loopPar = Parallel.ForEach(AllBranch, Sub(node, state)
                                                      Dim pos1 As Byte(,) = pos.Clone
                                                      Dim calWidth1 As Byte
                                                      If deep > 0 Then
                                                          ' Replays the node's earlier moves onto the private
                                                          ' board copy, placing stone z(i) at (k(i), j(i)).
                                                          For i = 1 To deep
                                                              pos1(node.k(i - 1), node.j(i - 1)) = node.z(i - 1)
                                                          Next
                                                          ' A class of 27 or more, or of 3 or less, at the
                                                          ' previous ply ends the line. The line is carried
                                                          ' forward one ply with its class flipped, so 28
                                                          ' becomes 1 and 2 becomes 30. Its z is set to 100,
                                                          ' the marker Cut recognises.
                                                          If node.chessClass(deep - 1) >= 27 OrElse node.chessClass(deep - 1) <= 3 Then
                                                              ReDim Preserve node.chessClass(deep)
                                                              ReDim Preserve node.score(deep)
                                                              ReDim Preserve node.k(deep)
                                                              ReDim Preserve node.j(deep)
                                                              ReDim Preserve node.z(deep)
                                                              If node.chessClass(deep - 1) >= 27 Then
                                                                  node.chessClass(deep) = 1

                                                              ElseIf node.chessClass(deep - 1) <= 3 Then
                                                                  node.chessClass(deep) = 30
                                                              End If
                                                              node.z(deep) = 100
                                                              SyncLock lstAllBr
                                                                  lstAllBr.Add(node)
                                                              End SyncLock
                                                              Exit Sub
                                                          End If
                                                      End If
                                                      If deep = 0 Then
                                                          calWidth1 = CalWidth
                                                      Else
                                                          calWidth1 = conCalWidth
                                                      End If

                                                      Dim lstBr As New List(Of PcChess.Branch)
                                                      lstBr.AsParallel()
                                                      Dim br As New PcChess.Branch
                                                      ' Builds the child slots, each copying the parent's
                                                      ' entries for plies before deep. Odd plies get
                                                      ' conCalWidth + 1 slots and even plies get calWidth1
                                                      ' + 1. The last slot is where each new candidate is
                                                      ' written before it bubbles up.
                                                      If deep Mod 2 <> 0 Then
                                                          For i As Byte = 0 To conCalWidth
                                                              ReDim br.chessClass(deep)
                                                              ReDim br.score(deep)
                                                              ReDim br.k(deep)
                                                              ReDim br.j(deep)
                                                              ReDim br.z(deep)
                                                              For j = 0 To deep - 1
                                                                  If deep > 0 Then
                                                                      br.chessClass(j) = node.chessClass(j)
                                                                      br.score(j) = node.score(j)
                                                                      br.k(j) = node.k(j)
                                                                      br.j(j) = node.j(j)
                                                                      br.z(j) = node.z(j)
                                                                  End If
                                                              Next
                                                              lstBr.Add(br)
                                                          Next
                                                      Else
                                                          For i As Integer = 0 To calWidth1
                                                              ReDim br.chessClass(deep)
                                                              ReDim br.score(deep)
                                                              ReDim br.k(deep)
                                                              ReDim br.j(deep)
                                                              ReDim br.z(deep)
                                                              For j = 0 To deep - 1
                                                                  If deep > 0 Then
                                                                      br.chessClass(j) = node.chessClass(j)
                                                                      br.score(j) = node.score(j)
                                                                      br.k(j) = node.k(j)
                                                                      br.j(j) = node.j(j)
                                                                      br.z(j) = node.z(j)
                                                                  End If
                                                              Next
                                                              lstBr.Add(br)

                                                          Next
                                                      End If

                                                      Dim lstBranchX As New List(Of Byte)
                                                      Dim lstBranchY As New List(Of Byte)

                                                      Dim xscore As Long, yscore As Long
                                                      Dim IsHasA5X1 As Boolean

                                                      Dim meta As New ScoreMeta

                                                      ' Scores the whole position for side z once,
                                                      ' producing the lists and totals that ScoreAttack
                                                      ' reads for every cell below.
                                                      meta.Score(lstBranchX, lstBranchY, z, pos1, xscore, yscore, IsHasA5X1)

                                                      Dim scoreAtk As New ScoreAttack
                                                      Dim x As Byte = 0
                                                      Dim y As Byte = 0
                                                      Dim res As New Score.Result
                                                      ' Walks all 225 cells with y changing fastest, so
                                                      ' the cell after (0, 14) is (1, 0).
                                                      For treeTime As Integer = 0 To 224

                                                          If pos1(x, y) = 0 Then
                                                              res = scoreAtk.Score(lstBranchX, lstBranchY, x, y, z, pos1, deep, xscore, yscore)

                                                              ' Even plies keep only candidates of class 12 or
                                                              ' more, widened to 10 or more at ply 0 when
                                                              ' IsContinueAttack is False. Odd plies take every
                                                              ' empty cell. The accepted candidate overwrites the
                                                              ' scratch slot, and adjacent SwapBranch calls bubble
                                                              ' it upward, so slots stay sorted by class and then
                                                              ' score, descending. For example, classes 14, 12
                                                              ' with 13 written into scratch become 14, 13, 12.
                                                              If (deep Mod 2 = 0 AndAlso res.ChessClass >= 12) OrElse (deep Mod 2 = 0 AndAlso IsContinueAttack = False AndAlso deep < 1 AndAlso res.ChessClass >= 10) Then
                                                                  lstBr(calWidth1).chessClass(deep) = res.ChessClass
                                                                  lstBr(calWidth1).score(deep) = res.score
                                                                  lstBr(calWidth1).k(deep) = x
                                                                  lstBr(calWidth1).j(deep) = y
                                                                  lstBr(calWidth1).z(deep) = z
                                                                  Dim y1 As SByte
                                                                  For y1 = lstBr.Count - 1 To 1 Step -1
                                                                      SwapBranch(lstBr(y1 - 1), lstBr(y1), deep)
                                                                  Next
                                                              ElseIf deep Mod 2 <> 0 Then
                                                                  lstBr(conCalWidth).score(deep) = res.score
                                                                  lstBr(conCalWidth).k(deep) = x
                                                                  lstBr(conCalWidth).j(deep) = y
                                                                  lstBr(conCalWidth).z(deep) = z
                                                                  lstBr(conCalWidth).chessClass(deep) = res.ChessClass
                                                                  Dim y1 As SByte
                                                                  For y1 = conCalWidth To 1 Step -1
                                                                      SwapBranch(lstBr(y1 - 1), lstBr(y1), deep)
                                                                  Next
                                                              End If
                                                          End If

                                                          y = y + 1
                                                          If y > 14 Then
                                                              y = 0
                                                              x = x + 1
                                                          End If
                                                      Next
                                                      ' On the last ply, and on cut plies unless IsReTry
                                                      ' is set, each parent keeps only its best child.
                                                      ' Otherwise the scratch slot is dropped and every
                                                      ' child whose class is below the leader's is
                                                      ' removed, so classes 15, 15, 12 leave the two 15s.
                                                      ' Slots no candidate filled keep class 0 and are
                                                      ' removed too, unless the leader is also 0.
                                                      If deep = Caldeeps OrElse ((deep Mod conCutLenKill = 0 AndAlso IsReTry = False AndAlso deep > 0)) Then
                                                          lstBr.RemoveRange(1, lstBr.Count - 1)

                                                      Else
                                                          If deep Mod 2 = 0 Then
                                                              lstBr.RemoveAt(calWidth1)
                                                          Else
                                                              lstBr.RemoveAt(conCalWidth)
                                                          End If

                                                          Dim lst = lstBr(0).chessClass(deep)
                                                          For y1 = calWidth1 - 1 To 0 Step -1
                                                              If lstBr(y1).chessClass(deep) < lst Then
                                                                  lstBr.RemoveAt(y1)
                                                              End If
                                                          Next
                                                      End If
                                                      SyncLock lstAllBr
                                                          lstAllBr.AddRange(lstBr)
                                                      End SyncLock
                                                      ' A decisive best move at ply 0 (27 or more, or 3 or
                                                      ' less) is put at the head of the result and the
                                                      ' loop is stopped.
                                                      If deep = 0 Then
                                                          If lstBr(0).chessClass(0) >= 27 OrElse lstBr(0).chessClass(0) <= 3 Then

                                                              SyncLock lstAllBr
                                                                  lstAllBr(0) = lstBr(0)
                                                              End SyncLock
                                                              state.Stop()
                                                          End If
                                                      End If


                                                  End Sub)


            ' IsCompleted is False only after state.Stop at ply 0, which returns the ply-0 list at
            ' once.
            If loopPar.IsCompleted Then

            Else
                Return lstAllBr
            End If
            ' cutCount counts cut plies, so conCutLenKill * cutCount equals the current deep. With
            ' conCutLenKill = 2, ply 4 gives cutCount 2 and Cut(..., 4).
            If (deep Mod conCutLenKill = 0 AndAlso deep > 0) Then
                cutCount = cutCount + 1
            End If
            ' Backing up here prunes mid-search, so the next ply expands only the lines Cut kept.
            If (deep Mod conCutLenKill = 0 AndAlso deep < Caldeeps) AndAlso IsReTry = False AndAlso deep > 0 Then
                lstAllBr = Cut(lstAllBr, conCutLenKill * cutCount)
            End If
            AllBranch.Clear()
            AllBranch.AddRange((lstAllBr))
        Next
        ' Final back-up to ply 0 over the whole search depth.
        lstAllBr = Cut(lstAllBr, Caldeeps)

        Return lstAllBr

    End Function
    ''' <summary>
    ''' Exchange sort. Each later entry is compared with position n and swapped in when larger,
    ''' leaving the list in descending order of ply-0 class, then score. Lists shorter than two are
    ''' left as they are.
    ''' </summary>
    Friend Shared Sub Sortlist(ByRef lst As List(Of PcChess.Branch))

        If lst.Count < 2 Then

        Else
            For n As Byte = 0 To lst.Count - 2
                For i As Integer = n + 1 To lst.Count - 1
                    SwapBranch(lst(n), lst(i), 0)
                Next
            Next

        End If

    End Sub
    ''' <summary>
    ''' Orders two branches by their entries at ply deep. Afterwards big holds the higher class or,
    ''' on equal class, the higher score; full ties leave both unchanged. When list elements are
    ''' passed, VB copies the ByRef results back into the list, which is how callers reorder lists.
    ''' </summary>
    Public Shared Sub SwapBranch(ByRef big As PcChess.Branch, ByRef small As PcChess.Branch, deep As Byte)


        If big.chessClass(deep) < small.chessClass(deep) Then
            Dim tmp As PcChess.Branch
            tmp = big
            big = small
            small = tmp
        ElseIf big.chessClass(deep) = small.chessClass(deep) Then
            If big.score(deep) < small.score(deep) Then
                Dim tmp As PcChess.Branch
                tmp = big
                big = small
                small = tmp
            End If
        End If
    End Sub

    ''' <summary>
    ''' Backs values up from ply Caldeeps to ply 0. Siblings that share all earlier moves are
    ''' reduced to one, and every ply keeps only what the side choosing there would pick. With
    ''' Caldeeps = 0 the list comes back unchanged.
    ''' </summary>
    Friend Shared Function Cut(lstBra1 As List(Of PcChess.Branch), Caldeeps As Byte)
        If Caldeeps = 0 Then Return lstBra1
        Dim deep As Byte = Caldeeps
        Dim npt As New List(Of PcChess.Branch)

        ' The deepest step only copies values up one ply. When ChooseOne calls this, each parent
        ' has kept a single child at that ply, so there is nothing to merge.
        For Each item In lstBra1
            item.chessClass(deep - 1) = item.chessClass(deep)
            item.score(deep - 1) = item.score(deep)
        Next
        deep = deep - 1
        ' Each later pass copies values up and merges lines whose moves at plies 0 to deep - 1 all
        ' match, so the lines that remain differ from ply deep onward.
        Do While deep > 0
            For Each item In lstBra1
                item.chessClass(deep - 1) = item.chessClass(deep)
                item.score(deep - 1) = item.score(deep)

                If npt.Count = 0 Then
                    npt.Add(item)

                ElseIf item.z(deep) = 100 Then
                    npt.Add(item)
                ElseIf Caldeeps Mod 2 = deep Mod 2 Then

                    For i As Short = 0 To npt.Count - 1
                        Dim n As SByte = 1
                        Do While deep - n >= 0
                            ' Any differing earlier move means no match, so the next kept line is
                            ' tried. A line that matches none is appended.
                            If item.k(deep - n) <> npt(i).k(deep - n) OrElse item.j(deep - n) <> npt(i).j(deep - n) Then
                                GoTo nextItem
                            End If
                            n = n + 1
                        Loop

                        ' A better item replaces the kept one. Either way, a match ends the search
                        ' for this item.
                        If item.chessClass(deep) > npt(i).chessClass(deep) OrElse (item.chessClass(deep) = npt(i).chessClass(deep) AndAlso item.score(deep) > npt(i).score(deep)) Then
                            npt.Remove(npt(i))
                            npt.Add(item)

                        End If
                        GoTo nextBranch
nextItem:
                    Next

                    npt.Add(item)

                Else
                    For i = 0 To npt.Count - 1
                        Dim n As SByte = 1
                        Do While deep - n >= 0
                            If item.k(deep - n) <> npt(i).k(deep - n) OrElse item.j(deep - n) <> npt(i).j(deep - n) Then
                                GoTo nextItem1
                            End If
                            n = n + 1
                        Loop

                        If item.chessClass(deep) < npt(i).chessClass(deep) OrElse (item.chessClass(deep) = npt(i).chessClass(deep) AndAlso item.score(deep) < npt(i).score(deep)) Then
                            npt.Remove(npt(i))
                            npt.Add(item)

                        End If
                        GoTo nextBranch
nextItem1:
                    Next


                    npt.Add(item)

                End If
nextBranch:
            Next
            ' The merged list becomes the input for the next shallower ply.
            lstBra1.Clear()
            lstBra1.AddRange(npt)
            npt = New List(Of PcChess.Branch)
            deep = deep - 1
        Loop

        Sortlist(lstBra1)

        ' With an odd Caldeeps the order is reversed so the lowest backed-up value leads. A
        ' leading class of 25 or more then becomes 1, and one of 3 or less becomes 30.
        If Caldeeps Mod 2 <> 0 Then
            lstBra1.Reverse()
            If lstBra1(0).chessClass(0) >= 25 Then

                lstBra1(0).chessClass(0) = 1
            ElseIf lstBra1(0).chessClass(0) <= 3 Then

                lstBra1(0).chessClass(0) = 30
            End If
        End If


        Return lstBra1
    End Function

End Class
