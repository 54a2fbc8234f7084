''' <summary>
''' Sorts a position into a class code using counts of line patterns, then adds to the running score
''' an amount set by deep parity. The counts come as unprefixed values with E-prefixed and
''' U-prefixed counterparts. Classification is an ordered If/ElseIf chain, so the first matching
''' rule wins and later rules only see positions the earlier ones rejected. Both bytClass and Score
''' are ByRef, so the caller reads both back after the call. The class code never changes the amount
''' added to Score; only deep, ScoreMe and ScoreEnemy do.
''' </summary>
Public Class ScoreAttack
    Inherits Score

    Friend Overrides Sub Strategys(ByRef bytClass As SByte, ByRef Score As Long, ByRef ScoreA As Long, deep As Byte, ScoreMe As Long, ScoreEnemy As Long, UScoreMe As Long, link5 As SByte, Elink4 As SByte, ELink4D1_13 As SByte, ELink4W As SByte, Elink4d1_1W As SByte, ELink4D1_3W As SByte, ELink4D1_22 As SByte, Elink4D1_22W As SByte, ELink4D1_22WW As SByte, Link4 As SByte, Link4W As SByte, Link4D1_13 As SByte, Link4D1_1W As SByte, Link4D1_3W As SByte, Link4D1_22 As SByte, Link4D1_22WW As SByte, Link4D1_22W As SByte, Link3 As SByte, Link3D1 As SByte, Elink3 As SByte, Elink3D1 As SByte, ELink3W As SByte, Elink3D1_1W As SByte, ELink3D1_2W As SByte, Elink2 As SByte, Elink2D1 As SByte, UElink3 As SByte, UELink3D1 As SByte, UElink1 As SByte, Elink1 As SByte, UELink2 As SByte, UElink2D1 As SByte, UElink2D2 As SByte, UELink3D1_1W As SByte, UELink3D1_2W As SByte, UElink3W As SByte, ELink2D2 As SByte, Link2 As SByte, Link2D1 As SByte, Link2D2 As SByte, Link3W As SByte, link3D1_1W As SByte, link3D1_2W As SByte, ULink2 As SByte, Ulink2D1 As SByte, Ulink2D2 As SByte, Ulink3W As SByte, ULink3D1_1W As SByte, ULink3D1_2W As SByte, Link1 As SByte, ULink1 As SByte)
        ' Highest priority: any five-pattern count gives class 30 before any E-prefixed count is
        ' looked at.
        If link5 > 0 Then
            bytClass = 30
        ElseIf Elink4 > 0 OrElse ELink4D1_13 > 0 OrElse ELink4W > 0 OrElse Elink4d1_1W > 0 OrElse ELink4D1_3W > 0 OrElse ELink4D1_22 > 0 OrElse Elink4D1_22W > 0 OrElse ELink4D1_22WW > 0 Then
            bytClass = 2
        ElseIf Link4 > 0 Then
            bytClass = 29
        ElseIf Link4W + Link4D1_13 + Link4D1_1W + Link4D1_3W + Link4D1_22 + Link4D1_22W + Link4D1_22WW > 1 Then
            bytClass = 29
        ElseIf Link3 + Link3D1 > 0 AndAlso Link4W + Link4D1_13 + Link4D1_1W + Link4D1_3W + Link4D1_22 + Link4D1_22W + Link4D1_22WW > 0 Then
            ' An own three with one four variant gives class 16 when any E-prefixed three count is
            ' nonzero, otherwise 28.
            If Elink3 + Elink3D1 + ELink3W + Elink3D1_1W + ELink3D1_2W > 0 Then
                bytClass = 16
            Else
                bytClass = 28
            End If
        ElseIf Elink3 + Elink3D1 > 0 Then
            If Link4W + Link4D1_13 + Link4D1_1W + Link4D1_3W + Link4D1_22 + Link4D1_22W + Link4D1_22WW > 0 Then
                bytClass = 13
            Else
                bytClass = 3
            End If
        ElseIf Link3 + Link3D1 > 1 Then
            ' Needs at least two of these E counts in total and at least one that is not plain
            ' Elink2; Elink2=2 alone gives 27, Elink2=1 plus Elink2D1=1 gives 16.
            If Elink2 + Elink2D1 + ELink3W + Elink3D1_1W + ELink3D1_2W > 1 AndAlso ELink3W + Elink3D1_1W + ELink3D1_2W + Elink2D1 >= 1 Then
                bytClass = 16
            Else
                bytClass = 27
            End If
        Else
            ' Reached only when no earlier branch matched; on odd deep this U-minus-E three test
            ' runs first, so class 16 wins over the class-11 tests below.
            If deep Mod 2 <> 0 Then
                If UElink3 - Elink3 >= 1 OrElse UELink3D1 - Elink3D1 >= 1 Then
                    bytClass = 16
                    GoTo AddScore

                End If
            End If
            '对方冲3连杀（防守算法）
            Dim TempScore As SByte
            If deep Mod 2 = 0 Then
                ' TempScore is the own two/three-type counts minus their U-prefixed counterparts,
                ' e.g. Link2=2, ULink2=1 gives 1; a non-negative value plus any own three or four
                ' variant gives class 14.
                TempScore = Link2 + Link2D1 + Link2D2 + Link3W + link3D1_1W + link3D1_2W - ULink2 - Ulink2D1 - Ulink2D2 - Ulink3W - ULink3D1_1W - ULink3D1_2W 'My Score
                If (Link3 + Link3D1 + Link4W + Link4D1_13 + Link4D1_1W + Link4D1_3W + Link4D1_22 + Link4D1_22W + Link4D1_22WW > 0) AndAlso TempScore >= 0 Then
                    bytClass = 14
                    GoTo AddScore
                ElseIf (Not cb19.IsMiddleBattle) AndAlso (Link3 + Link3D1 + Link4W + Link4D1_13 + Link4D1_1W + Link4D1_3W + Link4D1_22 + Link4D1_22W + Link4D1_22WW > 0) AndAlso (Link2 + Link2D1 + Link2D2 + Link3W + link3D1_1W + link3D1_2W >= 1) Then 'Me冲三+做空
                    bytClass = 13
                    GoTo AddScore
                End If
            End If
            ' deep = 0 also enters here, so at depth zero both this block and the even-deep block
            ' above are tried in turn.
            If deep Mod 2 <> 0 OrElse deep = 0 Then 'enemy 
                If (Link2 + Link2D1 + Link2D2 + Link3W + link3D1_1W + link3D1_2W - ULink2 - Ulink2D1 - Ulink2D2 - Ulink3W - ULink3D1_1W - ULink3D1_2W) >= 2 Then
                    bytClass = 11
                    GoTo AddScore
                End If
                If (UELink2 + UElink2D1 + UElink2D2 + UELink3D1_1W + UELink3D1_2W + UElink3W - Elink2 - Elink2D1 - ELink2D2 - Elink3D1_1W - ELink3D1_2W - ELink3W) >= 1 Then
                    bytClass = 11
                    GoTo AddScore
                End If
                ' A UElink1 at least three above Elink1 is enough for class 11.
                If UElink1 - Elink1 >= 3 Then
                    bytClass = 11
                    GoTo AddScore
                End If
                If Link3 + Link3D1 > 0 Then
                    bytClass = 11
                    GoTo AddScore
                End If
            End If
            '如果对方有冲三杀 自己就不会得分  如果自己三还能连成4，则杀
            If deep Mod 2 <> 0 Then
                '对方冲3杀(攻击算法)
                If UElink3 - Elink3 >= 1 OrElse UELink3D1 - Elink3D1 >= 1 Then
                    bytClass = 16
                    GoTo AddScore
                    '炸弹杀
                ElseIf (UELink2 + UElink2D1 + UElink2D2 + UELink3D1_1W + UELink3D1_2W + UElink3W - Elink2 - Elink2D1 - ELink2D2 - Elink3D1_1W - ELink3D1_2W - ELink3W) >= 1 Then
                    bytClass = 11
                    GoTo AddScore
                End If
                ' Adds the own surplus over the U-prefixed counts to the UE surplus over the E
                ' counts; e.g. own surplus -1 and UE surplus 2 gives 1, so class 11.
                TempScore = (Link2 + Link2D1 + Link2D2 + Link3W + link3D1_1W + link3D1_2W - ULink2 - Ulink2D1 - Ulink2D2 - Ulink3W - ULink3D1_1W - ULink3D1_2W) + UELink2 + UElink2D1 + UElink2D2 + UElink3W + UELink3D1_1W + UELink3D1_2W - Elink2 - Elink2D1 - ELink2D2 - ELink3W - Elink3D1_1W - ELink3D1_2W
                If TempScore >= 1 Then
                    bytClass = 11
                    GoTo AddScore
                End If
            End If
            ' Fallback class when no rule above matched.
            bytClass = 10
        End If
' Every branch, including each GoTo, meets here; the added amount depends only on deep parity, not
' on bytClass.
AddScore:
        If deep Mod 2 = 0 Then
            ' Both parities add 10000000; even deep weights ScoreMe tenfold, e.g. ScoreMe=50 adds
            ' 10000500.
            Score += ScoreMe * 10 + 10000000
        Else
            ' Odd deep subtracts ScoreEnemy four times, e.g. ScoreMe=50, ScoreEnemy=20 adds 50 -
            ' 80 + 10000000 = 9999970.
            Score += (ScoreMe) - (ScoreEnemy) * 4 + 10000000
        End If
    End Sub
End Class
