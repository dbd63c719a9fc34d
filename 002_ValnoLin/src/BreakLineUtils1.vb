' Runs a loop in which the user picks a curve and then a point, and passes both to a native
' AutoCAD command through the acedCmd export so the curve is broken there. BreakAtIntersection
' drives the prompts. It changes the system variable named by the OSMODE resource for the point
' pick and restores it on every exit path. Any exception goes to Message, while
' BreakAtMultiIntersection only prints a notice.
Imports System.Dynamic
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Public Class BreakLineUtils1
    ''' <summary>
    ''' P/Invoke binding to acad.exe's acedCmd, which takes a pointer to an unmanaged result-buffer
    ''' chain holding a command and its inputs; the Cdecl convention must match the native export.
    ''' </summary>
    <DllImport("acad.exe", CharSet:=CharSet.Ansi, _
        CallingConvention:=CallingConvention.Cdecl, EntryPoint:="acedCmd")> _
    Private Shared Function acedCmd(ByVal vlist As IntPtr) As Integer
    End Function

    <CommandMethod("PXC_BI")> _
    Public Sub BreakAtIntersection()
        Try
            Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            'Request objects to be selected
            Dim breakoptions As New PromptEntityOptions(My.Resources.MSGBreakAtIntersection)
            breakoptions.SetRejectMessage(My.Resources.MSGRejectMessage)
            ' Only these curve types pass the entity prompt, and the True argument also admits
            ' classes derived from them; other picks get the reject message.
            breakoptions.AddAllowedClass(GetType(Line), True)
            breakoptions.AddAllowedClass(GetType(Arc), True)
            breakoptions.AddAllowedClass(GetType(Circle), True)
            breakoptions.AddAllowedClass(GetType(Ellipse), True)
            breakoptions.AddAllowedClass(GetType(Polyline), True)
            breakoptions.AddAllowedClass(GetType(Polyline3d), True)
            breakoptions.AddAllowedClass(GetType(Ray), True)
            breakoptions.AddAllowedClass(GetType(Xline), True)
            breakoptions.AddAllowedClass(GetType(Spline), True)
            breakoptions.AddAllowedClass(GetType(Helix), True)
            breakoptions.AllowNone = True
            Dim breakResult As PromptEntityResult = Nothing
            ' Each pass picks one entity and one point. Enter at the entity prompt (allowed by
            ' AllowNone, giving status None) ends the loop, and cancelling leaves the command.
            Do
                breakResult = ed.GetEntity(breakoptions)
                If breakResult.Status = PromptStatus.Cancel Then
                    ed.WriteMessage(My.Resources.MSGbreakoperationcancelled)
                    Exit Sub
                ElseIf breakResult.Status = PromptStatus.OK Then
                    Dim secondPointoption As New PromptPointOptions(" ")
                    secondPointoption.AllowNone = True
                    secondPointoption.Message = My.Resources.mgspickfirstpoint
                    ' DirectCast unboxes the stored value only as Short, so the variable must hold
                    ' a Short or this throws; the value is widened to Integer for the later
                    ' restores.
                    Dim savedOsmode As Integer = DirectCast(Application.GetSystemVariable(My.Resources.OSMODE), Short)
                    Call Application.SetSystemVariable(My.Resources.OSMODE, 32)
                    Dim secondPointInput As PromptPointResult = ed.GetPoint(secondPointoption)
                    If secondPointInput.Status = PromptStatus.Cancel Then
                        ed.WriteMessage(My.Resources.MSGbreakoperationcancelled)
                        Call Application.SetSystemVariable(My.Resources.OSMODE, savedOsmode)
                        Exit Sub
                    ElseIf secondPointInput.Status = PromptStatus.OK Then
                        Dim secondPoint As Point3d = secondPointInput.Value
                        Dim trans As Transaction = _
                            Application.DocumentManager.MdiActiveDocument. _
                            Database.TransactionManager.StartTransaction()
                        Try
                            ' The entity is opened only for read, and only its ObjectId is used,
                            ' which equals breakResult.ObjectId.
                            Dim acEnt As Entity = _
                                DirectCast( _
                                trans.GetObject(breakResult.ObjectId, OpenMode.ForRead), Entity)
                            Dim entId As ObjectId = acEnt.ObjectId
                            ' Cleared to 0 before the native command runs, so the value set for
                            ' the pick is not in force while the command consumes the point.
                            Application.SetSystemVariable(My.Resources.OSMODE, 0)
                            ' The buffer is read in order: the command text from the Breaking
                            ' resource, then the entity id, then the picked point as the command's
                            ' inputs.
                            Dim resbuf As ResultBuffer = New ResultBuffer()
                            resbuf.Add(New TypedValue(LispDataType.Text, _
                                My.Resources.Breaking))
                            resbuf.Add(New TypedValue(LispDataType.ObjectId, entId))
                            resbuf.Add(New TypedValue(LispDataType.Point3d, secondPoint))
                            acedCmd(resbuf.UnmanagedObject)
                            resbuf.Dispose()
                            Call Application.SetSystemVariable(My.Resources.CMDECHO, 1)
                        Finally
                            ' The user's snap setting is put back and Commit runs even when the
                            ' break throws, before the exception reaches the outer Catch.
                            Call _
                                Application.SetSystemVariable(My.Resources.OSMODE, savedOsmode)
                            trans.Commit()
                            trans.Dispose()
                        End Try
                    Else
                        ' Enter at the point prompt gives status None, so the break is skipped
                        ' after the variable is restored; the entity status is still OK, so the
                        ' loop asks for another entity.
                        Call Application.SetSystemVariable(My.Resources.OSMODE, savedOsmode)
                    End If
                End If
            Loop While breakResult.Status = PromptStatus.OK
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethod("PXC_BMI")> _
    Public Sub BreakAtMultiIntersection()
        Try
            Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            ed.WriteMessage(My.Resources.ComingSoon)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the full exception text, including the stack trace; the empty Catch keeps a failure to
    ''' show the box from raising a new exception inside an error handler.
    ''' </summary>
    Public Shared Sub Message(ByVal ex As System.Exception)
        Try
            System.Windows.Forms.MessageBox.Show(ex.ToString(), My.Resources.BreakAtIntersectionFailure, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand)
        Catch
        End Try
    End Sub
End Class
