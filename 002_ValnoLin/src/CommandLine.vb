''' <summary>
''' Runs one of the host's own commands at once, through acad.exe's acedCmd, from its name and the
''' answers to its prompts.
''' </summary>
Public Class CommandLine

    <System.Runtime.InteropServices.DllImport("acad.exe", CallingConvention:=System.Runtime.InteropServices.CallingConvention.Cdecl)>
    Private Shared Function acedCmd(ByVal vlist As IntPtr) As Integer
    End Function

    ''' <summary>When True, Point3d arguments are taken as world coordinates and sent in the current UCS.</summary>
    Public Shared Property TransformToUcs As Boolean

    ''' <summary>Each argument becomes one typed value: text, real, 16-bit integer, point or
    ''' entity; "" is Enter.</summary>
    Public Shared Sub Command(ByVal ParamArray args() As Object)
        Dim rb As New Autodesk.AutoCAD.DatabaseServices.ResultBuffer()
        For Each arg As Object In args
            If TypeOf arg Is Autodesk.AutoCAD.Geometry.Point3d Then
                Dim pt As Autodesk.AutoCAD.Geometry.Point3d = arg
                If TransformToUcs Then pt = pt.TransformBy(Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.CurrentUserCoordinateSystem.Inverse())
                rb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.Runtime.LispDataType.Point3d, pt))
            ElseIf TypeOf arg Is Autodesk.AutoCAD.DatabaseServices.ObjectId Then
                rb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.Runtime.LispDataType.ObjectId, arg))
            ElseIf TypeOf arg Is Double OrElse TypeOf arg Is Single Then
                rb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.Runtime.LispDataType.Real, CDbl(arg)))
            ElseIf TypeOf arg Is Short OrElse TypeOf arg Is Integer OrElse TypeOf arg Is Long Then
                rb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.Runtime.LispDataType.Int16, CShort(arg)))
            Else
                rb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.Runtime.LispDataType.Text, CStr(arg)))
            End If
        Next
        acedCmd(rb.UnmanagedObject)
    End Sub

End Class
