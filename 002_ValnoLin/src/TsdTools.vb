' Provides AutoCAD commands that build the pickfirst (implied) selection. PXC_SML and PXC_SXD
' search entity extended data for a typed string and select the matches. PXC_PFA lets the user add
' a normal selection on top of what was already picked. The two search commands follow one
' pattern: capture the current pickfirst set, clear it, prompt for text, scan candidates in a
' read-only transaction, report the count, then set the pickfirst set to the earlier selection
' plus the matches. Both search commands send any exception to Message, and PXC_PFA uses Highlight
' to show what it keeps.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Runtime

Public Class TsdTools

    'ValnoLin doplnky
    <CommandMethod("PXC_SML", CommandFlags.Modal Or CommandFlags.UsePickSet Or CommandFlags.Redraw)>
    Public Shared Sub SML()
        ' PXC_SML selects entities of the type named by resource bmr whose extended data for
        ' application bmv holds the typed text. A match counts only after a marker value equal to
        ' bmx has appeared in that same data. UsePickSet lets the command read the selection made
        ' before it started, and that selection is extended, not replaced.
        Try
            Dim iCountPoly As Integer = 0
            Dim bfound As Boolean = False
            ' Holds the marker once it is seen and is reset for each entity, so one entity's
            ' marker never carries over to the next.
            Dim tFoundVrstva As String = Nothing

            Dim doc As Document = Application.DocumentManager.MdiActiveDocument
            Dim ed As Editor = doc.Editor

            Dim IDs As ObjectIdCollection
            Dim tvs As Autodesk.AutoCAD.EditorInput.PromptSelectionResult
            ' Read the pickfirst set before clearing it. With no prior selection IDs starts empty,
            ' so the final selection is only the matches.
            tvs = ed.SelectImplied
            If tvs.Status = PromptStatus.OK Then
                IDs = New ObjectIdCollection(tvs.Value.GetObjectIds)
            Else
                IDs = New ObjectIdCollection
            End If
            'zrušení předešlé selekce (Escape)
            ed.SetImpliedSelection(New ObjectId() {})
            ' Clearing and then regenerating removes the grips and highlighting of the old
            ' selection while the user types.
            ed.Regen()

            Dim OPPT As New Autodesk.AutoCAD.EditorInput.PromptStringOptions("")
            OPPT.AllowSpaces = True
            OPPT.Message = My.Resources.bml
            Dim blbResult As Autodesk.AutoCAD.EditorInput.PromptResult
            ' An empty reply leaves the command at once without a message. Any other result that
            ' is not OK repeats the prompt.
            Do
                blbResult = ed.GetString(OPPT)
                If blbResult.StringResult = "" Then Exit Sub
            Loop Until blbResult.Status = PromptStatus.OK

            If blbResult.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.Cancel Then
                ed.WriteMessage(My.Resources.bmn)
                Exit Sub
            End If
            If blbResult.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.Error Then
                ed.WriteMessage(My.Resources.bmp)
                Exit Sub
            End If

            Dim tFind As String = blbResult.StringResult

            'prostě vybereme všechny a v nich to prohledáme, zda objekt obsahuje daný řetězec, pokud ano, označíme (pokud je na vrstvě s AK a IS)
            Dim resvrtls As TypedValue() = New TypedValue(0) {}
            ' DxfCode.Start filters on entity type, so SelectAll returns only entities of the type
            ' named by resource bmr.
            resvrtls(0) = New TypedValue(DxfCode.Start, My.Resources.bmr)
            Dim filtr As New Autodesk.AutoCAD.EditorInput.SelectionFilter(resvrtls)

            tvs = ed.SelectAll(filtr)

            ' An Error status ends the command. Any other status that is not OK skips the scan and
            ' prints nothing.
            If tvs.Status = PromptStatus.Error Then
                ed.WriteMessage(My.Resources.bmt)
                Exit Sub
            End If

            If tvs.Status = PromptStatus.OK Then
                ' Entities are opened only for read, so the commit changes nothing in the drawing.
                Using ctr As Autodesk.AutoCAD.DatabaseServices.Transaction = doc.TransactionManager.StartTransaction
                    For Each objId As Autodesk.AutoCAD.DatabaseServices.ObjectId In tvs.Value.GetObjectIds

                        Dim ent As Autodesk.AutoCAD.DatabaseServices.Entity = ctr.GetObject(objId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

                        ' Only data registered under application bmv is read, and entities without
                        ' it return Nothing and are skipped. The buffer begins with the
                        ' application name entry, so that name is also compared as a value.
                        Dim rb As Autodesk.AutoCAD.DatabaseServices.ResultBuffer = ent.GetXDataForApplication(My.Resources.bmv)
                        If Not rb Is Nothing Then
                            Dim retTv As Autodesk.AutoCAD.DatabaseServices.TypedValue
                            Dim enums As Autodesk.AutoCAD.DatabaseServices.ResultBufferEnumerator
                            Dim bfoundEnt As Boolean = False
                            ' The marker counts only within this object's data.
                            tFoundVrstva = Nothing
                            enums = rb.GetEnumerator

                            While enums.MoveNext
                                retTv = enums.Current
                                ' The stored value is upper-cased before comparison, so bmx has to
                                ' be upper-case for the marker ever to be recognised.
                                If retTv.Value.ToString.ToUpper = My.Resources.bmx And tFoundVrstva Is Nothing Then
                                    tFoundVrstva = retTv.Value.ToString.ToUpper
                                End If
                                ' The value that just set the marker is tested here too, so the
                                ' marker itself can match. The search is case-insensitive:
                                ' searching "ab" matches a stored "Ab" because both become "AB".
                                If tFoundVrstva = My.Resources.bmz And tFind.ToUpper = retTv.Value.ToString.ToUpper Then
                                    bfound = True
                                    bfoundEnt = True
                                    iCountPoly = iCountPoly + 1
                                    IDs.Add(objId)
                                End If
                                ' After one match the scan of this entity stops, so iCountPoly
                                ' counts matching entities, not matching values.
                                If tFoundVrstva IsNot Nothing And bfoundEnt Then
                                    tFoundVrstva = Nothing
                                    Exit While
                                End If
                            End While
                            rb.Dispose()
                        End If
                    Next
                    ctr.Commit()
                    ctr.Dispose()
                End Using
                ' The count and a plural suffix are passed as format arguments: 1 match gives "",
                ' while 0 or 3 matches give "s".
                ed.WriteMessage(My.Resources.bnb, iCountPoly, If(iCountPoly = 1, "", "s"))
                ' The pickfirst set is rebuilt only when something matched. If nothing matched,
                ' the earlier selection stays cleared. An entity that was both preselected and
                ' matched appears twice in the array.
                If bfound Then
                    Dim selarr(IDs.Count - 1) As ObjectId
                    IDs.CopyTo(selarr, 0)
                    ed.SetImpliedSelection(selarr)
                    IDs.Clear()
                End If
            End If
        Catch ex As System.Exception
            Call Message(ex)
        End Try
    End Sub


    <CommandMethod("PXC_SXD", CommandFlags.Modal Or CommandFlags.UsePickSet Or CommandFlags.Redraw)>
    Public Shared Sub SXD()
        ' PXC_SXD follows the same flow as PXC_SML, but it scans every entity in the drawing and
        ' every extended data value of any application, with no marker condition.
        Try
            Dim iCountPoly As Integer = 0
            Dim bfound As Boolean = False

            Dim doc As Document = Application.DocumentManager.MdiActiveDocument
            Dim ed As Editor = doc.Editor

            Dim IDs As ObjectIdCollection
            Dim tvs As Autodesk.AutoCAD.EditorInput.PromptSelectionResult
            tvs = ed.SelectImplied
            If tvs.Status = PromptStatus.OK Then
                IDs = New ObjectIdCollection(tvs.Value.GetObjectIds)
            Else
                IDs = New ObjectIdCollection
            End If
            'zrušení předešlé selekce (Escape)
            ed.SetImpliedSelection(New ObjectId() {})
            ed.Regen()

            Dim OPPT As New Autodesk.AutoCAD.EditorInput.PromptStringOptions("")
            OPPT.AllowSpaces = True
            OPPT.Message = My.Resources.bnd
            Dim blbResult As Autodesk.AutoCAD.EditorInput.PromptResult
            Do
                blbResult = ed.GetString(OPPT)
                If blbResult.StringResult = "" Then Exit Sub
            Loop Until blbResult.Status = PromptStatus.OK

            If blbResult.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.Cancel Then
                ed.WriteMessage(My.Resources.bnf)
                Exit Sub
            End If
            If blbResult.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.Error Then
                ed.WriteMessage(My.Resources.bnh)
                Exit Sub
            End If

            Dim tFind As String = blbResult.StringResult


            'prostě vybereme všechny a projedeme, zda první atribut vyhovuje hledanému, pokud ano, označíme
            tvs = ed.SelectAll
            If tvs.Status = PromptStatus.Error Then
                ed.WriteMessage(My.Resources.bnj)
                Exit Sub
            End If

            If tvs.Status = PromptStatus.OK Then
                Using ctr As Autodesk.AutoCAD.DatabaseServices.Transaction = doc.TransactionManager.StartTransaction
                    For Each objId As Autodesk.AutoCAD.DatabaseServices.ObjectId In tvs.Value.GetObjectIds

                        Dim ent As Autodesk.AutoCAD.DatabaseServices.Entity = ctr.GetObject(objId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

                        ' XData returns the data of all registered applications, so application
                        ' name entries are compared too. Typing an application name selects every
                        ' entity that carries its data.
                        Dim rb As Autodesk.AutoCAD.DatabaseServices.ResultBuffer = ent.XData
                        If Not rb Is Nothing Then
                            Dim retTv As Autodesk.AutoCAD.DatabaseServices.TypedValue
                            Dim enums As Autodesk.AutoCAD.DatabaseServices.ResultBufferEnumerator
                            Dim bfoundEnt As Boolean = False
                            enums = rb.GetEnumerator

                            While enums.MoveNext
                                retTv = enums.Current
                                ' The first value that matches case-insensitively marks the entity
                                ' and ends its scan, so each entity counts once.
                                If tFind.ToUpper = retTv.Value.ToString.ToUpper Then
                                    bfound = True
                                    bfoundEnt = True
                                    iCountPoly = iCountPoly + 1
                                    IDs.Add(objId)
                                End If
                                If bfoundEnt Then Exit While
                            End While
                            rb.Dispose()
                        End If
                    Next
                    ctr.Commit()
                    ctr.Dispose()
                End Using
                ' The user's text is spliced into the format string, so its braces are doubled to
                ' print literally. For example, searching a{0} puts a{{0}} into the format, which
                ' shows a{0} instead of substituting the count.
                ed.WriteMessage(My.Resources.bnl & tFind.Replace("{", "{{").Replace("}", "}}") & My.Resources.bnn, iCountPoly, If(iCountPoly = 1, "", "s"))
                If bfound Then
                    Dim selarr(IDs.Count - 1) As ObjectId
                    IDs.CopyTo(selarr, 0)
                    ed.SetImpliedSelection(selarr)
                    IDs.Clear()
                End If
            End If
        Catch ex As System.Exception
            Call Message(ex)
        End Try
    End Sub




    <CommandMethod("PXC_PFA", CommandFlags.Modal Or CommandFlags.UsePickSet Or CommandFlags.Redraw)>
    Public Sub AddToPickfirstSet()
        'http://www.theswamp.org/index.php?topic=35433.msg406290#msg406290
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        ' PXC_PFA keeps the current pickfirst set and lets the user add to it through a normal
        ' selection prompt.
        Dim ed As Editor = doc.Editor

        Dim IDs As ObjectIdCollection
        Dim tvs As Autodesk.AutoCAD.EditorInput.PromptSelectionResult
        tvs = ed.SelectImplied
        If tvs.Status = PromptStatus.OK Then
            IDs = New ObjectIdCollection(tvs.Value.GetObjectIds)
        Else
            IDs = New ObjectIdCollection
        End If
        'zrušení předešlé selekce
        ed.SetImpliedSelection(New ObjectId() {})

        ' Clearing the implied selection drops its highlight, so the earlier entities are
        ' highlighted again to show what is kept while GetSelection runs.
        If IDs.Count > 0 Then
            'Highlight all of the previously selected entities.
            Call Highlight(IDs)
        End If

        'Perform a normal selection.
        tvs = ed.GetSelection

        ' On OK, the new picks are appended to the earlier ones and the union becomes the
        ' pickfirst set. If the prompt does not return OK, the earlier selection is not restored.
        If tvs.Status = PromptStatus.OK Then
            For Each objId As Autodesk.AutoCAD.DatabaseServices.ObjectId In tvs.Value.GetObjectIds
                IDs.Add(objId)
            Next
            Dim selarr(IDs.Count - 1) As ObjectId
            IDs.CopyTo(selarr, 0)
            'Add newly selected objects to pickfirst set
            ed.SetImpliedSelection(selarr)
        End If
    End Sub


    ''' <summary>
    ''' Opens each ID for read and highlights it when it is an entity, skipping other object types.
    ''' Nothing is modified, so ending the transaction without Commit loses nothing.
    ''' </summary>
    Private Shared Sub Highlight(ByVal IDs As ObjectIdCollection)
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Using ctr As Autodesk.AutoCAD.DatabaseServices.Transaction = doc.TransactionManager.StartTransaction
            For Each ID As ObjectId In IDs
                Dim ent As Autodesk.AutoCAD.DatabaseServices.Entity = TryCast(ctr.GetObject(ID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.Entity)
                If ent IsNot Nothing Then
                    ent.Highlight()
                End If
            Next
        End Using
    End Sub


    ''' <summary>
    ''' Shows the full exception text, stack trace included, in an error box titled with resource
    ''' bnp. A failure while showing it is swallowed, so a command's catch block never throws again.
    ''' </summary>
    Public Shared Sub Message(ex As System.Exception)
        Try
            MessageBox.Show(ex.ToString, My.Resources.bnp, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch
        End Try
    End Sub

End Class
