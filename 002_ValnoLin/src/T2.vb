' AutoCAD commands that edit single Line entities. They reverse a line, mark its direction, join
' two lines into one, move one end onto the projection of a picked point, and push one or both
' ends outward by a remembered distance. Two diagnostic commands show a circle's radius or list a
' picked entity. Every editing command reads the active document's editor, asks for input in a
' prompt loop, and makes its change inside a transaction that is committed only after all input is
' valid. Any exception goes to Message. The two Shared distance fields keep the last entered value
' between runs, so it can be offered as the prompt default.
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports System.Windows.Forms
Imports Msg = ValnoLin.a
Imports Cf = ValnoLin.CustF
Imports ACAD = Autodesk.AutoCAD.ApplicationServices.Application

Public Class T2
    ''' <summary>
    ''' Last distance entered in PXC_X2, offered as the default on the next run; as a Shared Double
    ''' it starts at 0 until the command first succeeds.
    ''' </summary>
    Private Shared x2Distance As Double
    ''' <summary>
    ''' Last distance entered in PXC_X1, kept the same way as x2Distance but separately, so the two
    ''' commands remember different values.
    ''' </summary>
    Private Shared x1Distance As Double

    ''' <summary>
    ''' Reverses picked lines one at a time by swapping their end points. A temporary cross is drawn
    ''' at the old end point, which becomes the new start after the swap.
    ''' </summary>
    <CommandMethod("PXC_SLE")>
    Public Sub SLE()
        Try

            Dim ed As Editor = ACAD.DocumentManager.MdiActiveDocument.Editor

            CommandLine.Command(Msg.czx, "w")
            Dim pec As New PromptEntityOptions(Msg.czz)
            pec.SetRejectMessage(Msg.dab)
            pec.AddAllowedClass(GetType(Line), True)
            ' With AllowNone, pressing Enter returns None instead of OK, which ends the loop below
            ' and falls through to the closing CommandLine call; Cancel leaves early with its own
            ' message.
            pec.AllowNone = True
            Dim per As PromptEntityResult = Nothing

            Do
                per = ed.GetEntity(pec)

                If per.Status = PromptStatus.Cancel Then
                    ed.WriteMessage(Msg.dad)
                    CommandLine.Command(Msg.daf, "p")
                    Exit Sub
                End If

                If per.Status = PromptStatus.OK Then

                    Using tr As Transaction = ed.Document.TransactionManager().StartTransaction()
                        ' Opened for write because the end points are swapped below; committing
                        ' the transaction makes the reversal permanent.
                        Dim ln As Line = tr.GetObject(per.ObjectId, OpenMode.ForWrite)
                        Dim os As Geometry.Point3d = ln.StartPoint
                        Dim oe As Geometry.Point3d = ln.EndPoint
                        Dim oa As Double = Cf.Angle(ln.StartPoint, ln.EndPoint)
                        Dim ts As Double = ACAD.GetSystemVariable(Msg.dah)
                        ' Marker half-size scales with the system variable read above; for
                        ' example, a value of 20 gives f = 0.5.
                        Dim f As Double = ts * 0.025
                        ' Four points are placed around the end point at distance f, at the line's
                        ' angle plus 45, 225, 135 and 315, and then joined in two pairs 180 apart
                        ' to form a cross.
                        Dim v1 As Geometry.Point3d = Cf.PolarPoint(oe, oa + Cf.Deg2Rad(45), f)
                        Dim v2 As Geometry.Point3d = Cf.PolarPoint(oe, oa + Cf.Deg2Rad(225), f)
                        Dim v3 As Geometry.Point3d = Cf.PolarPoint(oe, oa + Cf.Deg2Rad(135), f)
                        Dim v4 As Geometry.Point3d = Cf.PolarPoint(oe, oa + Cf.Deg2Rad(315), f)
                        ' DrawVector draws only temporary graphics in colour index 3 with
                        ' highlighting, so the marker is never added to the drawing.
                        ed.DrawVector(v1, v2, 3, True)
                        ed.DrawVector(v3, v4, 3, True)
                        ln.StartPoint = oe
                        ln.EndPoint = os
                        tr.Commit()
                        tr.Dispose()
                    End Using
                End If
            Loop While per.Status = PromptStatus.OK
            CommandLine.Command(Msg.daj, "p")

        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Marks the start of each picked line with the same temporary cross as PXC_SLE, without
    ''' changing the line, so the user can see which way it runs.
    ''' </summary>
    <CommandMethod("PXC_SHE")>
    Public Sub SHE()
        Try
            Dim ed As Editor = ACAD.DocumentManager.MdiActiveDocument.Editor
            CommandLine.Command(Msg.dal, "w")
            Dim pec As New PromptEntityOptions(Msg.dan)
            pec.SetRejectMessage(Msg.dap)
            pec.AddAllowedClass(GetType(Line), True)
            pec.AllowNone = True
            ' Locked-layer lines are accepted because the line is only read, never written.
            pec.AllowObjectOnLockedLayer = True
            Dim per As PromptEntityResult = Nothing

            Do
                per = ed.GetEntity(pec)

                If per.Status = PromptStatus.Cancel Then
                    ed.WriteMessage(Msg.dar)
                    CommandLine.Command(Msg.dat, "p")
                    Exit Sub
                End If

                If per.Status = PromptStatus.OK Then

                    Using tr As Transaction = ed.Document.TransactionManager().StartTransaction()
                        Dim ln As Line = tr.GetObject(per.ObjectId, OpenMode.ForRead)
                        Dim os As Geometry.Point3d = ln.StartPoint
                        ' The angle is taken from end to start, the reverse of PXC_SLE, and the
                        ' cross is centred on the start point.
                        Dim oa As Double = Cf.Angle(ln.EndPoint, ln.StartPoint)
                        Dim ts As Double = ACAD.GetSystemVariable(Msg.dav)
                        Dim f As Double = ts * 0.025
                        Dim v1 As Geometry.Point3d = Cf.PolarPoint(os, oa + Cf.Deg2Rad(45), f)
                        Dim v2 As Geometry.Point3d = Cf.PolarPoint(os, oa + Cf.Deg2Rad(225), f)
                        Dim v3 As Geometry.Point3d = Cf.PolarPoint(os, oa + Cf.Deg2Rad(135), f)
                        Dim v4 As Geometry.Point3d = Cf.PolarPoint(os, oa + Cf.Deg2Rad(315), f)
                        ed.DrawVector(v1, v2, 3, True)
                        ed.DrawVector(v3, v4, 3, True)
                    End Using
                End If

            Loop While per.Status = PromptStatus.OK
            CommandLine.Command(Msg.dax, "p")

        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Joins two picked lines into the first one. The first line is stretched between the two ends
    ''' that lie farthest apart, and the second line is erased. The lines need not be collinear or
    ''' touching.
    ''' </summary>
    <CommandMethod("PXC_JL")>
    Public Sub JL()
        Try
            Dim ed As Editor = ACAD.DocumentManager.MdiActiveDocument.Editor
            Dim pec As PromptEntityOptions
            Dim per As PromptEntityResult
            ' The condition reduces to Status = None, so pressing Enter repeats the first prompt;
            ' OK or Cancel leaves the loop.
            Do
                pec = New PromptEntityOptions(Msg.daz)
                pec.SetRejectMessage(Msg.dbb)
                pec.AddAllowedClass(GetType(Line), True)
                pec.AllowNone = True
                per = ed.GetEntity(pec)
            Loop While per.Status = PromptStatus.None And per.Status <> PromptStatus.Cancel
            Dim pecj As New PromptEntityOptions(Msg.dbd)
            pecj.SetRejectMessage(Msg.dbf)
            pecj.AddAllowedClass(GetType(Line), True)
            pecj.AllowNone = True
            Dim perj As PromptEntityResult = ed.GetEntity(pecj)
            ' Both picks must succeed; if the first was cancelled, the second prompt is still
            ' shown before the failure message.
            If per.Status = PromptStatus.OK And perj.Status = PromptStatus.OK Then
                Using tr As Transaction = ed.Document.TransactionManager().StartTransaction()
                    Dim ln1 As Line = tr.GetObject(per.ObjectId, OpenMode.ForWrite)
                    Dim ln2 As Line = tr.GetObject(perj.ObjectId, OpenMode.ForWrite)
                    Dim os1 As Geometry.Point3d = ln1.StartPoint
                    Dim oe1 As Geometry.Point3d = ln1.EndPoint
                    Dim os2 As Geometry.Point3d = ln2.StartPoint
                    Dim oe2 As Geometry.Point3d = ln2.EndPoint
                    ' Identical end points, including the same line picked twice, stop the command
                    ' before any change; the transaction is disposed without a commit. A line
                    ' picked with its ends reversed is not caught here.
                    If os1 = os2 And oe1 = oe2 Then
                        ed.WriteMessage(Msg.dbh)
                        Exit Sub
                    End If
                    Dim dsos As Double = os1.DistanceTo(os2)
                    Dim dsoe As Double = os1.DistanceTo(oe2)
                    Dim so As Geometry.Point3d
                    ' The end of the second line farther from the first line's start is kept; on a
                    ' tie the second line's start wins. For example, with line one from (0,0) to
                    ' (5,0) and line two from (6,0) to (10,0), the distances are 6 and 10, so so =
                    ' (10,0).
                    If dsos >= dsoe Then so = os2 Else so = oe2
                    Dim doso As Double = so.DistanceTo(os1)
                    Dim doeo As Double = so.DistanceTo(oe1)
                    Dim oa As Geometry.Point3d
                    ' The end of the first line farther from so is kept; on a tie its start wins.
                    ' Continuing the example, the distances are 10 and 5, so oa = (0,0), and the
                    ' joined line runs from (0,0) to (10,0).
                    If doso >= doeo Then oa = os1 Else oa = oe1
                    ln1.StartPoint = oa
                    ln1.EndPoint = so
                    ln2.Erase()
                    tr.Commit()
                    tr.Dispose()
                End Using
            Else
                ed.WriteMessage(Msg.dbj)
                Exit Sub
            End If

        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Moves the end of a line nearer the pick onto the line's projection of a second point. This
    ''' can lengthen or shorten the line.
    ''' </summary>
    <CommandMethod("PXC_XX")>
    Public Sub XX()
        Try
            ' These checks run before any prompt is shown.
            Features.AppTime()
            Apps.CheckFile1()
            Apps.CheckDeveloperId()
            Apps.CheckProductCode()
            Apps.CheckLicense()
            Dim ed As Editor = ACAD.DocumentManager.MdiActiveDocument.Editor
            CommandLine.Command(Msg.dbl, "w")
            Dim pec As New PromptEntityOptions(Msg.dbn)
            pec.SetRejectMessage(Msg.dbp)
            pec.AddAllowedClass(GetType(Line), True)
            Dim per As PromptEntityResult = ed.GetEntity(pec)

            If per.Status = PromptStatus.OK Then
                ' The picked point is snapped first, so the end choice below uses the snapped
                ' location rather than the raw cursor position.
                Dim ppu As Geometry.Point3d = ed.Snap(Msg.dbr, per.PickedPoint)
                Using tr As Transaction = ed.Document.TransactionManager().StartTransaction()
                    Dim ln As Line = tr.GetObject(per.ObjectId, OpenMode.ForWrite)
                    Dim os As Geometry.Point3d = ln.StartPoint
                    Dim oe As Geometry.Point3d = ln.EndPoint
                    Dim dos As Double = os.DistanceTo(ppu)
                    Dim doe As Double = oe.DistanceTo(ppu)

                    ' Only a pick strictly nearer the start moves the start; an exact tie moves
                    ' the end.
                    If dos < doe Then
                        Dim spo As New PromptPointOptions(" ")
                        spo.BasePoint = os
                        ' The base point gives a rubber-band line from the end being moved while
                        ' the user picks the new position.
                        spo.UseBasePoint = True
                        spo.Message = Msg.dbt
                        Dim spr As PromptPointResult = ed.GetPoint(spo)

                        ' Any non-OK result, including Enter, leaves without commit, so the line
                        ' stays unchanged.
                        If spr.Status <> PromptStatus.OK Then
                            ed.WriteMessage(Msg.dbv)
                            CommandLine.Command(Msg.dbx, "p")
                            Exit Sub
                        End If

                        Dim ppo As Geometry.Point3d = spr.Value
                        ' Passing True projects onto the infinite extension of the line, so the
                        ' result may lie beyond an end. For example, a line from (0,0) to (10,0)
                        ' and a point at (-3,4) give (-3,0), which extends the start by 3.
                        Dim pps As Geometry.Point3d = ln.GetClosestPointTo(ppo, True)
                        ln.StartPoint = pps
                        tr.Commit()
                    Else
                        Dim spo As New PromptPointOptions(" ")
                        spo.BasePoint = oe
                        spo.UseBasePoint = True
                        spo.Message = Msg.dbz
                        Dim spr As PromptPointResult = ed.GetPoint(spo)

                        If spr.Status <> PromptStatus.OK Then
                            ed.WriteMessage(Msg.dcb)
                            CommandLine.Command(Msg.dcd, "p")
                            Exit Sub
                        End If

                        Dim ppo As Geometry.Point3d = spr.Value
                        Dim pps As Geometry.Point3d = ln.GetClosestPointTo(ppo, True)
                        ln.EndPoint = pps
                        tr.Commit()
                        tr.Dispose()
                    End If


                End Using
            End If
            CommandLine.Command(Msg.dcf, "p")

        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Extends both ends of every selected line outward by one distance, so each line grows by
    ''' twice that amount. For example, a length of 10 with a distance of 2 becomes 14.
    ''' </summary>
    <CommandMethod("PXC_X2")>
    Public Sub X2()
        Try
            Dim ed As Editor = ACAD.DocumentManager.MdiActiveDocument.Editor
            CommandLine.Command(Msg.dch, "w")
            Dim pdo As New PromptDistanceOptions(Msg.dcj)
            pdo.AllowNone = False
            pdo.AllowZero = False
            ' The remembered value from the last successful run is offered as the default.
            pdo.DefaultValue = x2Distance
            Dim pdr As PromptDoubleResult
            ' The prompt repeats until a non-zero value arrives or the status is not OK. After the
            ' first pass, the prompt text switches to the retry message.
            Do
                pdr = ed.GetDistance(pdo)
                pdo.Message = Msg.dcl
            Loop Until pdr.Value <> 0 Or pdr.Status <> PromptStatus.OK

            If pdr.Status = PromptStatus.Cancel Then
                ed.WriteMessage(Msg.dcn)
                CommandLine.Command(Msg.dcp, "p")
                Exit Sub
            ElseIf pdr.Status <> PromptStatus.OK Then
                ed.WriteMessage(Msg.dcr)
                CommandLine.Command(Msg.dct, "p")
                Exit Sub
            End If

            ' The value is stored only after the status checks, so a cancelled run keeps the
            ' previous default.
            x2Distance = pdr.Value
            Dim tvs(0) As TypedValue
            tvs(0) = New TypedValue(DxfCode.Start, Msg.dcv)
            Dim sf As New SelectionFilter(tvs)
            Dim pso As New PromptSelectionOptions()
            pso.AllowDuplicates = False
            ' Objects on locked layers are left out of the selection, so the write opens below
            ' only see lines that can be changed.
            pso.RejectObjectsOnLockedLayers = True
            pso.MessageForAdding = Msg.dcx
            Dim psr As PromptSelectionResult = ed.GetSelection(pso, sf)

            If psr.Status = PromptStatus.OK Then
                Dim tm As TransactionManager = ACAD.DocumentManager.MdiActiveDocument.Database.TransactionManager
                Dim tr As Transaction = tm.StartTransaction
                Try
                    ' All selected lines are changed in one transaction, so they are committed
                    ' together; an exception discards the whole batch, and Finally still disposes
                    ' the transaction.
                    Dim ids() As ObjectId = psr.Value.GetObjectIds()
                    Dim ent As Line
                    For Each id As ObjectId In ids
                        ent = tm.GetObject(id, OpenMode.ForWrite)
                        Dim ps As Geometry.Point3d = ent.StartPoint
                        Dim pe As Geometry.Point3d = ent.EndPoint
                        Dim ls As New Geometry.LineSegment3d(ps, pe)
                        ' Parameter 0 is the start and 1 the end, so -x2Distance / length lies x2Distance beyond
                        ' the start. Example: length 10 and x2Distance 2 give -0.2, a point 2 units
                        ' before the start.
                        Dim pus As Geometry.Point3d = ls.EvaluatePoint(-x2Distance / ls.Length)
                        ent.StartPoint = pus
                        ' The segment is rebuilt from end to start using the original points, so
                        ' the same negative parameter now moves past the end. The start computed
                        ' above has no effect on this step.
                        ls = New Geometry.LineSegment3d(pe, ps)
                        Dim pue As Geometry.Point3d = ls.EvaluatePoint(-x2Distance / ls.Length)
                        ent.EndPoint = pue
                    Next
                    tr.Commit()
                Finally
                    tr.Dispose()
                End Try
            End If
            CommandLine.Command(Msg.dcz, "p")

        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Asks once for a distance, then extends whichever end of each picked line is nearer the
    ''' snapped pick by that distance. It repeats until Enter or Cancel.
    ''' </summary>
    <CommandMethod("PXC_X1")>
    Public Sub X1()
        Try
            Dim ed As Editor = ACAD.DocumentManager.MdiActiveDocument.Editor
            CommandLine.Command(Msg.ddb, "w")
            Dim pdo As New PromptDistanceOptions(Msg.ddd)
            pdo.AllowNone = False
            pdo.AllowZero = False
            ' The default comes from x1Distance, which is separate from the PXC_X2 value.
            pdo.DefaultValue = x1Distance
            Dim pdr As PromptDoubleResult
            Do
                pdr = ed.GetDistance(pdo)
                pdo.Message = Msg.ddf
            Loop Until pdr.Value <> 0 Or pdr.Status <> PromptStatus.OK

            If pdr.Status = PromptStatus.Cancel Then
                ed.WriteMessage(Msg.ddh)
                CommandLine.Command(Msg.ddj, "p")
                Exit Sub
            ElseIf pdr.Status <> PromptStatus.OK Then
                ed.WriteMessage(Msg.ddl)
                CommandLine.Command(Msg.ddn, "p")
                Exit Sub
            End If

            ' Stored before any line is picked, so the value is remembered even if no line is
            ' changed afterwards.
            x1Distance = pdr.Value
            Dim pec As New PromptEntityOptions(Msg.ddp)
            pec.SetRejectMessage(Msg.ddr)
            pec.AddAllowedClass(GetType(Line), True)
            pec.AllowNone = True
            Dim per As PromptEntityResult = Nothing

            Do
                per = ed.GetEntity(pec)

                If per.Status = PromptStatus.Cancel Then
                    ed.WriteMessage(Msg.ddt)
                    CommandLine.Command(Msg.ddv, "p")
                    Exit Sub
                End If

                If per.Status = PromptStatus.OK Then
                    ' Snapping the pick decides which end moves; an exact tie moves the end.
                    Dim ppu As Geometry.Point3d = ed.Snap(Msg.ddx, per.PickedPoint)

                    Using tr As Transaction = ed.Document.TransactionManager().StartTransaction()
                        Dim ln As Line = tr.GetObject(per.ObjectId, OpenMode.ForWrite)
                        Dim ps As Geometry.Point3d = ln.StartPoint
                        Dim pe As Geometry.Point3d = ln.EndPoint
                        Dim ds As Double = ps.DistanceTo(ppu)
                        Dim de As Double = pe.DistanceTo(ppu)
                        Dim ls As Geometry.LineSegment3d
                        Dim pu As Geometry.Point3d

                        If ds < de Then
                            ls = New Geometry.LineSegment3d(ps, pe)
                            ' This works the same way as PXC_X2, for one end only. For example,
                            ' length 8 and x1Distance 4 give -0.5, which is 4 units past the chosen end.
                            pu = ls.EvaluatePoint(-x1Distance / ls.Length)
                            ln.StartPoint = pu
                        Else
                            ' The segment is reversed so that the negative parameter lands beyond
                            ' the end point instead of the start.
                            ls = New Geometry.LineSegment3d(pe, ps)
                            pu = ls.EvaluatePoint(-x1Distance / ls.Length)
                            ln.EndPoint = pu
                        End If
                        ' Each pick commits its own transaction, so lines already extended stay
                        ' changed if a later pick is cancelled.
                        tr.Commit()
                        tr.Dispose()
                    End Using
                End If

            Loop While per.Status = PromptStatus.OK
            CommandLine.Command(Msg.ddz, "p")

        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Central exception reporter for the commands. Exceptions whose message contains either of two
    ''' marker texts are dropped silently; all others appear in a modal box with the full exception
    ''' text, including the stack trace.
    ''' </summary>
    Public Shared Sub Message(ByVal ex As System.Exception)
        Dim ed As Editor = ACAD.DocumentManager.MdiActiveDocument.Editor
        Try
            If ex.Message.Contains(Msg.deb) Then Exit Sub
            If ex.Message.Contains(Msg.ded) Then Exit Sub
            MessageBox.Show(ex.ToString(), Msg.def, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' Shows a line's length in an alert dialog. The line is opened read-only in its own
    ''' transaction.
    ''' </summary>
    Private Sub GetLineLength(ByVal resultEntityId As ObjectId, ByVal ed As Editor)
        Using tr As Transaction = ed.Document.TransactionManager().StartTransaction
            Dim lineEnt As Line = tr.GetObject(resultEntityId, OpenMode.ForRead)
            ACAD.ShowAlertDialog(Msg.deh + lineEnt.Length.ToString)
            tr.Commit()
        End Using
    End Sub
    ''' <summary>
    ''' Accepts only a Circle, then shows its radius through GetCircleRadius in a separate
    ''' transaction.
    ''' </summary>
    <CommandMethod("PXC_Gc1")>
    Public Sub GetEntity()
        Dim ed As Editor = ACAD.DocumentManager.MdiActiveDocument.Editor
        Dim pec As New PromptEntityOptions(Msg.dej)
        pec.SetRejectMessage(Msg.del)
        pec.AddAllowedClass(GetType(Circle), True)
        Dim per As PromptEntityResult = ed.GetEntity(pec)
        If per.Status = PromptStatus.OK Then
            GetCircleRadius(per.ObjectId)
        End If
    End Sub
    Private Sub GetCircleRadius(ByVal resultEntityId As ObjectId)
        Dim ed As Editor = ACAD.DocumentManager.MdiActiveDocument.Editor
        Using tr As Transaction = ed.Document.TransactionManager().StartTransaction
            Dim circleEnt As Circle = tr.GetObject(resultEntityId, OpenMode.ForRead)
            ACAD.ShowAlertDialog(Msg.den + circleEnt.Radius.ToString)
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Writes diagnostic details of a picked entity to the command line: the pick result, the
    ''' snapped point in UCS and WCS, the object id, the entity's own listing, its extents and its
    ''' ECS matrix.
    ''' </summary>
    <CommandMethod("PXC_ListIt")>
    Public Shared Sub ListIt()

        Dim db As Database = HostApplicationServices.WorkingDatabase
        Dim ed As Editor = ACAD.DocumentManager.MdiActiveDocument.Editor

        Dim per As PromptEntityResult = ed.GetEntity(Msg.dep)

        If per.Status <> PromptStatus.OK Then
            ed.WriteMessage(Msg.der)
        Else
            ed.WriteMessage(Msg.det + (per.ToString))
            Dim pnt As Point3d = ed.Snap(Msg.dev, per.PickedPoint)
            ed.WriteMessage(Msg.dex + pnt.ToString)
            ' The snapped point is converted from the current UCS to world coordinates for the
            ' second printout.
            Dim wcsPnt As Point3d = pnt.UcsToWcs(db)
            ed.WriteMessage(Msg.dez + wcsPnt.ToString)
            ed.WriteMessage(Msg.dfb + per.ObjectId.ToString)
            ' The entity stays open in this transaction until the listing ends.
            Using tr As Transaction = ACAD.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction
                Dim ent As Entity = GetEntityForRead(per.ObjectId)
                ed.WriteMessage(Msg.dfd + (ent.ToString) + Msg.dff)
                ' List writes the entity's standard listing to the command line, between the lines
                ' printed before and after it.
                ent.List()
                Dim env As Extents3d = ent.GeometricExtents
                ed.WriteMessage(Msg.dfh + env.ToString)
                ed.WriteMessage(Msg.dfj + env.MinPoint.ToString)
                ed.WriteMessage(Msg.dfl + env.MaxPoint.ToString)
                Dim m3 As Matrix3d = ent.Ecs
                ed.WriteMessage(Msg.dfn + m3.ToString)
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Opens an entity read-only inside a transaction from the active document's manager and
    ''' returns it. The True argument lets an erased object be opened as well.
    ''' </summary>
    Public Shared Function GetEntityForRead(ByVal id As ObjectId) As Entity
        Dim ent As Entity
        Dim tm As TransactionManager = ACAD.DocumentManager.MdiActiveDocument.TransactionManager
        Using tr As Transaction = tm.StartTransaction
            ent = tm.GetObject(id, OpenMode.ForRead, True)
            ' Committing hands the open entity on to the caller's transaction.
            tr.Commit()
        End Using
        Return ent
    End Function
End Class
