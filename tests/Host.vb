Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports AutoCAD
Imports Autodesk.AutoCAD.DatabaseServices

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs typed lines through the stand-in command line with the plug-in loaded, as a user would,
''' and closes each modal window that opens meanwhile (message boxes, Form1).
''' </summary>
Module Host
    Public ReadOnly Closed As New List(Of Form)

    Public Function Run(ParamArray lines As String()) As String
        If CommandLine.Applications.Count = 0 Then CommandLine.Load(GetType(dotNETGuideProject.CadCommands).Assembly)
        Dim output As New StringWriter
        Closing(Sub() CommandLine.Run(New StringReader(String.Join(vbLf, lines) & vbLf), output))
        Return output.ToString()
    End Function

    Public Sub Closing(action As Action)
        Closed.Clear()
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        For Each form As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                            Closed.Add(form)
                                            form.Close()
                                        Next
                                    End Sub
            closer.Start()
            action()
        End Using
    End Sub

    ''' <summary>
    ''' The text of each window closed: a message box keeps it in a field of its own, any other
    ''' window gives its title.
    ''' </summary>
    Public Function Messages() As String
        Return String.Join(vbLf, Closed.Select(Function(form) If(form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(form), form.Text)))
    End Function

    Public Function Table(id As ObjectId) As SymbolTable
        Return id.Open(OpenMode.ForRead)
    End Function

    Public Function ModelSpace() As List(Of Entity)
        Dim db As Database = HostApplicationServices.WorkingDatabase
        Dim model As BlockTableRecord = Table(db.BlockTableId)(BlockTableRecord.ModelSpace).Open(OpenMode.ForRead)
        Dim entities As New List(Of Entity)
        For Each id As ObjectId In model
            entities.Add(id.Open(OpenMode.ForRead))
        Next
        Return entities
    End Function

    ''' <summary>
    ''' Runs CreateCircle and gives the new circle.
    ''' </summary>
    Public Function NewCircle() As Circle
        Run("CreateCircle")
        Return ModelSpace().Last()
    End Function
End Module
