''' <summary>
''' Version dialog: the program's name and version from My.Application.Info; OK closes it.
''' </summary>
Public Class Form4

    Private Sub Form4_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Icon = imgPc_folder
        Label1.Text = My.Application.Info.ProductName & Environment.NewLine & "バージョン " & My.Application.Info.Version.ToString()
    End Sub

End Class
