' Provides two commands that move a selection so a picked base point lands on a picked target
' point, then rotate it about that target by an angle in degrees: PXC_COR applies this to copies
' added to model space, PXC_MOR to the selected objects themselves. Both read points in the
' current UCS, convert them to world coordinates, and rotate about the UCS Z axis, so the turn
' happens in the plane the user is drawing in. Each command keeps its last angle in its own shared
' field as the next default. Selection, points and angle are asked in that order, and the drawing
' changes only inside one transaction once all of them succeed; exceptions go to Message.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry


Public Class TransformUtils1

    ''' <summary>
    ''' Last angle entered for PXC_COR, in degrees; being Shared, it is one value for all documents
    ''' in the session.
    ''' </summary>
    Private Shared corAngle As Double

    <CommandMethod("PXC_COR")> _
    Public Sub COR()


        Try

            ' Get the current document editor and database
            Dim docCurent As Document = Application.DocumentManager.MdiActiveDocument
            Dim edtCurent As Editor = docCurent.Editor
            Dim databaseCurrent As Database = docCurent.Database


            ' The UCS-to-world matrix; its Z axis becomes the axis of the rotation below.
            Dim matCrnt As Matrix3d = edtCurent.CurrentUserCoordinateSystem
            Dim pzvector As Vector3d = matCrnt.CoordinateSystem3d.Zaxis


            Dim eSelOpt As PromptSelectionOptions = New PromptSelectionOptions()
            eSelOpt.AllowDuplicates = False
            eSelOpt.RejectObjectsOnLockedLayers = True
            eSelOpt.MessageForAdding = RM.TUCO040
            Dim selsRes As PromptSelectionResult = edtCurent.GetSelection(eSelOpt)


            ' A cancelled selection ends silently, while an error prints a message first.
            If (selsRes.Status = PromptStatus.Error) Then
                edtCurent.WriteMessage(RM.TUCO041)
                Return
            ElseIf (selsRes.Status = PromptStatus.Cancel) Then
                Return
            End If


            If (selsRes.Status = PromptStatus.OK) AndAlso selsRes IsNot Nothing Then
                Dim basePointOpt As PromptPointOptions = New PromptPointOptions(" ")
                basePointOpt.AllowNone = False
                basePointOpt.Message = RM.TUCO042

                Dim baseResult As PromptPointResult = edtCurent.GetPoint(basePointOpt)
                ' GetPoint returns UCS coordinates, and transforming by the UCS matrix turns them
                ' into world coordinates, which the entity transforms work in.
                Dim basePoint As Point3d = baseResult.Value.TransformBy(matCrnt) ' conversion de coordonnees

                Dim targetPointOpt As PromptPointOptions = New PromptPointOptions(" ")
                targetPointOpt.AllowNone = False
                targetPointOpt.Message = RM.TUCO043
                Dim targetResult As PromptPointResult = edtCurent.GetPoint(targetPointOpt)
                Dim targetPoint As Point3d = targetResult.Value.TransformBy(matCrnt)

                ' Get the rotation angle
                Dim angleOpt As PromptDistanceOptions = New PromptDistanceOptions(RM.TUCO045)
                angleOpt.AllowNone = False
                angleOpt.AllowZero = False
                ' The angle is read with a distance prompt, so the user may type it or pick two
                ' points whose distance is then taken as degrees; AllowZero False rejects a zero
                ' turn.
                angleOpt.DefaultValue = corAngle

                Dim angleRes = edtCurent.GetDistance(angleOpt)
                corAngle = angleRes.Value

                If (angleRes.Status = PromptStatus.Error) Then
                    edtCurent.WriteMessage(RM.TUCO046)
                    Return
                ElseIf (angleRes.Status = PromptStatus.Cancel) Then
                    Return
                End If


                ' Copying goes ahead only when both point prompts also returned OK; otherwise the
                ' command ends without starting a transaction.
                If (selsRes.Status = PromptStatus.OK) Then
                    If (baseResult.Status = PromptStatus.OK) Then ' Si le point1 est correct
                        If (targetResult.Status = PromptStatus.OK) Then ' Si le point2 est correct


                            ' Begin transaction
                            Dim tranx As TransactionManager = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager
                            Dim dtrans As Transaction = tranx.StartTransaction

                            Try


                                Dim ids() As ObjectId = selsRes.Value.GetObjectIds()
                                Dim ent As Entity
                                Dim cln As Entity

                                For Each id As ObjectId In ids

                                    ent = tranx.GetObject(id, OpenMode.ForRead)
                                    ' Clone gives an in-memory copy not yet in the database, so
                                    ' the original is only opened for read and stays unchanged.
                                    cln = TryCast(ent.Clone(), Entity) ' This produces a clone of the entity (a copy of the object)
                                    ' The move and the rotation are the same for every entity,
                                    ' since they depend only on the two points and the angle.
                                    Dim displacement As Vector3d = basePoint.GetVectorTo(targetPoint) ' translation
                                    Dim mov As Matrix3d = Matrix3d.Displacement(displacement) ' regenerate a matrix for the displacement starting by the vector displacement computed before
                                    ' Degrees become radians here, for example 90 becomes pi/2,
                                    ' about 1.5708, with the UCS Z axis through targetPoint as the
                                    ' pivot line.
                                    Dim rot As Matrix3d = Matrix3d.Rotation(corAngle * Math.PI / 180.0, pzvector, targetPoint) ' rotation matrix 
                                    ' Transform the cloned entity            
                                    cln.TransformBy(mov) 'translation
                                    ' Order matters here. The move first brings the base point
                                    ' onto targetPoint, and the rotation about targetPoint then turns the
                                    ' copy around its new base. With basePoint at 0,0,0, targetPoint at
                                    ' 10,0,0 and 90 degrees, a vertex at 1,0,0 moves to 11,0,0 and
                                    ' then turns to 10,1,0.
                                    cln.TransformBy(rot) ' rotation
                                    ' Add the cloned entity to the database    
                                    Dim bt As BlockTable = dtrans.GetObject(databaseCurrent.BlockTableId, OpenMode.ForRead)
                                    ' Copies always go to model space, whatever space the
                                    ' originals were in.
                                    Dim btr As BlockTableRecord = dtrans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                                    btr.AppendEntity(cln)
                                    ' The clone must be appended to a block table record and then
                                    ' registered with the transaction so that it is written when
                                    ' the transaction commits.
                                    dtrans.AddNewlyCreatedDBObject(cln, True)

                                Next
                            Finally
                                ' Commit runs in Finally, so copies made before an exception in
                                ' the loop stay in the drawing.
                                dtrans.Commit()
                                dtrans.Dispose()
                            End Try 'end transaction

                        End If
                    End If
                End If
            Else
                Return
            End If

        Catch ex As System.Exception
            Message(ex)
            Return
        End Try


    End Sub

    ''' <summary>
    ''' Last angle entered for PXC_MOR, kept apart from PXC_COR's and shared by all documents.
    ''' </summary>
    Private Shared morAngle As Double

    <CommandMethod("PXC_MOR")> _
    Public Sub MOR()

        Try

            ' Get the current document editor and database
            Dim docCurent As Document = Application.DocumentManager.MdiActiveDocument
            Dim edtCurent As Editor = docCurent.Editor
            Dim databaseCurrent As Database = docCurent.Database


            ' Same UCS matrix and Z axis as in PXC_COR, used to convert the picked points to world
            ' coordinates and as the rotation axis.
            Dim matCrnt As Matrix3d = edtCurent.CurrentUserCoordinateSystem
            Dim pzvector As Vector3d = matCrnt.CoordinateSystem3d.Zaxis


            Dim eSelOpt As PromptSelectionOptions = New PromptSelectionOptions()
            eSelOpt.AllowDuplicates = False
            eSelOpt.RejectObjectsOnLockedLayers = True
            eSelOpt.MessageForAdding = RM.TUMO040
            Dim selsRes As PromptSelectionResult = edtCurent.GetSelection(eSelOpt)

            If (selsRes.Status = PromptStatus.Error) Then
                edtCurent.WriteMessage(RM.TUMO041)
                Return
            ElseIf (selsRes.Status = PromptStatus.Cancel) Then
                Return
            End If

            If (selsRes.Status = PromptStatus.OK) AndAlso selsRes IsNot Nothing Then
                Dim basePointOpt As PromptPointOptions = New PromptPointOptions(" ")
                basePointOpt.AllowNone = False
                basePointOpt.Message = RM.TUMO042
                Dim baseResult As PromptPointResult = edtCurent.GetPoint(basePointOpt)
                Dim basePoint As Point3d = baseResult.Value.TransformBy(matCrnt) ' conversion de coordonnees

                Dim targetPointOpt As PromptPointOptions = New PromptPointOptions(" ")
                targetPointOpt.AllowNone = False
                ' This prompt reuses the target point text of PXC_COR.
                targetPointOpt.Message = RM.TUCO043
                Dim targetResult As PromptPointResult = edtCurent.GetPoint(targetPointOpt)
                Dim targetPoint As Point3d = targetResult.Value.TransformBy(matCrnt)

                ' Get the rotation angle
                Dim angleOpt As PromptDistanceOptions = New PromptDistanceOptions(RM.TUMO044)
                angleOpt.AllowNone = False
                angleOpt.AllowZero = False
                angleOpt.DefaultValue = morAngle

                Dim angleRes = edtCurent.GetDistance(angleOpt)
                morAngle = angleRes.Value

                If (angleRes.Status = PromptStatus.Error) Then
                    edtCurent.WriteMessage(RM.TUMO045)
                    Return
                ElseIf (angleRes.Status = PromptStatus.Cancel) Then
                    Return
                End If


                If (selsRes.Status = PromptStatus.OK) Then
                    If (baseResult.Status = PromptStatus.OK) Then ' Si le point1 est correct
                        If (targetResult.Status = PromptStatus.OK) Then ' Si le point2 est correct


                            ' Begin transaction
                            Dim tranx As TransactionManager = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager
                            Dim dtrans As Transaction = tranx.StartTransaction

                            Try


                                Dim ids() As ObjectId = selsRes.Value.GetObjectIds()

                                Dim ent As Entity
                                For Each id As ObjectId In ids
                                    ' Opened for write because the selected objects are moved and
                                    ' rotated in place, with no copy made.
                                    ent = tranx.GetObject(id, OpenMode.ForWrite)
                                    Dim displacement As Vector3d = basePoint.GetVectorTo(targetPoint) ' translation vector
                                    Dim mov As Matrix3d = Matrix3d.Displacement(displacement)
                                    Dim rot As Matrix3d = Matrix3d.Rotation(morAngle * Math.PI / 180.0, pzvector, targetPoint) ' rotation matrix
                                    ent.TransformBy(mov) 'translation
                                    ' Same move-then-rotate order as PXC_COR: the base point lands
                                    ' on targetPoint and the rotation turns the objects around it.
                                    ent.TransformBy(rot) ' rotation
                                Next
                            Finally
                                ' As in PXC_COR, Commit in Finally keeps the objects already
                                ' transformed when an exception stops the loop.
                                dtrans.Commit()
                                dtrans.Dispose()
                            End Try 'end transaction

                        End If
                    End If
                End If
            Else
                Return
            End If

        Catch ex As System.Exception
            Message(ex)
            Return
        End Try


    End Sub
    Public Shared Sub Message(ByVal ex As System.Exception)
        Try
            ' Shows the whole exception, stack trace included, in an error box; the empty Catch
            ' keeps a failing dialog from raising a new exception out of the command.
            System.Windows.Forms.MessageBox.Show(ex.ToString(), RM.TUT040, _
               System.Windows.Forms.MessageBoxButtons.OK, _
               System.Windows.Forms.MessageBoxIcon.Error)
        Catch
        End Try
    End Sub
End Class
