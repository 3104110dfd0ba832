' Stand-in for the AutoCAD host (Autodesk.AutoCAD.EditorInput): the Editor writes to the command
' line and reads each answer as one typed line. Nothing is drawn or picked on screen: a point is
' typed as x,y or x,y,z and an object as the ObjectId that the commands print.
Imports System.Globalization
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports AutoCAD

Namespace Autodesk.AutoCAD.EditorInput

    ''' <summary>
    ''' The members match AutoCAD's by name but not by number, so code that stores or compares the
    ''' numeric value gets other results here.
    ''' </summary>
    Public Enum PromptStatus
        None
        OK
        Cancel
        [Error]
        Keyword
    End Enum

    Public Class Editor
        ''' <summary>
        ''' Only the plain message form; AutoCAD's WriteMessage also takes format arguments after
        ''' the message.
        ''' </summary>
        Public Sub WriteMessage(message As String)
            CommandLine.Output.Write(message)
        End Sub

        Public Function GetInteger(message As String) As PromptIntegerResult
            Return GetInteger(New PromptIntegerOptions(message))
        End Function

        Public Function GetInteger(options As PromptIntegerOptions) As PromptIntegerResult
            Return Ask(options, Function(text)
                                    Dim value As Integer
                                    If Not Integer.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, value) Then Throw New FormatException("整数を入力してください。")
                                    Return New PromptIntegerResult With {.Value = CInt(Checked(options, value))}
                                End Function)
        End Function

        Public Function GetDouble(message As String) As PromptDoubleResult
            Return GetDouble(New PromptDoubleOptions(message))
        End Function

        Public Function GetDouble(options As PromptDoubleOptions) As PromptDoubleResult
            Return Ask(options, Function(text) New PromptDoubleResult With {.Value = Checked(options, Number(text))})
        End Function

        Public Function GetPoint(message As String) As PromptPointResult
            Return GetPoint(New PromptPointOptions(message))
        End Function

        Public Function GetPoint(options As PromptPointOptions) As PromptPointResult
            Return Ask(options, Function(text) New PromptPointResult With {.Value = Point(text)})
        End Function

        ''' <summary>
        ''' A number, or where a base point is set a point, giving its distance from the base point.
        ''' </summary>
        Public Function GetDistance(options As PromptDistanceOptions) As PromptDoubleResult
            Return Ask(options, Function(text) New PromptDoubleResult With {
                .Value = Checked(options, If(options.UseBasePoint AndAlso text.Contains(","), Point(text).DistanceTo(options.BasePoint), Number(text)))})
        End Function

        Public Function GetString(options As PromptStringOptions) As PromptResult
            Return Ask(options, Function(text) New PromptResult With {.StringResult = If(options.AllowSpaces, text, text.Split(" "c)(0))})
        End Function

        Public Function GetEntity(message As String) As PromptEntityResult
            Return Ask(New PromptOptions(message) With {.AllowNone = True}, Function(text) New PromptEntityResult With {.ObjectId = Picked(text)})
        End Function

        ''' <summary>
        ''' ObjectIds on one line; one that names no entity is left out with a message.
        ''' </summary>
        Public Function GetSelection() As PromptSelectionResult
            WriteMessage(vbCrLf & "オブジェクトを選択:")
            Dim line As String = CommandLine.ReadLine()
            If line Is Nothing Then Return New PromptSelectionResult With {.Status = PromptStatus.Cancel}
            Dim ids As New List(Of ObjectId)
            For Each text As String In line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                Try
                    ids.Add(Picked(text))
                Catch ex As FormatException
                    WriteMessage(vbCrLf & ex.Message)
                End Try
            Next
            Return New PromptSelectionResult With {.Status = If(ids.Count = 0, PromptStatus.Error, PromptStatus.OK), .Value = New SelectionSet(ids.ToArray())}
        End Function

        ''' <summary>
        ''' Asks until an answer is taken. End of input cancels. An empty line takes the default,
        ''' else the default keyword, else None where allowed. A keyword, by its global name or its
        ''' capital letters, gives Keyword; anything else is parsed, and a refusal asks again.
        ''' </summary>
        Private Function Ask(Of T As {PromptResult, New})(options As PromptOptions, parse As Func(Of String, T)) As T
            Do
                WriteMessage(options.Message)
                Dim line As String = CommandLine.ReadLine()
                Dim result As New T With {.Status = PromptStatus.Cancel}
                If line Is Nothing Then Return result
                line = line.Trim()
                If line = "" AndAlso options.UseDefaultValue Then line = Convert.ToString(options.DefaultObject, CultureInfo.InvariantCulture)
                If line = "" AndAlso options.Keywords.Default IsNot Nothing Then line = options.Keywords.Default
                If line = "" Then
                    If Not options.AllowNone Then Continue Do
                    result.Status = PromptStatus.None
                    Return result
                End If
                Dim keyword As String = options.Keywords.Match(line)
                If keyword IsNot Nothing Then
                    result.Status = PromptStatus.Keyword
                    result.StringResult = keyword
                    Return result
                End If
                Try
                    result = parse(line)
                    result.Status = PromptStatus.OK
                    Return result
                Catch ex As FormatException
                    WriteMessage(vbCrLf & ex.Message)
                End Try
            Loop
        End Function

        Private Shared Function Number(text As String) As Double
            Dim value As Double
            If Not Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, value) Then Throw New FormatException("数値を入力してください。")
            Return value
        End Function

        Private Shared Function Checked(options As PromptNumericalOptions, value As Double) As Double
            If value < 0 AndAlso Not options.AllowNegative Then Throw New FormatException("負の値は入力できません。")
            If value = 0 AndAlso Not options.AllowZero Then Throw New FormatException("0 は入力できません。")
            Return value
        End Function

        Private Shared Function Point(text As String) As Point3d
            Dim parts As String() = text.Split(","c)
            If parts.Length < 2 OrElse parts.Length > 3 Then Throw New FormatException("点を x,y または x,y,z で入力してください。")
            Return New Point3d(Number(parts(0)), Number(parts(1)), If(parts.Length = 3, Number(parts(2)), 0))
        End Function

        ''' <summary>
        ''' An entity of the working drawing, not erased, typed as "(n)" or n.
        ''' </summary>
        Private Shared Function Picked(text As String) As ObjectId
            Dim handle As Long, obj As DBObject = Nothing
            If Long.TryParse(text.Trim("("c, ")"c), handle) AndAlso HostApplicationServices.WorkingDatabase.Objects.TryGetValue(handle, obj) AndAlso
                TypeOf obj Is Entity AndAlso Not obj.IsErased Then Return obj.ObjectId
            Throw New FormatException("オブジェクトが見つかりません: " & text)
        End Function
    End Class

    Public Class KeywordCollection
        Friend ReadOnly GlobalNames As New List(Of String)
        Public Property [Default] As String

        ''' <summary>
        ''' The global name of the keyword typed as that name or as its capital letters, any case.
        ''' </summary>
        Friend Function Match(text As String) As String
            Return GlobalNames.FirstOrDefault(Function(name) String.Equals(text, name, StringComparison.OrdinalIgnoreCase) OrElse
                String.Equals(text, New String(name.Where(AddressOf Char.IsUpper).ToArray()), StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Public Class PromptOptions
        Public Property Message As String
        Public ReadOnly Property Keywords As New KeywordCollection
        Public Property AllowNone As Boolean
        Public Property UseDefaultValue As Boolean
        Friend DefaultObject As Object

        Public Sub New(message As String)
            Me.Message = message
        End Sub

        ''' <summary>
        ''' The global keywords are separated by spaces.
        ''' </summary>
        Public Sub New(message As String, globalKeywords As String)
            Me.New(message)
            Keywords.GlobalNames.AddRange(globalKeywords.Split({" "c}, StringSplitOptions.RemoveEmptyEntries))
        End Sub
    End Class

    Public Class PromptNumericalOptions
        Inherits PromptOptions

        Public Property AllowNegative As Boolean = True
        Public Property AllowZero As Boolean = True

        Public Sub New(message As String, Optional globalKeywords As String = "")
            MyBase.New(message, globalKeywords)
        End Sub
    End Class

    Public Class PromptIntegerOptions
        Inherits PromptNumericalOptions

        Public Sub New(message As String, Optional globalKeywords As String = "")
            MyBase.New(message, globalKeywords)
        End Sub

        ''' <summary>
        ''' Setting it puts the default in use.
        ''' </summary>
        Public Property DefaultValue As Integer
            Get
                Return CInt(DefaultObject)
            End Get
            Set(value As Integer)
                DefaultObject = value
                UseDefaultValue = True
            End Set
        End Property
    End Class

    Public Class PromptDoubleOptions
        Inherits PromptNumericalOptions

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Property DefaultValue As Double
            Get
                Return CDbl(DefaultObject)
            End Get
            Set(value As Double)
                DefaultObject = value
                UseDefaultValue = True
            End Set
        End Property
    End Class

    Public Class PromptDistanceOptions
        Inherits PromptDoubleOptions

        Public Property UseBasePoint As Boolean
        Public Property BasePoint As Point3d

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptPointOptions
        Inherits PromptOptions

        Public Property UseBasePoint As Boolean
        Public Property BasePoint As Point3d

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptStringOptions
        Inherits PromptOptions

        Public Property AllowSpaces As Boolean

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Property DefaultValue As String
            Get
                Return CStr(DefaultObject)
            End Get
            Set(value As String)
                DefaultObject = value
            End Set
        End Property
    End Class

    Public Class PromptResult
        Public Property Status As PromptStatus
        Public Property StringResult As String
    End Class

    Public Class PromptIntegerResult
        Inherits PromptResult

        Public Property Value As Integer
    End Class

    Public Class PromptDoubleResult
        Inherits PromptResult

        Public Property Value As Double
    End Class

    Public Class PromptPointResult
        Inherits PromptResult

        Public Property Value As Point3d
    End Class

    Public Class PromptEntityResult
        Inherits PromptResult

        Public Property ObjectId As ObjectId
    End Class

    Public Class PromptSelectionResult
        Inherits PromptResult

        Public Property Value As SelectionSet
    End Class

    Public Class SelectionSet
        Private ReadOnly ids As ObjectId()

        Friend Sub New(ids As ObjectId())
            Me.ids = ids
        End Sub

        Public Function GetObjectIds() As ObjectId()
            Return ids
        End Function
    End Class

End Namespace
