' Adds an entered distance to numeric text and attribute values in the active AutoCAD drawing. TAD
' drives the flow: SelectText asks for a keyword, then either a filtered selection set or one
' nested entity, and stores the result in selTextRes or selAttRes instead of returning it. TAD
' checks those statuses and passes the stored result to AddUpText or ModAttText. Those methods
' prompt for the operand, rewrite each value inside one transaction and report how many objects
' changed. The last keyword and the last operand stay in fields, so later prompts offer them as
' defaults.
Imports System.Math
Imports System
Imports System.Windows.Forms

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Application = Autodesk.AutoCAD.ApplicationServices.Application

Public Class TextUtils3

    ' Private variables to hold selections and messages       
    Private SelectText_res As String
    Private SelectText_msg As String
    ''' <summary>
    ''' Last operand accepted by AddUpText or ModAttText; both use it as the default of their
    ''' distance prompt, so one entered value carries over between runs on this instance.
    ''' </summary>
    Private SelectText_varValue As Double
    ''' <summary>
    ''' Set by SelectText when the selection-set branch runs; Nothing means that branch was not
    ''' taken.
    ''' </summary>
    Private selTextRes As PromptSelectionResult
    ''' <summary>
    ''' Set by SelectText when the nested-entity branch runs; passed to ModAttText, whose parameter
    ''' is the base PromptEntityResult type.
    ''' </summary>
    Private selAttRes As PromptNestedEntityResult

    ''' <summary>
    ''' The action is fixed to "+", so every run of this command adds the entered value to the
    ''' selected numbers.
    ''' </summary>
    <CommandMethod("PXC_TAD")> _
    Public Sub TAD()
        Try

            ' Get the current document and its editor,
            Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim ed As Editor = acDoc.Editor

            ' SelectText fills selTextRes or selAttRes as its result rather than returning one.
            SelectText()

            ' Both results are Nothing when SelectText returned before any pick, for example on
            ' its exit keyword or a cancelled keyword prompt.
            If selTextRes Is Nothing AndAlso selAttRes Is Nothing Then
                Exit Sub
            End If

            ' Any status other than None, Cancel or Error falls through to the modification step
            ' below, where the called method repeats its own status check.
            If Not selTextRes Is Nothing Then
                ' Check the returned status
                If selTextRes.Status = PromptStatus.None Then
                    ed.WriteMessage(c_1001)
                    Exit Sub
                ElseIf selTextRes.Status = PromptStatus.Cancel Then
                    ed.WriteMessage(c_1002)
                    Exit Sub
                ElseIf selTextRes.Status = PromptStatus.Error Then
                    Exit Sub
                End If
            End If
            If Not selAttRes Is Nothing Then
                ' Check the returned status
                If selAttRes.Status = PromptStatus.None Then
                    ed.WriteMessage(c_1003)
                    Exit Sub
                ElseIf selAttRes.Status = PromptStatus.Cancel Then
                    Exit Sub
                ElseIf selAttRes.Status = PromptStatus.Error Then
                    Exit Sub
                End If
            End If
            ' selTextRes is tested first, so the selection-set path wins if both fields were
            ' somehow set.
            If Not selTextRes Is Nothing Then
                AddUpText("+", selTextRes)
            ElseIf Not selAttRes Is Nothing Then
                ModAttText("+", selAttRes)
            End If

        Catch ex As System.Exception
            ' Any exception from prompting or editing ends the command here with a message box;
            ' transactions opened in the callees have already been ended by their Finally blocks.
            Message(ex)
        End Try
    End Sub

    ' Initiates a text object modification or select a block
    Sub SelectText()

        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = acDoc.Editor

        ' Cleared on every call so that TAD never acts on a result left over from an earlier run.
        selTextRes = Nothing
        selAttRes = Nothing

        ' On the first run, or when the stored choice is "0", the default is the first keyword.
        If SelectText_res Is Nothing OrElse SelectText_res = "0" Then
            SelectText_res = c_1004
        End If

        Dim pKeyOpts As PromptKeywordOptions
        pKeyOpts = New PromptKeywordOptions("")
        ' AllowNone is False, so pressing Enter on an empty prompt is not accepted as a None
        ' result.
        pKeyOpts.AllowNone = False
        pKeyOpts.Keywords.Add(c_1004)
        pKeyOpts.Keywords.Add(c_1005)
        pKeyOpts.Keywords.Add(c_1006)
        ' The keyword list is not appended automatically because the message is assembled by hand
        ' on the next lines, with the current default placed between two fixed parts.
        pKeyOpts.AppendKeywordsToMessage = False

        pKeyOpts.Keywords.Default = SelectText_res
        pKeyOpts.Message = c_1007 + SelectText_res + c_1008

        ' On OK, StringResult holds the chosen keyword; on Enter it takes the default, which is
        ' the previous choice.
        Dim pKeyRes As PromptResult = ed.GetKeywords(pKeyOpts)
        ' The exit keyword is checked before the status, so choosing it returns with selTextRes and
        ' selAttRes both left as Nothing.
        If pKeyRes.StringResult = c_1006 Then
            Exit Sub
        End If

        ' Cancel and Error leave both result fields as Nothing, which makes TAD return without a
        ' message of its own.
        If pKeyRes.Status = PromptStatus.Cancel Then
            ed.WriteMessage(c_1009)
            Exit Sub
        ElseIf pKeyRes.Status = PromptStatus.Error Then
            ed.WriteMessage(c_1010)
            Exit Sub
        End If

        ' Only this keyword leads to a selection set; the chosen keyword is stored so it becomes
        ' the default next time.
        If pKeyRes.StringResult = c_1011 Then

            ' Keep the chosen keyword as the next default
            SelectText_res = pKeyRes.StringResult

            ' Set the selection filter
            Dim values() As TypedValue = { _
                New TypedValue(DxfCode.Operator, c_1012), _
                New TypedValue(DxfCode.Operator, c_1013), _
                New TypedValue(DxfCode.Start, c_2011), _
                New TypedValue(DxfCode.Operator, c_1015), _
                New TypedValue(DxfCode.Operator, c_1014), _
                New TypedValue(DxfCode.Start, c_1018), _
                New TypedValue(DxfCode.Operator, c_1012), _
                New TypedValue(DxfCode.Operator, c_1016), _
                New TypedValue(DxfCode.Start, c_1019), _
                New TypedValue(DxfCode.Operator, c_1012), _
                New TypedValue(DxfCode.Operator, c_1014), _
                New TypedValue(DxfCode.Start, c_1021), _
                New TypedValue(DxfCode.Operator, c_1012), _
                New TypedValue(DxfCode.Operator, c_1017), _
                New TypedValue(DxfCode.Start, c_2012), _
                New TypedValue(DxfCode.Operator, c_1012), _
                New TypedValue(DxfCode.Operator, c_1013) _
            }

            ' The TypedValue array pairs DxfCode.Operator entries, which open and close logical
            ' groups, with DxfCode.Start entries, which name entity types, so only objects of the
            ' listed types can be picked.
            Dim sFilter As SelectionFilter = New SelectionFilter(values)
            Dim pmtSS As PromptSelectionOptions = _
        New PromptSelectionOptions()

            ' We don't want to allow duplicates in the selection
            ' set and we reject objects that are on locked layers
            pmtSS.AllowDuplicates = False
            ' Objects on locked layers are not offered for selection, so AddUpText never has to
            ' open them for write.
            pmtSS.RejectObjectsOnLockedLayers = True

            ' Loop until an object is selected or the user cancels
            Do
                ' GetSelection repeats on every status except Cancel and OK. Cancel leaves
                ' selTextRes set with that status for TAD to see.
                selTextRes = ed.GetSelection(pmtSS, sFilter)
                If selTextRes.Status = PromptStatus.Cancel Then
                    ed.WriteMessage(c_1020)
                    Exit Sub
                End If
            Loop Until selTextRes.Status = PromptStatus.OK
            ' The loop above only ends on OK or after an early return on Cancel, so this check
            ' runs with an OK status.
            If selTextRes.Status = PromptStatus.OK Then
                ' Do nothing
            ElseIf selTextRes.Status = PromptStatus.Cancel Then
                Exit Sub
            ElseIf selTextRes.Status = PromptStatus.Error Then
                Exit Sub
            Else
                ed.WriteMessage(c_1022 + selTextRes.Status.ToString + c_1023)
                Exit Sub
            End If

        End If

        ' The nested-entity branch picks a single object, which may sit inside a block reference,
        ' and stores the chosen keyword as the next default.
        If pKeyRes.StringResult = c_1024 Then

            ' Keep the chosen keyword as the next default
            SelectText_res = pKeyRes.StringResult

            Dim pNestedEntOptions As New PromptNestedEntityOptions(c_1025)
            pNestedEntOptions.AllowNone = False
            ' Request for objects to be selected in the drawing area
            selAttRes = ed.GetNestedEntity(pNestedEntOptions)

            ' On OK the result stays in selAttRes for TAD; other statuses return, with a message
            ' only for unexpected ones.
            If selAttRes.Status = PromptStatus.OK Then
                ' Do nothing
            ElseIf selAttRes.Status = PromptStatus.Cancel Then
                Exit Sub
            ElseIf selAttRes.Status = PromptStatus.Error Then
                Exit Sub
            Else
                ed.WriteMessage(c_1026 + selAttRes.Status.ToString + c_1023)
                Exit Sub
            End If

        End If

    End Sub

    ''' <summary>
    ''' Writes a fixed notice to the command line of the active document's editor.
    ''' </summary>
    Private Sub PromptStatusResultHandling(ByVal sender As System.Object, ByVal e As SelectionTextInputEventArgs)
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = acDoc.Editor
        ed.WriteMessage("You have selected an Entity Text. Please modify the offset, if you need.")
    End Sub

    ' Apply an operation with an entered value to AutoCAD single-line or multi-line text
    Sub AddUpText(ByVal modAction As String, ByVal selTextRes As PromptSelectionResult)
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = acDoc.Editor
        Dim acCurDb As Database = acDoc.Database
        Dim intModCnt As Integer = 0
        ' Decimal places for the rewritten value come from a system variable read at the start of
        ' each call, so the output follows the drawing's current setting.
        Dim intDecimalPlaces As Short = DirectCast(Application.GetSystemVariable(c_1001), Short)
        Dim doubleVal As Double = 0.0

        Dim psDistanceRes As PromptDoubleResult = Nothing

        ' The operand prompt is skipped only for the action equal to c_1027; in that case
        ' psDistanceRes stays Nothing.
        If modAction <> c_1027 Then
            Dim pdo As New PromptDistanceOptions(c_1028)
            pdo.AllowNone = False
            ' Zero is accepted, so the prompt can take an operand of 0.
            pdo.AllowZero = True
            ' Offering the stored value as default lets the user repeat the last operand by
            ' pressing Enter.
            pdo.DefaultValue = SelectText_varValue
            psDistanceRes = ed.GetDistance(pdo)
            If psDistanceRes.Status = PromptStatus.OK Then
                SelectText_varValue = psDistanceRes.Value
            ElseIf psDistanceRes.Status = PromptStatus.Cancel Then
                ed.WriteMessage(c_1029)
                Exit Sub
            ElseIf psDistanceRes.Status = PromptStatus.Error Then
                ed.WriteMessage(c_1030)
                Exit Sub
            End If
        End If

        ' If the prompt status is OK, objects were selected
        If selTextRes.Status = PromptStatus.OK Then
            Dim tm As Autodesk.AutoCAD.DatabaseServices.TransactionManager = acCurDb.TransactionManager
            ' One transaction covers every selected object, so all edits are committed together in
            ' the Finally block.
            Dim myT As Transaction = tm.StartTransaction()
            Try
                Dim objIds As ObjectId() = selTextRes.Value.GetObjectIds()
                For Each objId As ObjectId In objIds
                    ' Each object is counted first and uncounted when it is skipped, so intModCnt
                    ' ends as the number actually rewritten.
                    intModCnt = intModCnt + 1
                    ' The object is opened for read to learn its type, then opened again for write
                    ' only in the branches that change it; erased objects are opened as well
                    ' because of the True argument.
                    Dim ent As Entity = CType(myT.GetObject(objId, OpenMode.ForRead, True), Entity)
                    ' Branching is done on the runtime class name as a string, compared with the
                    ' c_ constants.
                    Dim ent_Type As String = ent.GetType().Name
                    Select Case ent_Type
                        Case c_1031
                            Dim dbtextObj As DBText = CType(myT.GetObject(objId, OpenMode.ForWrite, True), DBText)
                            ' The text is parsed only when none of the characters in c_1032
                            ' appears in its upper-cased form; otherwise the object is counted
                            ' back out, reported and skipped.
                            If dbtextObj.TextString.ToUpper.IndexOfAny(c_1032.ToCharArray()) = -1 Then
                                doubleVal = Converter.StringToDistance(dbtextObj.TextString)
                            Else
                                intModCnt = intModCnt - 1
                                ed.WriteMessage(c_1033)
                                Continue For
                            End If
                            Select Case modAction
                                Case "+"
                                    ' Example: text "12.5", operand 2.25 and 2 decimal places give
                                    ' DistanceToString(14.75, Decimal, 2), which is written back
                                    ' as "14.75".
                                    dbtextObj.TextString = Converter.DistanceToString(doubleVal + psDistanceRes.Value, DistanceUnitFormat.[Decimal], intDecimalPlaces)
                                Case "-"
                                    dbtextObj.TextString = Converter.DistanceToString(doubleVal - psDistanceRes.Value, DistanceUnitFormat.[Decimal], intDecimalPlaces)
                                Case "*"
                                    dbtextObj.TextString = Converter.DistanceToString(doubleVal * psDistanceRes.Value, DistanceUnitFormat.[Decimal], intDecimalPlaces)
                                Case "/"
                                    dbtextObj.TextString = Converter.DistanceToString(doubleVal / psDistanceRes.Value, DistanceUnitFormat.[Decimal], intDecimalPlaces)
                                Case "^"
                                    dbtextObj.TextString = Converter.DistanceToString(doubleVal ^ psDistanceRes.Value, DistanceUnitFormat.[Decimal], intDecimalPlaces)
                                Case c_1039
                                    ' This case uses only the current value and ignores the
                                    ' entered operand.
                                    dbtextObj.TextString = Converter.DistanceToString(Math.Sqrt(doubleVal), DistanceUnitFormat.[Decimal], intDecimalPlaces)
                                Case c_1040
                                    ' Exit Sub leaves the loop at once but still runs the Finally
                                    ' block, which commits earlier edits and prints the count.
                                    Exit Sub
                                Case Else
                                    ed.WriteMessage(c_1041)
                            End Select
                        Case c_1042
                            Dim mtextObj As MText = CType(myT.GetObject(objId, OpenMode.ForWrite, True), MText)
                            ' The Text property returns the contents without formatting codes, so
                            ' the number is parsed from plain text.
                            If mtextObj.Text.ToUpper.IndexOfAny(c_1043.ToCharArray()) = -1 Then
                                doubleVal = Converter.StringToDistance(mtextObj.Text)
                            Else
                                intModCnt = intModCnt - 1
                                ed.WriteMessage(c_1044)
                                Continue For
                            End If
                            Select Case modAction
                                Case "+"
                                    ' The new value replaces the whole contents through
                                    ' SetContentsRtf, so any formatting the old contents carried
                                    ' is not kept.
                                    mtextObj.SetContentsRtf(Converter.DistanceToString(doubleVal + psDistanceRes.Value, DistanceUnitFormat.[Decimal], intDecimalPlaces))
                                Case "-"
                                    mtextObj.SetContentsRtf(Converter.DistanceToString(doubleVal - psDistanceRes.Value, DistanceUnitFormat.[Decimal], intDecimalPlaces))
                                Case "*"
                                    mtextObj.SetContentsRtf(Converter.DistanceToString(doubleVal * psDistanceRes.Value, DistanceUnitFormat.[Decimal], intDecimalPlaces))
                                Case "/"
                                    mtextObj.SetContentsRtf(Converter.DistanceToString(doubleVal / psDistanceRes.Value, DistanceUnitFormat.[Decimal], intDecimalPlaces))
                                Case "^"
                                    mtextObj.SetContentsRtf(Converter.DistanceToString(doubleVal ^ psDistanceRes.Value, DistanceUnitFormat.[Decimal], intDecimalPlaces))
                                Case c_1050
                                    mtextObj.SetContentsRtf(Converter.DistanceToString(Math.Sqrt(doubleVal), DistanceUnitFormat.[Decimal], intDecimalPlaces))
                                Case c_1051
                                    Exit Sub
                                Case Else
                                    ed.WriteMessage(c_1052)
                            End Select
                        Case c_1053
                            Dim attRefObj As DBText = CType(myT.GetObject(objId, OpenMode.ForWrite, True), DBText)

                            ' An empty value counts as 0, so adding 3.5 to an empty entry writes
                            ' "3.5" at the current precision.
                            If attRefObj.TextString = "" Then
                                doubleVal = 0.0
                            ElseIf attRefObj.TextString.ToUpper.IndexOfAny(c_1054.ToCharArray()) = -1 Then
                                doubleVal = Converter.StringToDistance(attRefObj.TextString)
                            Else
                                intModCnt = intModCnt - 1
                                ed.WriteMessage(c_1055)
                                Continue For
                            End If
                            Select Case modAction
                                Case "+"
                                    attRefObj.TextString = Converter.DistanceToString(doubleVal + psDistanceRes.Value, DistanceUnitFormat.[Decimal], intDecimalPlaces)
                                Case "-"
                                    attRefObj.TextString = Converter.DistanceToString(doubleVal - psDistanceRes.Value, DistanceUnitFormat.[Decimal], intDecimalPlaces)
                                Case "*"
                                    attRefObj.TextString = Converter.DistanceToString(doubleVal * psDistanceRes.Value, DistanceUnitFormat.[Decimal], intDecimalPlaces)
                                Case "/"
                                    attRefObj.TextString = Converter.DistanceToString(doubleVal / psDistanceRes.Value, DistanceUnitFormat.[Decimal], intDecimalPlaces)
                                Case "^"
                                    attRefObj.TextString = Converter.DistanceToString(doubleVal ^ psDistanceRes.Value, DistanceUnitFormat.[Decimal], intDecimalPlaces)
                                Case c_1061
                                    attRefObj.TextString = Converter.DistanceToString(Math.Sqrt(doubleVal), DistanceUnitFormat.[Decimal], intDecimalPlaces)
                                Case c_1062
                                    Exit Sub
                                Case Else
                                    ed.WriteMessage(c_1063)
                            End Select
                        Case c_1064
                            ' Objects of this type are reported and counted back out without being
                            ' opened for write.
                            intModCnt = intModCnt - 1
                            ed.WriteMessage(c_1065)
                        Case Else
                            intModCnt = intModCnt - 1
                            ' The unmatched class name is passed as a format argument, so the
                            ' message shows the actual type that was skipped.
                            ed.WriteMessage(c_1066, ent_Type)
                    End Select
                Next objId
            Finally
                ' The commit sits in Finally, so edits made before an exception or an early Exit
                ' Sub are kept, and the summary is printed in every case.
                myT.Commit()
                tm.Dispose()
                myT.Dispose()
                ' Example: three objects with one skipped give 3 - 1 = 2, printed with the "s"
                ' suffix; a count of exactly 1 gets an empty suffix.
                If intModCnt > 0 Then
                    ed.WriteMessage(c_1067, intModCnt, If(intModCnt = 1, "", "s"))

                Else
                    ed.WriteMessage(c_1068, intModCnt)
                End If
            End Try
        ElseIf selTextRes.Status = PromptStatus.Cancel Then
            ed.WriteMessage(c_1069)
        ElseIf selTextRes.Status = PromptStatus.Error Then
            Exit Sub
        Else
            ed.WriteMessage(c_1070 + selTextRes.Status.ToString + c_1071)
        End If
    End Sub

    ' Apply an operation with an entered value to AutoCAD attributes text
    Sub ModAttText(ByVal modAction As String, ByVal selAttRes As PromptEntityResult)
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = acDoc.Editor
        Dim db As Database = acDoc.Database
        Dim intModCnt As Integer = 0
        ' As in AddUpText, the precision comes from a system variable read at call time.
        Dim intDecimalPlaces As Short = DirectCast(Application.GetSystemVariable(c_1072), Short)
        Dim doubleVal As Double = 0.0
        Dim psDistanceRes As PromptDoubleResult = Nothing

        ' The operand prompt uses the same stored default, so a value entered here is offered
        ' again by AddUpText and the reverse.
        If modAction <> c_1073 Then
            Dim pdo As New PromptDistanceOptions(c_1074)
            pdo.AllowNone = False
            pdo.AllowZero = True
            pdo.DefaultValue = SelectText_varValue
            psDistanceRes = ed.GetDistance(pdo)
            If psDistanceRes.Status = PromptStatus.OK Then
                SelectText_varValue = psDistanceRes.Value
            ElseIf psDistanceRes.Status = PromptStatus.Cancel Then
                ed.WriteMessage(c_1075)
                Exit Sub
            ElseIf psDistanceRes.Status = PromptStatus.Error Then
                ed.WriteMessage(c_1076)
                Exit Sub
            End If
        End If

        ' If the prompt status is OK, objects were selected
        If selAttRes.Status = PromptStatus.OK Then
            Dim tm As Autodesk.AutoCAD.DatabaseServices.TransactionManager = db.TransactionManager
            Dim myT As Transaction = tm.StartTransaction()
            Try
                ' Only one entity is handled here, so the count starts at 1 and is set back to 0
                ' on any skip.
                intModCnt = intModCnt + 1
                ' The class name tested here is taken from the prompt result object, not from the
                ' picked entity.
                Dim ent_Type As String = selAttRes.GetType().Name
                Dim attRefObj As AttributeReference
                Select Case ent_Type
                    Case c_1077
                        ' TryCast returns Nothing when the picked object is not an
                        ' AttributeReference, and that case is reported instead of throwing.
                        attRefObj = TryCast(myT.GetObject(selAttRes.ObjectId, OpenMode.ForWrite, True), AttributeReference)
                        If attRefObj Is Nothing Then
                            intModCnt = intModCnt - 1
                            ed.WriteMessage(c_1078)
                            ' Exit Sub still runs Finally, which commits and prints the zero
                            ' count.
                            Exit Sub
                        Else
                            ' An empty attribute value counts as 0, matching the attribute branch
                            ' of AddUpText.
                            If attRefObj.TextString = "" Then
                                doubleVal = 0.0
                            ElseIf attRefObj.TextString.ToUpper.IndexOfAny(c_1079.ToCharArray()) = -1 Then
                                doubleVal = Converter.StringToDistance(attRefObj.TextString)
                            Else
                                intModCnt = intModCnt - 1
                                ed.WriteMessage(c_1080)
                                Exit Sub
                            End If
                            Select Case modAction
                                Case "+"
                                    attRefObj.TextString = Converter.DistanceToString(doubleVal + psDistanceRes.Value, DistanceUnitFormat.[Decimal], intDecimalPlaces)
                                Case "-"
                                    attRefObj.TextString = Converter.DistanceToString(doubleVal - psDistanceRes.Value, DistanceUnitFormat.[Decimal], intDecimalPlaces)
                                Case "*"
                                    attRefObj.TextString = Converter.DistanceToString(doubleVal * psDistanceRes.Value, DistanceUnitFormat.[Decimal], intDecimalPlaces)
                                Case "/"
                                    attRefObj.TextString = Converter.DistanceToString(doubleVal / psDistanceRes.Value, DistanceUnitFormat.[Decimal], intDecimalPlaces)
                                Case "^"
                                    attRefObj.TextString = Converter.DistanceToString(doubleVal ^ psDistanceRes.Value, DistanceUnitFormat.[Decimal], intDecimalPlaces)
                                Case c_1086
                                    attRefObj.TextString = Converter.DistanceToString(Math.Sqrt(doubleVal), DistanceUnitFormat.[Decimal], intDecimalPlaces)
                                Case c_1087
                                ' This keyword case leaves the value unchanged, yet the object
                                ' stays counted as modified.
                                Case Else
                                    ed.WriteMessage(c_1088)
                            End Select
                        End If
                    Case Else
                        intModCnt = intModCnt - 1
                        ed.WriteMessage(c_1089, ent_Type)
                End Select
            Finally
                ' The commit in Finally keeps the single edit even if the final message fails.
                myT.Commit()
                tm.Dispose()
                myT.Dispose()
                If intModCnt > 0 Then
                    ed.WriteMessage(c_1090, intModCnt, If(intModCnt = 1, "", "s"))
                Else
                    ed.WriteMessage(c_1091, intModCnt)
                End If
            End Try
        ElseIf selAttRes.Status = PromptStatus.Cancel Then
            ed.WriteMessage(c_1092)
        ElseIf selAttRes.Status = PromptStatus.Error Then
            Exit Sub
        Else
            ed.WriteMessage(c_1093 + selAttRes.Status.ToString + c_1094)
        End If

    End Sub

    ' Get the color index of a layer by its name
    Private Shared Function GetLayerColor(ByVal layername As String) As Integer
        ' -1 is returned when no layer has the given name.
        Dim lColor As Integer = -1

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim idtb As ObjectId
        Using trans As Transaction = db.TransactionManager.StartTransaction()
            idtb = db.LayerTableId
            Dim lt As LayerTable = CType(trans.GetObject(idtb, OpenMode.ForRead), LayerTable)
            ' Each layer record is opened in turn and compared by name; the first record whose
            ' name equals layername decides the result.
            For Each idbtr As ObjectId In lt
                Dim ltr As LayerTableRecord = CType(trans.GetObject(idbtr, OpenMode.ForRead), LayerTableRecord)
                If (layername = ltr.Name) Then
                    lColor = ltr.Color.ColorIndex
                    ' Returning from inside the Using block still disposes the transaction.
                    Return lColor
                End If
            Next
        End Using

        Return lColor

    End Function

    ' Display an error message on the screen.
    Public Shared Sub Message(ByVal ex As System.Exception)
        ' Failures while showing the box are swallowed, so reporting an error from TAD's Catch
        ' block cannot raise a second exception.
        Try
            MessageBox.Show(ex.ToString(), c_1095, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Catch
            'do nothing
        End Try
    End Sub

End Class
