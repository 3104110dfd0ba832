Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices

Public Class DrawingTests
    ''' <summary>
    ''' Every test shares this one working database, and drawings persist between tests, so
    ''' assertions compare counts taken before and after a command or look at the last entities
    ''' added, never at absolute totals.
    ''' </summary>
    Private ReadOnly db As Database = HostApplicationServices.WorkingDatabase

    <Fact>
    Public Sub EachCreateLineCommandAddsALine()
        ' Each command must add exactly one entity, and it must be a line from (0,0,0) to
        ' (100,100,0).
        For Each name As String In {"CreateLine1", "CreateLine2", "CreateLine3", "CreateLine4"}
            Dim before As Integer = ModelSpace().Count
            Run(name)
            ' The assignment casts the last model-space entity to Line, so a command that appends
            ' anything else fails here with an invalid cast before the asserts run.
            Dim line As Line = ModelSpace().Last()
            Assert.Equal(before + 1, ModelSpace().Count)
            Assert.Equal("(0,0,0)-(100,100,0)", line.StartPoint.ToString() & "-" & line.EndPoint.ToString())
        Next
    End Sub

    <Fact>
    Public Sub CreateBlockDefinesTestOnceAndInsertsIt()
        ' Both block commands run in one session; Single() below throws if the second command drew
        ' the circle or attribute definition into "Test" again instead of reusing the existing
        ' definition.
        Run("CreateBlock2", "CreateBlock")
        Dim definition As BlockTableRecord = Table(db.BlockTableId)("Test").Open(OpenMode.ForRead)
        Dim contents = definition.Cast(Of ObjectId)().Select(Function(id) id.Open(OpenMode.ForRead)).ToList()
        Assert.Equal(10, contents.OfType(Of Circle)().Single().Radius)
        Assert.Equal("タグ値", contents.OfType(Of AttributeDefinition)().Single().Tag)
        ' The last two entities must be the two references the commands inserted, both at
        ' (100,100,0) and both pointing at the one "Test" record.
        For Each reference As BlockReference In ModelSpace().Skip(ModelSpace().Count - 2)
            Assert.Equal("(100,100,0)", reference.Position.ToString())
            Assert.Equal(definition.ObjectId, reference.BlockTableRecord)
        Next
    End Sub

    <Fact>
    Public Sub ColourCommandsChangeThePickedEntity()
        ' OldChangeColor takes the circle's id as its pick answer and must set index colour 1.
        Dim circle As Circle = NewCircle()
        Run("OldChangeColor", circle.ObjectId.ToString())
        Assert.Equal(1, circle.ColorIndex)
        ' An empty pick answer must show the not-selected message box and leave the colour as it
        ' was.
        Run("ChangeColor", "")
        Assert.Contains("オブジェクト未選択", Messages())
        Assert.Equal(1, circle.ColorIndex)
        Run("ChangeColor", circle.ObjectId.ToString())
        ' ChangeColor must switch the circle to a true colour, pure red, rather than to an index.
        Assert.Equal({ColorMethod.ByColor, 255, 0, 0}, {circle.Color.ColorMethod, circle.Color.Red, circle.Color.Green, circle.Color.Blue})
    End Sub

    <Fact>
    Public Sub GetAllLayerAndGetAllEntityListTheDrawing()
        Dim circle As Circle = NewCircle()
        Dim output As String = Run("GetAllLayer", "GetAllEntity")
        ' Each layer is listed as "name - LAYER(AcDbLayerTableRecord):" followed by its id, on its
        ' own line.
        Assert.Contains(vbCrLf & "0 - LAYER(AcDbLayerTableRecord):" & Table(db.LayerTableId)("0").ToString(), output)
        Assert.Contains(vbCrLf & "CIRCLE(AcDbCircle):" & circle.ObjectId.ToString() & vbLf, output)
        ' Splitting on "(AcDb" gives one more piece than there are listed objects; minus the
        ' layers, the rest must equal the model-space count, e.g. 2 layers and 3 entities give 6
        ' pieces, and 6 - 1 - 2 = 3.
        Assert.Equal(ModelSpace().Count, output.Split({"(AcDb"}, StringSplitOptions.None).Length - 1 - Table(db.LayerTableId).Cast(Of ObjectId)().Count())
    End Sub

    <Fact>
    Public Sub CheckCommandsTellACircleFromALine()
        ' A circle from NewCircle has radius 50, which the "radius is 50" message below relies on.
        Dim circle As String = NewCircle().ObjectId.ToString()
        Run("CreateLine3")
        Dim line As String = ModelSpace().Last().ObjectId.ToString()
        Assert.Contains("AcDbCircle", Run("CheckClass", circle))
        For Each name As String In {"CheckCircle", "CheckCircle2"}
            Assert.Contains("円の半径は 50", Run(name, circle))
            Assert.Contains("円ではありません", Run(name, line))
        Next
        For Each name As String In {"CheckClass", "CheckCircle", "CheckCircle2"}
            ' An empty pick answer must make each of the three commands show the not-selected
            ' message box.
            Run(name, "")
            Assert.Contains("オブジェクト未選択", Messages())
        Next
    End Sub

    <Fact>
    Public Sub CreateLayerAddsItsLayerOnce()
        Run("CreateLayer", "CreateLayer")
        ' Messages holds only the boxes closed during the last Run, joined with vbLf: the first
        ' call reports creating the layer, the second finds it already there.
        Assert.Equal("新画層を新規に作成しました" & vbLf & "新画層は既に存在していました", Messages())
        Assert.True(Table(db.LayerTableId).Has("新画層"))
    End Sub

    <Fact>
    Public Sub XrecordIsAddedReadAndRemoved()
        ' The record must be absent at the start; each test here that runs AddXRec also ends with
        ' RemXRec, so none leaves one behind.
        Assert.Contains("付加されていません", Run("GetXRec"))
        Dim output As String = Run("AddXRec", "GetXRec")
        ' The string, real and integer values must be printed in this order, one per line.
        Assert.Contains("拡張ディクショナリ内の文字:カスタム データ" & vbCrLf & "拡張ディクショナリ内の実数:99999.999" & vbCrLf & "拡張ディクショナリ内の整数:123", output)
        Assert.Contains("付加されていません", Run("RemXRec", "GetXRec"))
    End Sub

    <Fact>
    Public Sub CreateCircleAddsItsCircle()
        Dim circle As Circle = NewCircle()
        ' NewCircle always gives centre (50,50,0) and radius 50, which other tests rely on.
        Assert.Equal("(50,50,0) 50", circle.Center.ToString() & " " & circle.Radius)
    End Sub

    <Fact>
    Public Sub AttachLayerDrawsOnItsNewLayerAndACancelLeavesNeither()
        Dim before As Integer = ModelSpace().Count
        ' With no second answer the point prompt is cancelled: the layer's creation message still
        ' appears, but neither the layer nor a circle may remain in the drawing.
        Run("AttachLayer", "0,0")
        Assert.Equal("トレーニング画層を新規に作成しました", Messages())
        Assert.False(Table(db.LayerTableId).Has("トレーニング"))
        Assert.Equal(before, ModelSpace().Count)
        ' The radius is the distance between the two points typed, √(3² + 4²) = 5.
        Run("AttachLayer", "0,0", "3,4")
        Dim layer As LayerTableRecord = Table(db.LayerTableId)("トレーニング").Open(OpenMode.ForRead)
        Dim circle As Circle = ModelSpace().Last()
        Assert.Equal(2, layer.Color.ColorIndex)
        Assert.Equal(layer.ObjectId, circle.LayerId)
        Assert.Equal(5, circle.Radius)
    End Sub

    <Fact>
    Public Sub DatabaseEventsPrintUntilRemoved()
        ' While the handlers are attached, the first CreateCircle and the first AddXRec/RemXRec
        ' pair print; after RemDBEvent the second round must print nothing.
        Dim output As String = Run("AddDBEvent", "CreateCircle", "AddXRec", "RemXRec", "RemDBEvent", "CreateCircle", "AddXRec", "RemXRec")
        ' A split into exactly 2 pieces means the message appeared exactly once.
        Assert.Equal(2, output.Split({"CIRCLE オブジェクト追加後の呼び出しハンドラ"}, StringSplitOptions.None).Length)
        Assert.Equal(2, output.Split({"XRECORD オブジェクト削除後の呼び出しハンドラ"}, StringSplitOptions.None).Length)
    End Sub

    <Fact>
    Public Sub XDataIsAttachedToThePickedEntityAndShown()
        Dim circle As String = NewCircle().ObjectId.ToString(), other As String = NewCircle().ObjectId.ToString()
        ' The answer 0 must be refused and asked again before 170 and 30 are taken; GetXData is
        ' then run on the circle given data and on a circle without any.
        Dim output As String = Run("AddXData", circle, "山田 太郎", "0", "170", "30", "GetXData", circle, "GetXData", other)
        Assert.Contains("0 は入力できません。", output)
        ' The group codes follow DXF: 1001 the application name, 1002 the opening and closing
        ' braces, 1000 a string, 1040 a real and 1070 an integer.
        Assert.Contains("1001 = トレーニング" & vbCrLf & "1002 = {" & vbCrLf & "1000 = 山田 太郎" & vbCrLf & "1040 = 170" & vbCrLf & "1070 = 30" & vbCrLf & "1002 = }", output)
        Assert.Contains("トレーニング 拡張エンティティ データは付加されていません", output)
        ' A cancelled prompt is shown by the command itself, on a new line.
        Assert.Contains(vbCrLf & "System.Exception: 不正な氏名", Run("AddXData", circle))
    End Sub
End Class
