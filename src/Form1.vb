''' <summary>
''' The modal dialog of ShowDialog: its title and an OK button that closes it.
''' </summary>
Public Class Form1
    Inherits Form

    Private ReadOnly Button1 As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(100, 60)}

    Public Sub New()
        Text = "Form1"
        ClientSize = New Size(280, 120)
        Controls.Add(Button1)
        AcceptButton = Button1
    End Sub
End Class
