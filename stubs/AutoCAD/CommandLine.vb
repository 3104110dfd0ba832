' Stand-in for the AutoCAD host: its command line. It loads the plug-in assemblies named as its
' arguments, registers their commands and runs each command typed by name.
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Threading.Tasks
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime

Namespace AutoCAD

    Public NotInheritable Class CommandLine
        ''' <summary>
        ''' The registered commands by name, matched without case.
        ''' </summary>
        Public Shared ReadOnly Commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        Public Shared ReadOnly Applications As New List(Of IExtensionApplication)
        Friend Shared Input As TextReader = Console.In
        Friend Shared Output As TextWriter = Console.Out

        Public Shared Function Main(args As String()) As Integer
            Console.InputEncoding = New UTF8Encoding(False)
            Console.OutputEncoding = New UTF8Encoding(False)
            For Each path As String In args
                Load(Assembly.LoadFrom(path))
            Next
            Return Run(Console.In, Console.Out)
        End Function

        ''' <summary>
        ''' Registers every command method of the assembly's command classes, then creates its
        ''' extension application and calls Initialize.
        ''' </summary>
        Public Shared Sub Load(plugin As Assembly)
            For Each commandClass As CommandClassAttribute In plugin.GetCustomAttributes(GetType(CommandClassAttribute), False)
                For Each method As MethodInfo In commandClass.Type.GetMethods()
                    For Each command As CommandMethodAttribute In method.GetCustomAttributes(GetType(CommandMethodAttribute), False)
                        Commands(command.GlobalName) = method
                    Next
                Next
            Next
            For Each type As Type In plugin.GetTypes()
                If GetType(IExtensionApplication).IsAssignableFrom(type) AndAlso Not type.IsAbstract Then
                    Dim app As IExtensionApplication = Activator.CreateInstance(type)
                    Applications.Add(app)
                    app.Initialize()
                End If
            Next
        End Sub

        ''' <summary>
        ''' Prompts for a command and runs it until the input ends, then calls Terminate. A shared
        ''' command method runs as it is, an instance one on the document's instance of its class.
        ''' </summary>
        Public Shared Function Run(input As TextReader, output As TextWriter) As Integer
            CommandLine.Input = input
            CommandLine.Output = output
            Do
                output.Write(vbLf & "コマンド: ")
                Dim name As String = ReadLine()
                If name Is Nothing Then Exit Do
                name = name.Trim()
                Dim method As MethodInfo = Nothing
                If name = "" Then Continue Do
                If Not Commands.TryGetValue(name, method) Then
                    output.Write(vbLf & "不明なコマンド """ & name & """ です。")
                    Continue Do
                End If
                Try
                    method.Invoke(If(method.IsStatic, Nothing, CommandObject(method.DeclaringType)), Nothing)
                Catch ex As TargetInvocationException
                    output.Write(vbLf & ex.InnerException.ToString())
                End Try
            Loop
            For Each app As IExtensionApplication In Applications
                app.Terminate()
            Next
            output.WriteLine()
            output.Flush()
            Return 0
        End Function

        Private Shared Function CommandObject(type As Type) As Object
            Dim objects As Dictionary(Of Type, Object) = Application.DocumentManager.MdiActiveDocument.CommandObjects
            If Not objects.ContainsKey(type) Then objects(type) = Activator.CreateInstance(type)
            Return objects(type)
        End Function

        ''' <summary>
        ''' Reads a line on another thread while WinForms events keep flowing here, so that a
        ''' modeless palette stays usable. Nothing at the end of input.
        ''' </summary>
        Friend Shared Function ReadLine() As String
            Dim reader As TextReader = Input
            Dim reading As Task(Of String) = Task.Run(Function() reader.ReadLine())
            Do Until reading.Wait(20)
                System.Windows.Forms.Application.DoEvents()
            Loop
            Return reading.Result
        End Function
    End Class

End Namespace
