' Holds shared helpers for an AutoCAD plug-in: plane geometry on Point3d values, degree/radian
' conversion, screen-corner points, and conversion between the current UCS and WCS. GetCurDwg and
' IsPaperSpace feed GetUcsMatrix, whose matrix Ucs2Wcs applies directly and Wcs2Ucs applies
' inverted. The module also keeps public fields that every caller shares: the WCS axis constants,
' dVal and polyids.
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.Geometry

Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices

Public Module CustF

    Public Function PolarPoint(ByVal basepoint As Point3d, _
                               ByVal angle As Double, _
                               ByVal distance As Double) As Point3d
        ' Moves along the angle in radians from +X in the XY plane and keeps Z; base (1,1,5),
        ' angle π/2, distance 2 gives (1,3,5).
        Dim x As Double = basepoint.X + (distance * Math.Cos(angle))
        Dim y As Double = basepoint.Y + (distance * Math.Sin(angle))
        Dim z As Double = basepoint.Z
        Return New Point3d(x, y, z)
    End Function


    '* 角度与弧度的转换函数
    '角度转弧度
    Public Function Deg2Rad(ByVal degAng As Double) As Double
        ' For example, 180 gives π and 90 gives π/2.
        Return Math.PI * (degAng / 180)
    End Function
    '* 弧度转角度
    Public Function Rad2Deg(ByVal radAng As Double) As Double
        Return radAng * 180 / Math.PI
    End Function


    '* 计算任意两点（线段）与当前 UCS 坐标系 XAxis 之间的夹角
    Public Function AngleFromX(ByVal pt1 As Point3d, ByVal pt2 As Point3d, ByVal ed As Editor) As Double
        '抓取当前 UCS 坐标系
        Dim Mx As Matrix3d = ed.CurrentUserCoordinateSystem
        ' The UCS matrix's coordinate system supplies the origin and axes of the plane that the
        ' segment direction is measured on.
        Dim Cr As CoordinateSystem3d = Mx.CoordinateSystem3d
        '以当前 UCS 坐标系设置一平面对象
        Dim Pl As Plane = New Plane(Cr.Origin, Cr.Xaxis, Cr.Yaxis)
        '以 pt1、pt2 设置一向量
        Dim Ve As Vector3d = pt2 - pt1
        '计算输入点与 UCS XAxis 之间的夹角
        Dim Ag As Double = Ve.AngleOnPlane(Pl)
        ' AngleOnPlane measures from the plane's X axis, so the result runs from 0 up to 2π,
        ' unlike Angle's Atan2 range.
        Return Ag
    End Function

    Public Function Polar(ByVal ptBase As Point3d, _
                               ByVal angle As Double, _
                               ByVal distance As Double) As Point3d
        ' Gives the same result as PolarPoint; getScreenPoints builds its corners with this one.
        Dim x As Double = ptBase.X + (distance * Math.Cos(angle))
        Dim y As Double = ptBase.Y + (distance * Math.Sin(angle))
        Dim z As Double = ptBase.Z
        Return New Point3d(x, y, z)
    End Function

    Public Function Distance(ByVal pt1 As Point3d, ByVal pt2 As Point3d) As Double
        ' Ignores Z, so only the XY projection of the two points is measured.
        Dim dx As Double = pt2.X - pt1.X
        Dim dy As Double = pt2.Y - pt1.Y
        Dim dist As Double = Math.Sqrt((dx ^ 2) + (dy ^ 2))
        Return dist
    End Function

    Public Function Angle(ByVal pt1 As Point3d, ByVal pt2 As Point3d) As Double
        Dim dx As Double = pt2.X - pt1.X
        Dim dy As Double = pt2.Y - pt1.Y
        ' Atan2 returns a value in (-π, π]; two identical points give 0.
        Dim ang As Double = Math.Atan2(dy, dx)
        Return ang
    End Function

    Public Function getScreenPoints(ByVal ctr As Point3d) As Point3dCollection
        Dim returnPts As New Point3dCollection
        Dim ScreenMin As Point3d = CType(Application.GetSystemVariable("VSMIN"), Point3d)
        Dim ScreenMax As Point3d = CType(Application.GetSystemVariable("VSMAX"), Point3d)
        Dim ScreenH As Double = DirectCast(Application.GetSystemVariable("SCREENH"), Double)
        Dim ScreenHalfH As Double = ScreenH / 2
        ' The ratio of half of SCREENH to the VSMIN–VSMAX height scales the diagonal. With a Y
        ' span of 100, a diagonal of 141.42 and SCREENH 50, it gives 0.25 and a radius of 35.36.
        Dim scaleFact As Double = ScreenHalfH / (ScreenMax.Y - ScreenMin.Y)
        Dim radius As Double = scaleFact * Distance(ScreenMax, ScreenMin)

        'deriving the angle from lleft corner to urc
        Dim rad_angle As Double = Angle(ScreenMin, ScreenMax)

        ' The four angles reflect the min-to-max diagonal angle about both axes, giving a
        ' rectangle centred on ctr; for a square span they are π/4, 3π/4, 5π/4 and 7π/4.
        Dim urcPt As Point3d = ValnoLin.Polar(ctr, rad_angle, radius)
        Dim ulcPt As Point3d = ValnoLin.Polar(ctr, Math.PI - rad_angle, radius)
        Dim llcPt As Point3d = ValnoLin.Polar(ctr, Math.PI + rad_angle, radius)
        Dim lrcPt As Point3d = ValnoLin.Polar(ctr, (Math.PI * 2) - rad_angle, radius)
        ' Corners are added counterclockwise, starting at upper right, so callers can rely on this
        ' order.
        returnPts.Add(urcPt) 'urc
        returnPts.Add(ulcPt) 'ulc
        returnPts.Add(llcPt) 'llc
        returnPts.Add(lrcPt) 'lrc
        Return returnPts
    End Function

    '==================================================================================================
    ' 下面是网上发布的角度计算方法，此方法能综合考虑角度起点和方向。
    '==================================================================================================
    Private Function AngleDifference(ByVal e As Double, ByVal s As Double) As Double
        Dim x As Double
        ' Wraps s - e into about one turn: with e = 6.183 and s = 0.1, the first branch gives 0.2,
        ' not -6.083.
        If e > s + Math.PI Then
            x = s + Math.PI + Math.PI - e
        ElseIf s > e + Math.PI Then
            x = s - e - Math.PI - Math.PI
        Else
            x = s - e
        End If
        Return x
    End Function
    '返回当前编辑的Database对象
    Public Function GetCurDwg() As Database
        GetCurDwg = Application.DocumentManager.MdiActiveDocument.Database
    End Function

    '获得当前Database中当前视口所在的图空间是否为图纸空间
    Public Function IsPaperSpace(ByVal db As Database) As Boolean
        ' Returns True only when layouts are active and the current viewport is the paper-space
        ' viewport itself, not a floating model viewport.
        If db.TileMode Then Return False
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        If db.PaperSpaceVportId = ed.CurrentViewportObjectId Then Return True
        Return False
    End Function

    '获得用户坐标系到世界坐标系的变换矩阵
    Public Function GetUcsMatrix(ByVal db As Database) As Matrix3d
        '获得当前坐标系Origan, XAxis, YAxis, ZAxis
        Dim origin As Point3d, xAxis, yAxis, zAxis As Vector3d
        '判断视口所在图空间是否为模型空间
        If IsPaperSpace(db) Then   '视口所在模型空间不是模型空间，即在图纸空间
            ' Paper space keeps its own UCS in the PUCS* variables, so those replace the
            ' model-space UCS* values.
            origin = db.Pucsorg
            xAxis = db.Pucsxdir
            yAxis = db.Pucsydir
        Else
            origin = db.Ucsorg
            xAxis = db.Ucsxdir
            yAxis = db.Ucsydir
        End If
        ' The Z axis comes from X cross Y, which gives a right-handed frame when the stored axes
        ' are orthogonal unit vectors.
        zAxis = xAxis.CrossProduct(yAxis)
        '将世界坐标系下的原点、X、Y、Z转化为用户坐标系下
        Return Matrix3d.AlignCoordinateSystem(kOrigin, _
                       kXAxis, kYAxis, kZAxis, origin, xAxis, yAxis, zAxis)
    End Function

    Public Function Ucs2Wcs(ByVal pt As Point3d) As Point3d
        ' The matrix aligns WCS to the UCS frame, so applying it maps UCS coordinates to WCS.
        Dim mx As Matrix3d = GetUcsMatrix(GetCurDwg)
        Return pt.TransformBy(mx)
    End Function

    Public Function Wcs2Ucs(ByVal pt As Point3d) As Point3d
        ' The inverse maps the other way, from WCS back to UCS coordinates.
        Dim mx As Matrix3d = GetUcsMatrix(GetCurDwg).Inverse
        Return pt.TransformBy(mx)
    End Function

    Public dVal As Double = 0.2

    ''' <summary>
    ''' WCS（世界坐标系）的原点
    ''' </summary>
    Public ReadOnly kOrigin As New Point3d(0.0, 0.0, 0.0)
    ''' <summary>
    ''' WCS中X轴单位坐标
    ''' </summary>
    Public ReadOnly kXAxis As New Vector3d(1.0, 0.0, 0.0)
    ''' <summary>
    ''' WCS中Y轴单位坐标
    ''' </summary>
    Public ReadOnly kYAxis As New Vector3d(0.0, 1.0, 0.0)
    ''' <summary>
    ''' WCS中Z轴单位坐标
    ''' </summary>
    Public ReadOnly kZAxis As New Vector3d(0.0, 0.0, 1.0)

    ''' <summary>
    ''' A single collection kept for the life of the module and shared by all callers; nothing here
    ''' clears it.
    ''' </summary>
    Public polyids As New ObjectIdCollection

End Module
