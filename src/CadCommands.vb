' Registers a set of AutoCAD commands. Each command works on the working drawing database or
' prompts the user through the active document's editor. Database writes follow one of two
' patterns. In the Open/Close pattern, every object opened must be closed again. In the
' Transaction pattern, a new object is appended to its owner, reported with
' AddNewlyCreatedDBObject and kept only if Commit runs before Dispose. Several commands share
' state through named records: the block "Test", the layers "新画層" and "トレーニング", the "トレーニング"
' Xrecord in layer 0's extension dictionary, and the "トレーニング" registered application used for
' XData. Because of this, AddXRec must run before GetXRec or RemXRec can find anything. Shared
' fields keep the palette set and its panel, and the StaticCommand counter, alive between command
' runs.
Imports Autodesk.AutoCAD.ApplicationServices

#Region "Import Namespaces"
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.EditorInput
Imports Editor = Autodesk.AutoCAD.EditorInput.Editor
Imports Exception = Autodesk.AutoCAD.Runtime.Exception
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
#End Region

<Assembly: CommandClass(GetType(dotNETGuideProject.CadCommands))>


''' <summary>
''' The assembly-level CommandClass attribute names this type, so AutoCAD looks here for
''' CommandMethod-marked methods. Implementing IExtensionApplication gives the load and unload hooks
''' below.
''' </summary>
Public Class CadCommands
    Implements IExtensionApplication

    ''' <summary>
    ''' Instance counter used only by InstanceCommand. Its value belongs to whichever CadCommands
    ''' object runs that command, not to the class.
    ''' </summary>
    Private cnt2 As Integer = 0
    ''' <summary>
    ''' Panel hosted on the palette. ShowPalette assigns it only when the palette set has no pages
    ''' yet.
    ''' </summary>
    Public Shared StylePanel As UserControl1 = Nothing
    ''' <summary>
    ''' Created on the first ShowPalette call and reused afterwards, so the palette window persists
    ''' between runs of that command.
    ''' </summary>
    Public Shared StylePalette As Autodesk.AutoCAD.Windows.PaletteSet = Nothing

    ''' <summary>
    ''' Shared counter, so it holds one value for the loaded assembly. StaticCommand shows it before
    ''' overwriting it.
    ''' </summary>
    Private Shared cnt1 As Integer = 0

    ''' <summary>
    ''' Runs when AutoCAD loads the assembly. It is empty because each command fetches its database
    ''' and editor when it is invoked.
    ''' </summary>
    Public Sub Initialize() Implements IExtensionApplication.Initialize

    End Sub

    ''' <summary>
    ''' Runs when AutoCAD unloads the assembly. Nothing is held that needs releasing here.
    ''' </summary>
    Public Sub Terminate() Implements IExtensionApplication.Terminate

    End Sub

    <CommandMethod("NameSpace1")>
    Public Shared Sub NameSpace1()
        ' Builds a point using the fully qualified type name and then discards it, so the drawing
        ' is not touched.
        Dim v As New Autodesk.AutoCAD.Geometry.Point3d(0.0, 0.0, 0.0)


    End Sub

    <CommandMethod("NameSpace2")>
    Public Shared Sub NameSpace2()
        ' Same as NameSpace1, but the Imports let the short name Point3d resolve to the same type.
        Dim v As New Point3d(0.0, 0.0, 0.0)


    End Sub

#Region "直接DB操作"
    <CommandMethod("CreateLine1")>
    Public Shared Sub CreateLine1()
        Try
            ' アクティブな図面オブジェクトを取得
            Dim doc As Database = HostApplicationServices.WorkingDatabase

            ' シンボルテーブルを開く
            Dim blockTbl As BlockTable = doc.BlockTableId.Open(OpenMode.ForWrite)
            ' Indexing the table by the ModelSpace key yields the record's ObjectId. The table is
            ' closed straight away, since in this pattern each Open needs its own Close, and model
            ' space is then opened separately by that id.
            Dim modelId As ObjectId = blockTbl(BlockTableRecord.ModelSpace)
            blockTbl.Close()

            ' モデル空間を開く
            Dim model As BlockTableRecord = modelId.Open(OpenMode.ForWrite)

            ' ラインオブジェクトを作成して モデル空間に追加
            Dim stp As Point3d = Point3d.Origin
            ' The line runs from (0,0,0) to (100,100,0), giving a length of 100·√2, about 141.42.
            Dim enp As New Point3d(100, 100, 0.0)
            Dim lineObj As New Line(stp, enp)
            ' AppendEntity makes model space the owner and gives the line its ObjectId. The line
            ' is still open after this call, which is why it gets its own Close below.
            model.AppendEntity(lineObj)

            ' オープンしたオブジェクトをクローズ
            model.Close()
            lineObj.Close()

        Catch ex As Exception
            ' Exception is aliased to Autodesk.AutoCAD.Runtime.Exception, so only AutoCAD runtime
            ' errors reach this message box.
            MsgBox(ex.ToString)
        Finally
            ' 終了処理
        End Try
    End Sub

    <CommandMethod("CreateLine2")>
    Public Shared Sub CreateLine2()
        ' Performs exactly the same steps as CreateLine1 under a separate command name. Running
        ' both puts two coincident lines in model space.
        Try

            ' アクティブな図面オブジェクトを取得
            Dim doc As Database = HostApplicationServices.WorkingDatabase

            ' シンボルテーブルを開く
            Dim blockTbl As BlockTable = doc.BlockTableId.Open(OpenMode.ForWrite)
            Dim modelId As ObjectId = blockTbl(BlockTableRecord.ModelSpace)
            blockTbl.Close()

            ' モデル空間を開く
            Dim model As BlockTableRecord = modelId.Open(OpenMode.ForWrite)

            ' ラインオブジェクトを作成して モデル空間に追加
            Dim stp As Point3d = Point3d.Origin
            Dim enp As New Point3d(100, 100, 0.0)
            Dim lineObj As New Line(stp, enp)
            model.AppendEntity(lineObj)

            ' オープンしたオブジェクトをクローズ
            model.Close()
            lineObj.Close()

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ' 終了処理
        End Try
    End Sub
#End Region

