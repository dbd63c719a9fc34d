' Part of the AutoCAD stand-in: the entities of Autodesk.AutoCAD.DatabaseServices that drawings hold
' here, with their geometry (closest points, points on the curve) and their drawing-file properties.
Imports System.Globalization
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.DatabaseServices

    Public MustInherit Class Curve
        Inherits Entity

        Public Overridable Property StartPoint As Point3d
        Public Overridable Property EndPoint As Point3d

        ''' <summary>The pieces the curve is made of, in order: straight or circular.</summary>
        Friend MustOverride Function Pieces() As IEnumerable(Of Piece)

        Public Overridable Function GetClosestPointTo(ByVal givenPoint As Point3d, ByVal extend As Boolean) As Point3d
            Dim best As Point3d = givenPoint
            Dim bestDistance As Double = Double.MaxValue
            For Each piece As Piece In Pieces()
                Dim p As Point3d = piece.Closest(givenPoint, extend)
                If p.DistanceTo(givenPoint) < bestDistance Then
                    best = p
                    bestDistance = p.DistanceTo(givenPoint)
                End If
            Next
            Return best
        End Function

        Friend Overrides Function PickPoint() As Point3d
            Return StartPoint
        End Function

        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Return Pieces().SelectMany(Function(p) p.Samples())
        End Function

        Friend Function PiecesLength() As Double
            Return Pieces().Sum(Function(p) p.Length)
        End Function

        ''' <summary>The parameter at the end: the number of pieces, each taking one unit of parameter.</summary>
        Public Overridable ReadOnly Property EndParam As Double
            Get
                ' Each piece counts as one unit of parameter, so a line, circle or arc ends at 1
                ' in this stub; in AutoCAD a line's parameter runs from 0 to its length, and a
                ' circle's or arc's parameter is an angle in radians.
                Return Pieces().Count()
            End Get
        End Property

        ''' <summary>The length along the curve up to the parameter.</summary>
        Public Overridable Function GetDistanceAtParameter(ByVal value As Double) As Double
            Dim list As List(Of Piece) = Pieces().ToList()
            ' A parameter past the end is clamped here and gives the full length, whereas AutoCAD
            ' rejects a parameter outside the curve's range with an invalid-input error.
            Dim whole As Integer = CInt(Math.Floor(Math.Min(value, list.Count)))
            Dim distance As Double = list.Take(whole).Sum(Function(p) p.Length)
            If whole < list.Count Then distance += list(whole).Length * (value - whole)
            Return distance
        End Function
    End Class

    ''' <summary>A straight piece from A to B (a ray or line when unbounded), or an arc about Center
    ''' from StartAngle through Sweep radians (counter-clockwise when positive).</summary>
    Friend Class Piece
        Public A, B, Center As Point3d
        Public Radius, StartAngle, Sweep As Double
        Public IsArc, UnboundedStart, UnboundedEnd As Boolean

        Public Shared Function Straight(ByVal a As Point3d, ByVal b As Point3d) As Piece
            Return New Piece With {.A = a, .B = b}
        End Function

        Public Shared Function Circular(ByVal center As Point3d, ByVal radius As Double, ByVal startAngle As Double, ByVal sweep As Double) As Piece
            Dim p As New Piece With {.IsArc = True, .Center = center, .Radius = radius, .StartAngle = startAngle, .Sweep = sweep}
            p.A = p.At(startAngle)
            p.B = p.At(startAngle + sweep)
            Return p
        End Function

        ''' <summary>The arc of a polyline segment with this bulge (tan of a quarter of its angle).</summary>
        Public Shared Function FromBulge(ByVal a As Point3d, ByVal b As Point3d, ByVal bulge As Double) As Piece
            If bulge = 0 Then Return Straight(a, b)
            Dim chord As Double = a.DistanceTo(b)
            Dim angle As Double = 4 * Math.Atan(bulge)
            Dim normal As New Vector3d(-(b.Y - a.Y) / chord, (b.X - a.X) / chord, 0)
            Dim center As Point3d = New Point3d((a.X + b.X) / 2, (a.Y + b.Y) / 2, a.Z) + normal * (chord / 2 / Math.Tan(angle / 2))
            Return Circular(center, Math.Abs(chord / 2 / Math.Sin(angle / 2)), Math.Atan2(a.Y - center.Y, a.X - center.X), angle)
        End Function

        ''' <summary>Its ends, and along an arc enough points for its extents.</summary>
        Public Function Samples() As IEnumerable(Of Point3d)
            If Not IsArc Then Return {A, B}
            Return Enumerable.Range(0, 361).Select(Function(i) At(StartAngle + Sweep * i / 360))
        End Function

        Public Function At(ByVal angle As Double) As Point3d
            Return New Point3d(Center.X + Radius * Math.Cos(angle), Center.Y + Radius * Math.Sin(angle), Center.Z)
        End Function

        Public ReadOnly Property Length As Double
            Get
                Return If(IsArc, Math.Abs(Sweep) * Radius, A.DistanceTo(B))
            End Get
        End Property

        Public Function Closest(ByVal p As Point3d, ByVal extend As Boolean) As Point3d
            If IsArc Then
                Dim angle As Double = Math.Atan2(p.Y - Center.Y, p.X - Center.X)
                If extend OrElse Within(angle) Then Return At(angle)
                Return If(A.DistanceTo(p) <= B.DistanceTo(p), A, B)
            End If
            Dim d As Vector3d = B - A
            If d.Length = 0 Then Return A
            Dim t As Double = (p - A).DotProduct(d) / d.DotProduct(d)
            If Not extend Then
                If Not UnboundedStart Then t = Math.Max(t, 0)
                If Not UnboundedEnd Then t = Math.Min(t, 1)
            End If
            Return A + d * t
        End Function

        Private Function Within(ByVal angle As Double) As Boolean
            Dim turn As Double = (angle - StartAngle) * Math.Sign(Sweep)
            turn = turn - 2 * Math.PI * Math.Floor(turn / (2 * Math.PI))
            Return turn <= Math.Abs(Sweep) + 0.000000001
        End Function
    End Class

    Public Class Line
        Inherits Curve

        Public Sub New()
        End Sub

        Public Sub New(ByVal startPoint As Point3d, ByVal endPoint As Point3d)
            Me.StartPoint = startPoint
            Me.EndPoint = endPoint
        End Sub

        Public Overrides ReadOnly Property DxfName As String = "LINE"

        Public ReadOnly Property Length As Double
            Get
                Return StartPoint.DistanceTo(EndPoint)
            End Get
        End Property

        Public Overrides Sub TransformBy(ByVal transform As Matrix3d)
            StartPoint = StartPoint.TransformBy(transform)
            EndPoint = EndPoint.TransformBy(transform)
        End Sub

        Friend Overrides Function Pieces() As IEnumerable(Of Piece)
            Return {Piece.Straight(StartPoint, EndPoint)}
        End Function

        Friend Overrides Sub WriteProperties(ByVal props As List(Of String))
            MyBase.WriteProperties(props)
            props.Add("start=" & Pt(StartPoint))
            props.Add("end=" & Pt(EndPoint))
        End Sub

        Friend Overrides Function ReadProperty(ByVal key As String, ByVal value As String) As Boolean
            Select Case key
                Case "start" : StartPoint = ParsePoint(value)
                Case "end" : EndPoint = ParsePoint(value)
                Case Else : Return MyBase.ReadProperty(key, value)
            End Select
            Return True
        End Function
    End Class

    Public Class Circle
        Inherits Curve
        Public Property Center As Point3d
        Public Property Radius As Double

        Public Overrides ReadOnly Property DxfName As String = "CIRCLE"

        Public ReadOnly Property Circumference As Double
            Get
                Return 2 * Math.PI * Radius
            End Get
        End Property

        ''' <summary>The centre moves; the radius scales with the transform's X axis.</summary>
        Public Overrides Sub TransformBy(ByVal transform As Matrix3d)
            ' This stub applies a non-uniform scale through the X-axis factor alone, whereas
            ' AutoCAD refuses to scale a circle or arc non-uniformly.
            Radius *= New Vector3d(1, 0, 0).TransformBy(transform).Length
            Center = Center.TransformBy(transform)
        End Sub

        Public Overrides Property StartPoint As Point3d
            Get
                Return Center + New Vector3d(Radius, 0, 0)
            End Get
            Set(ByVal value As Point3d)
            End Set
        End Property

        Public Overrides Property EndPoint As Point3d
            Get
                Return StartPoint
            End Get
            Set(ByVal value As Point3d)
            End Set
        End Property

        Friend Overrides Function Pieces() As IEnumerable(Of Piece)
            Return {Piece.Circular(Center, Radius, 0, 2 * Math.PI)}
        End Function

        Friend Overrides Sub WriteProperties(ByVal props As List(Of String))
            MyBase.WriteProperties(props)
            props.Add("center=" & Pt(Center))
            props.Add("radius=" & Num(Radius))
        End Sub

        Friend Overrides Function ReadProperty(ByVal key As String, ByVal value As String) As Boolean
            Select Case key
                Case "center" : Center = ParsePoint(value)
                Case "radius" : Radius = Double.Parse(value, CultureInfo.InvariantCulture)
                Case Else : Return MyBase.ReadProperty(key, value)
            End Select
            Return True
        End Function
    End Class

    ''' <summary>Counter-clockwise from StartAngle to EndAngle, in radians (degrees in the drawing file).</summary>
    Public Class Arc
        Inherits Curve
        Public Property Center As Point3d
        Public Property Radius As Double
        Public Property StartAngle As Double
        Public Property EndAngle As Double

        Public Overrides ReadOnly Property DxfName As String = "ARC"

        Public ReadOnly Property Length As Double
            Get
                Return PiecesLength()
            End Get
        End Property

        ''' <summary>The ends are turned with the centre, so the angles follow the transform.</summary>
        Public Overrides Sub TransformBy(ByVal transform As Matrix3d)
            Dim a As Point3d = StartPoint.TransformBy(transform), b As Point3d = EndPoint.TransformBy(transform)
            Radius *= New Vector3d(1, 0, 0).TransformBy(transform).Length
            Center = Center.TransformBy(transform)
            StartAngle = Math.Atan2(a.Y - Center.Y, a.X - Center.X)
            EndAngle = Math.Atan2(b.Y - Center.Y, b.X - Center.X)
        End Sub

        Private Function Sweep() As Double
            Dim s As Double = EndAngle - StartAngle
            Return s - 2 * Math.PI * Math.Floor(s / (2 * Math.PI))
        End Function

        Public Overrides Property StartPoint As Point3d
            Get
                Return Pieces().First().A
            End Get
            Set(ByVal value As Point3d)
            End Set
        End Property

        Public Overrides Property EndPoint As Point3d
            Get
                Return Pieces().First().B
            End Get
            Set(ByVal value As Point3d)
            End Set
        End Property

        Friend Overrides Function Pieces() As IEnumerable(Of Piece)
            Return {Piece.Circular(Center, Radius, StartAngle, Sweep())}
        End Function

        Friend Overrides Sub WriteProperties(ByVal props As List(Of String))
            MyBase.WriteProperties(props)
            props.Add("center=" & Pt(Center))
            props.Add("radius=" & Num(Radius))
            props.Add("startangle=" & Num(StartAngle * 180 / Math.PI))
            props.Add("endangle=" & Num(EndAngle * 180 / Math.PI))
        End Sub

        Friend Overrides Function ReadProperty(ByVal key As String, ByVal value As String) As Boolean
            Select Case key
                Case "center" : Center = ParsePoint(value)
                Case "radius" : Radius = Double.Parse(value, CultureInfo.InvariantCulture)
                Case "startangle" : StartAngle = Double.Parse(value, CultureInfo.InvariantCulture) * Math.PI / 180
                Case "endangle" : EndAngle = Double.Parse(value, CultureInfo.InvariantCulture) * Math.PI / 180
                Case Else : Return MyBase.ReadProperty(key, value)
            End Select
            Return True
        End Function
    End Class

    ''' <summary>A whole ellipse: centre, major axis (a vector) and the minor-to-major ratio.</summary>
    Public Class Ellipse
        Inherits Curve
        Public Property Center As Point3d
        Public Property MajorAxis As Vector3d = New Vector3d(1, 0, 0)
        Public Property RadiusRatio As Double = 1

        Public Overrides ReadOnly Property DxfName As String = "ELLIPSE"

        ''' <summary>The parameter is the angle from the major axis, 0 to 2π.</summary>
        Public Overrides ReadOnly Property EndParam As Double
            Get
                Return 2 * Math.PI
            End Get
        End Property

        Public Overrides Function GetDistanceAtParameter(ByVal value As Double) As Double
            ' The angle is mapped onto the 720 chords, so the distance is measured along straight
            ' chords and comes out slightly shorter than the true elliptical length that AutoCAD
            ' returns.
            Return MyBase.GetDistanceAtParameter(value / (2 * Math.PI) * 720)
        End Function

        Public Overrides Sub TransformBy(ByVal transform As Matrix3d)
            Center = Center.TransformBy(transform)
            MajorAxis = MajorAxis.TransformBy(transform)
        End Sub

        Friend Function At(ByVal t As Double) As Point3d
            Dim minor As Vector3d = New Vector3d(-MajorAxis.Y, MajorAxis.X, 0) * RadiusRatio
            Return Center + MajorAxis * Math.Cos(t) + minor * Math.Sin(t)
        End Function

        Public Overrides Property StartPoint As Point3d
            Get
                Return At(0)
            End Get
            Set(ByVal value As Point3d)
            End Set
        End Property

        Public Overrides Property EndPoint As Point3d
            Get
                Return At(0)
            End Get
            Set(ByVal value As Point3d)
            End Set
        End Property

        ''' <summary>Closely approximated by 720 chords.</summary>
        Friend Overrides Function Pieces() As IEnumerable(Of Piece)
            Return Enumerable.Range(0, 720).Select(Function(i) Piece.Straight(At(i * Math.PI / 360), At((i + 1) * Math.PI / 360)))
        End Function

        Friend Overrides Sub WriteProperties(ByVal props As List(Of String))
            MyBase.WriteProperties(props)
            props.Add("center=" & Pt(Center))
            props.Add("majoraxis=" & Pt(New Point3d(MajorAxis.X, MajorAxis.Y, MajorAxis.Z)))
            props.Add("ratio=" & Num(RadiusRatio))
        End Sub

        Friend Overrides Function ReadProperty(ByVal key As String, ByVal value As String) As Boolean
            Select Case key
                Case "center" : Center = ParsePoint(value)
                Case "majoraxis" : MajorAxis = ParsePoint(value).GetAsVector()
                Case "ratio" : RadiusRatio = Double.Parse(value, CultureInfo.InvariantCulture)
                Case Else : Return MyBase.ReadProperty(key, value)
            End Select
            Return True
        End Function
    End Class

    ''' <summary>A lightweight polyline: 2D vertices with bulges, at an elevation, open or closed.</summary>
    Public Class Polyline
        Inherits Curve
        Friend ReadOnly Property Vertices As New List(Of Point2d)
        Friend ReadOnly Property Bulges As New List(Of Double)
        Public Property Closed As Boolean
        Public Property Elevation As Double

        Public Overrides ReadOnly Property DxfName As String = "LWPOLYLINE"

        Public ReadOnly Property Length As Double
            Get
                Return PiecesLength()
            End Get
        End Property

        Public Overrides Function Clone() As Object
            Dim copy As Polyline = CType(MyBase.Clone(), Polyline)
            copy.SetLists(New List(Of Point2d)(Vertices), New List(Of Double)(Bulges))
            Return copy
        End Function

        Private Sub SetLists(ByVal vertices As List(Of Point2d), ByVal bulges As List(Of Double))
            _Vertices = vertices
            _Bulges = bulges
        End Sub

        ''' <summary>Vertices move in the XY plane; a mirror reverses the bulges.</summary>
        Public Overrides Sub TransformBy(ByVal transform As Matrix3d)
            Dim mirrored As Boolean = New Vector3d(1, 0, 0).TransformBy(transform).CrossProduct(New Vector3d(0, 1, 0).TransformBy(transform)).Z < 0
            For i As Integer = 0 To Vertices.Count - 1
                Dim p As Point3d = GetPoint3dAt(i).TransformBy(transform)
                Vertices(i) = New Point2d(p.X, p.Y)
                If mirrored Then Bulges(i) = -Bulges(i)
            Next
            Elevation = New Point3d(0, 0, Elevation).TransformBy(transform).Z
        End Sub

        ''' <summary>
        ''' The startWidth and endWidth arguments are ignored because this stub keeps no widths,
        ''' while AutoCAD stores a start and end width for each vertex.
        ''' </summary>
        Public Sub AddVertexAt(ByVal index As Integer, ByVal pt As Point2d, ByVal bulge As Double, ByVal startWidth As Double, ByVal endWidth As Double)
            Vertices.Insert(index, pt)
            Bulges.Insert(index, bulge)
        End Sub

        Public Function GetPoint3dAt(ByVal index As Integer) As Point3d
            Return New Point3d(Vertices(index).X, Vertices(index).Y, Elevation)
        End Function

        Public Overrides Property StartPoint As Point3d
            Get
                Return GetPoint3dAt(0)
            End Get
            Set(ByVal value As Point3d)
            End Set
        End Property

        Public Overrides Property EndPoint As Point3d
            Get
                Return If(Closed, GetPoint3dAt(0), GetPoint3dAt(Vertices.Count - 1))
            End Get
            Set(ByVal value As Point3d)
            End Set
        End Property

        Friend Overrides Function Pieces() As IEnumerable(Of Piece)
            Dim list As New List(Of Piece)
            Dim last As Integer = If(Closed, Vertices.Count - 1, Vertices.Count - 2)
            For i As Integer = 0 To last
                list.Add(Piece.FromBulge(GetPoint3dAt(i), GetPoint3dAt((i + 1) Mod Vertices.Count), Bulges(i)))
            Next
            Return list
        End Function

        Friend Overrides Sub WriteProperties(ByVal props As List(Of String))
            MyBase.WriteProperties(props)
            props.Add("vertices=" & String.Join(";", Vertices.Select(Function(v) Num(v.X) & "," & Num(v.Y))))
            If Bulges.Any(Function(b) b <> 0) Then props.Add("bulges=" & String.Join(";", Bulges.Select(AddressOf Num)))
            If Closed Then props.Add("closed=1")
            If Elevation <> 0 Then props.Add("elevation=" & Num(Elevation))
        End Sub

        Friend Overrides Function ReadProperty(ByVal key As String, ByVal value As String) As Boolean
            Select Case key
                Case "vertices"
                    For Each v As String In value.Split(";"c)
                        Dim p As Point3d = ParsePoint(v)
                        AddVertexAt(Vertices.Count, New Point2d(p.X, p.Y), 0, 0, 0)
                    Next
                Case "bulges"
                    Dim values As String() = value.Split(";"c)
                    For i As Integer = 0 To values.Length - 1
                        Bulges(i) = Double.Parse(values(i), CultureInfo.InvariantCulture)
                    Next
                Case "closed" : Closed = value = "1"
                Case "elevation" : Elevation = Double.Parse(value, CultureInfo.InvariantCulture)
                Case Else : Return MyBase.ReadProperty(key, value)
            End Select
            Return True
        End Function
    End Class

    ''' <summary>A curve of straight segments through its points: the 2D and 3D polylines, and the
    ''' spline and helix taken through their fit points.</summary>
    Public MustInherit Class PointCurve
        Inherits Curve
        Friend ReadOnly Property Points As New List(Of Point3d)
        Public Property Closed As Boolean

        Public Overrides Function Clone() As Object
            Dim copy As PointCurve = CType(MyBase.Clone(), PointCurve)
            copy._Points = New List(Of Point3d)(Points)
            Return copy
        End Function

        Public Overrides Sub TransformBy(ByVal transform As Matrix3d)
            For i As Integer = 0 To Points.Count - 1
                Points(i) = Points(i).TransformBy(transform)
            Next
        End Sub

        Public Overrides Property StartPoint As Point3d
            Get
                Return Points(0)
            End Get
            Set(ByVal value As Point3d)
            End Set
        End Property

        Public Overrides Property EndPoint As Point3d
            Get
                Return If(Closed, Points(0), Points(Points.Count - 1))
            End Get
            Set(ByVal value As Point3d)
            End Set
        End Property

        Friend Overrides Function Pieces() As IEnumerable(Of Piece)
            Dim count As Integer = If(Closed, Points.Count, Points.Count - 1)
            Return Enumerable.Range(0, count).Select(Function(i) Piece.Straight(Points(i), Points((i + 1) Mod Points.Count)))
        End Function

        Friend Overrides Sub WriteProperties(ByVal props As List(Of String))
            MyBase.WriteProperties(props)
            props.Add("points=" & String.Join(";", Points.Select(AddressOf Pt)))
            If Closed Then props.Add("closed=1")
        End Sub

        Friend Overrides Function ReadProperty(ByVal key As String, ByVal value As String) As Boolean
            Select Case key
                Case "points" : Points.AddRange(value.Split(";"c).Select(AddressOf ParsePoint))
                Case "closed" : Closed = value = "1"
                Case Else : Return MyBase.ReadProperty(key, value)
            End Select
            Return True
        End Function
    End Class

    Public Class Polyline2d
        Inherits PointCurve
        Public Overrides ReadOnly Property DxfName As String = "POLYLINE"
    End Class

    ''' <summary>Its DXF name is the 2D polyline's; the drawing file calls it POLYLINE3D.</summary>
    Public Class Polyline3d
        Inherits PointCurve
        Public Overrides ReadOnly Property DxfName As String = "POLYLINE"

        Public ReadOnly Property Length As Double
            Get
                Return PiecesLength()
            End Get
        End Property

        Friend Overrides ReadOnly Property FileName As String
            Get
                Return "POLYLINE3D"
            End Get
        End Property
    End Class

    Public Class Spline
        Inherits PointCurve
        Public Overrides ReadOnly Property DxfName As String = "SPLINE"
    End Class

    Public Class Helix
        Inherits Spline
        Public Overrides ReadOnly Property DxfName As String = "HELIX"

        Public ReadOnly Property TotalLength As Double
            Get
                ' This is the sum of the straight segments between the points, not the length
                ' along the helix's turns that AutoCAD's TotalLength reports.
                Return PiecesLength()
            End Get
        End Property
    End Class

    ''' <summary>A leader, taken through its vertices.</summary>
    Public Class Leader
        Inherits PointCurve
        Public Overrides ReadOnly Property DxfName As String = "LEADER"
    End Class

    ''' <summary>Unbounded beyond its second point (Ray), or both ways (Xline).</summary>
    Public Class Ray
        Inherits Curve
        Public Property BasePoint As Point3d
        Public Property SecondPoint As Point3d

        Public Overrides ReadOnly Property DxfName As String = "RAY"

        Public Overrides Sub TransformBy(ByVal transform As Matrix3d)
            BasePoint = BasePoint.TransformBy(transform)
            SecondPoint = SecondPoint.TransformBy(transform)
        End Sub

        Public Overrides Property StartPoint As Point3d
            Get
                Return BasePoint
            End Get
            Set(ByVal value As Point3d)
                BasePoint = value
            End Set
        End Property

        Friend Overrides Function Pieces() As IEnumerable(Of Piece)
            Dim p As Piece = Piece.Straight(BasePoint, SecondPoint)
            p.UnboundedEnd = True
            p.UnboundedStart = TypeOf Me Is Xline
            Return {p}
        End Function

        Friend Overrides Sub WriteProperties(ByVal props As List(Of String))
            MyBase.WriteProperties(props)
            props.Add("base=" & Pt(BasePoint))
            props.Add("second=" & Pt(SecondPoint))
        End Sub

        Friend Overrides Function ReadProperty(ByVal key As String, ByVal value As String) As Boolean
            Select Case key
                Case "base" : BasePoint = ParsePoint(value)
                Case "second" : SecondPoint = ParsePoint(value)
                Case Else : Return MyBase.ReadProperty(key, value)
            End Select
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Here Xline derives from Ray, so a TypeOf test for Ray also accepts an Xline; in AutoCAD both
    ''' classes derive directly from Curve.
    ''' </summary>
    Public Class Xline
        Inherits Ray
        Public Overrides ReadOnly Property DxfName As String = "XLINE"
    End Class

End Namespace

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Class DBPoint
        Inherits Entity
        Public Property Position As Point3d

        Public Sub New()
        End Sub

        Public Sub New(ByVal position As Point3d)
            Me.Position = position
        End Sub

        Public Overrides ReadOnly Property DxfName As String = "POINT"

        Public Overrides Sub TransformBy(ByVal transform As Matrix3d)
            Position = Position.TransformBy(transform)
        End Sub

        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Return {Position}
        End Function

        Friend Overrides Function PickPoint() As Point3d
            Return Position
        End Function

        Friend Overrides Sub WriteProperties(ByVal props As List(Of String))
            MyBase.WriteProperties(props)
            props.Add("position=" & Pt(Position))
        End Sub

        Friend Overrides Function ReadProperty(ByVal key As String, ByVal value As String) As Boolean
            If key <> "position" Then Return MyBase.ReadProperty(key, value)
            Position = ParsePoint(value)
            Return True
        End Function
    End Class

End Namespace
