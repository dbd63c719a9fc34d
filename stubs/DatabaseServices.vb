' Part of the AutoCAD stand-in: Autodesk.AutoCAD.DatabaseServices, the drawing database held in
' memory: objects with handles, symbol tables, block records holding entities, transactions and
' result buffers.
Imports System.Globalization
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum OpenMode
        ForRead = 0
        ForWrite = 1
        ForNotify = 2
    End Enum

    Public Enum DxfCode
        [Operator] = -4
        Start = 0
        LayerName = 8
        ExtendedDataAsciiString = 1000
        ExtendedDataRegAppName = 1001
    End Enum

    Public Enum DistanceUnitFormat
        Current = -1
        [Decimal] = 2
    End Enum

    Public Structure Handle
        Public ReadOnly Value As Long

        Public Sub New(ByVal value As Long)
            Me.Value = value
        End Sub

        Public Overrides Function ToString() As String
            Return Value.ToString("X")
        End Function
    End Structure

    ''' <summary>Points at one object of a database; null when it points at none.</summary>
    Public Structure ObjectId
        Friend ReadOnly Target As DBObject

        Friend Sub New(ByVal target As DBObject)
            Me.Target = target
        End Sub

        Public Shared ReadOnly Property Null As ObjectId = New ObjectId(Nothing)

        Public ReadOnly Property IsNull As Boolean
            Get
                Return Target Is Nothing
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                Return Target IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property IsErased As Boolean
            Get
                Return Target IsNot Nothing AndAlso Target.IsErased
            End Get
        End Property

        Public ReadOnly Property Handle As Handle
            Get
                Return If(Target Is Nothing, New Handle(0), Target.Handle)
            End Get
        End Property

        Public ReadOnly Property Database As Database
            Get
                Return Target?.Database
            End Get
        End Property

        Public Function GetObject(ByVal mode As OpenMode) As DBObject
            ' The open mode is ignored, and an erased object is returned like any other, with no
            ' transaction needed; AutoCAD's GetObject needs a top transaction and throws
            ' eWasErased for an erased object.
            If Target Is Nothing Then Throw New Runtime.Exception(ErrorStatus.NullObjectId)
            Return Target
        End Function

        Public Shared Operator =(ByVal a As ObjectId, ByVal b As ObjectId) As Boolean
            Return a.Target Is b.Target
        End Operator

        Public Shared Operator <>(ByVal a As ObjectId, ByVal b As ObjectId) As Boolean
            Return a.Target IsNot b.Target
        End Operator

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return TypeOf obj Is ObjectId AndAlso CType(obj, ObjectId) = Me
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return If(Target Is Nothing, 0, Target.GetHashCode())
        End Function

        Public Overrides Function ToString() As String
            Return "(" & Handle.ToString() & ")"
        End Function
    End Structure

    Public Class ObjectIdCollection
        Inherits Collections.ObjectModel.Collection(Of ObjectId)

        Public Sub New()
        End Sub

        Public Sub New(ByVal ids As ObjectId())
            For Each id As ObjectId In ids
                Add(id)
            Next
        End Sub
    End Class

    Public Structure TypedValue
        Public ReadOnly TypeCode As Short
        Public ReadOnly Value As Object

        Public Sub New(ByVal typeCode As Integer, ByVal value As Object)
            Me.TypeCode = CShort(typeCode)
            Me.Value = value
        End Sub

        Public Overrides Function ToString() As String
            Return "(" & TypeCode & "," & Convert.ToString(Value, CultureInfo.InvariantCulture) & ")"
        End Function
    End Structure

    ''' <summary>A list of typed values. UnmanagedObject is a handle that the host turns back into
    ''' the buffer, where AutoCAD would hand out a native resbuf chain.</summary>
    Public Class ResultBuffer
        Implements IEnumerable(Of TypedValue), IDisposable

        Private ReadOnly values As New List(Of TypedValue)
        Private Shared ReadOnly handedOut As New Dictionary(Of IntPtr, ResultBuffer)
        Private handleValue As IntPtr

        Public Sub New(ParamArray values As TypedValue())
            Me.values.AddRange(values)
        End Sub

        Public Sub Add(ByVal value As TypedValue)
            values.Add(value)
        End Sub

        Public Function AsArray() As TypedValue()
            Return values.ToArray()
        End Function

        Public ReadOnly Property UnmanagedObject As IntPtr
            Get
                SyncLock handedOut
                    If handleValue = IntPtr.Zero Then
                        handleValue = New IntPtr(handedOut.Count + 1)
                        handedOut(handleValue) = Me
                    End If
                End SyncLock
                Return handleValue
            End Get
        End Property

        ''' <summary>Host side: the buffer behind a handle from UnmanagedObject.</summary>
        Public Shared Function FromHandle(ByVal handle As IntPtr) As ResultBuffer
            SyncLock handedOut
                Dim rb As ResultBuffer = Nothing
                handedOut.TryGetValue(handle, rb)
                Return rb
            End SyncLock
        End Function

        Public Function GetEnumerator() As ResultBufferEnumerator
            Return New ResultBufferEnumerator(values)
        End Function

        Private Function GetTypedEnumerator() As IEnumerator(Of TypedValue) Implements IEnumerable(Of TypedValue).GetEnumerator
            Return GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        ''' <summary>
        ''' Nothing is freed here, and the buffer stays usable afterwards; in AutoCAD, disposing
        ''' releases the native resbuf chain behind the buffer.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ResultBufferEnumerator
        Implements IEnumerator(Of TypedValue)
        Private ReadOnly values As List(Of TypedValue)
        Private index As Integer = -1

        Friend Sub New(ByVal values As List(Of TypedValue))
            Me.values = values
        End Sub

        Public ReadOnly Property Current As TypedValue Implements IEnumerator(Of TypedValue).Current
            Get
                Return values(index)
            End Get
        End Property

        Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
            Get
                Return Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            index += 1
            Return index < values.Count
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            index = -1
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class DBObject
        Implements IDisposable

        ''' <summary>Extended data by registered application, in the order the applications came.</summary>
        Private xdataByApp As New List(Of KeyValuePair(Of String, List(Of TypedValue)))

        ''' <summary>All the extended data: each application's name (1001) followed by its values.
        ''' Setting it replaces the data of each application the buffer names; an application named
        ''' with no values loses its data. Each application must be registered.</summary>
        Public Property XData As ResultBuffer
            Get
                If xdataByApp.Count = 0 Then Return Nothing
                Dim rb As New ResultBuffer()
                For Each app As KeyValuePair(Of String, List(Of TypedValue)) In xdataByApp
                    rb.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, app.Key))
                    app.Value.ForEach(AddressOf rb.Add)
                Next
                Return rb
            End Get
            Set(ByVal value As ResultBuffer)
                Dim groups As New List(Of KeyValuePair(Of String, List(Of TypedValue)))
                For Each tv As TypedValue In value.AsArray()
                    If tv.TypeCode = DxfCode.ExtendedDataRegAppName Then
                        groups.Add(New KeyValuePair(Of String, List(Of TypedValue))(CStr(tv.Value), New List(Of TypedValue)))
                    ElseIf groups.Count = 0 OrElse tv.TypeCode < 1000 Then
                        Throw New Runtime.Exception(ErrorStatus.InvalidInput)
                    Else
                        groups(groups.Count - 1).Value.Add(tv)
                    End If
                Next
                For Each group As KeyValuePair(Of String, List(Of TypedValue)) In groups
                    If Database IsNot Nothing AndAlso Not Database.RegAppTable().Has(group.Key) Then Throw New Runtime.Exception(ErrorStatus.RegAppIdNotFound)
                    Dim index As Integer = xdataByApp.FindIndex(Function(a) String.Equals(a.Key, group.Key, StringComparison.OrdinalIgnoreCase))
                    If group.Value.Count = 0 Then
                        If index >= 0 Then xdataByApp.RemoveAt(index)
                    ElseIf index >= 0 Then
                        xdataByApp(index) = group
                    Else
                        xdataByApp.Add(group)
                    End If
                Next
            End Set
        End Property

        Public Function GetXDataForApplication(ByVal applicationName As String) As ResultBuffer
            Dim app As KeyValuePair(Of String, List(Of TypedValue)) = xdataByApp.FirstOrDefault(Function(a) String.Equals(a.Key, applicationName, StringComparison.OrdinalIgnoreCase))
            If app.Key Is Nothing Then Return Nothing
            Dim rb As New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, app.Key))
            app.Value.ForEach(AddressOf rb.Add)
            Return rb
        End Function

        Public ReadOnly Property Database As Database
        Public ReadOnly Property Handle As Handle
        Public Property OwnerId As ObjectId
        Public ReadOnly Property IsErased As Boolean

        Public ReadOnly Property ObjectId As ObjectId
            Get
                Return If(Database Is Nothing, ObjectId.Null, New ObjectId(Me))
            End Get
        End Property

        Friend Sub SetDatabase(ByVal db As Database, ByVal handle As Handle)
            _Database = db
            _Handle = handle
        End Sub

        Public Overridable Sub [Erase]()
            ' The flag is set without checking the open mode; AutoCAD throws eNotOpenForWrite when
            ' the object was not opened for write.
            _IsErased = True
        End Sub

        ''' <summary>A copy that belongs to no database yet.</summary>
        Public Overridable Function Clone() As Object
            Dim copy As DBObject = CType(MemberwiseClone(), DBObject)
            copy.xdataByApp = New List(Of KeyValuePair(Of String, List(Of TypedValue)))(xdataByApp)
            copy._Database = Nothing
            copy._Handle = New Handle(0)
            copy._IsErased = False
            copy.OwnerId = ObjectId.Null
            Return copy
        End Function

        ''' <summary>
        ''' Does nothing here, because no open mode is enforced; AutoCAD turns a read-opened object
        ''' into a write-opened one.
        ''' </summary>
        Public Sub UpgradeOpen()
        End Sub

        ''' <summary>
        ''' Does nothing here; in AutoCAD, disposing closes an object opened outside a transaction
        ''' and deletes one that never joined a database.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public MustInherit Class SymbolTableRecord
        Inherits DBObject
        Public Property Name As String
    End Class

    ''' <summary>A table of named records; names are case-insensitive.</summary>
    Public MustInherit Class SymbolTable
        Inherits DBObject
        Implements IEnumerable

        Private ReadOnly records As New List(Of SymbolTableRecord)

        Public Function Has(ByVal name As String) As Boolean
            Return Find(name) IsNot Nothing
        End Function

        Public Function Has(ByVal id As ObjectId) As Boolean
            Return records.Contains(id.Target) AndAlso Not id.IsErased
        End Function

        Friend Function Find(ByVal name As String) As SymbolTableRecord
            ' Erased records are skipped, so Has and the indexer never find them; in AutoCAD both
            ' may still find an erased record, so callers there must also test IsErased.
            Return records.FirstOrDefault(Function(r) Not r.IsErased AndAlso String.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As ObjectId
            Get
                Dim r As SymbolTableRecord = Find(name)
                If r Is Nothing Then Throw New Runtime.Exception(ErrorStatus.KeyNotFound)
                Return r.ObjectId
            End Get
        End Property

        Public Function Add(ByVal record As SymbolTableRecord) As ObjectId
            If String.IsNullOrEmpty(record.Name) Then Throw New Runtime.Exception(ErrorStatus.InvalidInput)
            If Has(record.Name) Then Throw New Runtime.Exception(ErrorStatus.DuplicateKey)
            Database.AddObject(record, ObjectId)
            records.Add(record)
            Return record.ObjectId
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return records.Where(Function(r) Not r.IsErased).Select(Function(r) r.ObjectId).ToList().GetEnumerator()
        End Function

        Friend ReadOnly Property Records1 As IEnumerable(Of SymbolTableRecord)
            Get
                Return records.Where(Function(r) Not r.IsErased)
            End Get
        End Property
    End Class

    Public Class LayerTable
        Inherits SymbolTable
    End Class

    Public Class LayerTableRecord
        Inherits SymbolTableRecord
        Public Property Color As Colors.Color = Colors.Color.FromColorIndex(Colors.ColorMethod.ByAci, 7)
        Public Property IsOff As Boolean
        Public Property IsFrozen As Boolean
        Public Property IsLocked As Boolean
    End Class

    Public Class TextStyleTable
        Inherits SymbolTable
    End Class

    Public Class TextStyleTableRecord
        Inherits SymbolTableRecord
        Public Property TextSize As Double
    End Class

    Public Class RegAppTable
        Inherits SymbolTable
    End Class

    Public Class RegAppTableRecord
        Inherits SymbolTableRecord
    End Class

    Public Class BlockTable
        Inherits SymbolTable
    End Class

    ''' <summary>A block: model space, a paper space or a named block, holding its entities.</summary>
    Public Class BlockTableRecord
        Inherits SymbolTableRecord
        Implements IEnumerable

        Public Const ModelSpace As String = "*Model_Space"
        Public Const PaperSpace As String = "*Paper_Space"

        Friend ReadOnly Entities As New List(Of Entity)

        Public Function AppendEntity(ByVal entity As Entity) As ObjectId
            Database.AddObject(entity, ObjectId)
            Entities.Add(entity)
            Return entity.ObjectId
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Entities.Where(Function(e) Not e.IsErased).Select(Function(e) e.ObjectId).ToList().GetEnumerator()
        End Function
    End Class

    Public MustInherit Class Entity
        Inherits DBObject

        Public Property Layer As String = "0"
        Public Property Color As Colors.Color = Colors.Color.FromColorIndex(Colors.ColorMethod.ByLayer, 256)

        ''' <summary>The colour's ACI index: 256 is ByLayer, 0 ByBlock.</summary>
        Public Property ColorIndex As Integer
            Get
                Return Color.ColorIndex
            End Get
            Set(ByVal value As Integer)
                Color = Colors.Color.FromColorIndex(Colors.ColorMethod.ByAci, CShort(value))
            End Set
        End Property

        Public ReadOnly Property EntityColor As Colors.EntityColor
            Get
                Return New Colors.EntityColor(Color.ColorMethod, Color.ColorIndex)
            End Get
        End Property

        Public ReadOnly Property IsHighlighted As Boolean

        Public Sub Highlight()
            _IsHighlighted = True
        End Sub

        Public Sub Unhighlight()
            _IsHighlighted = False
        End Sub

        Public MustOverride Sub TransformBy(ByVal transform As Matrix3d)

        ''' <summary>Points whose box is the entity's extents.</summary>
        Friend MustOverride Function ExtentPoints() As IEnumerable(Of Point3d)

        Public ReadOnly Property GeometricExtents As Extents3d
            Get
                Return Extents3d.Around(ExtentPoints())
            End Get
        End Property

        ''' <summary>The entity coordinate system; entities here lie in the world XY plane.</summary>
        Public ReadOnly Property Ecs As Matrix3d
            Get
                Return Matrix3d.Identity
            End Get
        End Property

        ''' <summary>Prints AutoCAD's listing of the entity: its type, layer, space, handle and properties.</summary>
        Public Sub List()
            Dim props As New List(Of String)
            WriteProperties(props)
            AcadHost.Output.StartLine()
            AcadHost.Output.WriteLine(String.Format("{0,-18}Layer: ""{1}""", DxfName, Layer))
            ' Model space is printed for every entity, including one appended to the paper space,
            ' where AutoCAD prints Paper space.
            AcadHost.Output.WriteLine("                  Space: Model space")
            AcadHost.Output.WriteLine("         Handle = " & Handle.ToString().ToLowerInvariant())
            For Each prop As String In props.Where(Function(p) Not p.StartsWith("layer="))
                AcadHost.Output.WriteLine("    " & prop.Replace("=", " = "))
            Next
        End Sub

        ''' <summary>The type name in the drawing file.</summary>
        Friend Overridable ReadOnly Property FileName As String
            Get
                Return DxfName
            End Get
        End Property

        ''' <summary>Where a pick without a point lands on the entity.</summary>
        Friend Overridable Function PickPoint() As Point3d
            Return Point3d.Origin
        End Function

        ''' <summary>The value a selection filter tests for a DXF group code, or Nothing.</summary>
        Friend Overridable Function DxfValue(ByVal code As Integer) As Object
            Select Case code
                Case 0 : Return DxfName
                Case 8 : Return Layer
                Case 62 : Return CInt(ColorIndex)
            End Select
            Return Nothing
        End Function

        ''' <summary>The DXF name, which the drawing file uses.</summary>
        Public MustOverride ReadOnly Property DxfName As String

        ''' <summary>Drawing-file side: the properties as key=value pairs, and reading one back.</summary>
        Friend Overridable Sub WriteProperties(ByVal props As List(Of String))
            props.Add("layer=" & Layer)
            If Not Color.IsByLayer Then props.Add("colour=" & Color.ToString())
            If XData IsNot Nothing Then props.Add("xdata=" & String.Join("/", XData.AsArray().Select(Function(tv) If(tv.TypeCode = DxfCode.ExtendedDataRegAppName, ";" & CStr(tv.Value), tv.TypeCode & ":" & If(TypeOf tv.Value Is Point3d, Pt(CType(tv.Value, Point3d)), Convert.ToString(tv.Value, CultureInfo.InvariantCulture))))).Replace("/;", ";").Substring(1))
        End Sub

        ''' <summary>Extended data in the drawing file: APP/code:value/...;APP2/...</summary>
        Private Sub ReadXData(ByVal text As String)
            Dim rb As New ResultBuffer()
            For Each group As String In text.Split(";"c)
                Dim items As String() = group.Split("/"c)
                rb.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, items(0)))
                For Each item As String In items.Skip(1)
                    Dim code As Integer = CInt(item.Substring(0, item.IndexOf(":"c)))
                    Dim value As String = item.Substring(item.IndexOf(":"c) + 1)
                    Select Case code
                        Case 1010 To 1013 : rb.Add(New TypedValue(code, ParsePoint(value)))
                        Case 1040 To 1042 : rb.Add(New TypedValue(code, Double.Parse(value, CultureInfo.InvariantCulture)))
                        Case 1070 : rb.Add(New TypedValue(code, Short.Parse(value, CultureInfo.InvariantCulture)))
                        Case 1071 : rb.Add(New TypedValue(code, Integer.Parse(value, CultureInfo.InvariantCulture)))
                        Case Else : rb.Add(New TypedValue(code, value))
                    End Select
                Next
            Next
            XData = rb
        End Sub

        Friend Overridable Function ReadProperty(ByVal key As String, ByVal value As String) As Boolean
            Select Case key
                Case "layer" : Layer = value
                Case "colour", "color" : Color = ParseColor(value)
                Case "xdata" : ReadXData(value)
                Case Else : Return False
            End Select
            Return True
        End Function

        ''' <summary>BYLAYER, BYBLOCK, an ACI index or r,g,b.</summary>
        Friend Shared Function ParseColor(ByVal text As String) As Colors.Color
            If text.Equals("BYLAYER", StringComparison.OrdinalIgnoreCase) Then Return Colors.Color.FromColorIndex(Colors.ColorMethod.ByLayer, 256)
            If text.Equals("BYBLOCK", StringComparison.OrdinalIgnoreCase) Then Return Colors.Color.FromColorIndex(Colors.ColorMethod.ByBlock, 0)
            Dim parts As Byte() = text.Split(","c).Select(Function(t) Byte.Parse(t, CultureInfo.InvariantCulture)).ToArray()
            If parts.Length = 3 Then Return Colors.Color.FromRgb(parts(0), parts(1), parts(2))
            Return Colors.Color.FromColorIndex(Colors.ColorMethod.ByAci, parts(0))
        End Function

        Friend Shared Function Num(ByVal d As Double) As String
            Return Math.Round(d, 10).ToString("R", CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function Pt(ByVal p As Point3d) As String
            Return Num(p.X) & "," & Num(p.Y) & "," & Num(p.Z)
        End Function

        Friend Shared Function ParsePoint(ByVal text As String) As Point3d
            Dim parts As Double() = text.Split(","c).Select(Function(t) Double.Parse(t, CultureInfo.InvariantCulture)).ToArray()
            Return New Point3d(parts(0), parts(1), If(parts.Length > 2, parts(2), 0))
        End Function
    End Class

    ''' <summary>A layout's viewport; the paper space holds the overall one.</summary>
    Public Class Viewport
        Inherits Entity
        Public Overrides ReadOnly Property DxfName As String = "VIEWPORT"
        Public Property CenterPoint As Point3d
        Public Property CustomScale As Double = 1

        ''' <summary>Layers are frozen in a viewport only when frozen in the drawing here.</summary>
        Public Function IsLayerFrozenInViewport(ByVal layerId As ObjectId) As Boolean
            Return CType(layerId.GetObject(OpenMode.ForRead), LayerTableRecord).IsFrozen
        End Function

        Public Overrides Sub TransformBy(ByVal transform As Matrix3d)
            CenterPoint = CenterPoint.TransformBy(transform)
        End Sub

        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Return {CenterPoint}
        End Function
    End Class

    Public Class Transaction
        Implements IDisposable
        Public ReadOnly Property TransactionManager As TransactionManager

        Friend Sub New(ByVal manager As TransactionManager)
            TransactionManager = manager
        End Sub

        Public Function GetObject(ByVal id As ObjectId, ByVal mode As OpenMode) As DBObject
            ' The open mode and openErased are ignored; AutoCAD throws eWasErased for an erased
            ' object unless openErased is True.
            Return id.GetObject(mode)
        End Function

        Public Function GetObject(ByVal id As ObjectId, ByVal mode As OpenMode, ByVal openErased As Boolean) As DBObject
            Return id.GetObject(mode)
        End Function

        ''' <summary>
        ''' Does nothing here; in AutoCAD the transaction takes charge of the new object, closing it
        ''' on commit and deleting it on abort.
        ''' </summary>
        Public Sub AddNewlyCreatedDBObject(ByVal obj As DBObject, ByVal add As Boolean)
        End Sub

        ''' <summary>
        ''' Does nothing here, because every change is already in place.
        ''' </summary>
        Public Sub Commit()
        End Sub

        ''' <summary>
        ''' Nothing is rolled back here; in AutoCAD, disposing a transaction that was not committed
        ''' aborts it and undoes its changes, but here every change made through it stays.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class TransactionManager
        Implements IDisposable

        Public Function StartTransaction() As Transaction
            Return New Transaction(Me)
        End Function

        Public Function GetObject(ByVal id As ObjectId, ByVal mode As OpenMode) As DBObject
            ' No transaction is needed here; AutoCAD throws eNoActiveTransactions when this is
            ' called with none running.
            Return id.GetObject(mode)
        End Function

        Public Function GetObject(ByVal id As ObjectId, ByVal mode As OpenMode, ByVal openErased As Boolean) As DBObject
            Return id.GetObject(mode)
        End Function

        Public Sub AddNewlyCreatedDBObject(ByVal obj As DBObject, ByVal add As Boolean)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public NotInheritable Class HostApplicationServices
        Public Shared ReadOnly Property WorkingDatabase As Database
            Get
                Return ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
            End Get
        End Property
    End Class

    Public Structure Extents3d
        Public ReadOnly MinPoint As Point3d, MaxPoint As Point3d

        Public Sub New(ByVal min As Point3d, ByVal max As Point3d)
            MinPoint = min
            MaxPoint = max
        End Sub

        Friend Shared Function Around(ByVal points As IEnumerable(Of Point3d)) As Extents3d
            Return New Extents3d(New Point3d(points.Min(Function(p) p.X), points.Min(Function(p) p.Y), points.Min(Function(p) p.Z)),
                                 New Point3d(points.Max(Function(p) p.X), points.Max(Function(p) p.Y), points.Max(Function(p) p.Z)))
        End Function

        Public Overrides Function ToString() As String
            Return "(" & MinPoint.ToString() & "," & MaxPoint.ToString() & ")"
        End Function
    End Structure

    ''' <summary>A new drawing: layer 0, text style Standard, model space, a paper-space layout with
    ''' its overall viewport, and registered application ACAD.</summary>
    Public Class Database
        Implements IDisposable

        Private nextHandle As Long = 1
        Private ReadOnly byHandle As New Dictionary(Of Long, DBObject)
        Public ReadOnly Property TransactionManager As New TransactionManager()
        Public ReadOnly Property LayerTableId As ObjectId
        Public ReadOnly Property TextStyleTableId As ObjectId
        Public ReadOnly Property BlockTableId As ObjectId
        Public ReadOnly Property RegAppTableId As ObjectId
        Public ReadOnly Property PaperSpaceVportId As ObjectId
        ''' <summary>The UCS of model space and of paper space, UCS to world.</summary>
        Friend ModelUcs As Matrix3d = Matrix3d.Identity
        Friend PaperUcs As Matrix3d = Matrix3d.Identity

        Public Sub New()
            _LayerTableId = AddObject(New LayerTable(), ObjectId.Null)
            _TextStyleTableId = AddObject(New TextStyleTable(), ObjectId.Null)
            _BlockTableId = AddObject(New BlockTable(), ObjectId.Null)
            _RegAppTableId = AddObject(New RegAppTable(), ObjectId.Null)
            LayerTable().Add(New LayerTableRecord With {.Name = "0"})
            TextStyleTable().Add(New TextStyleTableRecord With {.Name = "Standard"})
            RegAppTable().Add(New RegAppTableRecord With {.Name = "ACAD"})
            BlockTable().Add(New BlockTableRecord With {.Name = BlockTableRecord.ModelSpace})
            Dim paper As ObjectId = BlockTable().Add(New BlockTableRecord With {.Name = BlockTableRecord.PaperSpace})
            _PaperSpaceVportId = CType(paper.Target, BlockTableRecord).AppendEntity(New Viewport())
        End Sub

        Friend Function AddObject(ByVal obj As DBObject, ByVal owner As ObjectId) As ObjectId
            If obj.Database IsNot Nothing Then Throw New Runtime.Exception(ErrorStatus.InvalidInput)
            obj.SetDatabase(Me, New Handle(nextHandle))
            byHandle(nextHandle) = obj
            obj.OwnerId = owner
            nextHandle += 1
            Return obj.ObjectId
        End Function

        ''' <summary>The object with this handle; a handle no object has throws, as AutoCAD does.</summary>
        Public Function GetObjectId(ByVal createIfNotFound As Boolean, ByVal objHandle As Handle, ByVal identifier As Integer) As ObjectId
            Dim obj As DBObject = Nothing
            ' createIfNotFound and identifier are ignored, so an unknown handle always throws;
            ' AutoCAD, given createIfNotFound True, hands out a new ObjectId for the handle
            ' instead.
            If Not byHandle.TryGetValue(objHandle.Value, obj) Then Throw New Runtime.Exception(ErrorStatus.UnknownHandle)
            Return obj.ObjectId
        End Function

        Friend Function LayerTable() As LayerTable
            Return CType(LayerTableId.Target, LayerTable)
        End Function

        Friend Function TextStyleTable() As TextStyleTable
            Return CType(TextStyleTableId.Target, TextStyleTable)
        End Function

        Friend Function BlockTable() As BlockTable
            Return CType(BlockTableId.Target, BlockTable)
        End Function

        Friend Function RegAppTable() As RegAppTable
            Return CType(RegAppTableId.Target, RegAppTable)
        End Function

        ''' <summary>The model-space entity or attribute with this handle (hexadecimal), not erased, or Nothing.</summary>
        Friend Function FindEntity(ByVal handleText As String) As Entity
            Dim value As Long
            If Not Long.TryParse(handleText.Trim(), NumberStyles.HexNumber, CultureInfo.InvariantCulture, value) Then Return Nothing
            Dim entities As IEnumerable(Of Entity) = ModelSpace().Entities.Concat(ModelSpace().Entities.OfType(Of BlockReference)().SelectMany(Function(b) b.Attributes))
            Return entities.FirstOrDefault(Function(e) e.Handle.Value = value AndAlso Not e.IsErased)
        End Function

        Friend Function LayerOf(ByVal ent As Entity) As LayerTableRecord
            Return CType(LayerTable().Find(ent.Layer), LayerTableRecord)
        End Function

        Friend Function ModelSpace() As BlockTableRecord
            Return CType(BlockTable()(BlockTableRecord.ModelSpace).Target, BlockTableRecord)
        End Function

        ''' <summary>Model space, or the paper space when a layout is current.</summary>
        Public ReadOnly Property CurrentSpaceId As ObjectId
            Get
                ' The choice rests only on TILEMODE, so with TILEMODE 0 this is always the paper
                ' space; in AutoCAD it is model space while a floating viewport of the layout is
                ' active.
                Return BlockTable()(If(TileMode, BlockTableRecord.ModelSpace, BlockTableRecord.PaperSpace))
            End Get
        End Property

        Public ReadOnly Property TileMode As Boolean
            Get
                ' The value is read from the active document's variables whichever database this
                ' is; in AutoCAD each database holds its own TILEMODE.
                Return CShort(ApplicationServices.Application.GetSystemVariable("TILEMODE")) = 1
            End Get
        End Property

        Public ReadOnly Property Ucsorg As Point3d
            Get
                Return ModelUcs.CoordinateSystem3d.Origin
            End Get
        End Property

        Public ReadOnly Property Ucsxdir As Vector3d
            Get
                Return ModelUcs.CoordinateSystem3d.Xaxis
            End Get
        End Property

        Public ReadOnly Property Ucsydir As Vector3d
            Get
                Return ModelUcs.CoordinateSystem3d.Yaxis
            End Get
        End Property

        Public ReadOnly Property Pucsorg As Point3d
            Get
                Return PaperUcs.CoordinateSystem3d.Origin
            End Get
        End Property

        Public ReadOnly Property Pucsxdir As Vector3d
            Get
                Return PaperUcs.CoordinateSystem3d.Xaxis
            End Get
        End Property

        Public ReadOnly Property Pucsydir As Vector3d
            Get
                Return PaperUcs.CoordinateSystem3d.Yaxis
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
