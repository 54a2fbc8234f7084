' Runs a 15x15 five-in-a-row game on a Windows form: a human against a human, a human against the
' computer, or two computer players against each other, plus replay and saving of recorded games.
' Each of the 225 cells is a label whose index i maps to row i \ 15 and column i Mod 15, and Pos
' holds that cell's state as 0 empty, 1 black or 2 white. Every move, whether clicked or chosen by
' a PcChess search thread, passes through Chess_Click, which draws the stone via Weituo, records
' it, checks for five in a row and then calls NextChess to start the next computer search. Search
' depth and width are shared globals that PC1Level, PC2Level and SuggestOneStep overwrite, so they
' are set again right before each search.
Imports System.Threading
Public Class Form1
    ''' <summary>
    ''' Holds one String array per saved record as ReadPosFiles returned them; element 0 is the name
    ''' listed in BoxPos and the rest are cell indices.
    ''' </summary>
    Private CachelstPos As ArrayList '缓存读取的字符串数组，不每次到文本上读取作为缓存
    ''' <summary>
    ''' Move list of the record being replayed, one cell index (0 to 224) per slot; it is reused
    ''' across loads and never cleared.
    ''' </summary>
    Private StepsPos(224) As Short

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The initial table must be built before it is copied into MyZob, and btnReset copies it
        ' again to restart from the same value.
        MyTable.GetiniZob
        MyZob = MyTable.IniZob
        LearnBest.GenWeight(lstNodeB1, lstNodeW1)
        ' The cell labels are created before the panel is placed and sized, so they already exist
        ' when their click handler can first fire.
        RealBoard()
        Me.DoubleBuffered = True
        Me.Controls.Add(PanelBoard)
        PanelBoard.SetBounds(156, 9, 797, 799)
        PanelBoard.BackgroundImageLayout = ImageLayout.Zoom
        Me.Visible = False '窗体加载为不可见，配置加载后,为可见
        ' FormHandle lets the shared Weituo1 and the search threads reach this form instance.
        FormHandle = Me
        PanelBoard.BackgroundImage = My.Resources.Resource1.ChessBoard
        Call UPdateBoxPos()
        CreateCoordinate()
    End Sub
    Private Sub BtnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        '初始化电脑执白
        cb19 = New ChessBoard With {.IsStart = True}
        PcChess1 = New PcChess
        PcChess2 = New PcChess
        '获取下棋变量
        PcChess1.Strategy = 0
        PcChess2.Strategy = -1

        ' A human left side may face a human or the computer. A computer left side plays the first
        ' move itself and leaves early, after disabling btnStart.
        If rdoMan1.Checked = True Then
            If rdoMan2.Checked = True Then
                IsPCPKMode = False
                IsPCManMode = False
            Else   '右边电脑
                IsPCManMode = True
                IsPCPKMode = False
                ' The human plays first here, so the level is only needed once the computer's turn
                ' comes through NextChess.
                PC2Level()
            End If
        ElseIf rdoPC1.Checked = True Then
            PC1Level()
            If rdoMan2.Checked = True Then
                IsPCManMode = True
                IsPCPKMode = False
                ' The computer's first move comes through Chess_Click as its later ones do, and
                ' hands the turn back to the human.
                blnPCTurn = True
            ElseIf rdoPC2.Checked = True Then
                IsPCPKMode = True
                IsPCManMode = False
                blnPC2Turn = True
            End If
            PcChess1.ComputerFirstChess()
            btnStart.Enabled = False
            Chess_Click(Nothing, Nothing)
            Exit Sub
        End If
        btnStart.Enabled = False
    End Sub

    ''' <summary>
    ''' Copies the level chosen for the right-hand computer into the shared search settings, e.g.
    ''' rdo4 gives depth 18 and width 6. Only rdo5 sets conCutLen (to 8); every other level leaves
    ''' conCutLen at whatever it last held.
    ''' </summary>
    Sub PC2Level()
        If rdo1.Checked Then
            rdo1.Enabled = True
            conCalDeeps = 10 '电脑思考深度
            conCalWidth = 3 ' 电脑思考宽度
            rdo1.Enabled = True
        ElseIf rdo2.Checked = True Then
            rdo2.Enabled = True
            conCalDeeps = 15 '电脑思考深度
            conCalWidth = 4 ' 电脑思考宽度
        ElseIf rdo3.Checked = True Then
            rdo3.Enabled = True
            conCalDeeps = 15 '电脑思考深度
            conCalWidth = 5 ' 电脑思考宽度
        ElseIf rdo4.Checked = True Then
            rdo4.Enabled = True
            conCalDeeps = 18 '电脑思考深度
            conCalWidth = 6 ' 电脑思考宽度
        ElseIf rdo5.Checked = True Then
            rdo5.Enabled = True
            conCalDeeps = 16 '电脑思考深度
            conCalWidth = 4 ' 电脑思考宽度
            conCutLen = 8
        End If
    End Sub

    ''' <summary>
    ''' Does for the left-hand computer, with rdo6 to rdo10, the same as PC2Level does with rdo1 to
    ''' rdo5, with the same values level by level.
    ''' </summary>
    Sub PC1Level()
        If rdo6.Checked Then
            rdo6.Enabled = True
            conCalDeeps = 10 '电脑思考深度
            conCalWidth = 3 ' 电脑思考宽度
        ElseIf rdo7.Checked = True Then
            rdo7.Enabled = True
            conCalDeeps = 15 '电脑思考深度
            conCalWidth = 4 ' 电脑思考宽度
        ElseIf rdo8.Checked = True Then
            rdo8.Enabled = True
            conCalDeeps = 15 '电脑思考深度
            conCalWidth = 5 ' 电脑思考宽度
        ElseIf rdo9.Checked = True Then
            rdo9.Enabled = True
            conCalDeeps = 18 '电脑思考深度
            conCalWidth = 6 ' 电脑思考宽度
        ElseIf rdo10.Checked = True Then
            rdo10.Enabled = True
            conCalDeeps = 16 '电脑思考深度
            conCalWidth = 4 ' 电脑思考宽度
            conCutLen = 8
        End If
    End Sub
    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        ' A new ChessBoard replaces the old one, so a reset drops the recorded moves along with
        ' the game state.
        cb19 = New ChessBoard
        For Each ss As MyLabel In lblChess
            ss.Image = Nothing
            ss.Text = ""
        Next
        ''初始化恢复按纽状况
        btnStart.Enabled = True
        IsReplay = False
        MyZob = MyTable.IniZob
        ' ReDim without Preserve gives a new all-zero array, so every cell reads as empty again.
        ReDim Pos(ChessBoard.mSize, ChessBoard.nSize)
    End Sub

    Private Sub btnReplay_Click(sender As Object, e As EventArgs) Handles btnReplay.Click
        For Each ss As MyLabel In lblChess
            ss.Image = Nothing
        Next
        ' Replay always starts with black and with Steps at -1, so the first forward step shows
        ' move 0.
        cb19.blnTurn = False
        cb19.Steps = -1
    End Sub
    Private Sub btnForward_Click(sender As Object, e As EventArgs) Handles btnForward.Click
        Dim Step1 As Short
        Dim m, n As Byte
        ' Steps stops at 224, the last of the 225 cells, so stepping never reads past the move
        ' list.
        If cb19.Steps < 224 Then
            cb19.Steps += 1
            Step1 = cb19.GetStepValue(cb19.Steps)
            ' For example, cell 17 gives m = 1 and n = 2, the second row and third column.
            m = Step1 \ 15
            n = Step1 Mod 15
            If cb19.blnTurn = False Then
                lblChess(Step1).Image = My.Resources.Resource1.Black43
                Pos(m, n) = 1
            Else
                lblChess(Step1).Image = My.Resources.Resource1.White43
                Pos(m, n) = 2
            End If
            cb19.blnTurn = Not cb19.blnTurn
            lblChess(Step1).BringToFront()
        End If
    End Sub
    ''' <summary>
    ''' Choosing the computer for the left side forces a human on the right; rdoMan1 does the
    ''' reverse, so two computers require picking rdoPC2 afterwards.
    ''' </summary>
    Private Sub rdoPC1_CheckedChanged(sender As Object, e As EventArgs) Handles rdoPC1.CheckedChanged
        GroupBox1.Enabled = True
        rdoMan2.Checked = True
    End Sub
    Private Sub rdoPC2_CheckedChanged(sender As Object, e As EventArgs) Handles rdoPC2.CheckedChanged
        GroupBox2.Enabled = True
    End Sub

    Private Sub rdoMan1_CheckedChanged(sender As Object, e As EventArgs) Handles rdoMan1.CheckedChanged
        GroupBox1.Enabled = False
        rdoPC2.Checked = True
    End Sub

    Private Sub rdoMan2_CheckedChanged(sender As Object, e As EventArgs) Handles rdoMan2.CheckedChanged
        GroupBox2.Enabled = False
    End Sub

    Private Sub btnBackward_Click(sender As Object, e As EventArgs) Handles btnBackward.Click
        Dim Step1 As Short
        Dim m, n As Byte

        ' Steps is lowered first, so Steps + 1 is the move that was last shown and is the one
        ' removed; the turn flag then goes back to that move's colour.
        If cb19.Steps >= 0 Then
            cb19.Steps -= 1
            Step1 = cb19.GetStepValue(cb19.Steps + 1)
            m = Step1 \ 15
            n = Step1 Mod 15
            If cb19.blnTurn = False Then
                lblChess(Step1).Image = Nothing
            Else
                lblChess(Step1).Image = Nothing
            End If
            Pos(m, n) = 0
            cb19.blnTurn = Not cb19.blnTurn
        End If
    End Sub
    ''' <summary>
    ''' Lays out 225 labels, 53 pixels apart, filling each row of 15 before moving down. For i = 17:
    ''' m = 2, n = 1, so the label sits at left 4 + 2*53 = 110 and top 5 + 53 = 58, matching row 17
    ''' \ 15 = 1 and column 17 Mod 15 = 2 in Chess_Click.
    ''' </summary>
    Sub RealBoard()
        Dim px, py As Long
        Dim i As Short = 0
        Dim m, n As Long
        Do
            py = 4 + ((m) * 53)
            px = 5 + ((n) * 53)
            lblChess(i) = New MyLabel
            PanelBoard.Controls.Add(lblChess(i))
            With lblChess(i)
                .Parent = PanelBoard
                .BackColor = Color.Transparent
                .SetBounds(py, px, 46, 46)
                .BringToFront()
                ' The Tag holds the cell index as text, which Chess_Click converts back to a
                ' Short.
                .Tag = i.ToString
                AddHandler lblChess(i).Click, AddressOf Chess_Click
            End With
            m += 1
            If m = 15 Then
                m = 0
                n += 1
            End If
            i += 1
        Loop Until i > 224
    End Sub
    Sub Chess_Click(sender As Object, e As EventArgs)
        '双击事件电脑被关闭时
        If cb19.IsStart = True OrElse IsReplay = True Then
            If IsPcThinking = False Then
                ' With Steps at 224 the board is taken as full, so the game is scored as a draw
                ' before any stone is placed.
                If cb19.Steps = 224 Then
                    cb19.GameResult = 0
                    Call LearnBest.Scoring(cb19.GameResult, lstNodeVal)
                    FormHandle.invoke(New Wt1(Sub(str1 As String) FormHandle.Weituo1(str1)), "Draw")
                    Exit Sub
                End If
                Dim Step1 As Short
                Dim m, n As Short
                ' A call with no Label sender is a computer move, whose target cell the search
                ' left in PosM and PosN.
                If Not TypeOf (sender) Is Label Then '电脑走子
                    Step1 = ChessBoard.ToSteps(PosM, PosN)
                Else
                    Step1 = CType(CType(sender, Label).Tag, Short)
                    PcChess1.ChooseOne(False) 'false为界面不允许再响应单击事件
                End If
                m = Step1 \ 15 : n = Step1 Mod 15
                '点击空白处空间
                If Pos(m, n) = 0 Then
                    ' Invoke runs Weituo on the form's own thread even when this method is entered
                    ' from a search thread, and it returns only after the stone is drawn.
                    FormHandle.Invoke(New wt(AddressOf Weituo), Step1, m, n)
                    '将棋子保存到数组里
                    cb19.RecSteps(Step1)
                    Dim iColor As Byte
                    If cb19.blnTurn = False Then
                        iColor = 1 '黑
                    Else
                        iColor = 2 '白
                    End If
                    ' Colour follows the turn flag: False means black (1), True means white (2).
                    If cb19.JudgeQueues(m, n, iColor) Then
                        ' Steps is lowered after a win, and both computer modes are cleared so
                        ' NextChess starts no further search.
                        cb19.Steps -= 1
                        IsPCManMode = False
                        IsPCPKMode = False
                        If iColor = 1 Then
                            cb19.GameResult = 1
                            Call LearnBest.Scoring(cb19.GameResult, lstNodeVal)
                            FormHandle.invoke(New Wt1(Sub(str1 As String) FormHandle.Weituo1(str1)), "黑Win")
                        Else
                            cb19.GameResult = 2
                            Call LearnBest.Scoring(cb19.GameResult, lstNodeVal)
                            FormHandle.invoke(New Wt1(Sub(str1 As String) FormHandle.Weituo1(str1)), "白win")
                        End If
                        cb19.IsStart = False
                    Else
                        cb19.blnTurn = Not cb19.blnTurn
                        '非vP模式为每次单击后置为真，vsP模式为每次单击后置为假
                        If IsPCManMode = True Then
                            ' A human click hands the next move to the computer. A move the computer
                            ' makes hands the turn on: its own back to the human, a suggested one
                            ' (荐棋) to the computer.
                            If TypeOf (sender) Is Label Then
                                blnPCTurn = True 'PC走
                            Else
                                blnPCTurn = Not blnPCTurn
                            End If
                        End If
                        ' NextChess decides from the mode flags whether a computer moves next; in
                        ' a human-only game it does nothing.
                        Call NextChess()
                    End If
                End If
            End If
        End If
    End Sub

    '电脑运行
    Sub NextChess()
        ' In computer-against-computer play the two engines alternate through blnPC2Turn; BtnStart
        ' sets it True after the left computer's opening move, so the right computer answers
        ' first.
        If IsPCPKMode = True Then
            If blnPC2Turn = True Then
                Call PC2Level()
                '获取下棋变量
                blnPC2Turn = False
                Text = "电脑2在思考....."
                Dim mytrd As New Thread(AddressOf PcChess2.ChooseOne)
                mytrd.Start()
            Else
                Call PC1Level()
                blnPC2Turn = True
                Text = "电脑1在思考....."
                Dim mytrd As New Thread(AddressOf PcChess1.ChooseOne)
                mytrd.Start()
            End If
        ElseIf IsPCManMode = True AndAlso blnPCTurn = True Then  'blnPCTurn=true为电脑执黑,blnPCTurn=false执白
            Text = "电脑在思考....."
            ' The level is applied again, as a suggestion (荐棋) changes it.
            If rdoPC1.Checked Then PC1Level() Else PC2Level()
            ' The engine is picked by colour to move: PcChess1 for black, PcChess2 for white.
            If cb19.blnTurn = False Then
                Dim mytrd As New Thread(AddressOf PcChess1.ChooseOne)
                mytrd.Start()   '黑
            Else
                Dim mytrd As New Thread(AddressOf PcChess2.ChooseOne)
                mytrd.Start()   ''白
            End If
        End If
    End Sub
    ''' <summary>
    ''' Draws the new stone, shows a marker on it and updates Pos. The marker is removed from the
    ''' cell at Steps - 1, the move BtnRegret treats as the latest, because RecSteps has not yet
    ''' recorded this move when Weituo runs.
    ''' </summary>
    Sub Weituo(i As Short, m As Short, n As Short)
        If cb19.Steps >= 1 Then
            lblChess(cb19.GetStepValue(cb19.Steps - 1)).Text = ""
        End If
        lblChess(i).Text = vbCr & "  🔻"
        If cb19.blnTurn = False Then
            lblChess(i).Image = My.Resources.Resource1.Black43
            lblChess(i).ForeColor = Color.Red
            Pos(m, n) = 1
        Else
            lblChess(i).Image = My.Resources.Resource1.White43
            Pos(m, n) = 2
        End If
        lblChess(i).BringToFront()
        FormHandle.Text = "轮到你走了www.52pojie.cn"
        ' The click sound plays on its own thread, so drawing the stone does not wait for the
        ' audio.
        Dim mytrd As New Thread(AddressOf BackGroundsound)
        mytrd.Start()
    End Sub
    Friend Sub BackGroundsound()
        My.Computer.Audio.Play(My.Resources.Resource2.Stone, AudioPlayMode.Background)
    End Sub
    ''' <summary>
    ''' Shows the result both in the title and drawn straight onto the form at (0, 400); drawing
    ''' through CreateGraphics outside Paint is not kept, so a later repaint can cover it.
    ''' </summary>
    Shared Sub Weituo1(ByVal str1 As String)
        FormHandle.text = str1
        Dim myG As Graphics = FormHandle.CreateGraphics
        myG.Clear(Color.Gray)
        Dim sb As New SolidBrush(Color.Red), ft As New Font("宋体", 16)
        myG.DrawString(str1, ft, sb, 0, 400)
        ft.Dispose() : sb.Dispose() : myG.Dispose()
    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        SuggestOneStep()  '为荐字步骤
    End Sub

    ''' <summary>
    ''' Searches one move for the side to move, with depth 20 and width 6, using the engine that
    ''' plays that colour.
    ''' </summary>
    Private Shared Sub SuggestOneStep()
        Dim mytrd As Thread
        ' These settings stay in effect until the next PC1Level or PC2Level call, which the
        ' computer's next turn makes.
        conCalDeeps = 20 '电脑思考深度
        conCalWidth = 6 ' 电脑思考宽度
        If cb19.blnTurn = False Then
            mytrd = New Thread(AddressOf PcChess1.ChooseOne)
            mytrd.Start()
        Else 'True为执白
            mytrd = New Thread(AddressOf PcChess2.ChooseOne)
            mytrd.Start()
        End If
    End Sub

    Private Sub BtnRegret_Click(sender As Object, e As EventArgs) Handles BtnRegret.Click
        Dim m, n As Short
        ' At least one recorded move is needed, since the latest move is read at Steps - 1.
        If cb19.Steps < 1 Then Exit Sub
        ' Fix of the division gives the same row as integer division, e.g. 47 / 15 = 3.13 gives
        ' row 3, and 47 Mod 15 = 2 gives the column.
        m = Fix(cb19.GetStepValue(cb19.Steps - 1) / 15)
        n = cb19.GetStepValue(cb19.Steps - 1) Mod 15
        Pos(m, n) = 0
        lblChess(cb19.GetStepValue(cb19.Steps - 1)).Image = Nothing '删除最后一步
        lblChess(cb19.GetStepValue(cb19.Steps - 1)).Text = ""
        cb19.Steps -= 1
        ' Only one move is taken back per click, so against the computer the turn passes to the
        ' side that made the undone move.
        cb19.blnTurn = Not cb19.blnTurn
    End Sub

    Private Sub BoxPos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles BoxPos.SelectedIndexChanged '加载棋谱
        Call LoadPos()
        ' Setting IsReplay lets Chess_Click accept clicks on a loaded record even when no game has
        ' been started.
        IsReplay = True
        PcChess1 = New PcChess
        PcChess2 = New PcChess
    End Sub

    Private Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click
        Call PosFiles.SavePosFiles()
        Call UPdateBoxPos()
    End Sub
    ''' <summary>
    ''' Rebuilds the list from the saved file and keeps the same arrays in CachelstPos, so list
    ''' index k matches CachelstPos(k).
    ''' </summary>
    Private Sub UPdateBoxPos() '保存文件用到视图生成，保存后调用下面视图
        BoxPos.Items.Clear()
        Dim Ps As New PosFiles
        Dim arr As ArrayList = Ps.ReadPosFiles
        For Each arr1() As String In arr
            BoxPos.Items.Add(arr1(0))
        Next
        CachelstPos = arr
    End Sub

    Private Sub LoadPos()
        '清空界面
        For Each ss As MyLabel In lblChess
            ss.Image = Nothing
        Next
        ' The selected list index picks the cached record directly, with no second read of the
        ' file.
        Dim arr() As String = CachelstPos(BoxPos.SelectedIndex)
        For i As Short = 0 To arr.Length - 1
            ' Element 0 is the record's name, so element i goes into slot i - 1; slots past this
            ' record's length keep whatever an earlier load left there.
            If i > 0 Then
                StepsPos(i - 1) = Val(arr(i))
            End If
        Next
        cb19.GetStepVals = StepsPos '付值到MChess的数组里，为当前对象的值
        cb19.blnTurn = False
        cb19.Steps = -1
        ' Pos is emptied so forward stepping rebuilds the stones from the first move.
        ReDim Pos(ChessBoard.mSize, ChessBoard.nSize)
    End Sub

    Private Sub DelBtn_Click(sender As Object, e As EventArgs) Handles DelBtn.Click
        If MsgBox("确定删除吗", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            Try
                ' After the file is deleted, UPdateBoxPos reloads the list from what ReadPosFiles
                ' now returns.
                My.Computer.FileSystem.DeleteFile(Application.StartupPath & "\PosFiles.txt")
                Call UPdateBoxPos()
            Catch ex As Exception
                MessageBox.Show("删除失败，可能文件被占用")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Puts column numbers 0 to 14 along the top and row numbers 1 to 14 down the left of the board
    ''' panel.
    ''' </summary>
    Sub CreateCoordinate()
        Dim lblX(14) As Label '横坐标
        For i As Byte = 0 To 14
            Me.Controls.Add(lblX(i))
            lblX(i) = New Label With {.Text = i.ToString}
            With lblX(i)
                .AutoSize = True
                .Parent = PanelBoard
                .BackColor = Color.Transparent
                .Font = New Font("黑体", 15)
                If i >= 2 Then
                    ' Column labels start at 5, the second sits 66 further on, and each later one
                    ' steps by the 53-pixel cell pitch.
                    .Left = lblX(i - 1).Left + 53
                ElseIf i = 0 Then
                    .Left = 5
                ElseIf i = 1 Then
                    .Left = lblX(0).Left + 66
                End If
                ' Coordinates are relative to PanelBoard, so PanelBoard.Top - 5 = 9 - 5 = 4.
                .Top = PanelBoard.Top - 5
                .BringToFront()
            End With
        Next

        Dim lblY(13) As Label '纵坐标
        For i As Byte = 0 To 13
            Me.Controls.Add(lblY(i))
            lblY(i) = New Label With {.Text = (i + 1).ToString}
            With lblY(i)
                .AutoSize = True
                .Parent = PanelBoard
                .BackColor = Color.Transparent
                .Font = New Font("黑体", 15)
                If i >= 1 Then
                    .Top = lblY(i - 1).Top + 53
                Else
                    ' The first row label sits at 4 + 69 = 73, then each one is 53 lower.
                    .Top = lblX(0).Top + 69
                End If
                ' PanelBoard.Left is 156, so the row labels sit at x = 1 inside the panel.
                .Left = PanelBoard.Left - 155
                .BringToFront()
            End With
        Next
    End Sub
    Private Sub ChKIsLearn_CheckedChanged(sender As Object, e As EventArgs)

    End Sub

    Private Sub About_Click(sender As Object, e As EventArgs)
        Dim ss As New about
        ss.Show()
        ' The about window is shown first and SaySomeThing is called a second later, with the
        ' form's own thread blocked for that second.
        Thread.Sleep(1000)
        ss.SaySomeThing()
    End Sub
End Class
