' Keeps a plain-text game history in PosFiles.txt. Each save appends a line with a timestamp and
' the move values, every field ending in %, and ReadPosFiles parses the lines back into arrays,
' newest first.
Imports System.IO
Public Class PosFiles
    Dim lstPos As New ArrayList
    Public Shared Sub SavePosFiles()
        If Not cb19.IsStart Then
            My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\PosFiles.txt", vbCrLf & DateTime.Now & "%", True)
            For Each Val As Short In cb19.GetStepVals
                My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\PosFiles.txt", Val.ToString & "%", True)
            Next Val
        End If
    End Sub
    Public Function ReadPosFiles() As ArrayList
        Dim Val As String()
        If Not My.Computer.FileSystem.FileExists(Application.StartupPath & "\PosFiles.txt") Then
            Dim fs As New FileStream(Application.StartupPath & "\PosFiles.txt", FileMode.Create)
            fs.Close()
        End If

        Dim MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(Application.StartupPath & "\PosFiles.txt")
        MyReader.TextFieldType = FileIO.FieldType.Delimited
        MyReader.SetDelimiters("%")
        Do While Not MyReader.EndOfData
            Val = MyReader.ReadFields()
            ' Each line ends with %, which leaves an empty last field that this drops; e.g.
            ' "t%3%5%" gives t, 3, 5.
            ReDim Preserve Val(Val.Length - 2)
            lstPos.Add(Val)
        Loop
        MyReader.Close()
        lstPos.Reverse()
        Return lstPos
    End Function

End Class
Public Class MyPanel
    Inherits Panel
End Class
Public Class MyLabel
    Inherits Label
End Class