#Region "トランザクション"

    <CommandMethod("CreateLine3")>
    Public Shared Sub CreateLine3()

        ' Transaction version of the same line creation. Objects obtained with GetObject are
        ' closed by the transaction rather than one by one.
        Dim doc As Database = HostApplicationServices.WorkingDatabase

        ' トランザクションを開始
        Dim trans As Transaction = doc.TransactionManager.StartTransaction
        Try

            ' ライン オブジェクトを新規に作成
            Dim stp As Point3d = Point3d.Origin
            Dim enp As New Point3d(100, 100, 0.0)
            ' The line exists only in memory until AppendEntity gives it an owner in the database.
            Dim lineObj As New Line(stp, enp)

            ' シンボル テーブルおよびモデル空間のブロック テーブル レコードを取得
            Dim blockTbl As BlockTable = CType(trans.GetObject(doc.BlockTableId, OpenMode.ForRead), BlockTable)
            ' Model space is opened ForWrite because AppendEntity modifies it, while ForRead is
            ' enough for the table lookup above.
            Dim model As BlockTableRecord = CType(trans.GetObject(blockTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
            model.AppendEntity(lineObj)
            ' This must follow AppendEntity. It hands the new line to the transaction, which then
            ' closes it at the end and discards it if the transaction aborts.
            trans.AddNewlyCreatedDBObject(lineObj, True)
            trans.Commit()

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.ToString)
        Finally
            ' Runs even after an exception. If Commit was not reached, disposing aborts the
            ' transaction and the appended line is dropped.
            trans.Dispose()
        End Try
    End Sub

    <CommandMethod("CreateLine4")>
    Public Shared Sub CreateLine4()

        Dim doc As Database = HostApplicationServices.WorkingDatabase

        ' The Using block calls Dispose at End Using, including when an exception that the Catch
        ' does not handle escapes. This replaces the explicit Finally of CreateLine3.
        Using trans As Transaction = doc.TransactionManager.StartTransaction
            Try

                ' ライン オブジェクトを新規に作成
                Dim stp As Point3d = Point3d.Origin
                Dim enp As New Point3d(100, 100, 0.0)
                Dim lineObj As New Line(stp, enp)

                ' シンボル テーブルおよびモデル空間のブロック テーブル レコードを取得
                Dim blockTbl As BlockTable = CType(trans.GetObject(doc.BlockTableId, OpenMode.ForRead), BlockTable)
                Dim model As BlockTableRecord = CType(trans.GetObject(blockTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
                model.AppendEntity(lineObj)
                trans.AddNewlyCreatedDBObject(lineObj, True)
                trans.Commit()

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox(ex.ToString)
            Finally
            End Try
        End Using
    End Sub
#End Region

#Region "ユーザー入力を取得する"
    <CommandMethod("UserInput")>
    Public Shared Sub UserInput()
        ' DTモデルスペースのエディタオブジェクトを取得
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        ' 整数を入力
        Dim res1 As PromptIntegerResult = ed.GetInteger(vbCrLf & "整数を入力:")
        If res1.Status <> PromptStatus.OK Then Return

        ' コマンドラインに表示
        ed.WriteMessage(vbCrLf & "入力値は " & res1.Value.ToString)

        ' デフォルト値有りの整数を入力
        Dim prIntOP2 As New PromptIntegerOptions(vbCrLf & "整数を入力:")
        ' Gives the prompt a default of 0. Apart from that option, this step behaves the same as
        ' the first integer prompt.
        prIntOP2.DefaultValue = 0
        Dim res2 As PromptIntegerResult = ed.GetInteger(prIntOP2)
        If res2.Status <> PromptStatus.OK Then Return

        ' コマンドラインに表示
        ed.WriteMessage(vbCrLf & "入力値は " & res2.Value.ToString)


        ' 実数を入力
        Dim res3 As PromptDoubleResult = ed.GetDouble(vbCrLf & "実数を入力:")
        If res3.Status <> PromptStatus.OK Then Return

        ' コマンドラインに表示
        ed.WriteMessage(vbCrLf & "入力値は " & res3.Value.ToString)

        ' デフォルト値ありの実数を入力
        Dim prNumOP3 As New PromptDoubleOptions(vbCrLf & "実数を入力:")
        prNumOP3.DefaultValue = 0.0
        Dim res4 As PromptDoubleResult = ed.GetDouble(prNumOP3)
        If res4.Status <> PromptStatus.OK Then Return

        ' コマンドラインに表示
        ed.WriteMessage(vbCrLf & "入力値は " & res4.Value.ToString)


        ' 座標を入力
        Dim res5 As PromptPointResult = ed.GetPoint(vbCrLf & "点を指定:")
        ' GetPoint returns the picked or typed point in current UCS coordinates.
        If res5.Status <> PromptStatus.OK Then Return

        ' コマンドラインに表示
        ed.WriteMessage(vbCrLf & "入力値は " & res5.Value.ToString)

        ' 前点を基点とする座標を入力
        Dim prCOP6 As New PromptPointOptions(vbCrLf & "点を指定:")
        ' With a base point set, AutoCAD draws a rubber-band line from the first point while the
        ' second is picked. The result is still an absolute point, not an offset.
        prCOP6.UseBasePoint = True
        prCOP6.BasePoint = res5.Value
        Dim res6 As PromptPointResult = ed.GetPoint(prCOP6)
        If res6.Status <> PromptStatus.OK Then Return

        ' コマンドラインに表示
        ed.WriteMessage(vbCrLf & "入力値は " & res6.Value.ToString)

    End Sub

    <CommandMethod("GetKeyword")>
    Public Shared Sub GetKeyword()
        ' DTモデルスペースのエディタオブジェクトを取得
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        ' オプション1、オプション2、オプション3の３択
        Dim prompt As String
        prompt = vbCrLf & "数値を入力[オプション1(O)/オプション2(P)/オプション3(T)]"
        Dim globalKeywords As String
        ' The keywords are space-separated, and the capital letter in each is its shortcut (O, P
        ' and T), matching the letters shown in the prompt's brackets.
        globalKeywords = "Option1 oPtion2 opTion3"

        ' This constructor takes the message together with the keyword list. The prompt therefore
        ' accepts either an integer or one of the keywords.
        Dim prIntOP1 As New PromptIntegerOptions(prompt, globalKeywords)
        ' Default keyword offered by the prompt.
        prIntOP1.Keywords.Default = "Option1"

        Dim res1 As PromptIntegerResult = ed.GetInteger(prIntOP1)
        ' A keyword reply arrives as Status Keyword with the keyword's name in StringResult; for
        ' example, typing P yields "oPtion2". Other statuses, such as Cancel, fall through both
        ' branches and print nothing.
        If res1.Status = PromptStatus.Keyword Then
            ' キーワード入力の時のリザルト値
            ed.WriteMessage(vbCrLf & "キーワードは " & res1.StringResult.ToString)
        ElseIf res1.Status = PromptStatus.OK Then
            ' 整数入力の時のリザルト値
            ed.WriteMessage(vbCrLf & "入力値は " & res1.Value.ToString)
        End If
    End Sub
#End Region

#Region "選択セットの取得"

    <CommandMethod("PickEntity")>
    Public Shared Sub PickEntity()
        ' DTモデルスペースのエディタオブジェクトを取得
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        ' Single pick. Only an OK status carries a usable ObjectId.
        Dim res1 As PromptEntityResult = ed.GetEntity(vbCrLf & "オブジェクトを選択:")
        If res1.Status <> PromptStatus.OK Then Return

        ed.WriteMessage(vbCrLf & "オブジェクト ID は " & res1.ObjectId.ToString)
    End Sub

    <CommandMethod("GetSSet")>
    Public Shared Sub GetSSet()
        ' DTモデルスペースのエディタオブジェクトを取得
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        ' With no options, the standard selection prompt is shown, and the user may use any of
        ' AutoCAD's selection methods.
        Dim res1 As PromptSelectionResult = ed.GetSelection
        If (res1.Status <> PromptStatus.OK) Then Return

        Dim ss As SelectionSet = res1.Value
        Dim oid As ObjectId
        ' Prints one line per selected entity, in the order the selection set holds them.
        For Each oid In ss.GetObjectIds
            ed.WriteMessage(vbCrLf & "オブジェクト ID は " & oid.ToString)
        Next

    End Sub
#End Region

#Region " Modal/Modeless ダイアログボックスの表示"
    <CommandMethod("ShowDialog")>
    Public Shared Sub ShowDialog()
        Dim oDlg As New Form1
        ' Blocks until the user closes Form1. The form is disposed only after this modal call
        ' returns.
        Application.ShowModalDialog(oDlg)
        oDlg.Dispose()
    End Sub
#End Region

#Region "データベースの操作"

#Region "ブロックテーブルの操作"

    <CommandMethod("CreateBlock")>
    Public Shared Sub CreateBlock()
        ' Gets or creates the block definition "Test", which holds a circle of radius 10 at the
        ' origin, then inserts a reference to it at (100,100,0). A second run reuses the
        ' definition and adds another reference.
        Dim db As Database = HostApplicationServices.WorkingDatabase
        Dim tr As Transaction = db.TransactionManager.StartTransaction
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Try
            ' ブロックテーブルの取得
            Dim tbl As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForWrite)

            ' ブロック定義を取得（存在しない場合新規に作成）
            Dim btr As BlockTableRecord
            ' The name is checked before Add because adding a record whose name already exists in
            ' a symbol table throws.
            If tbl.Has("Test") = False Then
                ' A new definition's base point is the origin, so this circle ends up centred on
                ' the reference's insertion point.
                Dim circ As New Circle(Point3d.Origin, Vector3d.ZAxis, 10)

                btr = New BlockTableRecord
                btr.Name = "Test"
                ' The record must be added to the table, which gives it an owner and an ObjectId,
                ' before the transaction takes it and before entities are appended to it.
                tbl.Add(btr)

                tr.AddNewlyCreatedDBObject(btr, True)

                btr.AppendEntity(circ)
                tr.AddNewlyCreatedDBObject(circ, True)
            Else
                ' When the definition already exists, its stored contents are used as they are,
                ' and no second circle is added.
                btr = tr.GetObject(tbl("Test"), OpenMode.ForWrite)
            End If

            ' BlockReference の作成
            Dim pt As New Point3d(100, 100, 0)
            ' The reference points to the definition by ObjectId, which is valid in both branches
            ' by this point. The inserted circle therefore appears centred at (100,100,0) with
            ' radius 10.
            Dim br As New BlockReference(pt, btr.ObjectId)

            ' BlockReference を BlockTableRecord に追加
            Dim model As BlockTableRecord = tr.GetObject(tbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            ' The reference gets the same append-then-report sequence as any other new entity.
            model.AppendEntity(br)
            tr.AddNewlyCreatedDBObject(br, True)

            ' トランザクション終了
            tr.Commit()
        Catch ex As Exception
            ' Errors go to the command line here. Since Commit was not reached, Dispose then rolls
            ' back any definition already added in this run.
            ed.WriteMessage(vbLf & ex.ToString)
        Finally
            tr.Dispose()
        End Try
    End Sub

#End Region

#Region "シンボルテーブルレコードへのアクセス"
    <CommandMethod("OldChangeColor")>
    Public Shared Sub OldChangeColor()
        ' DTモデルスペースのエディタオブジェクトを取得
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        ' Declared outside the Try so that Finally can close the entity even if a later step
        ' throws.
        Dim ent As Entity = Nothing
        Try
            ' オブジェクトの選択
            Dim res As PromptEntityResult = ed.GetEntity(vbCrLf & "オブジェクトを選択:")
            If res.Status <> PromptStatus.OK Then Return

            ' 参照を開き色を変更
            ent = res.ObjectId.Open(OpenMode.ForWrite)
            ' ACI color 1 is red.
            ent.ColorIndex = 1

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.ToString)
        Finally
            ' 参照を閉じる
            If ent IsNot Nothing Then
                ' In the Open/Close pattern, Close is what completes the change. After a cancelled
                ' pick, ent is still Nothing, and the Return passes through here without closing
                ' anything.
                ent.Close()
            End If
        End Try
    End Sub

#End Region

#Region "シンボルテーブル内のレコードのすべてを列挙する"

    <CommandMethod("GetAllLayer")>
    Public Shared Sub GetAllLayer()
        ' アクティブな図面オブジェクトを取得
        Dim doc As Database = HostApplicationServices.WorkingDatabase
        ' Read-only listing of every layer. The Commit only ends the transaction, because nothing
        ' was modified.
        Dim trans As Transaction = doc.TransactionManager.StartTransaction

        ' DTモデルスペースのエディタオブジェクトを取得
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        Try
            ' シンボル テーブルを開く
            Dim layerTbl As LayerTable
            layerTbl = trans.GetObject(doc.LayerTableId, OpenMode.ForRead)

            ' エントリ内を巡回
            Dim layerTblRcd As LayerTableRecord
            Dim layerId As ObjectId
            ' Enumerating a symbol table yields the ObjectId of each record, not the records
            ' themselves. Each one is opened in the loop.
            For Each layerId In layerTbl
                layerTblRcd = trans.GetObject(layerId, OpenMode.ForRead)
                ' Prints the layer name, then the DXF and runtime class names (LAYER and
                ' AcDbLayerTableRecord for every entry), then the id.
                ed.WriteMessage(vbCrLf & layerTblRcd.Name & " - " & layerTblRcd.GetRXClass.DxfName & "(" & layerTblRcd.GetRXClass.Name & "):" & layerTblRcd.ObjectId.ToString)
            Next
            ' トランザクションのコミット
            trans.Commit()
        Catch ex As Exception
            ed.WriteMessage(vbCrLf & ex.ToString)
        Finally
            trans.Dispose()
        End Try
    End Sub

#End Region

#Region "ブロックテーブルレコード内のエンティティを取得する"

    <CommandMethod("GetAllEntity")>
    Public Shared Sub GetAllEntity()
        ' アクティブな図面オブジェクトを取得
        Dim doc As Database = HostApplicationServices.WorkingDatabase
        ' Lists the entities owned by model space, opened ForRead only.
        Dim trans As Transaction = doc.TransactionManager.StartTransaction

        ' DTモデルスペースのエディタオブジェクトを取得
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        Try
            Dim blockTbl As BlockTable
            blockTbl = trans.GetObject(doc.BlockTableId, OpenMode.ForRead)
            Dim model As BlockTableRecord
            model = trans.GetObject(blockTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)

            ' モデル空間のエンティティを列挙
            Dim ent As Entity
            Dim entId As ObjectId
            ' Enumerating a block table record yields the ObjectIds of the entities it owns. An
            ' empty model space prints nothing.
            For Each entId In model
                ent = trans.GetObject(entId, OpenMode.ForRead)
                ' For example, a line prints LINE(AcDbLine): followed by its ObjectId.
                ed.WriteMessage(vbCrLf & ent.GetRXClass.DxfName & "(" & ent.GetRXClass.Name & "):" & ent.ObjectId.ToString)
            Next

            ' トランザクションのコミット
            trans.Commit()
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            trans.Dispose()
        End Try
    End Sub

#End Region

#Region "ランタイムクラスの使用"

    <CommandMethod("CheckClass")>
    Public Shared Sub CheckClass()
        Dim doc As Database = HostApplicationServices.WorkingDatabase
        ' Shows the runtime class name of one picked entity.
        Dim trans As Transaction = doc.TransactionManager.StartTransaction
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        Try
            Dim res As PromptEntityResult = ed.GetEntity(vbCrLf & "オブジェクトを選択:")
            ' A failed or cancelled pick becomes a System.Exception, which the Catch below turns
            ' into a message box. That Catch handles System.Exception, which covers AutoCAD
            ' runtime exceptions as well.
            If res.Status <> PromptStatus.OK Then Throw New System.Exception("オブジェクト未選択")
            Dim ent As Entity = trans.GetObject(res.ObjectId, OpenMode.ForRead)
            ed.WriteMessage(ent.GetRXClass.Name)
            trans.Commit()
        Catch ex As System.Exception
            MsgBox(ex.ToString)
        Finally
            trans.Dispose()
        End Try
    End Sub
#End Region

#Region "型の判定"

    ' IsTypeOf を使用
    <CommandMethod("CheckCircle")>
    Public Shared Sub CheckCircle()
        ' Reports the radius when the picked entity is a circle.
        Dim doc As Database = HostApplicationServices.WorkingDatabase
        Dim trans As Transaction = doc.TransactionManager.StartTransaction
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        Try
            Dim res As PromptEntityResult = ed.GetEntity(vbCrLf & "オブジェクトを選択:")
            If res.Status <> PromptStatus.OK Then Throw New System.Exception("オブジェクト未選択")
            Dim ent As Entity = trans.GetObject(res.ObjectId, OpenMode.ForRead)

            ' TypeOf ... Is matches Circle and any type derived from it.
            If TypeOf (ent) Is Circle Then
                Dim circ As Circle = ent
                ed.WriteMessage(vbCrLf & "円の半径は " & circ.Radius.ToString)
            Else
                ed.WriteMessage(vbCrLf & "円ではありません")
            End If

            trans.Commit()
        Catch ex As System.Exception
            MsgBox(ex.ToString)
        Finally
            trans.Dispose()
        End Try
    End Sub

    ' RXClass を使用
    <CommandMethod("CheckCircle2")>
    Public Shared Sub CheckCircle2()
        ' Same check as CheckCircle, but it compares runtime classes instead of .NET types.
        Dim doc As Database = HostApplicationServices.WorkingDatabase
        Dim trans As Transaction = doc.TransactionManager.StartTransaction
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        Try
            Dim res As PromptEntityResult = ed.GetEntity(vbCrLf & "オブジェクトを選択:")
            If res.Status <> PromptStatus.OK Then Throw New System.Exception("オブジェクト未選択")
            Dim ent As Entity = trans.GetObject(res.ObjectId, OpenMode.ForRead)

            ' RXClass equality matches the exact class only, so an entity of a derived class takes
            ' the Else branch.
            If ent.GetRXClass = RXObject.GetClass(GetType(Circle)) Then
                Dim circ As Circle = ent
                ed.WriteMessage(vbCrLf & "円の半径は " & circ.Radius.ToString)
            Else
                ed.WriteMessage(vbCrLf & "円ではありません")
            End If

            trans.Commit()
        Catch ex As System.Exception
            MsgBox(ex.ToString)
        Finally
            trans.Dispose()
        End Try
    End Sub
#End Region

#Region "シンボルテーブルレコードへの追加"

    <CommandMethod("CreateLayer")>
    Public Shared Sub CreateLayer()
        ' Gets or creates the layer "新画層" with default properties, and a message box reports which
        ' branch ran.
        Dim db As Database = HostApplicationServices.WorkingDatabase
        Dim tr As Transaction = db.TransactionManager.StartTransaction
        ' DTモデルスペースのエディタオブジェクトを取得
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Try
            Dim tbl As LayerTable = tr.GetObject(db.LayerTableId, OpenMode.ForWrite)

            ' A second run finds the layer already there and only reports it, which avoids a
            ' duplicate-name Add.
            If tbl.Has("新画層") = False Then
                Dim ltr As New LayerTableRecord
                ltr.Name = "新画層"
                tbl.Add(ltr)
                ' The new layer record is reported to the transaction only after the table owns
                ' it.
                tr.AddNewlyCreatedDBObject(ltr, True)

                MsgBox("新画層を新規に作成しました")
            Else
                MsgBox("新画層は既に存在していました")
            End If
            ' Commits in both branches. In the existing-layer branch nothing was modified.
            tr.Commit()
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            tr.Dispose()
        End Try
    End Sub

#End Region

#End Region

#Region "静的メソッドとインスタンス メソッド"

    'Static 関数はクラス名で呼ぶ事ができる
    <CommandMethod("StaticCommand")>
    Public Shared Sub StaticCommand()
        ' アクティブな図面オブジェクトを取得
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        ' Example: the first run prints 0; entering 5 stores it, so the next run of this command,
        ' in any document, prints 5.
        ed.WriteMessage(vbCrLf & "現在値は " & cnt1.ToString)

        Dim ires As PromptIntegerResult = ed.GetInteger(vbCrLf & "整数を入力:")
        If ires.Status <> PromptStatus.OK Then Return
        cnt1 = ires.Value
    End Sub

    'インスタンス メソッドはコマンドの発行ができないため、通常発生する
    '"同名のコマンドが既に定義されていますという"エラーも発生しない
    <CommandMethod("InstanceCommand")>
    Public Sub InstanceCommand()
        ' アクティブな図面オブジェクトを取得
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        ' Same flow as StaticCommand, but the value lives in the cnt2 field of the object used to
        ' run this command, not in the shared cnt1.
        ed.WriteMessage(vbCrLf & "現在値は " & Me.cnt2.ToString)

        Dim ires As PromptIntegerResult = ed.GetInteger(vbCrLf & "整数を入力:")
        If ires.Status <> PromptStatus.OK Then Return
        Me.cnt2 = ires.Value
    End Sub

#End Region

#Region "まとめ"

#Region "ブロックテーブルレコードへの追加"

    <CommandMethod("CreateBlock2")>
    Public Shared Sub CreateBlock2()
        ' Same as CreateBlock, except that a newly created "Test" definition also gets an
        ' attribute definition. If "Test" already exists, for example from CreateBlock, the else
        ' branch leaves it unchanged and no attribute definition is added.
        Dim db As Database = HostApplicationServices.WorkingDatabase
        Dim tr As Transaction = db.TransactionManager.StartTransaction
        ' DTモデルスペースのエディタオブジェクトを取得
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        Try
            ' ブロックテーブルの取得
            Dim tbl As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForWrite)

            ' ブロック定義を取得（存在しない場合新規に作成）
            Dim btr As BlockTableRecord
            If tbl.Has("Test") = False Then
                Dim circ As New Circle(Point3d.Origin, Vector3d.ZAxis, 10)

                btr = New BlockTableRecord
                btr.Name = "Test"
                tbl.Add(btr)

                tr.AddNewlyCreatedDBObject(btr, True)

                btr.AppendEntity(circ)
                tr.AddNewlyCreatedDBObject(circ, True)

                ' Tag identifies the attribute, Prompt is the text asked for its value, and
                ' TextString is its default value. The position at the origin puts it at the
                ' circle's centre.
                Dim at As New AttributeDefinition
                at.Position = Point3d.Origin
                at.TextString = "属性値"
                at.Tag = "タグ値"
                at.Prompt = "属性値を入力："

                btr.AppendEntity(at)
                tr.AddNewlyCreatedDBObject(at, True)
            Else
                btr = tr.GetObject(tbl("Test"), OpenMode.ForWrite)
            End If

            ' BlockReference の作成
            Dim pt As New Point3d(100, 100, 0)
            Dim br As New BlockReference(pt, btr.ObjectId)

            ' BlockReference を BlockTableRecord に追加
            Dim model As BlockTableRecord = tr.GetObject(tbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            model.AppendEntity(br)
            tr.AddNewlyCreatedDBObject(br, True)

            ' トランザクション終了
            tr.Commit()
        Catch ex As Exception
            ed.WriteMessage(vbLf & ex.ToString)
        Finally
            tr.Dispose()
        End Try
    End Sub

#End Region

#Region "拡張ディクショナリの設定"

    <CommandMethod("AddXRec")>
    Public Sub AddXRec()
        ' Attaches an Xrecord named "トレーニング", holding a text, a real and a 16-bit integer, to the
        ' extension dictionary of layer "0", creating that dictionary if needed.
        Dim db As Database = HostApplicationServices.WorkingDatabase
        Dim tr As Transaction = db.TransactionManager.StartTransaction
        ' DTモデルスペースのエディタオブジェクトを取得
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        Try
            ' シンボルテーブルから"0"レイヤー取得  
            Dim tbl As LayerTable = tr.GetObject(db.LayerTableId, OpenMode.ForRead)
            ' Layer "0" exists in every drawing, so this lookup by name finds a record.
            Dim layerID As ObjectId = tbl.Item("0")
            ' Opened ForWrite because CreateExtensionDictionary modifies the layer record.
            Dim ltr As LayerTableRecord = tr.GetObject(layerID, OpenMode.ForWrite)

            ' 拡張ディクショナリが既に付加されているか?
            layerID = ltr.ExtensionDictionary
            ' A null id means the layer has no extension dictionary yet. From here on, layerID
            ' holds the dictionary's id rather than the layer's.
            If layerID.IsNull Then
                ' 拡張ディクショナリ付加
                ltr.CreateExtensionDictionary()
                ' The property is read again to get the id of the dictionary just created.
                layerID = ltr.ExtensionDictionary
            End If

            ' 結果バッファにXRecord用データ設定
            Dim res As New ResultBuffer
            ' The order matters: GetXRec reads positions 0, 1 and 2 and expects Text, Real and
            ' Int16 in that order.
            res.Add(New TypedValue(CInt(DxfCode.Text), "カスタム データ"))
            res.Add(New TypedValue(CInt(DxfCode.Real), 99999.999))
            res.Add(New TypedValue(CInt(DxfCode.Int16), 123))

            ' XRecordオブジェクト生成  
            Dim newXRec As New Xrecord
            ' The Xrecord is still unowned here. SetAt below gives it its owner.
            newXRec.Data = res

            ' 拡張ディクショナリへXRecord追加
            Dim xDictionary As DBDictionary = tr.GetObject(layerID, OpenMode.ForWrite)
            ' SetAt stores the Xrecord under this key, replacing any entry with the same key. It
            ' comes before AddNewlyCreatedDBObject because the Xrecord needs an owner in the
            ' database first.
            xDictionary.SetAt("トレーニング", newXRec)

            ' トランザクションへ追加報告
            tr.AddNewlyCreatedDBObject(newXRec, True)

            ' トランザクション終了
            tr.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ed.WriteMessage(vbCrLf & ex.ToString)
        Finally
            tr.Dispose()
        End Try

    End Sub

    <CommandMethod("GetXRec")>
    Public Sub GetXRec()
        Dim db As Database = HostApplicationServices.WorkingDatabase
        ' Reads the Xrecord that AddXRec wrote. A missing dictionary or entry raises KeyNotFound,
        ' and a value of an unexpected type raises WrongObjectType; the Catch prints all of these.
        Dim tr As Transaction = db.TransactionManager.StartTransaction
        ' DTモデルスペースのエディタオブジェクトを取得
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        Try
            ' シンボルテーブルから"0"レイヤー取得
            Dim tbl As LayerTable = tr.GetObject(db.LayerTableId, OpenMode.ForRead)
            Dim layerID As ObjectId = tbl.Item("0")
            Dim ltr As LayerTableRecord = tr.GetObject(layerID, OpenMode.ForRead)

            ' 拡張ディクショナリが既に付加されているか?
            layerID = ltr.ExtensionDictionary
            If layerID.IsNull Then
                ' Because of the Imports alias, this is AutoCAD's runtime Exception, built from an
                ' ErrorStatus and a message.
                Throw New Exception(ErrorStatus.KeyNotFound, "拡張ディクショナリが付加されていません ...")
            End If

            ' 拡張ディクショナリに XRecord が含まれているか？
            Dim extDic As DBDictionary = tr.GetObject(layerID, OpenMode.ForRead)
            If Not extDic.Contains("トレーニング") Then
                Throw New Exception(ErrorStatus.KeyNotFound, "0 画層に トレーニング 拡張ディクショナリが付加されていません ...")
            End If

            ' 拡張ディクショナリ内に存在する XRecord を所得
            layerID = extDic.GetAt("トレーニング")
            Dim xRec As Xrecord = tr.GetObject(layerID, OpenMode.ForRead)
            Dim res As ResultBuffer = xRec.Data
            ' "カスタム データ"を所得
            If res.AsArray()(0).TypeCode = DxfCode.Text Then
                ed.WriteMessage(vbCrLf + "拡張ディクショナリ内の文字:" + res.AsArray()(0).Value)
            Else
                Throw New Exception(ErrorStatus.WrongObjectType, "拡張ディクショナリから文字を取得できません ...")
            End If

            If res.AsArray()(1).TypeCode = DxfCode.Real Then
                ed.WriteMessage(vbCrLf & "拡張ディクショナリ内の実数:" & res.AsArray()(1).Value.ToString)
            Else
                Throw New Exception(ErrorStatus.WrongObjectType, "拡張ディクショナリから実数を取得できません ...")
            End If

            If res.AsArray()(2).TypeCode = DxfCode.Int16 Then
                ed.WriteMessage(vbCrLf & "拡張ディクショナリ内の整数:" & res.AsArray()(2).Value.ToString)
            Else
                Throw New Exception(ErrorStatus.WrongObjectType, "拡張ディクショナリから整数を取得できません ...")
            End If

            ' トランザクション終了
            tr.Commit()
        Catch ex As Exception
            ed.WriteMessage(vbCrLf & ex.ToString)
        Finally
            tr.Dispose()
        End Try

    End Sub

    <CommandMethod("RemXRec")>
    Public Sub RemXRec()
        Dim db As Database = HostApplicationServices.WorkingDatabase
        ' Erases the "トレーニング" Xrecord. The extension dictionary itself stays attached to layer
        ' "0".
        Dim tr As Transaction = db.TransactionManager.StartTransaction
        ' DTモデルスペースのエディタオブジェクトを取得
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        Try
            ' シンボルテーブルから"0"レイヤー取得
            Dim tbl As LayerTable = tr.GetObject(db.LayerTableId, OpenMode.ForRead)
            Dim layerID As ObjectId = tbl.Item("0")
            Dim ltr As LayerTableRecord = tr.GetObject(layerID, OpenMode.ForWrite)

            ' 拡張ディクショナリが既に付加されているか?
            layerID = ltr.ExtensionDictionary
            ' Uses the same two checks as GetXRec, so removal fails with KeyNotFound when there is
            ' nothing to remove.
            If layerID.IsNull Then
                Throw New Exception(ErrorStatus.KeyNotFound, "拡張ディクショナリが付加されていません ...")
            End If

            ' 拡張ディクショナリに XRecord が含まれているか？
            Dim extDic As DBDictionary = tr.GetObject(layerID, OpenMode.ForRead)
            If Not extDic.Contains("トレーニング") Then
                Throw New Exception(ErrorStatus.KeyNotFound, "0 画層に  トレーニング 拡張ディクショナリが付加されていません ...")
            End If

            ' 拡張ディクショナリから XRecord を取り出し消去
            layerID = extDic.GetAt("トレーニング")
            ' Erase requires the object to be open ForWrite.
            Dim xRec As Xrecord = tr.GetObject(layerID, OpenMode.ForWrite)
            xRec.Erase()

            ' トランザクション終了
            tr.Commit()
        Catch ex As Exception
            ed.WriteMessage(vbCrLf & ex.ToString)
        Finally
            tr.Dispose()
        End Try

    End Sub

#End Region

#End Region

#Region "サンプルコマンド"

#Region "これだけでもプラグインの第一歩"

    <CommandMethod("Hello")>
    Public Shared Sub MyCommand()
        ' CADセッションについている DocumentManager から MdiActiveDocument を取得
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument

        ' Document から Editor オブジェクトを取得してメッセージを表示
        Dim ed As Editor = doc.Editor
        ' AutoCAD uses the name in the attribute, "Hello", not the method name MyCommand.
        ed.WriteMessage(vbCrLf & "Hello World!")
    End Sub

#End Region

#Region "CADに問い合わせてみる"

    <CommandMethod("CreateCircle")>
    Public Shared Sub CreateCircle()
        ' モデル空間に半径50の円を作成

        ' トランザクションマネージャから新しいトランザクションを作成
        Dim doc As Database = HostApplicationServices.WorkingDatabase
        ' Adds a fixed circle centred at (50,50,0) with radius 50, so it touches the X axis at
        ' (50,0) and the Y axis at (0,50).
        Dim trans As Transaction = doc.TransactionManager.StartTransaction

        Try
            ' 円オブジェクトを新規に作成
            Dim center As New Point3d(50, 50, 0)
            ' Setting the properties one by one gives the same result as the Circle constructor
            ' used elsewhere in this class.
            Dim acCirc As New Circle()
            acCirc.Center = center
            acCirc.Normal = Vector3d.ZAxis
            acCirc.Radius = 50

            ' モデル空間にエンティティを追加
            ' モデル空間オブジェクト(ブロックテーブルレコードのひとつ)を開く
            Dim blockTbl As BlockTable = CType(trans.GetObject(doc.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = CType(trans.GetObject(blockTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)

            ' モデル空間に作成したオブジェクトを追加
            acBlkTblRec.AppendEntity(acCirc)

            ' トランザクションに新規に作成したオブジェクトを追加報告
            trans.AddNewlyCreatedDBObject(acCirc, True)

            ' 変更をコミット
            trans.Commit()

        Catch ex As Exception
            ' 例外をキャッチしてダイアログボックスを表示
            MsgBox(ex.ToString)
        Finally
            ' 終了処理
            trans.Dispose()
        End Try
    End Sub
#End Region

#Region "ユーザに入力を促す"

    <CommandMethod("CreateCircle2")>
    Public Shared Sub CreateCircle2()
        ' モデル空間に半径50の円を作成

        ' トランザクションマネージャから新しいトランザクションを作成
        Dim doc As Database = HostApplicationServices.WorkingDatabase
        ' Like CreateCircle, but the centre and radius come from the user.
        Dim trans As Transaction = doc.TransactionManager.StartTransaction

        ' DTモデルスペースのエディタオブジェクトを取得
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        Try
            ' 円の中心点をのオブジェクト座標系座標で取得
            Dim resCenterPt As PromptPointResult = ed.GetPoint(vbCrLf & "円の中心点を指定:")
            ' Returning inside the Try still runs Finally, which disposes the uncommitted
            ' transaction. Nothing has been changed at this point.
            If resCenterPt.Status <> PromptStatus.OK Then Return

            ' 文字列オブションの設定
            Dim prRadiusOP As New PromptDistanceOptions(vbCrLf & "円の半径を入力:")
            ' With the centre as base point, a picked second point gives its distance from the
            ' centre. For example, centre (0,0,0) and pick (30,40,0) give a radius of 50. A typed
            ' number is taken as the radius directly.
            prRadiusOP.UseBasePoint = True
            prRadiusOP.BasePoint = resCenterPt.Value ' 円の中心を基準点として設定

            ' 円の半径を取得（中心点を基準点設定しているため中心点との距離が円の半径と等しくなる）
            Dim resRadius As PromptDoubleResult = ed.GetDistance(prRadiusOP)
            If resRadius.Status <> PromptStatus.OK Then Return

            ' 円オブジェクトを新規に作成
            Dim acCirc As New Circle()
            ' The point is used unchanged as the centre, in the coordinates GetPoint returned.
            acCirc.Center = resCenterPt.Value ' 中心点
            acCirc.Normal = Vector3d.ZAxis
            acCirc.Radius = resRadius.Value ' 半径

            ' モデル空間にエンティティを追加
            ' モデル空間オブジェクト(ブロックテーブルレコードのひとつ)を開く
            Dim blockTbl As BlockTable = CType(trans.GetObject(doc.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = CType(trans.GetObject(blockTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)

            ' モデル空間に作成したオブジェクトを追加
            acBlkTblRec.AppendEntity(acCirc)

            ' トランザクションに新規に作成したオブジェクトを追加報告
            trans.AddNewlyCreatedDBObject(acCirc, True)

            ' 変更をコミット
            trans.Commit()

        Catch ex As Exception
            ' 例外をキャッチしてダイアログボックスを表示
            MsgBox(ex.ToString)
        Finally
            ' 終了処理
            trans.Dispose()
        End Try
    End Sub
#End Region

#Region "オブジェクトを編集する"

    <CommandMethod("ChangeColor")>
    Public Shared Sub ChangeColor()
        Dim doc As Database = HostApplicationServices.WorkingDatabase
        ' Transaction counterpart of OldChangeColor, here using a true RGB color.
        Dim trans As Transaction = doc.TransactionManager.StartTransaction

        ' DTモデルスペースのエディタオブジェクトを取得
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        Try
            ' オブジェクトの選択
            Dim res As PromptEntityResult = ed.GetEntity(vbCrLf & "オブジェクトを選択:")
            ' A cancelled pick is turned into an exception, so the user sees a message box and the
            ' transaction is disposed without changes.
            If res.Status <> PromptStatus.OK Then Throw New System.Exception("オブジェクト未選択")

            ' オブジェクトを開き色を変更
            Dim ent As Entity = trans.GetObject(res.ObjectId, OpenMode.ForWrite)
            ' FromRgb(255,0,0) sets a true red rather than an ACI index such as 1.
            ent.Color = Color.FromRgb(255, 0, 0)
            trans.Commit()

        Catch ex As System.Exception
            ' 例外をキャッチしてダイアログボックスを表示
            MsgBox(ex.ToString)
        Finally
            ' 終了処理
            trans.Dispose()
        End Try
    End Sub

#End Region

#End Region

#Region "まとめ"

    <CommandMethod("ShowPalette")>
    Public Shared Sub ShowPalette()
        ' Builds the palette set only on the first call. Later calls just make the existing window
        ' visible again.
        If StylePalette Is Nothing = True Then
            StylePalette = New Autodesk.AutoCAD.Windows.PaletteSet("文字スタイル")
            ' Or combines the style flags: properties menu, auto-hide button, close button and
            ' snapping.
            StylePalette.Style = (Autodesk.AutoCAD.Windows.PaletteSetStyles.ShowPropertiesMenu Or Autodesk.AutoCAD.Windows.PaletteSetStyles.ShowAutoHideButton Or Autodesk.AutoCAD.Windows.PaletteSetStyles.ShowCloseButton Or Autodesk.AutoCAD.Windows.PaletteSetStyles.Snappable)
            StylePalette.MinimumSize = New Size(200, 150)
            StylePalette.Visible = True
        Else
            StylePalette.Visible = True
        End If

        ' オブジェクトをパレットに貼り付ける 
        If StylePalette.Count = 0 Then
            StylePanel = New UserControl1
            StylePalette.Add("文字スタイル作成", StylePanel)
        End If
        ' Undocks the palette and resets its size on every call, to the same 200×150 as the
        ' minimum size.
        StylePalette.Dock = Autodesk.AutoCAD.Windows.DockSides.None
        StylePalette.Size = New Size(200, 150)
    End Sub

#End Region

#Region "画層のテストの作成"

    <CommandMethod("AttachLayer")>
    Public Shared Sub AttachLayer()
        ' アクティブな図面オブジェクトを取得
        Dim doc As Database = HostApplicationServices.WorkingDatabase
        ' Gets or creates the layer "トレーニング" colored ACI 2, yellow, then draws a circle on that
        ' layer from a picked centre and radius.
        Dim trans As Transaction = doc.TransactionManager.StartTransaction
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        Try
            ' シンボルテーブルを開く
            Dim acLyrTbl As LayerTable
            ' Opened ForWrite because the layer may be added below.
            acLyrTbl = trans.GetObject(doc.LayerTableId, OpenMode.ForWrite)

            ' "トレーニング"レイヤーを検索
            ' 存在しない場合は色情報を持つ画層を新規に作成
            Dim acLyrTblRec As LayerTableRecord
            Dim idLayer As ObjectId
            If acLyrTbl.Has("トレーニング") = False Then
                acLyrTblRec = New LayerTableRecord
                acLyrTblRec.Name = "トレーニング"
                Dim acClr As Color = Color.FromColorIndex(ColorMethod.ByAci, 2)
                acLyrTblRec.Color = acClr
                acLyrTbl.Add(acLyrTblRec)
                trans.AddNewlyCreatedDBObject(acLyrTblRec, True)
                ' After Add, the record has an ObjectId, and the circle below is assigned to the
                ' layer through that id.
                idLayer = acLyrTblRec.ObjectId

                MsgBox("トレーニング画層を新規に作成しました")
            Else
                acLyrTblRec = trans.GetObject(acLyrTbl.Item("トレーニング"), OpenMode.ForRead)
                idLayer = acLyrTblRec.ObjectId

                MsgBox("トレーニング画層は既に存在していました")
            End If

            ' オブジェクトの生成
            Dim resCenterPt As PromptPointResult = ed.GetPoint(vbCrLf & "円の中心点を指定:")
            ' Cancelling here disposes the transaction uncommitted, so a layer added earlier in
            ' this run is discarded as well.
            If resCenterPt.Status <> PromptStatus.OK Then Return

            ' 文字列オブションの設定
            Dim prRadiusOP As New PromptDistanceOptions(vbCrLf & "円の半径を入力:")
            prRadiusOP.UseBasePoint = True
            prRadiusOP.BasePoint = resCenterPt.Value ' 円の中心を基準点として設定

            ' 円の半径を取得（中心点を基準点設定しているため中心点との距離が円の半径と等しくなる）
            Dim resRadius As PromptDoubleResult = ed.GetDistance(prRadiusOP)
            If resRadius.Status <> PromptStatus.OK Then Return

            ' 円オブジェクトを新規に作成
            Dim acCirc As New Circle(resCenterPt.Value, Vector3d.ZAxis, resRadius.Value)
            ' The layer is set before the circle is appended, so the circle enters model space
            ' already on "トレーニング".
            acCirc.LayerId = idLayer ' 作成した円を"トレーニング画層"に所有させる

            ' モデル空間にエンティティを追加
            ' モデル空間オブジェクト(ブロックテーブルレコードのひとつ)を開く
            Dim blockTbl As BlockTable = CType(trans.GetObject(doc.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = CType(trans.GetObject(blockTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)

            ' モデル空間に作成したオブジェクトを追加
            acBlkTblRec.AppendEntity(acCirc)

            ' トランザクションに新規に作成したオブジェクトを追加報告
            trans.AddNewlyCreatedDBObject(acCirc, True)

            ' 変更をコミット
            trans.Commit()

        Catch ex As Exception
            ' 例外をキャッチしてダイアログボックスを表示
            MsgBox(ex.ToString)
        Finally
            ' 終了処理
            trans.Dispose()
        End Try

    End Sub

#End Region

#Region "データベースイベントの利用"
    ''' <summary>
    ''' Subscribes the two shared handlers to the working database, so every later append or erase
    ''' in that database writes a message. Each call adds another subscription, so calling it twice
    ''' doubles the messages.
    ''' </summary>
    <CommandMethod("AddDBEvent")>
    Public Sub AddDBEvent()
        ' アクティブな図面オブジェクトを取得
        Dim doc As Database = HostApplicationServices.WorkingDatabase

        ' データベースのイベントにハンドラを追加
        AddHandler doc.ObjectAppended, New ObjectEventHandler(AddressOf ObjectAppendedHandler)
        AddHandler doc.ObjectErased, New ObjectErasedEventHandler(AddressOf ObjectErasedHandler)
    End Sub

    ''' <summary>
    ''' Each RemoveHandler drops one matching subscription. It affects only the database that is the
    ''' working database when this runs.
    ''' </summary>
    <CommandMethod("RemDBEvent")>
    Public Sub RemDBEvent()
        ' アクティブな図面オブジェクトを取得
        Dim doc As Database = HostApplicationServices.WorkingDatabase

        ' データベースイベントからハンドラを削除
        RemoveHandler doc.ObjectAppended, AddressOf ObjectAppendedHandler
        RemoveHandler doc.ObjectErased, AddressOf ObjectErasedHandler
    End Sub

    ' オブジェクトが追加された又は、削除された後に
    '　このハンドラの命令が実行される
    ' オブジェクトが追加された後メッセージ表示
    Private Shared Sub ObjectAppendedHandler(sender As Object, e As ObjectEventArgs)
        ' DTモデルスペースのエディタオブジェクトを取得
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        ' The message has no leading newline. A circle, for example, gives "CIRCLE" followed by
        ' the text.
        ed.WriteMessage(e.DBObject.GetRXClass.DxfName & " オブジェクト追加後の呼び出しハンドラ")
    End Sub

    ' オブジェクトが削除された後メッセージ表示
    Private Shared Sub ObjectErasedHandler(sender As Object, e As ObjectErasedEventArgs)
        ' DTモデルスペースのエディタオブジェクトを取得
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        ' Same form of message as the append handler, using the DXF name of the erased object.
        ed.WriteMessage(e.DBObject.GetRXClass.DxfName & " オブジェクト削除後の呼び出しハンドラ")
    End Sub
#End Region

#Region "拡張エンティティデータの設定"

    ' 拡張エンティティデータの追加
    <CommandMethod("AddXData")>
    Public Sub AddXData()
        ' アクティブな図面オブジェクトを取得
        Dim doc As Database = HostApplicationServices.WorkingDatabase
        ' Collects a name, a height and an age through three prompts, then writes them as "トレーニング"
        ' XData on the picked entity. Any failed prompt throws, and nothing is written.
        Dim tr As Transaction = doc.TransactionManager.StartTransaction

        ' DTモデルスペースのエディタオブジェクトを取得
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        Try
            ' オブジェクトの選択
            Dim res As PromptEntityResult = ed.GetEntity(vbCrLf & "トレーニング 拡張エンティティ データを付加する任意のオブジェクトを選択:")
            If res.Status <> PromptStatus.OK Then Throw New System.Exception("オブジェクト未選択")

            ' 文字列の入力
            Dim opStr As New PromptStringOptions(vbCrLf & "氏名を入力:")
            ' Allows spaces in the name. The default "***" is returned when the user just presses
            ' Enter.
            opStr.AllowSpaces = True ' スペースOK
            opStr.UseDefaultValue = True
            opStr.DefaultValue = "***"

            Dim resStr As PromptResult = ed.GetString(opStr)
            If resStr.Status <> PromptStatus.OK Then Throw New System.Exception("不正な氏名")

            ' 実数の入力
            Dim opReal As New PromptDoubleOptions(vbCrLf & "身長を入力:")
            opReal.DefaultValue = 160.0
            ' The prompt rejects negative and zero heights and asks again, so only a positive
            ' value reaches the XData.
            opReal.AllowNegative = False ' 負の値不許可
            opReal.AllowZero = False ' ゼロ不許可 
            opReal.AllowNone = False ' 未入力不許可

            Dim resReal As PromptDoubleResult = ed.GetDouble(opReal)
            If resReal.Status <> PromptStatus.OK Then Throw New System.Exception("不正な身長")

            ' 整数の入力
            Dim opInt As New PromptIntegerOptions(vbCrLf & "年齢を入力:")
            opInt.DefaultValue = 0
            opInt.AllowNegative = False
            opInt.AllowNone = False

            ' Negative ages are rejected by the prompt.
            Dim resInt As PromptIntegerResult = ed.GetInteger(opInt)
            If resInt.Status <> PromptStatus.OK Then Throw New System.Exception("不正な体重")

            ' The entity is opened for write only after every prompt has succeeded.
            Dim ent As Entity = tr.GetObject(res.ObjectId, OpenMode.ForWrite)

            ' An application name must be registered in the RegAppTable before XData under that
            ' name can be assigned, so it is added here when missing.
            Dim rat As RegAppTable = tr.GetObject(doc.RegAppTableId, OpenMode.ForWrite, False)
            If rat.Has("トレーニング") = False Then
                Dim ratr As New RegAppTableRecord()
                ratr.Name = "トレーニング"
                rat.Add(ratr)
                tr.AddNewlyCreatedDBObject(ratr, True)
            End If

            ' トレーニング拡張エンティティデータ作成
            ' The XData must start with the registered application name, and the "{" and "}"
            ' control strings must pair. Assigning it replaces what this application held on
            ' the entity.
            ent.XData = New ResultBuffer(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "トレーニング"),
                                         New TypedValue(CInt(DxfCode.ExtendedDataControlString), "{"),
                                         New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), resStr.StringResult), ' 氏名
                                         New TypedValue(CInt(DxfCode.ExtendedDataReal), resReal.Value), ' 身長
                                         New TypedValue(CInt(DxfCode.ExtendedDataInteger16), resInt.Value), ' 年齢
                                         New TypedValue(CInt(DxfCode.ExtendedDataControlString), "}"))

            ' トランザクションコミット
            tr.Commit()

        Catch ex As System.Exception
            ' The Catch handles System.Exception, so the prompt failures thrown above and AutoCAD
            ' runtime errors both end up on the command line.
            ed.WriteMessage(vbCrLf & ex.ToString)
        Finally
            ' 終了処理
            tr.Dispose()
        End Try
    End Sub

    ' 拡張エンティティデータの所得
    <CommandMethod("GetXData")>
    Public Sub GetXData()
        ' アクティブな図面オブジェクトを取得
        Dim doc As Database = HostApplicationServices.WorkingDatabase
        ' Prints every XData value on the picked entity, one line each, and registers "トレーニング" if
        ' it is missing.
        Dim trans As Transaction = doc.TransactionManager.StartTransaction

        ' DTモデルスペースのエディタオブジェクトを取得
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        Try
            ' オブジェクトの選択
            Dim resEnt As PromptEntityResult = ed.GetEntity(vbCrLf & "トレーニング 拡張エンティティ データを参照するオブジェクトを選択:")
            Dim ent As Entity = trans.GetObject(resEnt.ObjectId, OpenMode.ForRead)

            ' 登録されているアプリ名リストを開く
            Dim rat As RegAppTable = trans.GetObject(doc.RegAppTableId, OpenMode.ForWrite, False)

            ' 登録されていないアプリ名の場合追加
            If rat.Has("トレーニング") = False Then
                Dim ratr As New RegAppTableRecord()
                ratr.Name = "トレーニング"
                rat.Add(ratr)
                trans.AddNewlyCreatedDBObject(ratr, True)
            End If

            ' 拡張エンティティデータを取得して表示
            Dim rb As ResultBuffer = ent.XData
            ' XData is Nothing when the entity carries none.
            If IsNothing(rb) = False Then
                Dim tv As TypedValue
                ' TypeCode is numeric, so after AddXData the output reads 1001 = トレーニング, 1002 = {,
                ' 1000 for the name, 1040 for the height, 1070 for the age, and 1002 = }.
                For Each tv In rb
                    ' 拡張エンティティデータの内容を表示
                    ed.WriteMessage(vbCrLf & tv.TypeCode.ToString & " = " & tv.Value.ToString)
                Next
            Else
                ed.WriteMessage(vbCrLf & "トレーニング 拡張エンティティ データは付加されていません...")
            End If

            ' トランザクション終了
            trans.Commit()
        Catch ex As Exception
            ' Runtime errors print here, and Finally disposes the transaction whether or not
            ' Commit was reached.
            ed.WriteMessage(vbCrLf & ex.ToString)
        Finally
            trans.Dispose()
        End Try
    End Sub


#End Region

End Class
