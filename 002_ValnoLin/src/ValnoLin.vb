' Adds two AutoCAD commands. PXC_MSS asks for a keyword and remembers it in a shared field as the
' next default. It then takes a first selection, gathers the picked entities' layer names or
' colors as comma-joined lists depending on the option, and asks for a second selection through a
' filter built from that choice. PXC_GETCOLOR takes a selection and writes to the command line how
' each entity's color is defined, with layer and ACI index values. Both classes open objects for
' read in transactions that end without Commit, and both find a layer's color index by scanning
' the layer table.
Imports System
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Xml.XPath

Imports System.Windows
Imports System.Windows.Media


Public Class MakeSelectionSet
    ''' <summary>
    ''' Shared, so the keyword chosen in one run of PXC_MSS becomes the default of the next run in
    ''' the same session; it starts as Nothing and is filled from resources on first use.
    ''' </summary>
    Private Shared lastKeyword As String

    <CommandMethod("PXC_MSS")> _
    Public Sub MSS()
        Try

            Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

            If lastKeyword Is Nothing Then
                lastKeyword = My.Resources.selByCLRorLayr
            End If

            Dim keywordOpts As New PromptKeywordOptions("")
            keywordOpts.AllowNone = False
            keywordOpts.Keywords.Add(My.Resources.selByLayer)
            keywordOpts.Keywords.Add(My.Resources.selByCLR)
            keywordOpts.AppendKeywordsToMessage = True
            keywordOpts.Keywords.Default = lastKeyword
            keywordOpts.Message = My.Resources.whatToSel
            Dim keywordRes As PromptResult = _
                ed.GetKeywords(keywordOpts)

            If keywordRes.Status = PromptStatus.OK Then
                ' Stored before dispatch, so even a choice that only prints a message or exits
                ' becomes the next default.
                lastKeyword = keywordRes.StringResult

                ' Cases compare against resource strings at run time. The selByLayer and
                ' selByCLRorLayr keywords and the literal "Закрыть" start a selection, while
                ' selByCLR only writes a message.
                Select Case keywordRes.StringResult
                    Case My.Resources.selByLayer
                        SelectObjects(lastKeyword)
                    Case My.Resources.selByCLRorLayr
                        SelectObjects(lastKeyword)
                    Case "Закрыть"
                        SelectObjects(lastKeyword)
                        ed.WriteMessage(My.Resources.property1 & keywordRes.StringResult & My.Resources.property2)

                    Case My.Resources.selByCLR
                        ed.WriteMessage(My.Resources.property3 & keywordRes.StringResult & My.Resources.property4)
                    Case My.Resources.exitNode
                        Exit Sub
                    Case Else
                        ed.WriteMessage(My.Resources.smthgWrong)
                End Select

            ElseIf keywordRes.Status = PromptStatus.Cancel Then
                ed.WriteMessage(My.Resources.okayWeLeave)
                Exit Sub
            ElseIf keywordRes.Status = PromptStatus.Error Then
                ed.WriteMessage(My.Resources.okayWeLeave)
                Exit Sub
            End If

        Catch ex As System.Exception
            ' An exception from the prompts or the selection work is shown in a message box
            ' instead of reaching AutoCAD.
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs two selections. The first gathers entities whose layers or colors describe the choice;
    ''' the second is filtered by a single TypedValue built from that choice. The first prompt
    ''' rejects duplicates and objects on locked layers, so those never reach the layer or color
    ''' lists.
    ''' </summary>
    Sub SelectObjects(ByVal selectedOption As String)

        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim lay As String = Nothing
        Dim clr As String = Nothing
        Dim selOpt As String = Nothing

        Dim pso As New PromptSelectionOptions()
        pso.MessageForAdding = My.Resources.selectBy & selectedOption & My.Resources.selectBy2
        pso.AllowDuplicates = False
        pso.RejectObjectsOnLockedLayers = True

        Dim selres As PromptSelectionResult = _
            ed.GetSelection(pso)

        If selres.Status = PromptStatus.OK Then


            ' Only one of the two lists is filled, chosen by the option text; the other stays
            ' Nothing.
            If selectedOption = My.Resources.selByLayer Then
                lay = GetLayerByEnt(selres)
            End If

            If selectedOption = My.Resources.selByCLR Then
                clr = GetColorByEnt(selres)
            End If


            ' A one-element array; unless the option equals filterKeywordLayer, its element keeps
            ' the default TypedValue.
            Dim typedvals(0) As TypedValue

            If selectedOption = My.Resources.filterKeywordLayer Then
                ' A layer-name filter treats commas as separating alternatives, so the list "A,B"
                ' matches entities on layer A or layer B.
                typedvals(0) = New TypedValue(DxfCode.LayerName, lay)
            ElseIf selectedOption = My.Resources.filterKeywordColor Then

            End If


            If selectedOption = My.Resources.selOwnObTypes Then
                ' With no colors collected, clr is Nothing and the prompt shows an empty string in
                ' its place; selSameLayer uses the layer list as it is.
                selOpt = If(clr, "")
            ElseIf selectedOption = My.Resources.selSameLayer Then
                selOpt = lay
            End If

            Dim filt As New SelectionFilter(typedvals)
            Dim opts As New PromptSelectionOptions()
            opts.AllowDuplicates = False
            opts.RejectObjectsOnLockedLayers = True
            opts.MessageForAdding = My.Resources.selectBy1 & selectedOption & My.Resources.selectBy3 & selOpt & My.Resources.selectBy4
            ed.GetSelection(opts, filt)


        End If

        If PromptStatus.Keyword.ToString = My.Resources.cancel Then
            ed.WriteMessage(My.Resources.okClose)
            Exit Sub

        ElseIf selres.Status = PromptStatus.Cancel Then
            ed.WriteMessage(My.Resources.noOb)

        ElseIf selres.Status = PromptStatus.OK Then

        End If


    End Sub

    ''' <summary>
    ''' Writes the layer message only when the typed text is exactly "1"; any other input is
    ''' ignored.
    ''' </summary>
    Public Shared Sub OnLayerKeywordInput(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.EditorInput.SelectionTextInputEventArgs)

        Dim ed As Autodesk.AutoCAD.EditorInput.Editor = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor

        If e.Input = "1" Then

            ed.WriteMessage(My.Resources.layer & e.Input.ToString)

        End If

    End Sub

    ''' <summary>
    ''' Opens each selected entity for read and builds a comma-joined list of distinct layer names
    ''' in selection order, so entities on A, B, A give "A,B". The first entity sets the list;
    ''' counter is 0 only then, so later entities always pass its test. An empty selection returns
    ''' Nothing. The transaction is disposed without Commit, which only ends the reads.
    ''' </summary>
    Public Shared Function GetLayerByEnt(ByVal res As PromptSelectionResult) As String
        Dim layName As String = Nothing
        Dim counter As Integer = 0

        Dim tm As Autodesk.AutoCAD.DatabaseServices.TransactionManager = _
            Autodesk.AutoCAD.ApplicationServices. _
            Application.DocumentManager. _
            MdiActiveDocument.Database.TransactionManager

        Using myT As Transaction = tm.StartTransaction()
            Dim selObs() As ObjectId = res.Value.GetObjectIds()
            Dim ent As Entity

            For Each myId As ObjectId In selObs

                ent = tm.GetObject(myId, OpenMode.ForRead)


                If layName Is Nothing Then
                    layName = ent.Layer
                Else
                    If layName.Length > 0 Then
                        If Not counter < 1 Then
                            ' Repeats are found by whole name, so a name already in the list is
                            ' not added again. With "Walls" listed, "Wall" is still added.
                            If Not layName.Split(","c).Contains(ent.Layer) Then

                                layName = layName & "," & ent.Layer
                            End If
                        End If
                    End If
                End If
                counter = counter + 1
            Next
        End Using

        Return layName
    End Function


    ''' <summary>
    ''' Builds a comma-joined list of distinct color strings for ByLayer entities. Each string is
    ''' the index of the entity's layer, passed through ColorIndexToStr without standard names, so
    ''' layers with indexes 1, 3, 1 give "1,3". A message naming each color method goes to the
    ''' command line. A ByPen entity, or a ByColor check inside the ByLayer branch, returns the list
    ''' gathered so far at once.
    ''' </summary>
    Public Shared Function GetColorByEnt(ByVal res As PromptSelectionResult) As String

        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim colorList As String = Nothing
        Dim layerColor As String = Nothing
        Dim counter As Integer = 0

        Dim tm As Autodesk.AutoCAD.DatabaseServices.TransactionManager = _
           Application.DocumentManager. _
           MdiActiveDocument.Database.TransactionManager

        Using trans As Transaction = tm.StartTransaction()
            Dim selObs() As ObjectId = res.Value.GetObjectIds()
            Dim obEnt As Entity


            For Each ob As ObjectId In selObs

                obEnt = tm.GetObject(ob, OpenMode.ForRead)
                If obEnt.Color.IsByLayer = True Then
                    ed.WriteMessage(My.Resources.byLayer)
                    ed.WriteMessage(My.Resources.curColor & obEnt.Color.ToString)

                    ' The entity's color is ByLayer here, so the value recorded is the layer's
                    ' index; a layer the lookup cannot find gives -1, which ColorIndexToStr turns
                    ' into "1".
                    layerColor = ColorIndexToStr(GetColorIndexByLayerName(obEnt.Layer), False)

                    If colorList Is Nothing Then
                        colorList = layerColor
                    Else
                        If colorList.Length > 0 Then
                            If counter >= 1 Then
                                If Not colorList.Split(","c).Contains(layerColor) Then

                                    colorList = colorList & "," & layerColor

                                End If
                            End If
                        End If
                    End If

                    ' The ByBlock, ByAci and ByColor checks sit inside the ByLayer branch, so they
                    ' are reached only for entities whose color tested ByLayer; the ByBlock branch
                    ' adds layerColor as computed above.
                    If obEnt.Color.IsByBlock = True Then
                        ed.WriteMessage(My.Resources.byBlock)
                        If colorList Is Nothing Then
                            colorList = layerColor
                        Else
                            If colorList.Length > 0 Then
                                If counter >= 1 Then
                                    If Not colorList.Split(","c).Contains(layerColor) Then

                                        colorList = colorList & "," & layerColor

                                    End If
                                End If
                            End If
                        End If

                    End If


                    If obEnt.Color.IsByAci Then
                        ed.WriteMessage(My.Resources.byAci)
                        layerColor = ColorIndexToStr(GetColorIndexByLayerName(obEnt.Layer), False)

                        If colorList Is Nothing Then
                            colorList = layerColor
                        Else
                            If colorList.Length > 0 Then
                                If counter >= 1 Then
                                    If Not colorList.Split(","c).Contains(layerColor) Then

                                        colorList = colorList & "," & layerColor

                                    End If
                                End If
                            End If
                        End If

                    End If

                    If obEnt.Color.IsByColor = True Then
                        ed.WriteMessage(My.Resources.byColor)
                        Return colorList
                    End If

                End If

                If obEnt.Color.IsByPen = True Then
                    ed.WriteMessage(My.Resources.byPen)
                    Return colorList

                End If

                ' Skipped when a branch above returns early, so counter holds the number of
                ' entities fully processed.
                counter = counter + 1
            Next

        End Using
        Return colorList

    End Function

    ''' <summary>
    ''' Scans the layer table and returns the ColorIndex of the first record whose name equals
    ''' layerName, or -1 when none does. Returning inside Using still disposes the transaction.
    ''' </summary>
    Private Shared Function GetColorIndexByLayerName(ByVal layerName As String) As Integer
        Dim result As Integer = -1
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database

        Using trans As Transaction = db.TransactionManager.StartTransaction()

            Dim layTblId As ObjectId = db.LayerTableId
            Dim layTbl As LayerTable = trans.GetObject(layTblId, OpenMode.ForRead)

            For Each layId As ObjectId In layTbl
                Dim layRec As LayerTableRecord = trans.GetObject(layId, OpenMode.ForRead)
                If (layerName = layRec.Name) Then

                    result = layRec.Color.ColorIndex
                    Return result
                End If

            Next
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Opens each selected entity for read and counts them, but name is never assigned, so the
    ''' result is always Nothing.
    ''' </summary>
    Public Shared Function xGetColorByEnt(ByVal res As PromptSelectionResult) As String
        Dim name As String = Nothing
        Dim counter As Integer = 0

        Dim tm As Autodesk.AutoCAD.DatabaseServices.TransactionManager = _
            Autodesk.AutoCAD.ApplicationServices. _
            Application.DocumentManager. _
            MdiActiveDocument.Database.TransactionManager

        Using myT As Transaction = tm.StartTransaction()
            Dim selObs() As ObjectId = res.Value.GetObjectIds()
            Dim ent As Entity

            For Each myId As ObjectId In selObs

                ent = tm.GetObject(myId, OpenMode.ForRead)


                counter = counter + 1
            Next

        End Using
        Return name
    End Function

    ''' <summary>
    ''' Turns an ACI index into display text, dropping the sign first so -1 yields "1". Index 0
    ''' gives the byBlock resource and 256 the byLayer resource whatever convertStandard is. With
    ''' convertStandard True, 1 to 7 map to named color resources. Other values, or any value when
    ''' it is False, become their number: 3 gives green when True and "3" when False.
    ''' </summary>
    Public Shared Function ColorIndexToStr(ByVal color As Integer, ByVal convertStandard As Boolean) As String

        Dim colorStr As String
        color = Math.Abs(color)

        If color = 0 Then

            colorStr = My.Resources.byBlock
        ElseIf color = 256 Then
            colorStr = My.Resources.byLayer
        Else

            If convertStandard = True Then
                If color = 1 Then
                    colorStr = My.Resources.red
                ElseIf color = 2 Then
                    colorStr = My.Resources.yellow
                ElseIf color = 3 Then
                    colorStr = My.Resources.green
                ElseIf color = 4 Then
                    colorStr = My.Resources.cyan
                ElseIf color = 5 Then
                    colorStr = My.Resources.blue
                ElseIf color = 6 Then
                    colorStr = My.Resources.violet
                ElseIf color = 7 Then
                    colorStr = My.Resources.white
                Else
                    colorStr = color.ToString
                End If
            Else
                colorStr = color.ToString
            End If

        End If

        Return colorStr

    End Function

    ''' <summary>
    ''' Shows the full exception text in an error message box; a failure while showing it is caught
    ''' and swallowed.
    ''' </summary>
    Public Shared Sub Message(ByVal ex As System.Exception)
        Try

            System.Windows.Forms.MessageBox.Show(ex.ToString, My.Resources.excepStr, _
                            System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        Catch
        End Try
    End Sub

End Class

''' <summary>
''' Reports, for each selected entity, how its color is defined and what index and RGB values go
''' with it.
''' </summary>
Public Class color

    <CommandMethod("PXC_GETCOLOR")> _
    Public Sub GetObjectColor()

        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor


        Dim pso As New PromptSelectionOptions()
        pso.MessageForAdding = My.Resources.UKNitem
        pso.AllowDuplicates = False
        pso.RejectObjectsOnLockedLayers = True
        Dim res As PromptSelectionResult = ed.GetSelection(pso)

        If res.Status = PromptStatus.OK Then

            ' The returned string is discarded; GetColorByEnt reports through command-line
            ' messages and returns Nothing.
            GetColorByEnt(res)
        End If

        ' Cancel ends with the terminated message; an empty selection writes nothing.
        If res.Status = PromptStatus.Cancel Then
            ed.WriteMessage(My.Resources.terminated)
            Exit Sub

        ElseIf res.Status = PromptStatus.None Then

        End If

    End Sub

    ''' <summary>
    ''' Writes color details for each selected entity to the command line and returns Nothing.
    ''' Unlike the MakeSelectionSet version, the ByLayer, ByBlock, ByAci and ByColor checks are
    ''' separate If blocks, each run on its own test. ByLayer and ByBlock entities also report their
    ''' layer's index from the layer table.
    ''' </summary>
    Public Shared Function GetColorByEnt(ByVal res As PromptSelectionResult) As String

        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor

        Dim tm As Autodesk.AutoCAD.DatabaseServices.TransactionManager = doc.TransactionManager


        Using trans As Transaction = tm.StartTransaction()
            Dim selObs() As ObjectId = res.Value.GetObjectIds()
            Dim obEnt As Entity


            For Each ob As ObjectId In selObs

                obEnt = trans.GetObject(ob, OpenMode.ForRead)
                If obEnt.Color.IsByLayer = True Then
                    ed.WriteMessage(My.Resources.definedByLayer)
                    ed.WriteMessage(My.Resources.layer_curColor & obEnt.Color.ToString)
                    Dim lay As String = obEnt.Layer

                    ed.WriteMessage(My.Resources.layer_currentLayer & lay & My.Resources.keepCurrentLayer)
                    Dim clrIndexLayer As Integer = GetColorIndexByLayerName(lay)
                    ed.WriteMessage(My.Resources.layerContains_WhichIndex & clrIndexLayer & My.Resources.valueClrIndex)


                End If

                If obEnt.Color.IsByBlock = True Then
                    ed.WriteMessage(My.Resources.everthingIn)
                    Dim lay As String = obEnt.Layer

                    ed.WriteMessage(My.Resources.layer_currentLayer & lay & My.Resources.keepCurrentLayer)
                    Dim clrIndexLayer As Integer = GetColorIndexByLayerName(lay)
                    ed.WriteMessage(My.Resources.layerContains_WhichIndex & clrIndexLayer & My.Resources.valueClrIndex)


                End If

                If obEnt.Color.IsByAci = True Then
                    ed.WriteMessage(My.Resources.clrIsSpecAsColor)

                    ' ColorValue gives a System.Drawing.Color; rebuilding it with FromArgb from
                    ' its A, R, G and B parts yields the same color for the message.
                    Dim clr As System.Drawing.Color = obEnt.Color.ColorValue
                    Dim argbColor As System.Drawing.Color = System.Drawing.Color.FromArgb(clr.A, obEnt.Color.ColorValue.R, obEnt.Color.ColorValue.G, obEnt.Color.ColorValue.B)
                    ed.WriteMessage(String.Concat(My.Resources.dataTyp, argbColor, My.Resources.sysDrawClr))

                    ' LookUpRgb maps the ACI index to its RGB value packed in an Integer;
                    ' LookUpAci below maps RGB parts back to an ACI index.
                    Dim clrECfromSD As Integer = EntityColor.LookUpRgb(obEnt.Color.ColorIndex)
                    ed.WriteMessage(My.Resources.net_dataTyp & clrECfromSD & My.Resources.net_sysDrawClr)


                    Dim clrSDtoACI As System.Drawing.Color = obEnt.Color.ColorValue
                    clrECfromSD = EntityColor.LookUpAci(clrSDtoACI.R, obEnt.Color.ColorValue.G, obEnt.Color.ColorValue.B)
                    ed.WriteMessage(My.Resources.acadACI & clrECfromSD & My.Resources.indexACADACI)


                    clrECfromSD = obEnt.Color.ColorIndex
                    ed.WriteMessage(My.Resources.acadColorIdx & clrECfromSD & My.Resources.aCADColorIdx)

                End If

                If obEnt.Color.IsByColor = True Then
                    ed.WriteMessage(My.Resources.clrIsSpecAsArgb)
                    Dim clr As System.Drawing.Color = obEnt.Color.ColorValue
                    Dim argbColor As System.Drawing.Color = System.Drawing.Color.FromArgb(clr.A, obEnt.Color.ColorValue.R, obEnt.Color.ColorValue.G, obEnt.Color.ColorValue.B)
                    ed.WriteMessage(String.Concat(My.Resources.dataTypComplexclr, argbColor, My.Resources.sysDrawClr))

                    ' Same lookups as the ACI branch, applied to a color defined by RGB.
                    Dim clrECfromSD As Integer = EntityColor.LookUpRgb(obEnt.Color.ColorIndex)
                    ed.WriteMessage(My.Resources.clrInADCITable & clrECfromSD & My.Resources.dRG)


                    Dim clrSDtoACI As System.Drawing.Color = obEnt.Color.ColorValue
                    clrECfromSD = EntityColor.LookUpAci(clrSDtoACI.R, obEnt.Color.ColorValue.G, obEnt.Color.ColorValue.B)
                    ed.WriteMessage(My.Resources.clrInACADACITable & clrECfromSD & My.Resources.clrInACADWithoutXent)

                End If
            Next

        End Using
        Return Nothing

    End Function

    ''' <summary>
    ''' Same scan as the MakeSelectionSet copy: the first layer with a matching name supplies its
    ''' ColorIndex, and -1 is returned when none matches.
    ''' </summary>
    Private Shared Function GetColorIndexByLayerName(ByVal layerName As String) As Integer
        Dim result As Integer
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database

        Using trans As Transaction = db.TransactionManager.StartTransaction()

            Dim layTblId As ObjectId = db.LayerTableId
            Dim layTbl As LayerTable = trans.GetObject(layTblId, OpenMode.ForRead)

            For Each layId As ObjectId In layTbl

                Dim layRec As LayerTableRecord = trans.GetObject(layId, OpenMode.ForRead)
                If (layerName = layRec.Name) Then

                    result = layRec.Color.ColorIndex
                    Return result
                End If

            Next
        End Using
        result = -1
        Return result
    End Function

End Class
