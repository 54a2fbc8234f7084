''' <summary>
''' A small window that Form1.About_Click opens; SaySomeThing shows a line of text on it.
''' </summary>
Public Class about
    Inherits Form
    Private lblSay As New Label With {.AutoSize = True, .Location = New Point(12, 12)}

    Public Sub New()
        Text = "About"
        ClientSize = New Size(300, 60)
        Controls.Add(lblSay)
    End Sub

    Public Sub SaySomeThing()
        lblSay.Text = Application.ProductName & " " & Application.ProductVersion
    End Sub
End Class
