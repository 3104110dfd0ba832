Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Exception = Autodesk.AutoCAD.Runtime.Exception

''' <summary>
''' The panel "文字スタイル作成" of the palette set "文字スタイル": the button adds a text style of
''' the name typed in the text box to the active drawing.
''' </summary>
Public Class UserControl1
    Inherits UserControl

    Private ReadOnly TextBox1 As New TextBox With {.Dock = DockStyle.Top}
    Private WithEvents Button1 As New Button With {.Text = "作成", .Dock = DockStyle.Top, .AutoSize = True}

    Public Sub New()
        Controls.Add(Button1)
        Controls.Add(TextBox1)
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' A palette acts outside any command, so the document is locked while the drawing changes.
        Using lock As DocumentLock = Application.DocumentManager.MdiActiveDocument.LockDocument
            Dim db As Database = HostApplicationServices.WorkingDatabase
            Dim tr As Transaction = db.TransactionManager.StartTransaction
            Try
                Dim tbl As TextStyleTable = tr.GetObject(db.TextStyleTableId, OpenMode.ForWrite)

                ' Add would fail for a name already in the table, so the check keeps the button
                ' repeatable.
                If tbl.Has(TextBox1.Text) = False Then
                    Dim tsr As New TextStyleTableRecord
                    tsr.Name = TextBox1.Text
                    tbl.Add(tsr)
                    tr.AddNewlyCreatedDBObject(tsr, True)

                    MsgBox(TextBox1.Text & " を新規に作成しました")
                Else
                    MsgBox(TextBox1.Text & " は既に存在していました")
                End If
                tr.Commit()
            Catch ex As Exception
                MsgBox(ex.ToString)
            Finally
                tr.Dispose()
            End Try
        End Using
    End Sub
End Class
