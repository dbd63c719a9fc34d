' Part of the AutoCAD stand-in: the text entities, block references and dimensions of
' Autodesk.AutoCAD.DatabaseServices. Text extents come from the height, the width factor and the
' number of characters.
Imports System.Globalization
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum TextHorizontalMode
        TextLeft = 0
        TextCenter = 1
        TextRight = 2
        TextAlign = 3
        TextMid = 4
        TextFit = 5
    End Enum

    Public Enum TextVerticalMode
        TextBase = 0
        TextBottom = 1
        TextVerticalMid = 2
        TextTop = 3
    End Enum

    ''' <summary>Left and baseline text sits at Position; any other alignment at AlignmentPoint.</summary>
    Public Class DBText
        Inherits Entity
        Public Property Position As Point3d
        Public Property AlignmentPoint As Point3d
        Public Property TextString As String = ""
        Public Property Height As Double = 0.2
        Public Property Rotation As Double
        Public Property WidthFactor As Double = 1
        Public Property HorizontalMode As TextHorizontalMode
        Public Property VerticalMode As TextVerticalMode
        Public Property TextStyleId As ObjectId

        Private ReadOnly Property Aligned As Boolean
            Get
                Return HorizontalMode <> TextHorizontalMode.TextLeft OrElse VerticalMode <> TextVerticalMode.TextBase
            End Get
        End Property

        Public Overrides ReadOnly Property DxfName As String = "TEXT"

        Friend Overrides Function PickPoint() As Point3d
            Return Position
        End Function

        Public Overrides Sub TransformBy(ByVal transform As Matrix3d)
            Rotation = Turned(Rotation, Height, transform)
            Position = Position.TransformBy(transform)
            AlignmentPoint = AlignmentPoint.TransformBy(transform)
        End Sub

        ''' <summary>Each character is as wide as the height times the width factor; the box is placed
        ''' by the alignment.</summary>
        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            ' AutoCAD measures the glyphs of the text style's font rather than counting
            ' characters.
            Dim width As Double = TextString.Length * Height * WidthFactor
            If Not Aligned Then Return TextBox(Position, width, Height, Rotation)
            ' Align and Fit text is centred on AlignmentPoint in this stub. In AutoCAD, such text
            ' spans from Position to AlignmentPoint.
            Dim dx As Double = If(HorizontalMode = TextHorizontalMode.TextRight, -width, If(HorizontalMode = TextHorizontalMode.TextLeft, 0, -width / 2))
            Dim dy As Double = If(VerticalMode = TextVerticalMode.TextTop, -Height, If(VerticalMode = TextVerticalMode.TextVerticalMid OrElse HorizontalMode = TextHorizontalMode.TextMid, -Height / 2, 0))
            Dim along As New Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0), up As New Vector3d(-Math.Sin(Rotation), Math.Cos(Rotation), 0)
            Return TextBox(AlignmentPoint + along * dx + up * dy, width, Height, Rotation)
        End Function

        ''' <summary>The text direction after the transform, as a rotation; the height is scaled by
        ''' how much the transform stretches the text's up direction.</summary>
        Friend Shared Function Turned(ByVal rotation As Double, ByRef height As Double, ByVal transform As Matrix3d) As Double
            Dim direction As Vector3d = New Vector3d(Math.Cos(rotation), Math.Sin(rotation), 0).TransformBy(transform)
            height *= New Vector3d(-Math.Sin(rotation), Math.Cos(rotation), 0).TransformBy(transform).Length
            Return Math.Atan2(direction.Y, direction.X)
        End Function

        Friend Shared Function TextBox(ByVal corner As Point3d, ByVal width As Double, ByVal height As Double, ByVal rotation As Double) As IEnumerable(Of Point3d)
            Dim along As New Vector3d(Math.Cos(rotation), Math.Sin(rotation), 0), up As New Vector3d(-Math.Sin(rotation), Math.Cos(rotation), 0)
            Return {corner, corner + along * width, corner + along * width + up * height, corner + up * height}
        End Function

        Friend Overrides Sub WriteProperties(ByVal props As List(Of String))
            MyBase.WriteProperties(props)
            If Aligned Then
                props.Add("alignment=" & Pt(AlignmentPoint))
                props.Add("halign=" & HorizontalMode.ToString().Substring(4).ToLowerInvariant())
                props.Add("valign=" & VerticalMode.ToString().Replace("TextVertical", "").Replace("Text", "").ToLowerInvariant())
            Else
                props.Add("position=" & Pt(Position))
            End If
            props.Add("text=" & TextString)
            props.Add("height=" & Num(Height))
            If Rotation <> 0 Then props.Add("rotation=" & Num(Rotation * 180 / Math.PI))
        End Sub

        Friend Overrides Function ReadProperty(ByVal key As String, ByVal value As String) As Boolean
            Select Case key
                Case "position" : Position = ParsePoint(value)
                Case "alignment" : AlignmentPoint = ParsePoint(value)
                Case "halign" : HorizontalMode = CType([Enum].Parse(GetType(TextHorizontalMode), "Text" & value, True), TextHorizontalMode)
                Case "valign" : VerticalMode = If(value.Equals("mid", StringComparison.OrdinalIgnoreCase), TextVerticalMode.TextVerticalMid, CType([Enum].Parse(GetType(TextVerticalMode), "Text" & value, True), TextVerticalMode))
                Case "text" : TextString = value
                Case "height" : Height = Double.Parse(value, CultureInfo.InvariantCulture)
                Case "rotation" : Rotation = Double.Parse(value, CultureInfo.InvariantCulture) * Math.PI / 180
                Case Else : Return MyBase.ReadProperty(key, value)
            End Select
            Return True
        End Function
    End Class

    Public Class MText
        Inherits Entity
        Public Property Location As Point3d
        Public Property Contents As String = ""
        Public Property TextHeight As Double = 0.2
        Public Property Rotation As Double

        Public Overrides ReadOnly Property DxfName As String = "MTEXT"

        ''' <summary>The contents without formatting: paragraph breaks become new lines.</summary>
        Public ReadOnly Property Text As String
            Get
                ' This stub handles only \P and braces. AutoCAD's Text also removes other format
                ' codes, such as font, height and colour switches.
                Return Contents.Replace("\P", vbCrLf).Replace("{", "").Replace("}", "")
            End Get
        End Property

        ''' <summary>Takes plain text, or the text of a simple RTF document.</summary>
        Public Function SetContentsRtf(ByVal rtf As String) As Boolean
            If Not rtf.TrimStart().StartsWith("{\rtf") Then
                Contents = rtf
            Else
                Dim body As String = System.Text.RegularExpressions.Regex.Replace(rtf, "\\par\b ?", "\P")
                body = System.Text.RegularExpressions.Regex.Replace(body, "\\[a-z]+-?\d* ?|[{}]|\{\\\*[^}]*\}", "")
                Contents = body.Trim()
            End If
            Return True
        End Function

        Friend Overrides Function PickPoint() As Point3d
            Return Location
        End Function

        Public Overrides Sub TransformBy(ByVal transform As Matrix3d)
            Rotation = DBText.Turned(Rotation, TextHeight, transform)
            Location = Location.TransformBy(transform)
        End Sub

        ''' <summary>The location is the top left corner; lines go down from it.</summary>
        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Dim lines As String() = Contents.Split({"\P"}, StringSplitOptions.None)
            Dim height As Double = TextHeight * (lines.Length * 5 - 2) / 3
            Dim down As New Vector3d(Math.Sin(Rotation), -Math.Cos(Rotation), 0)
            Return DBText.TextBox(Location + down * height, lines.Max(Function(l) l.Length) * TextHeight, height, Rotation)
        End Function

        Friend Overrides Sub WriteProperties(ByVal props As List(Of String))
            MyBase.WriteProperties(props)
            props.Add("location=" & Pt(Location))
            props.Add("contents=" & Contents)
            props.Add("height=" & Num(TextHeight))
            If Rotation <> 0 Then props.Add("rotation=" & Num(Rotation * 180 / Math.PI))
        End Sub

        Friend Overrides Function ReadProperty(ByVal key As String, ByVal value As String) As Boolean
            Select Case key
                Case "location" : Location = ParsePoint(value)
                Case "contents" : Contents = value
                Case "height" : TextHeight = Double.Parse(value, CultureInfo.InvariantCulture)
                Case "rotation" : Rotation = Double.Parse(value, CultureInfo.InvariantCulture) * Math.PI / 180
                Case Else : Return MyBase.ReadProperty(key, value)
            End Select
            Return True
        End Function
    End Class

    ''' <summary>An insert of a named block at a position, turned and scaled.</summary>
    Public Class BlockReference
        Inherits Entity
        Public Property Position As Point3d
        Public Property Rotation As Double
        Public Property ScaleFactors As Scale3d = New Scale3d(1, 1, 1)
        Public Property Name As String = ""
        Public ReadOnly Property AttributeCollection As New AttributeCollection()

        Public Overrides ReadOnly Property DxfName As String = "INSERT"

        Friend ReadOnly Property Attributes As IEnumerable(Of AttributeReference)
            Get
                Return AttributeCollection.Select(Function(id) CType(id.Target, AttributeReference))
            End Get
        End Property

        Friend Overrides Function PickPoint() As Point3d
            Return Position
        End Function

        Friend Overrides Function DxfValue(ByVal code As Integer) As Object
            Return If(code = 2, Name, MyBase.DxfValue(code))
        End Function

        ''' <summary>The insert's own transform: scale, then turn, then move to the position.</summary>
        Friend Function BlockTransform() As Matrix3d
            Dim scale As Matrix3d = Matrix3d.Identity
            Dim s As Double(,) = {{ScaleFactors.X, 0, 0, 0}, {0, ScaleFactors.Y, 0, 0}, {0, 0, ScaleFactors.Z, 0}, {0, 0, 0, 1}}
            ' This stub leaves out the block's base point. AutoCAD's BlockTransform first moves
            ' that base point to the origin.
            Return Matrix3d.Displacement(Position.GetAsVector()) * Matrix3d.Rotation(Rotation, Vector3d.ZAxis, Point3d.Origin) * Matrix3d.FromCells(s)
        End Function

        Public Overrides Sub TransformBy(ByVal transform As Matrix3d)
            Dim direction As Vector3d = New Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0).TransformBy(transform)
            Dim factor As Double = direction.Length
            ScaleFactors = New Scale3d(ScaleFactors.X * factor, ScaleFactors.Y * factor, ScaleFactors.Z * factor)
            Rotation = Math.Atan2(direction.Y, direction.X)
            Position = Position.TransformBy(transform)
            For Each attribute As AttributeReference In Attributes
                attribute.TransformBy(transform)
            Next
        End Sub

        ''' <summary>The block's entities as inserted; an empty or unknown block gives its position.</summary>
        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Dim block As BlockTableRecord = If(Database Is Nothing, Nothing, TryCast(Database.BlockTable().Find(Name), BlockTableRecord))
            If block Is Nothing OrElse block.Entities.Count = 0 Then Return {Position}
            Dim m As Matrix3d = BlockTransform()
            Return block.Entities.SelectMany(Function(e) e.ExtentPoints()).Select(Function(p) p.TransformBy(m)).ToList()
        End Function

        Friend Overrides Sub WriteProperties(ByVal props As List(Of String))
            MyBase.WriteProperties(props)
            props.Add("name=" & Name)
            props.Add("position=" & Pt(Position))
            props.Add("scale=" & Num(ScaleFactors.X) & "," & Num(ScaleFactors.Y) & "," & Num(ScaleFactors.Z))
            If Rotation <> 0 Then props.Add("rotation=" & Num(Rotation * 180 / Math.PI))
        End Sub

        Friend Overrides Function ReadProperty(ByVal key As String, ByVal value As String) As Boolean
            Select Case key
                Case "name" : Name = value
                Case "position" : Position = ParsePoint(value)
                Case "scale"
                    Dim p As Point3d = ParsePoint(value)
                    ScaleFactors = New Scale3d(p.X, p.Y, p.Z)
                Case "rotation" : Rotation = Double.Parse(value, CultureInfo.InvariantCulture) * Math.PI / 180
                Case Else : Return MyBase.ReadProperty(key, value)
            End Select
            Return True
        End Function
    End Class

End Namespace

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>An attribute of a block reference; in the drawing file an ATTRIB line belongs to the
    ''' INSERT line before it.</summary>
    Public Class AttributeReference
        Inherits DBText
        Public Property Tag As String = ""

        Public Overrides ReadOnly Property DxfName As String = "ATTRIB"

        Friend Overrides Sub WriteProperties(ByVal props As List(Of String))
            MyBase.WriteProperties(props)
            props.Add("tag=" & Tag)
        End Sub

        Friend Overrides Function ReadProperty(ByVal key As String, ByVal value As String) As Boolean
            If key <> "tag" Then Return MyBase.ReadProperty(key, value)
            Tag = value
            Return True
        End Function
    End Class

    Public Class AttributeCollection
        Inherits Collections.ObjectModel.Collection(Of ObjectId)

        Public Function AppendAttribute(ByVal attribute As AttributeReference) As ObjectId
            Add(attribute.ObjectId)
            Return attribute.ObjectId
        End Function
    End Class

    ''' <summary>A dimension, kept to its text override and where its text sits.</summary>
    Public MustInherit Class Dimension
        Inherits Entity
        Public Property DimensionText As String = ""
        Friend Property Position As Point3d

        Public Overrides ReadOnly Property DxfName As String = "DIMENSION"

        Public Overrides Sub TransformBy(ByVal transform As Matrix3d)
            Position = Position.TransformBy(transform)
        End Sub

        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            ' Only the text position counts here. AutoCAD's extents of a dimension take in its
            ' lines, arrows and text.
            Return {Position}
        End Function

        Friend Overrides Sub WriteProperties(ByVal props As List(Of String))
            MyBase.WriteProperties(props)
            props.Add("position=" & Pt(Position))
            props.Add("text=" & DimensionText)
        End Sub

        Friend Overrides Function ReadProperty(ByVal key As String, ByVal value As String) As Boolean
            Select Case key
                Case "position" : Position = ParsePoint(value)
                Case "text" : DimensionText = value
                Case Else : Return MyBase.ReadProperty(key, value)
            End Select
            Return True
        End Function
    End Class

    ''' <summary>
    ''' This stub adds no members. AutoCAD's RotatedDimension has its extension line points, its
    ''' dimension line point and its rotation.
    ''' </summary>
    Public Class RotatedDimension
        Inherits Dimension
    End Class

End Namespace
