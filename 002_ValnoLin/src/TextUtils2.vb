' Adds the PXC_MTV command, which applies one arithmetic operation to numeric text in the drawing.
' MTV first calls SelectText, which asks for a kind of target and leaves either a filtered
' selection set in psr_text or a single nested pick in psr_atttext. MTV then asks for the
' operation and passes it, with whichever result is set, to ModText or ModAttText. Those two ask
' for the operand, parse each target's string as a distance, compute the result and write it back
' as a decimal distance string inside a transaction. The last operand and the last operation and
' target keywords are kept between runs and offered as defaults.
Imports acad = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices

Public Class TextUtils2

    ''' <summary>
    ''' Read once when the instance is created; MTV compares it with "C3D" and refuses to run on a
    ''' match.
    ''' </summary>
    Private acadVersion As String = StartApp.acadVersion()

    ''' <summary>
    ''' Entry point of the command. Every failure path ends in a return, with or without a message.
    ''' Exceptions thrown below, including those from ModAttText, reach the Catch and are shown
    ''' through Message.
    ''' </summary>
    <CommandMethod("PXC_MTV")> _
    Public Sub MTV()

        Try
            Dim doc As Document = acad.DocumentManager.MdiActiveDocument
            Dim ed As Editor = doc.Editor

            ' The check runs before any prompt, so under Civil 3D nothing is selected or changed.
            If acadVersion = "C3D" Then
                ed.WriteMessage("Command Not Supported for Civil 3D")
                Return
            End If

            ' SelectText resets both result fields first, so results from an earlier run never
            ' carry into this one. After it returns, at most one of them is set, because its Text
            ' and AttText branches exclude each other.
            SelectText()

            ' Both stay Nothing when the target keyword prompt ends without a keyword or with
            ' Cancel or Error status, because SelectText returns before any selection in those
            ' cases.
            If psr_text Is Nothing AndAlso psr_atttext Is Nothing Then
                Return
            End If

            ' SelectText stores the selection result even when the pick failed, so a cancelled or
            ' failed selection is caught here, before the operation prompt appears.
            If psr_text IsNot Nothing Then
                If psr_text.Status = PromptStatus.None Then
                    ed.WriteMessage("Object Selection ERROR")
                    Return
                End If
                If psr_text.Status = PromptStatus.Cancel Then
                    ed.WriteMessage("Keyword Selected")
                    Return
                End If
                If psr_text.Status = PromptStatus.Error Then
                    Return
                End If
            End If

            If psr_atttext IsNot Nothing Then
                If psr_atttext.Status = PromptStatus.None Then
                    ed.WriteMessage("Object Selection ERROR")
                    Return
                End If
                If psr_atttext.Status = PromptStatus.Cancel Then
                    Return
                End If
                If psr_atttext.Status = PromptStatus.Error Then
                    Return
                End If
            End If

            ' Static keeps the last accepted operation between calls on this instance. On the
            ' first call it is Nothing and becomes "+".
            Static defMod As String
            If defMod Is Nothing OrElse defMod = " " Then
                defMod = "+"
            End If
            Dim optEntity As New PromptKeywordOptions("")
            optEntity.AllowNone = False
            optEntity.Keywords.Add("+")
            optEntity.Keywords.Add("-")
            optEntity.Keywords.Add("*")
            optEntity.Keywords.Add("/")
            optEntity.Keywords.Add("^")
            optEntity.Keywords.Add("Root")
            optEntity.Keywords.Add("Pwr")
            ' The keyword list is not appended, so the prompt shows only the message with the
            ' current default in angle brackets.
            optEntity.AppendKeywordsToMessage = False
            optEntity.Keywords.Default = defMod
            optEntity.Message = vbLf & "Select Modification Type from Value: <" & defMod & ">"
            Dim modType_prkey As PromptResult = ed.GetKeywords(optEntity)

            ' For a String, = Nothing in VB is true for both Nothing and an empty string, so a
            ' result without a keyword returns here silently, before the status checks further
            ' down.
            If modType_prkey.StringResult = Nothing Then
                Return
            End If

            ' psr_text is tested first; since at most one field is set, the two branches never
            ' both apply. defMod is updated only on OK, so a failed prompt keeps the earlier
            ' default.
            If modType_prkey.Status = PromptStatus.OK AndAlso psr_text IsNot Nothing Then
                defMod = modType_prkey.StringResult
                ModText(defMod, psr_text)

            ElseIf modType_prkey.Status = PromptStatus.OK AndAlso psr_atttext IsNot Nothing Then
                defMod = modType_prkey.StringResult
                ModAttText(defMod, psr_atttext)

            Else
                If modType_prkey.Status = PromptStatus.Cancel Then
                    ed.WriteMessage(vbLf & "ERROR - Valid Numeric Entry Not Found")
                    Return
                End If
                If modType_prkey.Status = PromptStatus.Error Then
                    ed.WriteMessage(vbLf & " Entry Error ")
                    Return
                End If
            End If

        Catch ex As System.Exception
            ' Message shows the full exception text, so the error is reported here and not passed
            ' on to AutoCAD.
            Message(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Written by SelectText and read by MTV; after a call, at most one of the two holds a result.
    ''' </summary>
    Private psr_text As PromptSelectionResult
    Private psr_atttext As PromptNestedEntityResult
    ''' <summary>
    ''' Asks which kind of target to modify, runs the matching selection prompt and stores its
    ''' result in one of the fields above. It returns nothing itself, so callers must read psr_text
    ''' or psr_atttext afterwards.
    ''' </summary>
    Public Sub SelectText()

        Dim doc As Document = acad.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor

        ' Reset first so that a prompt ending early leaves both fields Nothing, which MTV treats
        ' as nothing to do.
        psr_text = Nothing
        psr_atttext = Nothing

        ' Last chosen target keyword, kept between calls like defMod in MTV; it starts as "Text".
        Static objOpt As String
        If objOpt Is Nothing OrElse objOpt = " " Then
            objOpt = "Text"
        End If

        Dim optEntity As New PromptKeywordOptions("")
        optEntity.AllowNone = False
        optEntity.Keywords.Add("Text")
        optEntity.Keywords.Add("AttText")
        optEntity.Keywords.Add("Both")
        optEntity.AppendKeywordsToMessage = False
        optEntity.Keywords.Default = objOpt
        optEntity.Message = vbLf & "Select entities to be modified <" & objOpt & ">: "
        Dim obj_prkey As PromptResult = ed.GetKeywords(optEntity)

        ' As in MTV, an empty or Nothing keyword ends the method with both fields still Nothing.
        If obj_prkey.StringResult = Nothing Then Exit Sub

        If obj_prkey.Status = PromptStatus.Cancel Then
            ed.WriteMessage(vbLf & " -Error keyword entered- ")
            Return
        End If
        If obj_prkey.Status = PromptStatus.Error Then
            ed.WriteMessage(vbLf & " key not Entered ")
            Return
        End If

        ' objOpt is updated only once a recognised keyword has been chosen.
        If obj_prkey.StringResult = "Text" Then
            objOpt = obj_prkey.StringResult

            ' Seventeen entries: an outer <Or ... Or> around five <And ... And> groups, each
            ' holding one DXF entity name, so the prompt accepts an entity of any of these five
            ' types.
            Dim filTyp As TypedValue() = New TypedValue(16) {}
            filTyp(0) = New TypedValue(DxfCode.Operator, "<Or")
            filTyp(1) = New TypedValue(DxfCode.Operator, "<And")
            filTyp(2) = New TypedValue(DxfCode.Start, "TEXT")
            filTyp(3) = New TypedValue(DxfCode.Operator, "And>")
            filTyp(4) = New TypedValue(DxfCode.Operator, "<And")
            filTyp(5) = New TypedValue(DxfCode.Start, "MTEXT")
            filTyp(6) = New TypedValue(DxfCode.Operator, "And>")
            filTyp(7) = New TypedValue(DxfCode.Operator, "<And")
            filTyp(8) = New TypedValue(DxfCode.Start, "DIMENSION")
            filTyp(9) = New TypedValue(DxfCode.Operator, "And>")
            filTyp(10) = New TypedValue(DxfCode.Operator, "<And")
            ' LEADER entities arrive in ModText as DBLeader, which it reports as unsupported and
            ' skips.
            filTyp(11) = New TypedValue(DxfCode.Start, "LEADER")
            filTyp(12) = New TypedValue(DxfCode.Operator, "And>")
            filTyp(13) = New TypedValue(DxfCode.Operator, "<And")
            ' MLEADER entities pass this filter but reach the Case Else in ModText, where they are
            ' reported and not counted.
            filTyp(14) = New TypedValue(DxfCode.Start, "MLEADER")
            filTyp(15) = New TypedValue(DxfCode.Operator, "And>")
            filTyp(16) = New TypedValue(DxfCode.Operator, "Or>")
            Dim filter As New SelectionFilter(filTyp)

            Dim pso As New PromptSelectionOptions()
            pso.AllowDuplicates = False
            ' Objects on locked layers are rejected at pick time, so ModText never opens one of
            ' them for write.
            pso.RejectObjectsOnLockedLayers = True

            ' The result is kept whatever its status; MTV tests the status again, so the returns
            ' below only end this method.
            psr_text = ed.GetSelection(pso, filter)

            If psr_text.Status <> PromptStatus.OK Then
                If psr_text.Status = PromptStatus.Cancel Then
                    Return
                End If
                If psr_text.Status = PromptStatus.Error Then
                    Return
                End If
                ed.WriteMessage(String.Concat(vbLf & " Object selection cancelled - ERROR", psr_text.Status, " "))
                Return
            End If

        End If

        If obj_prkey.StringResult = "AttText" Then
            objOpt = obj_prkey.StringResult

            ' A nested pick returns one entity even from inside a block reference, which is how a
            ' single attribute of a block insert is reached. It can also return any other entity
            ' of the block, which ModAttText rejects by type.
            Dim neo_optAtts As New PromptNestedEntityOptions("Select Attribute Text for Modification")
            neo_optAtts.AllowNone = False
            psr_atttext = ed.GetNestedEntity(neo_optAtts)

            ' The result is already stored, so OK, Cancel and Error all just return and leave the
            ' handling to MTV; any other status prints a message.
            If psr_atttext.Status = PromptStatus.OK Then
                Return
            End If
            If psr_atttext.Status = PromptStatus.Cancel Then
                Return
            End If
            If psr_atttext.Status = PromptStatus.Error Then
                Return
            End If

            ed.WriteMessage(String.Concat(vbLf & " Object selection cancelled - ERROR", psr_atttext.Status, " "))
        End If

    End Sub

    ''' <summary>
    ''' Last operand entered in either Mod method, offered as the default of the next operand
    ''' prompt. It is 0 on a new instance.
    ''' </summary>
    Dim distModVal As Double
    ''' <summary>
    ''' Applies modAction to every object of the selection set inside one transaction. For each
    ''' object it reads the number from the text, combines it with the operand and writes the result
    ''' back as a decimal distance string. Objects whose string is not a plain number are skipped
    ''' and not counted.
    ''' </summary>
    Public Sub ModText(ByVal modAction As String, ByVal selTextRes As PromptSelectionResult)

        Dim doc As Document = acad.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor
        Dim db As Database = doc.Database

        Dim numSelObjs As Integer = 0
        ' LUNITS is read once and passed as the third argument of every DistanceToString call
        ' below.
        Dim lunitsVal As Short = CShort(acad.GetSystemVariable("LUNITS"))
        Dim textVal As Double = 0
        Dim resVal As PromptDoubleResult = Nothing

        ' Root is the only operation that takes no second value. resVal stays Nothing on this
        ' path, so only the Root case may run when no value was asked for. Any new operation
        ' that reads resVal.Value must not be added to this bypass.
        If modAction <> "Root" Then

            Dim optVal As New PromptDistanceOptions(vbLf & " Enter Mod Value:")
            optVal.AllowNone = False
            ' Zero is allowed, so "+" with 0 rewrites each string in decimal form with the same
            ' value.
            optVal.AllowZero = True
            optVal.DefaultValue = distModVal
            ' GetDistance also accepts two picked points, so the operand can be measured in the
            ' drawing.
            resVal = ed.GetDistance(optVal)

            If resVal.Status = PromptStatus.OK Then
                ' Storing the value here makes it the default for the next run. In the cases
                ' below, resVal.Value equals this value.
                distModVal = resVal.Value
            Else
                If resVal.Status = PromptStatus.Cancel Then
                    ed.WriteMessage(vbLf & " Object selection ERROR")
                    Return
                End If
                If resVal.Status = PromptStatus.Error Then
                    ed.WriteMessage(vbLf & " Value not entered ")
                    Return
                End If
            End If

        End If

        If selTextRes.Status = PromptStatus.OK Then

            ' loop through selection set to execute mod of Text using entitiy loop 
            ' start transaction
            Dim tm As Autodesk.AutoCAD.DatabaseServices.TransactionManager = db.TransactionManager
            ' One transaction covers all objects, so their edits are stored together at the single
            ' Commit.
            Dim myT = tm.StartTransaction
            Try
                Dim myObjIDs() As ObjectId = selTextRes.Value.GetObjectIds
                Dim myE As Entity
                Dim ent_Type As String
                For Each myObj As ObjectId In myObjIDs

                    ' Each object is counted first, and each skip path below subtracts one again.
                    numSelObjs += 1
                    ' Opened for read only to learn the runtime type; the matching case reopens it
                    ' for write. The True argument also allows erased objects to be opened.
                    myE = CType(myT.GetObject(myObj, OpenMode.ForRead, True), Entity)

                    ' The .NET class name selects the case, so the names below must match the
                    ' managed classes exactly, such as DBText for TEXT.
                    ent_Type = myE.GetType().Name

                    'get object type for individual and perform mod
                    Try
                        Select Case ent_Type
                            Case "DBText"
                                Dim txt As DBText = CType(myT.GetObject(myObj, OpenMode.ForWrite, True), DBText)

                                ' Any letter from A to Z rejects the string, which also rejects
                                ' exponent forms such as 1E3. Example: "12.5" passes and parses to
                                ' 12.5; with "+" and an operand of 2.5, the text becomes the
                                ' decimal string for 15.
                                If txt.TextString.ToUpper.IndexOfAny("ABCDEFGHIJKLMNOPQRSTUVWXYZ".ToCharArray()) = -1 Then
                                    ' A sign is accepted only at the start: "-4" and "+4" are
                                    ' parsed, while "10-20" is reported and skipped.
                                    If txt.TextString.Contains("-") OrElse txt.TextString.Contains("+") Then
                                        If txt.TextString.StartsWith("-") OrElse txt.TextString.StartsWith("+") Then
                                            textVal = Converter.StringToDistance(txt.TextString)
                                        Else
                                            numSelObjs -= 1
                                            ed.WriteMessage(vbLf & "Invalid TEXT String Include Enclosures ")
                                            Continue For
                                        End If
                                    Else
                                        textVal = Converter.StringToDistance(txt.TextString)
                                    End If
                                Else
                                    numSelObjs -= 1
                                    ed.WriteMessage(vbLf & "Invalid TEXT String Format ")
                                    Continue For
                                End If

                                ' Every operation uses the operand from the prompt except Root,
                                ' which takes the square root of the text value alone.
                                Select Case modAction
                                    Case "+"
                                        txt.TextString = Converter.DistanceToString(textVal + resVal.Value, DistanceUnitFormat.Decimal, lunitsVal)
                                    Case "-"
                                        txt.TextString = Converter.DistanceToString(textVal - resVal.Value, DistanceUnitFormat.Decimal, lunitsVal)
                                    Case "*"
                                        txt.TextString = Converter.DistanceToString(textVal * resVal.Value, DistanceUnitFormat.Decimal, lunitsVal)
                                    Case "/"
                                        txt.TextString = Converter.DistanceToString(textVal / resVal.Value, DistanceUnitFormat.Decimal, lunitsVal)
                                    Case "^"
                                        txt.TextString = Converter.DistanceToString(textVal ^ resVal.Value, DistanceUnitFormat.Decimal, lunitsVal)
                                    Case "Root"
                                        txt.TextString = Converter.DistanceToString(Math.Sqrt(textVal), DistanceUnitFormat.Decimal, lunitsVal)
                                    ' Return ends the method at once; the Finally below then
                                    ' disposes the transaction, which has not been committed at
                                    ' that point.
                                    Case "Pwr"
                                        Return
                                    Case Else
                                        ed.WriteMessage(vbLf & "Error - No Valid Modification Action Selected" & " ")
                                        Continue For
                                End Select

                            Case "MText"
                                Dim mtxt As MText = CType(myT.GetObject(myObj, OpenMode.ForWrite, True), MText)

                                'test for symbols
                                If mtxt.Text.ToUpper.IndexOfAny("ABCDEFGHIJKLMNOPQRSTUVWXYZ".ToCharArray()) = -1 Then
                                    ' Text gives the MText contents without formatting codes, so
                                    ' the number is parsed from the plain characters.
                                    textVal = Converter.StringToDistance(mtxt.Text)
                                Else
                                    numSelObjs -= 1
                                    ed.WriteMessage(vbLf & "Invalid TEXT String Format")
                                    Continue For
                                End If

                                Select Case modAction
                                    Case "+"
                                        mtxt.SetContentsRtf(Converter.DistanceToString(textVal + resVal.Value, DistanceUnitFormat.Decimal, lunitsVal))
                                    Case "-"
                                        mtxt.SetContentsRtf(Converter.DistanceToString(textVal - resVal.Value, DistanceUnitFormat.Decimal, lunitsVal))
                                    Case "*"
                                        mtxt.SetContentsRtf(Converter.DistanceToString(textVal * resVal.Value, DistanceUnitFormat.Decimal, lunitsVal))
                                    Case "/"
                                        mtxt.SetContentsRtf(Converter.DistanceToString(textVal / resVal.Value, DistanceUnitFormat.Decimal, lunitsVal))
                                    Case "^"
                                        mtxt.SetContentsRtf(Converter.DistanceToString(textVal ^ resVal.Value, DistanceUnitFormat.Decimal, lunitsVal))
                                    Case "Root"
                                        mtxt.SetContentsRtf(Converter.DistanceToString(Math.Sqrt(textVal), DistanceUnitFormat.Decimal, lunitsVal))
                                    Case "Pwr"
                                        Return
                                    Case Else
                                        ed.WriteMessage(vbLf & "Error - No Valid Modification Action Selected" & " ")
                                        Continue For
                                End Select

                            Case "RotatedDimension", "AlignedDimension", "ArcDimension", "DiametricDimension", "RadialDimension", _
                                 "RadialDimensionLarge", "LineAngularDimension2", "Point3AngularDimension", "OrdinateDimension"
                                ' All the listed dimension classes share Dimension.DimensionText,
                                ' the text override, so one branch handles them all.
                                Dim dts As Dimension = CType(myT.GetObject(myObj, OpenMode.ForWrite, True), Dimension)

                                ' An empty override means the measured value is shown; it is taken
                                ' as 0 here. Example: "+" with an operand of 5 sets the override
                                ' to 5 instead of adding 5 to the measurement.
                                If dts.DimensionText = "" Then
                                    textVal = 0
                                ElseIf dts.DimensionText.ToUpper.IndexOfAny("ABCDEFGHIJKLMNOPQRSTUVWXYZ".ToCharArray()) = -1 Then
                                    textVal = Converter.StringToDistance(dts.DimensionText)
                                Else
                                    numSelObjs -= 1
                                    ed.WriteMessage(vbLf & "Invalid TEXT String Format")
                                    Continue For
                                End If

                                Select Case modAction
                                    Case "+"
                                        dts.DimensionText = Converter.DistanceToString(textVal + resVal.Value, DistanceUnitFormat.Decimal, lunitsVal)
                                    Case "-"
                                        dts.DimensionText = Converter.DistanceToString(textVal - resVal.Value, DistanceUnitFormat.Decimal, lunitsVal)
                                    Case "*"
                                        dts.DimensionText = Converter.DistanceToString(textVal * resVal.Value, DistanceUnitFormat.Decimal, lunitsVal)
                                    Case "/"
                                        dts.DimensionText = Converter.DistanceToString(textVal / resVal.Value, DistanceUnitFormat.Decimal, lunitsVal)
                                    Case "^"
                                        dts.DimensionText = Converter.DistanceToString(textVal ^ resVal.Value, DistanceUnitFormat.Decimal, lunitsVal)
                                    Case "Root"
                                        dts.DimensionText = Converter.DistanceToString(Math.Sqrt(textVal), DistanceUnitFormat.Decimal, lunitsVal)
                                    Case "Pwr"
                                        Return
                                    Case Else
                                        ed.WriteMessage(vbLf & "Error - No Valid Modification Action Selected" & " ")
                                        Continue For
                                End Select

                            Case "DBLeader"
                                numSelObjs -= 1
                                ed.WriteMessage(vbLf & "Direct Leader selection not supported" & " ")
                                Continue For

                            Case Else
                                numSelObjs -= 1
                                ' Reached for objects the filter lets through but no case handles,
                                ' such as MLeader; the type name is shown in the message.
                                ed.WriteMessage(vbLf & "Error - No Valid Object Seclected {0}", ent_Type)
                        End Select
                    Catch ex As System.Exception
                        ' A string with no letters that is still no distance, such as "%", is
                        ' skipped like one with letters, and the loop goes on with the next object.
                        numSelObjs -= 1
                        ed.WriteMessage(vbLf & "Invalid TEXT String Format ")
                    End Try

                Next
                ' Committed only when the whole loop ran; after an error the changes are undone.
                myT.Commit()    'close/dispose transactions

            Finally
                ' The Finally runs on every exit: after the Commit, after an exception and after
                ' the early Return for Pwr, and the count message is printed in each case.
                tm.Dispose()
                myT.Dispose()

                If numSelObjs > 0 Then
                    ' Example: three objects selected and one skipped print "2 Selected Objects
                    ' Modified"; the suffix is empty only for a count of 1.
                    ed.WriteMessage(vbLf & "{0} Selected Object{1} Modified" + " ", numSelObjs, If(numSelObjs = 1, "", "s"))
                Else
                    ed.WriteMessage(vbLf & "Error - No Objects Number Modified= " & "{0} ", numSelObjs)
                End If

            End Try

        ElseIf selTextRes.Status = PromptStatus.Cancel Then
            ed.WriteMessage(vbLf & " Object(s) selection CANCELLED - No selection ")
            Return
        ElseIf selTextRes.Status = PromptStatus.Error Then
            Return
        Else
            ed.WriteMessage(String.Concat(vbLf & "ERROR - problem with object selection  ", selTextRes.Status, " "))
            Return
        End If

    End Sub

    ''' <summary>
    ''' Performs the same calculation as ModText for the single entity picked with GetNestedEntity;
    ''' MTV passes psr_atttext, whose type derives from PromptEntityResult. The Commit sits in the
    ''' Finally, so it runs on every exit path, including early returns and exceptions.
    ''' </summary>
    Public Sub ModAttText(ByVal modAction As String, ByVal selAttRes As PromptEntityResult)

        Dim doc As Document = acad.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor
        Dim db As Database = doc.Database

        Dim numSelObjs As Integer = 0
        Dim lunitsVal As Short = CShort(acad.GetSystemVariable("LUNITS"))
        Dim textVal As Double = 0
        Dim resVal As PromptDoubleResult = Nothing

        ' As in ModText, Root asks for no value and resVal stays Nothing.
        If modAction <> "Root" Then

            Dim optVal As New PromptDistanceOptions(vbLf & " Enter Mod Value: ")
            optVal.AllowNone = False
            optVal.AllowZero = True
            optVal.DefaultValue = distModVal
            resVal = ed.GetDistance(optVal)

            If resVal.Status = PromptStatus.OK Then
                distModVal = resVal.Value
            Else
                If resVal.Status = PromptStatus.Cancel Then
                    ed.WriteMessage(vbLf & " Object Selection ERROR")
                    Return
                End If
                If resVal.Status = PromptStatus.Error Then
                    ed.WriteMessage(vbLf & " Value not Entered ")
                    Return
                End If
            End If

        End If

        ' start transaction
        If selAttRes.Status = PromptStatus.OK Then
            Dim tm As Autodesk.AutoCAD.DatabaseServices.TransactionManager = db.TransactionManager
            Dim myT = tm.StartTransaction
            Try
                ' Starts at 1 for the one picked object; each rejection path sets it back to 0.
                numSelObjs += 1

                ' Opened for read only to learn the type. A pick inside a block can return any
                ' entity, and only an AttributeReference is modified.
                Dim ent_Type As String = myT.GetObject(selAttRes.ObjectId, OpenMode.ForRead, True).GetType().Name

                'get object type for individual and perform mod
                Select Case ent_Type
                    Case "AttributeReference"
                        Dim txt As AttributeReference = TryCast(myT.GetObject(selAttRes.ObjectId, OpenMode.ForWrite, True), AttributeReference)
                        If txt Is Nothing Then
                            numSelObjs -= 1
                            ed.WriteMessage(vbLf & "ERROR - Attribute Text not found to Modify")
                            Return
                        End If

                        ' An empty attribute value counts as 0, as an empty dimension override
                        ' does in ModText.
                        If txt.TextString = "" Then
                            textVal = 0
                        ElseIf txt.TextString.ToUpper.IndexOfAny("ABCDEFGHIJKLMNOPQRSTUVWXYZ".ToCharArray()) = -1 Then
                            textVal = Converter.StringToDistance(txt.TextString)
                        Else
                            numSelObjs -= 1
                            ed.WriteMessage(vbLf & "Invalid TEXT String Format")
                            ' Exit Select leaves the outer Select Case ent_Type, not just the If,
                            ' so the operation below is skipped and control goes to the Finally.
                            Exit Select
                        End If

                        Select Case modAction
                            Case "+"
                                txt.TextString = Converter.DistanceToString(textVal + resVal.Value, DistanceUnitFormat.Decimal, lunitsVal)
                            Case "-"
                                txt.TextString = Converter.DistanceToString(textVal - resVal.Value, DistanceUnitFormat.Decimal, lunitsVal)
                            Case "*"
                                txt.TextString = Converter.DistanceToString(textVal * resVal.Value, DistanceUnitFormat.Decimal, lunitsVal)
                            Case "/"
                                txt.TextString = Converter.DistanceToString(textVal / resVal.Value, DistanceUnitFormat.Decimal, lunitsVal)
                            Case "^"
                                txt.TextString = Converter.DistanceToString(textVal ^ resVal.Value, DistanceUnitFormat.Decimal, lunitsVal)
                            Case "Root"
                                txt.TextString = Converter.DistanceToString(Math.Sqrt(textVal), DistanceUnitFormat.Decimal, lunitsVal)
                            ' Return ends the method at once; the Finally still runs and, with the
                            ' count still at 1, reports one object.
                            Case "Pwr"
                                Return
                            Case Else
                                ed.WriteMessage(vbLf & "Error - No Valid Modification Action Selected" & " ")

                        End Select

                    Case Else
                        numSelObjs -= 1
                        ed.WriteMessage(vbLf & "ERROR - No Valid Object Selected {0}", ent_Type)
                End Select


            Finally
                myT.Commit()    'close/dispose transactions
                tm.Dispose()
                myT.Dispose()

                If numSelObjs > 0 Then
                    ed.WriteMessage(vbLf & "{0} Selected Object{1} Modified" + " ", numSelObjs, If(numSelObjs = 1, "", "s"))
                Else
                    ed.WriteMessage(vbLf & "Error - No Objects Number Modified= " & "{0} ", numSelObjs)
                End If
            End Try

        ElseIf psr_text.Status = PromptStatus.Cancel Then
            ed.WriteMessage(vbLf & " Object(s) selection CANCELLED - No selection ")
            Return
        ElseIf psr_text.Status = PromptStatus.Error Then
            Return
        Else
            ed.WriteMessage(String.Concat(vbLf & "ERROR - problem with object selection  ", psr_text.Status, " "))
            Return
        End If

    End Sub

    ''' <summary>
    ''' Returns the color index of the layer whose name equals layerName, or -1 when no layer has that
    ''' name. The string = is case-sensitive under the default Option Compare Binary.
    ''' </summary>
    Private Shared Function mod_color(ByVal layerName As String) As Integer

        Dim colorIndex As Integer = -1

        Dim doc As Document = acad.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database


        Dim lt As LayerTable
        Dim ltr As LayerTableRecord

        ' Using disposes the transaction on both returns. The transaction only reads, so it is
        ' never committed.
        Using myT As Transaction = db.TransactionManager.StartTransaction
            Dim idLayerTable As ObjectId = db.LayerTableId
            lt = myT.GetObject(idLayerTable, OpenMode.ForRead)


            ' Each layer record is opened in turn, and the loop stops at the first name that
            ' matches.
            For Each itm As ObjectId In lt
                ltr = myT.GetObject(itm, OpenMode.ForRead)

                If layerName = ltr.Name Then
                    colorIndex = ltr.Color.ColorIndex
                    Return colorIndex
                End If

            Next

        End Using

        Return colorIndex
    End Function


    ''' <summary>
    ''' Shows the full exception, stack trace included, in a modal message box. The empty Catch
    ''' stops a failure to show the box from raising a new exception inside the caller's Catch.
    ''' </summary>
    Public Shared Sub Message(ByVal ex As System.Exception)

        Try
            System.Windows.Forms.MessageBox.Show(ex.ToString(), "Error", _
             System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.[Error])
        Catch

        End Try
    End Sub


End Class
