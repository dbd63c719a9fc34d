' Part of the AutoCAD stand-in: Autodesk.AutoCAD.Geometry, points, vectors, planes and 4x4
' matrices doing the real arithmetic.
Namespace Autodesk.AutoCAD.Geometry

    Public Structure Vector3d
        Public ReadOnly X As Double, Y As Double, Z As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub

        Public Shared ReadOnly Property XAxis As Vector3d = New Vector3d(1, 0, 0)
        Public Shared ReadOnly Property YAxis As Vector3d = New Vector3d(0, 1, 0)
        Public Shared ReadOnly Property ZAxis As Vector3d = New Vector3d(0, 0, 1)

        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt(X * X + Y * Y + Z * Z)
            End Get
        End Property

        Public Function GetNormal() As Vector3d
            Dim l As Double = Length
            Return If(l = 0, Me, New Vector3d(X / l, Y / l, Z / l))
        End Function

        Public Function DotProduct(ByVal v As Vector3d) As Double
            Return X * v.X + Y * v.Y + Z * v.Z
        End Function

        Public Function CrossProduct(ByVal v As Vector3d) As Vector3d
            Return New Vector3d(Y * v.Z - Z * v.Y, Z * v.X - X * v.Z, X * v.Y - Y * v.X)
        End Function

        ''' <summary>The angle in the plane, from the plane's X axis, 0 up to 2π.</summary>
        Public Function AngleOnPlane(ByVal plane As Plane) As Double
            Dim cs As CoordinateSystem3d = plane.CoordinateSystem
            Dim a As Double = Math.Atan2(DotProduct(cs.Yaxis), DotProduct(cs.Xaxis))
            Return If(a < 0, a + 2 * Math.PI, a)
        End Function

        Public Function TransformBy(ByVal m As Matrix3d) As Vector3d
            Return m.Apply(X, Y, Z, 0).AsVector()
        End Function

        Public Shared Operator +(ByVal a As Vector3d, ByVal b As Vector3d) As Vector3d
            Return New Vector3d(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
        End Operator

        Public Shared Operator -(ByVal a As Vector3d, ByVal b As Vector3d) As Vector3d
            Return New Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
        End Operator

        Public Shared Operator -(ByVal a As Vector3d) As Vector3d
            Return New Vector3d(-a.X, -a.Y, -a.Z)
        End Operator

        Public Shared Operator *(ByVal a As Vector3d, ByVal f As Double) As Vector3d
            Return New Vector3d(a.X * f, a.Y * f, a.Z * f)
        End Operator

        Public Shared Operator *(ByVal f As Double, ByVal a As Vector3d) As Vector3d
            Return a * f
        End Operator

        Public Overrides Function ToString() As String
            Return Point3d.Format(X, Y, Z)
        End Function
    End Structure

    Public Structure Point3d
        Public ReadOnly X As Double, Y As Double, Z As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub

        Public Shared ReadOnly Property Origin As Point3d = New Point3d(0, 0, 0)

        Public Function GetVectorTo(ByVal p As Point3d) As Vector3d
            Return p - Me
        End Function

        Public Function DistanceTo(ByVal p As Point3d) As Double
            Return (p - Me).Length
        End Function

        Public Function TransformBy(ByVal m As Matrix3d) As Point3d
            Dim r As Quad = m.Apply(X, Y, Z, 1)
            Return New Point3d(r.A, r.B, r.C)
        End Function

        Public Function GetAsVector() As Vector3d
            Return New Vector3d(X, Y, Z)
        End Function

        Public Shared Operator -(ByVal a As Point3d, ByVal b As Point3d) As Vector3d
            Return New Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
        End Operator

        Public Shared Operator +(ByVal a As Point3d, ByVal v As Vector3d) As Point3d
            Return New Point3d(a.X + v.X, a.Y + v.Y, a.Z + v.Z)
        End Operator

        Public Shared Operator -(ByVal a As Point3d, ByVal v As Vector3d) As Point3d
            Return New Point3d(a.X - v.X, a.Y - v.Y, a.Z - v.Z)
        End Operator

        Public Shared Operator =(ByVal a As Point3d, ByVal b As Point3d) As Boolean
            Return a.IsEqualTo(b)
        End Operator

        Public Shared Operator <>(ByVal a As Point3d, ByVal b As Point3d) As Boolean
            Return Not a.IsEqualTo(b)
        End Operator

        ''' <summary>
        ''' This stub compares against a fixed distance of 1e-10. AutoCAD's IsEqualTo, and the = and
        ''' &lt;&gt; operators built on it, use the changeable Tolerance.Global instead, so changing
        ''' that global tolerance has no effect here.
        ''' </summary>
        Public Function IsEqualTo(ByVal p As Point3d) As Boolean
            Return DistanceTo(p) <= 0.0000000001
        End Function

        ''' <summary>AutoCAD's form, "(x,y,z)".</summary>
        Public Overrides Function ToString() As String
            Return Format(X, Y, Z)
        End Function

        Friend Shared Function Format(ByVal x As Double, ByVal y As Double, ByVal z As Double) As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0},{1},{2})", x, y, z)
        End Function
    End Structure

    Public Class Point3dCollection
        Inherits Collections.ObjectModel.Collection(Of Point3d)
    End Class

    Public Structure CoordinateSystem3d
        Public ReadOnly Origin As Point3d, Xaxis As Vector3d, Yaxis As Vector3d, Zaxis As Vector3d

        Public Sub New(ByVal origin As Point3d, ByVal xAxis As Vector3d, ByVal yAxis As Vector3d)
            Me.Origin = origin : Me.Xaxis = xAxis : Me.Yaxis = yAxis : Zaxis = xAxis.CrossProduct(yAxis)
        End Sub
    End Structure

    Public Class Plane
        Public ReadOnly Property CoordinateSystem As CoordinateSystem3d

        Public Sub New(ByVal origin As Point3d, ByVal uAxis As Vector3d, ByVal vAxis As Vector3d)
            Dim x As Vector3d = uAxis.GetNormal()
            Dim n As Vector3d = uAxis.CrossProduct(vAxis).GetNormal()
            CoordinateSystem = New CoordinateSystem3d(origin, x, n.CrossProduct(x))
        End Sub
    End Class

    Public Structure Scale3d
        Public ReadOnly X As Double, Y As Double, Z As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
    End Structure

    Public Structure Quad
        Public A, B, C, D As Double

        Public Function AsVector() As Vector3d
            Return New Vector3d(A, B, C)
        End Function
    End Structure

    ''' <summary>A 4x4 matrix acting on column vectors, as AutoCAD's.</summary>
    Public Structure Matrix3d
        Private ReadOnly m As Double(,)

        Private Sub New(ByVal values As Double(,))
            m = values
        End Sub

        Private ReadOnly Property Cells As Double(,)
            Get
                If m Is Nothing Then Return New Double(,) {{1, 0, 0, 0}, {0, 1, 0, 0}, {0, 0, 1, 0}, {0, 0, 0, 1}}
                Return m
            End Get
        End Property

        Public Shared ReadOnly Property Identity As Matrix3d
            Get
                Return New Matrix3d(Nothing)
            End Get
        End Property

        Public Function Apply(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal w As Double) As Quad
            Dim c As Double(,) = Cells
            Dim r As New Quad
            r.A = c(0, 0) * x + c(0, 1) * y + c(0, 2) * z + c(0, 3) * w
            r.B = c(1, 0) * x + c(1, 1) * y + c(1, 2) * z + c(1, 3) * w
            r.C = c(2, 0) * x + c(2, 1) * y + c(2, 2) * z + c(2, 3) * w
            r.D = w
            Return r
        End Function

        Public Shared Operator *(ByVal a As Matrix3d, ByVal b As Matrix3d) As Matrix3d
            Dim p As Double(,) = a.Cells, q As Double(,) = b.Cells, r(3, 3) As Double
            For i As Integer = 0 To 3
                For j As Integer = 0 To 3
                    For k As Integer = 0 To 3
                        r(i, j) += p(i, k) * q(k, j)
                    Next
                Next
            Next
            Return New Matrix3d(r)
        End Operator

        Friend Shared Function FromCells(ByVal cells As Double(,)) As Matrix3d
            Return New Matrix3d(cells)
        End Function

        Public Shared Function Displacement(ByVal vector As Vector3d) As Matrix3d
            Return New Matrix3d(New Double(,) {{1, 0, 0, vector.X}, {0, 1, 0, vector.Y}, {0, 0, 1, vector.Z}, {0, 0, 0, 1}})
        End Function

        ''' <summary>Turns by the angle (radians, right-handed) about the axis through the centre.</summary>
        Public Shared Function Rotation(ByVal angle As Double, ByVal axis As Vector3d, ByVal center As Point3d) As Matrix3d
            Dim u As Vector3d = axis.GetNormal()
            Dim c As Double = Math.Cos(angle), s As Double = Math.Sin(angle), t As Double = 1 - c
            Dim r As New Matrix3d(New Double(,) {
                {t * u.X * u.X + c, t * u.X * u.Y - s * u.Z, t * u.X * u.Z + s * u.Y, 0},
                {t * u.X * u.Y + s * u.Z, t * u.Y * u.Y + c, t * u.Y * u.Z - s * u.X, 0},
                {t * u.X * u.Z - s * u.Y, t * u.Y * u.Z + s * u.X, t * u.Z * u.Z + c, 0},
                {0, 0, 0, 1}})
            Return Displacement(center.GetAsVector()) * r * Displacement(-center.GetAsVector())
        End Function

        Public Overrides Function ToString() As String
            Dim c As Double(,) = Cells
            Return "(" & String.Join(",", Enumerable.Range(0, 4).Select(Function(i) "(" & String.Join(",", Enumerable.Range(0, 4).Select(Function(j) c(i, j).ToString(Globalization.CultureInfo.InvariantCulture))) & ")")) & ")"
        End Function

        ''' <summary>The matrix taking the frame's coordinates to world coordinates.</summary>
        Private Shared Function FromFrame(ByVal o As Point3d, ByVal x As Vector3d, ByVal y As Vector3d, ByVal z As Vector3d) As Matrix3d
            Return New Matrix3d(New Double(,) {{x.X, y.X, z.X, o.X}, {x.Y, y.Y, z.Y, o.Y}, {x.Z, y.Z, z.Z, o.Z}, {0, 0, 0, 1}})
        End Function

        Public Shared Function AlignCoordinateSystem(ByVal fromOrigin As Point3d, ByVal fromXAxis As Vector3d, ByVal fromYAxis As Vector3d, ByVal fromZAxis As Vector3d,
                                                     ByVal toOrigin As Point3d, ByVal toXAxis As Vector3d, ByVal toYAxis As Vector3d, ByVal toZAxis As Vector3d) As Matrix3d
            Return FromFrame(toOrigin, toXAxis, toYAxis, toZAxis) * FromFrame(fromOrigin, fromXAxis, fromYAxis, fromZAxis).Inverse()
        End Function

        Public ReadOnly Property CoordinateSystem3d As CoordinateSystem3d
            Get
                Dim c As Double(,) = Cells
                Return New CoordinateSystem3d(New Point3d(c(0, 3), c(1, 3), c(2, 3)), New Vector3d(c(0, 0), c(1, 0), c(2, 0)), New Vector3d(c(0, 1), c(1, 1), c(2, 1)))
            End Get
        End Property

        ''' <summary>Gauss-Jordan elimination with partial pivoting.</summary>
        Public Function Inverse() As Matrix3d
            Dim a(3, 7) As Double, c As Double(,) = Cells
            For i As Integer = 0 To 3
                For j As Integer = 0 To 3
                    a(i, j) = c(i, j)
                Next
                a(i, 4 + i) = 1
            Next
            For col As Integer = 0 To 3
                Dim pivot As Integer = col
                For r As Integer = col + 1 To 3
                    If Math.Abs(a(r, col)) > Math.Abs(a(pivot, col)) Then pivot = r
                Next
                If Math.Abs(a(pivot, col)) < 1.0E-300 Then Throw New Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidInput)
                For j As Integer = 0 To 7
                    Dim t As Double = a(col, j) : a(col, j) = a(pivot, j) : a(pivot, j) = t
                Next
                Dim d As Double = a(col, col)
                For j As Integer = 0 To 7
                    a(col, j) /= d
                Next
                For r As Integer = 0 To 3
                    If r <> col AndAlso a(r, col) <> 0 Then
                        Dim f As Double = a(r, col)
                        For j As Integer = 0 To 7
                            a(r, j) -= f * a(col, j)
                        Next
                    End If
                Next
            Next
            Dim inv(3, 3) As Double
            For i As Integer = 0 To 3
                For j As Integer = 0 To 3
                    inv(i, j) = a(i, 4 + j)
                Next
            Next
            Return New Matrix3d(inv)
        End Function
    End Structure

End Namespace

Namespace Autodesk.AutoCAD.Geometry

    Public Structure Point2d
        Public ReadOnly X As Double, Y As Double

        Public Sub New(ByVal x As Double, ByVal y As Double)
            Me.X = x : Me.Y = y
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0},{1})", X, Y)
        End Function
    End Structure

    ''' <summary>The segment from StartPoint (parameter 0) to EndPoint (parameter 1).</summary>
    Public Class LineSegment3d
        Public ReadOnly Property StartPoint As Point3d
        Public ReadOnly Property EndPoint As Point3d

        Public Sub New(ByVal startPoint As Point3d, ByVal endPoint As Point3d)
            Me.StartPoint = startPoint
            Me.EndPoint = endPoint
        End Sub

        Public ReadOnly Property Length As Double
            Get
                Return StartPoint.DistanceTo(EndPoint)
            End Get
        End Property

        Public ReadOnly Property MidPoint As Point3d
            Get
                Return EvaluatePoint(0.5)
            End Get
        End Property

        Public Function EvaluatePoint(ByVal parameter As Double) As Point3d
            Return StartPoint + (EndPoint - StartPoint) * parameter
        End Function
    End Class

End Namespace
