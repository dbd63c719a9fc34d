' Part of the AutoCAD stand-in: the drawing file, in a plain text form of its own. One object a line:
' LAYER lines (name, colour, on, frozen, locked), then one line per entity, its DXF type name and
' key=value pairs; a value with spaces goes in double quotes. Printing writes each entity's handle.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.DatabaseServices

Namespace AcadHost

    Public NotInheritable Class DrawingFile

        Private Shared Function EntityTypes() As Dictionary(Of String, Type)
            Dim types As New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase)
            For Each t As Type In GetType(Entity).Assembly.GetTypes()
                If GetType(Entity).IsAssignableFrom(t) AndAlso Not t.IsAbstract AndAlso t.GetConstructor(Type.EmptyTypes) IsNot Nothing Then
                    types(CType(Activator.CreateInstance(t), Entity).FileName) = t
                End If
            Next
            Return types
        End Function

        Public Shared Sub Read(ByVal path As String, ByVal db As Database)
            Dim types As Dictionary(Of String, Type) = EntityTypes()
            Dim number As Integer = 0
            Dim layers As New List(Of Dictionary(Of String, String))
            Dim apps As New List(Of String)
            For Each line As String In File.ReadAllLines(path)
                number += 1
                If line.Trim() = "" OrElse line.TrimStart().StartsWith(";") Then Continue For
                Dim kind As String = line.Trim().Split(" "c)(0)
                Dim pairs As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                For Each m As Match In Regex.Matches(line.Trim().Substring(kind.Length), "(\w+)=(""(?:[^""]|"""")*""|\S*)")
                    Dim value As String = m.Groups(2).Value
                    If value.StartsWith("""") Then value = value.Substring(1, value.Length - 2).Replace("""""", """")
                    pairs(m.Groups(1).Value.ToLowerInvariant()) = value
                Next
                If kind.Equals("LAYER", StringComparison.OrdinalIgnoreCase) Then
                    layers.Add(pairs)
                ElseIf types.ContainsKey(kind) Then
                    Dim ent As Entity = CType(Activator.CreateInstance(types(kind)), Entity)
                    For Each pair As KeyValuePair(Of String, String) In pairs
                        ' The handle pair is skipped, so each entity read gets a new handle from
                        ' the database, in file order; AutoCAD keeps the handles written in a DXF
                        ' file it opens.
                        If pair.Key <> "handle" AndAlso Not ent.ReadProperty(pair.Key, pair.Value) Then Throw New InvalidDataException(path & ":" & number & ": unknown property " & pair.Key)
                    Next
                    layers.Add(New Dictionary(Of String, String) From {{"name", ent.Layer}})
                    If ent.XData IsNot Nothing Then apps.AddRange(ent.XData.AsArray().Where(Function(tv) tv.TypeCode = DxfCode.ExtendedDataRegAppName).Select(Function(tv) CStr(tv.Value)))
                    Dim owner As BlockReference = db.ModelSpace().Entities.OfType(Of BlockReference)().LastOrDefault()
                    If TypeOf ent Is AttributeReference Then
                        If owner Is Nothing Then Throw New InvalidDataException(path & ":" & number & ": ATTRIB without an INSERT before it")
                        db.AddObject(ent, owner.ObjectId)
                        owner.AttributeCollection.AppendAttribute(CType(ent, AttributeReference))
                    Else
                        db.ModelSpace().AppendEntity(ent)
                    End If
                Else
                    Throw New InvalidDataException(path & ":" & number & ": unknown object " & kind)
                End If
            Next
            ' Layers and the applications of extended data are added after the entities, so that
            ' entities take the handles from B on.
            For Each app As String In apps.Distinct(StringComparer.OrdinalIgnoreCase)
                If Not db.RegAppTable().Has(app) Then db.RegAppTable().Add(New RegAppTableRecord With {.Name = app})
            Next
            For Each pairs As Dictionary(Of String, String) In layers
                Dim layer As LayerTableRecord = TryCast(db.LayerTable().Find(pairs("name")), LayerTableRecord)
                If layer Is Nothing Then
                    layer = New LayerTableRecord With {.Name = pairs("name")}
                    db.LayerTable().Add(layer)
                End If
                If pairs.ContainsKey("colour") Then layer.Color = Entity.ParseColor(pairs("colour"))
                If pairs.ContainsKey("on") Then layer.IsOff = pairs("on") = "0"
                If pairs.ContainsKey("frozen") Then layer.IsFrozen = pairs("frozen") = "1"
                If pairs.ContainsKey("locked") Then layer.IsLocked = pairs("locked") = "1"
            Next
        End Sub

        Public Shared Sub Write(ByVal db As Database)
            For Each layer As LayerTableRecord In db.LayerTable().Records1
                Output.WriteLine(String.Format("LAYER name={0} colour={1} on={2} frozen={3} locked={4}", Quote(layer.Name), layer.Color, If(layer.IsOff, 0, 1), If(layer.IsFrozen, 1, 0), If(layer.IsLocked, 1, 0)))
            Next
            WriteEntities(db.ModelSpace().Entities)
        End Sub

        Private Shared Sub WriteEntities(ByVal entities As IEnumerable(Of Entity))
            For Each ent As Entity In entities.Where(Function(e) Not e.IsErased).ToList()
                Dim props As New List(Of String) From {"handle=" & ent.Handle.ToString()}
                ent.WriteProperties(props)
                Output.WriteLine(ent.FileName & " " & String.Join(" ", props.Select(Function(p) p.Substring(0, p.IndexOf("="c) + 1) & Quote(p.Substring(p.IndexOf("="c) + 1)))))
                If TypeOf ent Is BlockReference Then WriteEntities(CType(ent, BlockReference).Attributes)
            Next
        End Sub

        Private Shared Function Quote(ByVal value As String) As String
            If value = "" OrElse value.Contains(" ") OrElse value.Contains("""") Then Return """" & value.Replace("""", """""") & """"
            Return value
        End Function
    End Class

End Namespace
