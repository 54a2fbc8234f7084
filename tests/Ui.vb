' The program's window for the tests: one Form1, shown once on a thread of its own that runs its
' message loop, as the program's start does. Tests act on it through Invoke, as a user would.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: AssemblyFixture(GetType(Ui.Window))>

Module Ui
    Private form As Form1, uiThread As Thread
    Private ReadOnly Dir As String = AppDomain.CurrentDomain.BaseDirectory
    ' A weightB1 record that is on disk before the window loads.
    Public Const SeedZob As Long = 1234567890123

    Function Main() As Form1
        If form Is Nothing Then
            For Each f In {"PosFiles.txt", "weightB1", "weightW1"}
                File.Delete(FilePath(f))
            Next
            Using w As New BinaryWriter(File.Create(FilePath("weightB1")))
                w.Write(SeedZob) : w.Write(New Byte(39) {})
            End Using
            Dim shown As New ManualResetEventSlim
            uiThread = New Thread(Sub()
                                    form = New Form1
                                    AddHandler form.Shown, Sub() shown.Set()
                                    Application.Run(form)
                                End Sub) With {.IsBackground = True}
            uiThread.Start()
            Assert.True(shown.Wait(60000), "the window did not open")
        End If
        Return form
    End Function

    Function FilePath(name As String) As String
        Return Path.Combine(Dir, name)
    End Function

    Sub Run(action As Action)
        Main().Invoke(action)
    End Sub

    Function Read(Of T)(f As Func(Of T)) As T
        Return CType(Main().Invoke(f), T)
    End Function

    ' A user's click on the cell in row m, column n.
    Sub Click(m As Integer, n As Integer)
        Run(Sub() form.Chess_Click(lblChess(m * 15 + n), EventArgs.Empty))
    End Sub

    ' 清空棋盘, then the two sides and the lowest levels, then 开始战斗.
    Sub NewGame(leftPc As Boolean, rightPc As Boolean)
        Run(Sub()
                form.btnReset.PerformClick()
                If leftPc Then form.rdoPC1.Checked = True Else form.rdoMan1.Checked = True
                If rightPc Then form.rdoPC2.Checked = True Else form.rdoMan2.Checked = True
                form.rdo1.Checked = True : form.rdo6.Checked = True
                form.btnStart.PerformClick()
            End Sub)
    End Sub

    ' Waits for the computer's stones, with a time limit.
    Sub WaitFor(done As Func(Of Boolean))
        Dim limit = Date.Now.AddMinutes(2)
        Do Until done()
            Assert.True(Date.Now < limit, "the computer did not move in time")
            Thread.Sleep(50)
        Loop
    End Sub

    Sub WaitSteps(n As Integer)
        WaitFor(Function() cb19.Steps >= n)
    End Sub

    ' Ends a game between the computers as a win does, then waits for the move in flight.
    Sub StopComputers()
        IsPCPKMode = False
        Dim quiet = 0, last = -1
        Do Until quiet >= 10
            Thread.Sleep(100)
            If IsPcThinking OrElse cb19.Steps <> last Then quiet = 0 Else quiet += 1
            last = cb19.Steps
        Loop
    End Sub

    ' Plays the cells in turn, black first; each (m, n) pair is one stone.
    Sub Play(ParamArray cells As Integer())
        For i = 0 To cells.Length - 1 Step 2
            Click(cells(i), cells(i + 1))
        Next
    End Sub

    ' Closes the window when the tests are done, so its thread ends with its message loop.
    Class Window
        Implements IDisposable
        Sub Dispose() Implements IDisposable.Dispose
            If form Is Nothing Then Return
            form.BeginInvoke(Sub() form.Close())
            uiThread.Join(30000)
        End Sub
    End Class
End Module
