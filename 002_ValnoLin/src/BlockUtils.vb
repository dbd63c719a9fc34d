' Provides the PXC_BKS command, which lets the user pick block references and then sets their X, Y
' and Z scale factors to three values entered in turn. Each entered value is stored in a field and
' offered as the default at the next prompt. The prompts run in the order X, Y, Z, and a failed or
' cancelled prompt ends the command before the drawing is touched. All chosen references are
' updated inside one transaction, and exceptions are reported through Message.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry


Public Class BlockUtils


    ''' <summary>
    ''' Last accepted X, Y and Z factors, kept on the command's instance and offered as prompt
    ''' defaults; each is overwritten only after its own prompt returns OK.
    ''' </summary>
    Private bscalex0 As Double
    Private bscaley0 As Double
    Private bscalez0 As Double

    <CommandMethod("PXC_BKS")> _
    Public Sub ChangeBlockScale()
        Try
            Dim docCurent As Document = Application.DocumentManager.MdiActiveDocument
            Dim edtCurent As Editor = docCurent.Editor
            Dim databaseCurrent As Database = docCurent.Database


            ''set filter block reference
            Dim fltrst(0) As TypedValue
            ' Filters the selection on the DXF name of the BlockReference class, so only block
            ' inserts can be picked and the later cast to BlockReference holds for every id.
            fltrst(0) = New TypedValue(DxfCode.Start, RXClass.GetClass(GetType(BlockReference)).DxfName)
            Dim flter As SelectionFilter = New SelectionFilter(fltrst)
            Dim selprev As PromptSelectionOptions = New PromptSelectionOptions

            selprev.AllowDuplicates = False
            ' Objects on locked layers cannot be picked, so the ForWrite opens below are never
            ' made on entities of a locked layer.
            selprev.RejectObjectsOnLockedLayers = True
            selprev.MessageForAdding = RM.CHNG060


            Dim sst As PromptSelectionResult = edtCurent.GetSelection(selprev, flter)
            If (sst.Status = PromptStatus.Error) Then
                edtCurent.WriteMessage(RM.CHNG061)
                Return
            ElseIf (sst.Status = PromptStatus.Cancel) Then
                edtCurent.WriteMessage(vbLf + "Nothing is selected in block drawing." + vbLf)
                Return
            End If

            If (sst.Status = PromptStatus.OK) Then

                Dim pscx As PromptDistanceOptions = New PromptDistanceOptions(RM.CHNG04)
                ' GetDistance accepts a typed number or two picked points, and AllowZero False
                ' rejects 0 as a factor.
                pscx.AllowNone = False
                pscx.DefaultValue = bscalex0
                pscx.AllowZero = False
                Dim pvx = edtCurent.GetDistance(pscx)

                If (pvx.Status = PromptStatus.Error) Then
                    edtCurent.WriteMessage(RM.CHNG044)
                    Return

                ElseIf (pvx.Status <> PromptStatus.OK) Then
                    edtCurent.WriteMessage(RM.CHNG042)
                    Return
                End If

                bscalex0 = pvx.Value



                Dim pscy As PromptDistanceOptions = New PromptDistanceOptions(RM.CHNG045)
                pscy.AllowNone = False
                pscy.DefaultValue = bscaley0
                pscy.AllowZero = False

                Dim pvy = edtCurent.GetDistance(pscy)

                If (pvy.Status = PromptStatus.Error) Then
                    edtCurent.WriteMessage(RM.CHNG046)
                    Return

                ElseIf (pvy.Status <> PromptStatus.OK) Then
                    edtCurent.WriteMessage(RM.CHNG047)
                    Return
                End If

                bscaley0 = pvy.Value


                Dim pscz As PromptDistanceOptions = New PromptDistanceOptions(RM.CHNG048)
                pscz.AllowNone = False
                pscz.DefaultValue = bscalez0
                pscz.AllowZero = False

                Dim pvz = edtCurent.GetDistance(pscz)

                If (pvz.Status = PromptStatus.Error) Then
                    edtCurent.WriteMessage(RM.CHNG049)
                    Return

                ElseIf (pvz.Status <> PromptStatus.OK) Then
                    edtCurent.WriteMessage(RM.CHNG050)
                    Return
                End If

                bscalez0 = pvz.Value


                'begin try start tranction system
                Dim tranx As TransactionManager = databaseCurrent.TransactionManager
                Dim dtrans As Transaction = tranx.StartTransaction


                Try
                    Dim idss() As ObjectId = sst.Value.GetObjectIds()
                    Dim entban As BlockReference

                    For Each idBReference As ObjectId In idss
                        entban = dtrans.GetObject(idBReference, OpenMode.ForWrite)
                        ' The new factors replace the old ones rather than multiply them: a
                        ' reference at 2,2,2 given 3,1,1 ends at 3,1,1, not 6,2,2.
                        entban.ScaleFactors = New Scale3d(bscalex0, bscaley0, bscalez0)
                    Next

                Finally
                    ' Commit sits in Finally, so references already rescaled before an exception
                    ' in the loop are kept.
                    dtrans.Commit()
                    tranx.Dispose()
                    dtrans.Dispose()
                End Try 'end transaction

            End If

        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    Public Shared Sub Message(ByVal ex As System.Exception)
        Try
            ' Shows the full exception text in an error box; the empty Catch stops a failure to
            ' show the box from escaping the command.
            System.Windows.Forms.MessageBox.Show(ex.ToString(), RM.CHNG051, _
               System.Windows.Forms.MessageBoxButtons.OK, _
               System.Windows.Forms.MessageBoxIcon.Error)
        Catch
        End Try
    End Sub


End Class
