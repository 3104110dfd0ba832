Imports AutoCAD
Imports Autodesk.AutoCAD.Runtime

Public Class LoadTests
    <Fact>
    Public Sub LoadingRegistersEveryCommandWhichRunsInAnyCase()
        ' Command names match in any case, so "Hello" and "hello" both print; 3 pieces means
        ' exactly two greetings.
        Dim output As String = Run("Hello", "hello", "nosuch")
        Assert.Equal(3, output.Split({"Hello World!"}, StringSplitOptions.None).Length)
        Assert.Contains("不明なコマンド ""nosuch""", output)
        Assert.IsType(Of dotNETGuideProject.CadCommands)(CommandLine.Applications.Single())
        ' GetMethods sees only public methods, so every public method marked as a command must be
        ' registered, and nothing else.
        Assert.Equal(GetType(dotNETGuideProject.CadCommands).GetMethods().Count(Function(m) m.IsDefined(GetType(CommandMethodAttribute), False)), CommandLine.Commands.Count)
    End Sub

    <Fact>
    Public Sub NameSpaceCommandsPrintNothingAndLeaveTheDrawing()
        Dim before As Integer = ModelSpace().Count
        ' Once the prompt text is removed and the output trimmed, nothing may remain.
        Assert.Equal("", Run("NameSpace1", "NameSpace2").Replace("コマンド: ", "").Trim())
        Assert.Equal(before, ModelSpace().Count)
    End Sub
End Class
