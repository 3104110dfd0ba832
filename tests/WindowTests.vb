Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports dotNETGuideProject

Public Class WindowTests
    <Fact>
    Public Sub ShowDialogShowsForm1ModallyThenDisposesIt()
        Run("ShowDialog")
        ' Form1 must be the only modal window that opened, and it must already be disposed once
        ' closed.
        Assert.IsType(Of Form1)(Closed.Single())
        Assert.True(Closed.Single().IsDisposed)
    End Sub

    <Fact>
    Public Sub ShowPaletteShowsOnePanelThatCreatesTextStyles()
        ' Running ShowPalette twice must still leave a single panel in the palette set.
        Run("ShowPalette", "ShowPalette")
        Assert.True(CadCommands.StylePalette.Visible)
        Assert.Equal(1, CadCommands.StylePalette.Count)
        Assert.Equal("文字スタイル作成", CadCommands.StylePanel.Parent.Text)
        Dim name As TextBox = CadCommands.StylePanel.Controls.OfType(Of TextBox)().Single()
        Dim create As Button = CadCommands.StylePanel.Controls.OfType(Of Button)().Single()
        ' The clicks run inside Closing so each message box they raise is closed; an empty name
        ' must end in the host's eInvalidInput message.
        Closing(Sub()
                    name.Text = "見出し"
                    create.PerformClick()
                    create.PerformClick()
                    name.Text = ""
                    create.PerformClick()
                End Sub)
        Assert.StartsWith("見出し を新規に作成しました" & vbLf & "見出し は既に存在していました" & vbLf & "Autodesk.AutoCAD.Runtime.Exception: eInvalidInput", Messages())
        Dim styles As SymbolTable = Table(HostApplicationServices.WorkingDatabase.TextStyleTableId)
        ' The empty name and the repeated click add no record: the table holds only the new style
        ' and the one record it held before.
        Assert.Equal(2, styles.Cast(Of ObjectId)().Count())
        Assert.True(styles.Has("見出し"))
    End Sub
End Class
