Imports Autodesk.AutoCAD.DatabaseServices

Public Class PromptTests
    <Fact>
    Public Sub UserInputEchoesEachAnswerOrItsDefault()
        ' The empty answers must take the default 0, and the two-value point must get Z = 0.
        Dim output As String = Run("UserInput", "5", "", "2.5", "", "1,2", "3,4,5")
        Dim at As Integer = 0
        For Each echo As String In {"5", "0", "2.5", "0", "(1,2,0)", "(3,4,5)"}
            ' Each search starts after the previous match, so the echoes must appear in this
            ' order; a missing one gives -1 + 1 = 0 and fails the assert.
            at = output.IndexOf("入力値は " & echo, at) + 1
            Assert.NotEqual(0, at)
        Next
    End Sub

    <Fact>
    Public Sub GetKeywordTakesAShortcutANumberOrTheDefault()
        ' "p" picks oPtion2 by its capital letter, "7" is taken as a number, and an empty answer
        ' takes the default Option1.
        Dim output As String = Run("GetKeyword", "p", "GetKeyword", "7", "GetKeyword", "")
        Assert.Contains("キーワードは oPtion2", output)
        Assert.Contains("入力値は 7", output)
        Assert.Contains("キーワードは Option1", output)
    End Sub

    <Fact>
    Public Sub PickEntityAndGetSSetPrintTheObjectIds()
        Dim a As String = NewCircle().ObjectId.ToString(), b As String = NewCircle().ObjectId.ToString()
        ' "nothing" must be refused and asked again; the selection line mixes an id with
        ' parentheses, one without them, and the unknown id (0).
        Dim output As String = Run("PickEntity", "nothing", a, "GetSSet", b & " " & a.Trim("("c, ")"c) & " (0)")
        ' The search starts at the refusal, so the id must be printed after the retry.
        Assert.Contains("オブジェクト ID は " & a, output.Substring(output.IndexOf("オブジェクトが見つかりません: nothing")))
        output = output.Substring(output.IndexOf("オブジェクトが見つかりません: (0)"))
        Assert.Contains("オブジェクト ID は " & b & vbCrLf & "オブジェクト ID は " & a, output)
        ' A selection holding only unknown ids must print no id at all.
        Assert.DoesNotContain("オブジェクト ID", Run("GetSSet", "(0)"))
    End Sub

    <Fact>
    Public Sub StaticAndInstanceCommandsKeepTheValueTyped()
        ' The second run of each command in the same session must report the value typed in the
        ' first.
        Assert.Contains("現在値は 7", Run("StaticCommand", "7", "StaticCommand"))
        Assert.Contains("現在値は 8", Run("InstanceCommand", "8", "InstanceCommand"))
    End Sub

    <Fact>
    Public Sub CreateCircle2TakesARadiusOrAPointAndACancelAddsNothing()
        Run("CreateCircle2", "10,10", "5")
        Dim circle As Circle = ModelSpace().Last()
        Assert.Equal("(10,10,0)", circle.Center.ToString())
        Assert.Equal(5, circle.Radius)
        ' A point answer gives the radius as its distance from the centre: √(3² + 4²) = 5.
        Run("CreateCircle2", "1,1", "4,5")
        Assert.Equal(5, CType(ModelSpace().Last(), Circle).Radius)
        Dim before As Integer = ModelSpace().Count
        ' End of input at the radius prompt cancels the command, and no circle may be added.
        Run("CreateCircle2", "1,1")
        Assert.Equal(before, ModelSpace().Count)
    End Sub

    <Fact>
    Public Sub AWrongAnswerIsAskedAgainAndEndOfInputEndsTheCommand()
        ' "abc" must be refused and asked again; the input ends before the real prompt, which must
        ' never appear.
        Dim output As String = Run("UserInput", "abc", "3")
        Assert.Contains("整数を入力してください。", output)
        Assert.Contains("入力値は 3", output)
        Assert.DoesNotContain("実数を入力", output)
        output = Run("AddXData", NewCircle().ObjectId.ToString(), "name", "-1", "170", "-1", "30", "GetXData", ModelSpace().Last().ObjectId.ToString())
        ' 3 pieces means the message appeared twice, once for each -1 answer.
        Assert.Equal(3, output.Split({"負の値は入力できません。"}, StringSplitOptions.None).Length)
        Assert.Contains("1070 = 30", output)
    End Sub
End Class
