' Stand-in for the AutoCAD host (Autodesk.AutoCAD.DatabaseServices): a drawing kept in memory, with
' transactions that roll back, symbol tables, dictionaries, Xrecords, XData and database events.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Exception = Autodesk.AutoCAD.Runtime.Exception

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>
    ''' AutoCAD's OpenMode also has ForNotify, which this stub leaves out.
    ''' </summary>
    Public Enum OpenMode
        ForRead
        ForWrite
    End Enum

    Public Enum DxfCode
        Text = 1
        Real = 40
        Int16 = 70
        ExtendedDataAsciiString = 1000
        ExtendedDataRegAppName = 1001
        ExtendedDataControlString = 1002
        ExtendedDataReal = 1040
        ExtendedDataInteger16 = 1070
    End Enum

    Public NotInheritable Class HostApplicationServices
        ''' <summary>
        ''' Read-only here and always the active document's drawing; in AutoCAD the working database
        ''' can also be set.
        ''' </summary>
        Public Shared ReadOnly Property WorkingDatabase As Database
            Get
                Return Application.DocumentManager.MdiActiveDocument.Database
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Names an object of a drawing; printed as "(n)" with n the object's number in the drawing.
    ''' </summary>
    Public Structure ObjectId
        Friend ReadOnly Target As DBObject

        Friend Sub New(target As DBObject)
            Me.Target = target
        End Sub

        Public ReadOnly Property IsNull As Boolean
            Get
                Return Target Is Nothing
            End Get
        End Property

        ''' <summary>
        ''' The mode is ignored and nothing is opened: the live object comes back and needs no
        ''' Close, whereas AutoCAD opens it in that mode and keeps it open until it is closed or
        ''' disposed.
        ''' </summary>
        Public Function Open(mode As OpenMode) As DBObject
            Return Resolve(False)
        End Function

        Friend Function Resolve(openErased As Boolean) As DBObject
            If Target Is Nothing Then Throw New Exception(ErrorStatus.NullObjectId)
            If Target.IsErased AndAlso Not openErased Then Throw New Exception(ErrorStatus.WasErased)
            Return Target
        End Function

        Public Overrides Function ToString() As String
            Return "(" & If(Target Is Nothing, 0, Target.Handle) & ")"
        End Function
    End Structure

    Public Delegate Sub ObjectEventHandler(sender As Object, e As ObjectEventArgs)
    Public Delegate Sub ObjectErasedEventHandler(sender As Object, e As ObjectErasedEventArgs)

    Public Class ObjectEventArgs
        Inherits EventArgs

        Public ReadOnly Property DBObject As DBObject

        Friend Sub New(obj As DBObject)
            DBObject = obj
        End Sub
    End Class

    Public Class ObjectErasedEventArgs
        Inherits ObjectEventArgs

        Friend Sub New(obj As DBObject)
            MyBase.New(obj)
        End Sub
    End Class

    ''' <summary>
    ''' A drawing. A new one holds model and paper space, layer "0", the registered application
    ''' "ACAD" and the text style "Standard".
    ''' </summary>
    Public Class Database
        Friend ReadOnly Objects As New Dictionary(Of Long, DBObject)
        Private lastHandle As Long

        Public ReadOnly Property TransactionManager As New TransactionManager
        Public ReadOnly Property BlockTableId As ObjectId
        Public ReadOnly Property LayerTableId As ObjectId
        Public ReadOnly Property RegAppTableId As ObjectId
        Public ReadOnly Property TextStyleTableId As ObjectId
        Public Event ObjectAppended As ObjectEventHandler
        Public Event ObjectErased As ObjectErasedEventHandler

        Public Sub New()
            BlockTableId = Add(New BlockTable, Nothing)
            LayerTableId = Add(New LayerTable, Nothing)
            RegAppTableId = Add(New RegAppTable, Nothing)
            TextStyleTableId = Add(New TextStyleTable, Nothing)
            CType(BlockTableId.Target, SymbolTable).Add(New BlockTableRecord With {.Name = BlockTableRecord.ModelSpace})
            CType(BlockTableId.Target, SymbolTable).Add(New BlockTableRecord With {.Name = BlockTableRecord.PaperSpace})
            CType(LayerTableId.Target, SymbolTable).Add(New LayerTableRecord With {.Name = "0"})
            CType(RegAppTableId.Target, SymbolTable).Add(New RegAppTableRecord With {.Name = "ACAD"})
            CType(TextStyleTableId.Target, SymbolTable).Add(New TextStyleTableRecord With {.Name = "Standard"})
        End Sub

        ''' <summary>
        ''' Puts a new object in the drawing: it gets its number and owner, and ObjectAppended fires.
        ''' </summary>
        Friend Function Add(obj As DBObject, owner As DBObject) As ObjectId
            lastHandle += 1
            obj.Handle = lastHandle
            obj.Database = Me
            If owner IsNot Nothing Then obj.OwnerId = owner.ObjectId
            Objects(obj.Handle) = obj
            Track(Sub() Objects.Remove(obj.Handle))
            RaiseEvent ObjectAppended(Me, New ObjectEventArgs(obj))
            Return obj.ObjectId
        End Function

        Friend Sub OnErased(obj As DBObject)
            RaiseEvent ObjectErased(Me, New ObjectErasedEventArgs(obj))
        End Sub

        ''' <summary>
        ''' Records how to undo a change, when a transaction is open; without one it stays.
        ''' </summary>
        Friend Sub Track(undo As Action)
            If TransactionManager.Top IsNot Nothing Then TransactionManager.Top.Undo.Add(undo)
        End Sub
    End Class

    Public Class TransactionManager
        Friend Top As Transaction

        Public Function StartTransaction() As Transaction
            Return New Transaction(Me)
        End Function
    End Class

    ''' <summary>
    ''' Commit keeps every change; Dispose without Commit undoes them, latest first: what was added
    ''' is gone again and what was erased comes back.
    ''' </summary>
    Public Class Transaction
        Implements IDisposable

        Friend ReadOnly Undo As New List(Of Action)
        Private ReadOnly manager As TransactionManager
        Private ReadOnly outer As Transaction
        Private ended As Boolean

        Friend Sub New(manager As TransactionManager)
            Me.manager = manager
            outer = manager.Top
            manager.Top = Me
        End Sub

        ''' <summary>
        ''' The mode is ignored, so a change to an object got ForRead goes through here, where
        ''' AutoCAD throws NotOpenForWrite.
        ''' </summary>
        Public Function GetObject(id As ObjectId, mode As OpenMode, Optional openErased As Boolean = False) As DBObject
            Return id.Resolve(openErased)
        End Function

        ''' <summary>
        ''' The drawing already records each object as it is added, so the transaction owns it.
        ''' </summary>
        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
        End Sub

        Public Sub Commit()
            ' A nested transaction hands its changes on to the one around it.
            If outer IsNot Nothing Then outer.Undo.AddRange(Undo)
            ended = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Not ended Then
                For i As Integer = Undo.Count - 1 To 0 Step -1
                    Undo(i)()
                Next
            End If
            ended = True
            manager.Top = outer
        End Sub
    End Class

    Public MustInherit Class DBObject
        Inherits RXObject

        Friend Handle As Long
        Friend Database As Database
        Private ReadOnly applicationData As New Dictionary(Of String, List(Of TypedValue))
        Public Property OwnerId As ObjectId
        Public ReadOnly Property IsErased As Boolean
        Public ReadOnly Property ExtensionDictionary As ObjectId

        Public ReadOnly Property ObjectId As ObjectId
            Get
                Return If(Database Is Nothing, Nothing, New ObjectId(Me))
            End Get
        End Property

        ''' <summary>
        ''' Changes are made in the drawing itself, so closing has nothing left to write.
        ''' </summary>
        Public Sub Close()
        End Sub

        Public Sub [Erase]()
            _IsErased = True
            Database.Track(Sub() _IsErased = False)
            Database.OnErased(Me)
        End Sub

        Public Sub CreateExtensionDictionary()
            If Not _ExtensionDictionary.IsNull Then Return
            _ExtensionDictionary = Database.Add(New DBDictionary, Me)
            Database.Track(Sub() _ExtensionDictionary = Nothing)
        End Sub

        ''' <summary>
        ''' Gets the data of every application, or Nothing when there is none. Setting it replaces
        ''' the data of the applications it names, each of which must be registered.
        ''' </summary>
        Public Property XData As ResultBuffer
            Get
                If applicationData.Count = 0 Then Return Nothing
                Return New ResultBuffer(applicationData.Values.SelectMany(Function(values) values).ToArray())
            End Get
            Set(value As ResultBuffer)
                Dim apps As SymbolTable = Database.RegAppTableId.Target
                Dim values As List(Of TypedValue) = Nothing
                For Each tv As TypedValue In value
                    If tv.TypeCode = DxfCode.ExtendedDataRegAppName Then
                        If Not apps.Has(tv.Value) Then Throw New Exception(ErrorStatus.RegAppIdNotFound)
                        values = New List(Of TypedValue)
                        applicationData(tv.Value) = values
                    End If
                    values.Add(tv)
                Next
            End Set
        End Property
    End Class

    Public Class Xrecord
        Inherits DBObject

        Public Property Data As ResultBuffer
    End Class

    ''' <summary>
    ''' Entries by key; Contains and GetAt pass over erased entries.
    ''' </summary>
    Public Class DBDictionary
        Inherits DBObject

        Private ReadOnly entries As New Dictionary(Of String, DBObject)(StringComparer.OrdinalIgnoreCase)

        Public Function SetAt(key As String, value As DBObject) As ObjectId
            Dim old As DBObject = Nothing
            entries.TryGetValue(key, old)
            entries(key) = value
            Database.Track(Sub()
                               entries.Remove(key)
                               If old IsNot Nothing Then entries(key) = old
                           End Sub)
            Return Database.Add(value, Me)
        End Function

        Public Function Contains(key As String) As Boolean
            Return entries.ContainsKey(key) AndAlso Not entries(key).IsErased
        End Function

        Public Function GetAt(key As String) As ObjectId
            If Not Contains(key) Then Throw New Exception(ErrorStatus.KeyNotFound)
            Return entries(key).ObjectId
        End Function
    End Class

    ''' <summary>
    ''' Records by name, compared without case. For Each gives the ids of the records.
    ''' </summary>
    Public MustInherit Class SymbolTable
        Inherits DBObject
        Implements IEnumerable

        Private ReadOnly records As New Dictionary(Of String, SymbolTableRecord)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(name As String) As ObjectId
            Get
                If Not Has(name) Then Throw New Exception(ErrorStatus.KeyNotFound)
                Return records(name).ObjectId
            End Get
        End Property

        Public Function Has(name As String) As Boolean
            Return records.ContainsKey(name) AndAlso Not records(name).IsErased
        End Function

        Public Function Add(record As SymbolTableRecord) As ObjectId
            If String.IsNullOrEmpty(record.Name) Then Throw New Exception(ErrorStatus.InvalidInput)
            If Has(record.Name) Then Throw New Exception(ErrorStatus.DuplicateRecordName)
            records(record.Name) = record
            Database.Track(Sub() records.Remove(record.Name))
            Return Database.Add(record, Me)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return records.Values.Where(Function(r) Not r.IsErased).Select(Function(r) r.ObjectId).ToList().GetEnumerator()
        End Function
    End Class

    Public MustInherit Class SymbolTableRecord
        Inherits DBObject

        Public Property Name As String
    End Class

    Public Class BlockTable
        Inherits SymbolTable
    End Class

    Public Class LayerTable
        Inherits SymbolTable
    End Class

    Public Class RegAppTable
        Inherits SymbolTable
    End Class

    Public Class TextStyleTable
        Inherits SymbolTable
    End Class

    ''' <summary>
    ''' A block definition, model space or paper space. For Each gives the ids of its entities.
    ''' </summary>
    Public Class BlockTableRecord
        Inherits SymbolTableRecord
        Implements IEnumerable

        Public Shared ReadOnly ModelSpace As String = "*Model_Space"
        Public Shared ReadOnly PaperSpace As String = "*Paper_Space"
        Private ReadOnly entities As New List(Of Entity)

        Public Function AppendEntity(entity As Entity) As ObjectId
            entities.Add(entity)
            Database.Track(Sub() entities.Remove(entity))
            If entity.LayerId.IsNull Then entity.LayerId = CType(Database.LayerTableId.Target, SymbolTable)("0")
            Return Database.Add(entity, Me)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return entities.Where(Function(e) Not e.IsErased).Select(Function(e) e.ObjectId).ToList().GetEnumerator()
        End Function
    End Class

    Public Class LayerTableRecord
        Inherits SymbolTableRecord

        Public Property Color As Color = Color.FromColorIndex(ColorMethod.ByAci, 7)
    End Class

    Public Class RegAppTableRecord
        Inherits SymbolTableRecord
    End Class

    Public Class TextStyleTableRecord
        Inherits SymbolTableRecord
    End Class

    Public MustInherit Class Entity
        Inherits DBObject

        Public Property Color As Color = Color.FromColorIndex(ColorMethod.ByLayer, 256)
        Public Property LayerId As ObjectId

        Public Property ColorIndex As Integer
            Get
                Return Color.ColorIndex
            End Get
            Set(value As Integer)
                Color = Color.FromColorIndex(ColorMethod.ByAci, CShort(value))
            End Set
        End Property
    End Class

    Public Class Line
        Inherits Entity

        ''' <summary>
        ''' Read-only here; in AutoCAD a line's start and end points can be set after it is built.
        ''' </summary>
        Public ReadOnly Property StartPoint As Point3d
        Public ReadOnly Property EndPoint As Point3d

        Public Sub New(startPoint As Point3d, endPoint As Point3d)
            Me.StartPoint = startPoint
            Me.EndPoint = endPoint
        End Sub
    End Class

    Public Class Circle
        Inherits Entity

        Public Property Center As Point3d
        Public Property Normal As Vector3d
        Public Property Radius As Double

        Public Sub New()
        End Sub

        Public Sub New(center As Point3d, normal As Vector3d, radius As Double)
            Me.Center = center
            Me.Normal = normal
            Me.Radius = radius
        End Sub
    End Class

    Public Class BlockReference
        Inherits Entity

        ''' <summary>
        ''' Position is read-only here; in AutoCAD a block reference's position can be set after it
        ''' is built.
        ''' </summary>
        Public ReadOnly Property Position As Point3d
        Public ReadOnly Property BlockTableRecord As ObjectId

        Public Sub New(position As Point3d, blockTableRecord As ObjectId)
            Me.Position = position
            Me.BlockTableRecord = blockTableRecord
        End Sub
    End Class

    Public Class AttributeDefinition
        Inherits Entity

        Public Property Position As Point3d
        Public Property TextString As String
        Public Property Tag As String
        Public Property Prompt As String
    End Class

    Public Structure TypedValue
        Public ReadOnly Property TypeCode As Short
        Public ReadOnly Property Value As Object

        Public Sub New(typeCode As Integer, value As Object)
            Me.TypeCode = CShort(typeCode)
            Me.Value = value
        End Sub
    End Structure

    Public Class ResultBuffer
        Inherits List(Of TypedValue)

        Public Sub New(ParamArray values As TypedValue())
            MyBase.New(values)
        End Sub

        Public Function AsArray() As TypedValue()
            Return ToArray()
        End Function
    End Class

End Namespace
