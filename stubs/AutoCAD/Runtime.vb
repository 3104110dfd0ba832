' Stand-in for the AutoCAD host (Autodesk.AutoCAD.Runtime): the attributes that register commands,
' the plug-in's load interface, the host's exception and the runtime classes of drawing objects.
Namespace Autodesk.AutoCAD.Runtime

    <AttributeUsage(AttributeTargets.Assembly, AllowMultiple:=True)>
    Public NotInheritable Class CommandClassAttribute
        Inherits Attribute

        Public ReadOnly Property Type As Type

        Public Sub New(type As Type)
            Me.Type = type
        End Sub
    End Class

    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
    Public NotInheritable Class CommandMethodAttribute
        Inherits Attribute

        Public ReadOnly Property GlobalName As String

        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class

    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

    Public Enum ErrorStatus
        OK
        KeyNotFound
        WrongObjectType
        DuplicateRecordName
        InvalidInput
        RegAppIdNotFound
        NullObjectId
        WasErased
    End Enum

    Public Class Exception
        Inherits System.Exception

        Public ReadOnly Property ErrorStatus As ErrorStatus

        Public Sub New(errorStatus As ErrorStatus)
            Me.New(errorStatus, "e" & errorStatus.ToString())
        End Sub

        Public Sub New(errorStatus As ErrorStatus, message As String)
            MyBase.New(message)
            Me.ErrorStatus = errorStatus
        End Sub
    End Class

    Public Class RXObject
        Public Shared Function GetClass(type As Type) As RXClass
            Return New RXClass(type)
        End Function

        Public Function GetRXClass() As RXClass
            Return New RXClass(Me.GetType())
        End Function
    End Class

    ''' <summary>
    ''' The runtime class of a drawing object type: its class name and its DXF name. Two RXClass
    ''' values are equal only for the very same type.
    ''' </summary>
    Public Class RXClass
        Private Shared ReadOnly DxfNames As New Dictionary(Of String, String) From {
            {"Line", "LINE"}, {"Circle", "CIRCLE"}, {"BlockReference", "INSERT"},
            {"AttributeDefinition", "ATTDEF"}, {"LayerTableRecord", "LAYER"},
            {"BlockTableRecord", "BLOCK_RECORD"}, {"RegAppTableRecord", "APPID"},
            {"TextStyleTableRecord", "STYLE"}, {"Xrecord", "XRECORD"}, {"DBDictionary", "DICTIONARY"}}
        Private ReadOnly type As Type

        Friend Sub New(type As Type)
            Me.type = type
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return "AcDb" & type.Name.Replace("DBDictionary", "Dictionary")
            End Get
        End Property

        Public ReadOnly Property DxfName As String
            Get
                ' A type missing from DxfNames gives an empty DXF name in this stub, unlike
                ' AutoCAD, where each registered class reports its own DXF name.
                Dim dxf As String = ""
                DxfNames.TryGetValue(type.Name, dxf)
                Return dxf
            End Get
        End Property

        Public Shared Operator =(a As RXClass, b As RXClass) As Boolean
            Return a.type Is b.type
        End Operator

        Public Shared Operator <>(a As RXClass, b As RXClass) As Boolean
            Return a.type IsNot b.type
        End Operator
    End Class

End Namespace
