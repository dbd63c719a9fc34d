' Registers AutoCAD commands that place single-line text beside a segment: either the segment's
' measured length (PXC_DML) or a string the user types (PXC_TL1, PXC_TL2, PXC_TL3). Each command
' first asks for a keyword that decides whether the segment comes from two picked points or from
' selected entities. It then hands off to DrawDimText or DrawText. Those compute the segment's
' midpoint and angle, offset the text at right angles to the segment, and append a DBText to model
' space inside a transaction. Private fields keep the last keyword and the last string for each
' text command, so later prompts offer them as defaults. Exceptions caught by the commands are
' shown in a dialog through Message.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD
''' <summary>
''' Holds the command handlers and their remembered prompt defaults. The commands are instance
''' methods, so the remembered values live on the instance the command runs on.
''' </summary>
Public Class TextUtils1
    ''' <summary>
    ''' Last keyword chosen at the PXC_DML prompt. DimensinOnLine resets it to the Enter keyword
    ''' when it is Nothing or equals the not-defined constant, then offers it as the prompt default.
    ''' </summary>
    Private _drawDimTextBy As String
    ''' <summary>
    ''' Last keyword chosen at the draw-by prompt shared by the three text commands. TextOnLine
    ''' resets it to the Enter keyword in the same way.
    ''' </summary>
    Private _DrawTextBy As String
    ''' <summary>
    ''' The string the current TextOnLine call offers as its default. Once confirmed, it is passed
    ''' to DrawText.
    ''' </summary>
    Private _DrawTextLastString As String
    ''' <summary>
    ''' Identifies which of the three text commands is running. TextOnLine uses it to decide which
    ''' per-command field to update, and DrawText uses it to pick the matching text height.
    ''' </summary>
    Private _DrawTextOn As String
    ''' <summary>
    ''' Last string used by PXC_TL1. The next two fields hold the same for PXC_TL2 and PXC_TL3, so
    ''' each command remembers its own text independently.
    ''' </summary>
    Private _DrawTextLine As String
    Private _DrawTextSpace As String
    Private _DrawTextDimLine As String
#Region "DimensinOnLine"
    ''' <summary>
    ''' This Command is used to draw text on line.
    ''' </summary>
    <CommandMethod("PXC_DML")> _
   Public Sub DimensinOnLine()
        Try
            Dim Doc As Document = Application.DocumentManager.MdiActiveDocument
            Dim ed As Editor = Doc.Editor
            'ckecks drawTextBy
            If _drawDimTextBy Is Nothing OrElse _drawDimTextBy = TextCommands.cDrawDimBy_NotDefined Then _drawDimTextBy = TextCommands.cDrawDimBy_Enter
            'Set keywords
            Dim optDrawTextBy As New PromptKeywordOptions("")
            optDrawTextBy.AllowNone = False
            optDrawTextBy.Keywords.Add(TextCommands.cDrawDimBy_Enter)
            optDrawTextBy.Keywords.Add(TextCommands.cDrawDimBy_Select)
            optDrawTextBy.Keywords.Add(TextCommands.cDrawDimBy_Close)
            optDrawTextBy.AppendKeywordsToMessage = True
            ' The remembered choice becomes the default, so the prompt offers the previous mode.
            optDrawTextBy.Keywords.Default = _drawDimTextBy
            optDrawTextBy.Message = TextCommands.cMsgDimTextBy
            'Get keywords
            Dim resDrawTextBy As PromptResult = ed.GetKeywords(optDrawTextBy)
            ' Any status other than OK, Cancel or Error falls through every branch, and the
            ' command ends without a message.
            If resDrawTextBy.Status = PromptStatus.OK Then
                ' Stored before dispatching, so the choice persists even if the drawing step is
                ' cancelled or fails.
                _drawDimTextBy = resDrawTextBy.StringResult
                ' Enter and Select both go to DrawDimText, which branches on the keyword itself.
                ' Close ends the command without drawing.
                Select Case resDrawTextBy.StringResult
                    Case TextCommands.cDrawDimBy_Enter
                        DrawDimText(_drawDimTextBy)
                    Case TextCommands.cDrawDimBy_Select
                        DrawDimText(_drawDimTextBy)
                    Case TextCommands.cDrawDimBy_Close
                        Exit Sub
                    ' Reached only if GetKeywords returns a string that is not one of the three
                    ' registered keywords.
                    Case Else
                        ed.WriteMessage(TextCommands.cMsgUnknownStringError)
                End Select
            ElseIf resDrawTextBy.Status = PromptStatus.Cancel Then
                ed.WriteMessage(TextCommands.cMsgCancel)
                Exit Sub
            ElseIf resDrawTextBy.Status = PromptStatus.Error Then
                ed.WriteMessage(TextCommands.cMsgError)
                Exit Sub
            End If
        Catch ex As System.Exception
            ' Exceptions from the prompt or from DrawDimText are shown in a dialog instead of
            ' propagating to AutoCAD.
            TextUtils1.Message(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Draws a segment's length as text centred beside it. With the Enter keyword the segment comes
    ''' from two picked points; with the Select keyword each entity passing the filter gives one
    ''' text. Any other keyword draws nothing. This method catches no exceptions of its own;
    ''' DimensinOnLine reports them.
    ''' </summary>
    Public Sub DrawDimText(ByVal drawTextBy As String)
        Dim Doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = Doc.Editor
        Dim db As Database = Doc.Database
        'Get current system settings
        Dim currElevation As Double = CDbl(Application.GetSystemVariable("ELEVATION"))
        Dim currLayer As String = CStr(Application.GetSystemVariable("CLAYER"))
        Dim ceColor As String = Application.GetSystemVariable("CECOLOR")
        ' CECOLOR is a string. A numeric value is used directly as the colour index, "BYBLOCK"
        ' maps to 0, and anything else maps to 256. For example, "1" gives 1 and "BYLAYER" gives
        ' 256.
        Dim currColor As Short = If(IsNumeric(ceColor), CShort(ceColor), If(ceColor.ToUpper() = "BYBLOCK", 0S, 256S))
        ' Text height is DIMTXT scaled by ELEVATION. For example, DIMTXT 2.5 with ELEVATION 2
        ' gives 5.0, and an elevation of 0 gives a height of 0.
        Dim defTextHeight As Double = CDbl(Application.GetSystemVariable("DIMTXT")) * currElevation
        ' Half the height. Adding another half height below puts the text centre one full text
        ' height from the segment. Because the text is middle-aligned, its near edge then sits
        ' half a height clear of the line.
        Dim defTextOffset As Double = defTextHeight / 2
        Dim currTextStyle As String = CStr(Application.GetSystemVariable("TEXTSTYLE"))
        ' LUPREC sets the number of decimal places in the length string.
        Dim linearPrecision As Short = CShort(Application.GetSystemVariable("LUPREC"))
        'Get current UCS
        Dim currUcsMatrix As Matrix3d = ed.CurrentUserCoordinateSystem
        'Check Draw by
        If drawTextBy = TextCommands.cDrawDimBy_Enter Then
            ' One options object serves both point prompts; its message and base point are changed
            ' between them.
            Dim optPickPoint As New PromptPointOptions("")
            Dim resPickPoint As PromptPointResult
            Dim pickPoint As Point3d
            Dim secondPoint As Point3d
            'Set first point
            optPickPoint.Message = TextCommands.cMsgPromptStPoint
            optPickPoint.AllowNone = False
            resPickPoint = ed.GetPoint(optPickPoint)
            If resPickPoint.Status = PromptStatus.Cancel Then
                ed.WriteMessage(TextCommands.cMsgCancel)
                Exit Sub
            ElseIf resPickPoint.Status = PromptStatus.Error Then
                Exit Sub
            End If
            ' GetPoint returns points in UCS coordinates, which is why the finished text is
            ' transformed by the UCS matrix afterwards.
            pickPoint = resPickPoint.Value
            'Set second point
            optPickPoint.Message = TextCommands.cMsgPromptEndPoint
            ' Setting the base point makes the second prompt draw a dashed rubber-band line from
            ' the first point.
            optPickPoint.BasePoint = pickPoint
            optPickPoint.UseBasePoint = True
            optPickPoint.UseDashedLine = True
            resPickPoint = ed.GetPoint(optPickPoint)
            If resPickPoint.Status = PromptStatus.Cancel Then
                ed.WriteMessage(TextCommands.cMsgCancel)
                Exit Sub
            ElseIf resPickPoint.Status = PromptStatus.Error Then
                Exit Sub
            End If
            ' secondPoint holds the second picked point, which ends the measured segment.
            secondPoint = resPickPoint.Value
            'Start transaction
            If resPickPoint.Status = PromptStatus.OK Then
                Dim tm As DatabaseServices.TransactionManager = db.TransactionManager
                Dim tr As Transaction = tm.StartTransaction
                Try
                    ' Only the midpoint of this segment is used; the length is measured directly
                    ' between the two points.
                    Dim baseLine As New LineSegment3d(pickPoint, secondPoint)
                    Dim midPoint As Point3d = baseLine.MidPoint
                    ' Both the text rotation and the side it lands on depend on this angle, so
                    ' reversing the pick order changes both.
                    Dim angle As Double = CustF.Angle(pickPoint, secondPoint)
                    ' Moves from the midpoint at right angles to the segment (angle plus 90
                    ' degrees) by defTextOffset + defTextHeight / 2, which equals one text height.
                    ' With height 2.5, the text centre lies 2.5 units from the midpoint.
                    Dim offsetPoint As Point3d = CustF.PolarPoint(midPoint, angle + CustF.Deg2Rad(90), defTextOffset + defTextHeight / 2)
                    ' Formats the 3D distance between the points as a decimal string with LUPREC
                    ' places. With LUPREC 2, a distance of 12.3456 becomes 12.35.
                    Dim dimText As String = Converter.DistanceToString(pickPoint.DistanceTo(secondPoint), DistanceUnitFormat.Decimal, linearPrecision)
                    Dim blockTbl As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                    ' The text always goes into model space, opened for write so it can be
                    ' appended, whatever layout is active.
                    Dim blockTableRec As BlockTableRecord = tr.GetObject(blockTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    Dim textStyleR As TextStyleTableRecord = Nothing
                    Dim textStyleT As TextStyleTable = tr.GetObject(db.TextStyleTableId, OpenMode.ForRead)
                    ' The style is looked up by the name in TEXTSTYLE; the DBText needs its
                    ' ObjectId.
                    textStyleR = TryCast(tr.GetObject(textStyleT(currTextStyle), OpenMode.ForRead), TextStyleTableRecord)
                    Dim dimensionedText As New DBText
                    dimensionedText.TextString = dimText
                    dimensionedText.HorizontalMode = TextHorizontalMode.TextCenter
                    dimensionedText.VerticalMode = TextVerticalMode.TextVerticalMid
                    dimensionedText.AlignmentPoint = offsetPoint
                    dimensionedText.Rotation = angle
                    dimensionedText.Height = defTextHeight
                    dimensionedText.Layer = currLayer
                    dimensionedText.ColorIndex = currColor
                    dimensionedText.TextStyleId = textStyleR.ObjectId
                    ' The geometry was built in UCS coordinates. Transforming by the UCS-to-world
                    ' matrix moves both the position and the rotation into world coordinates,
                    ' where entities are stored.
                    dimensionedText.TransformBy(currUcsMatrix)
                    ' A new entity is appended to the block record and then registered with the
                    ' transaction, so that it is kept when the transaction commits.
                    blockTableRec.AppendEntity(dimensionedText)
                    tr.AddNewlyCreatedDBObject(dimensionedText, True)
                Finally
                    ' Commit sits in Finally, so it runs even when an exception leaves the block
                    ' early; that exception still propagates afterwards.
                    tr.Commit()
                    tm.Dispose()
                    tr.Dispose()
                End Try
            End If
        End If
        ' Checked separately from the Enter block, but a single keyword can match only one of the
        ' two.
        If drawTextBy = TextCommands.cDrawDimBy_Select Then
            'Create TypedValue array to define filter criteria
            Dim acTypValAr(0) As TypedValue
            ' A single-entry filter on the DXF entity-type code, using the type name in
            ' TextCommands.cSelectDimension.
            acTypValAr.SetValue(New TypedValue(DxfCode.Start, TextCommands.cSelectDimension), 0)
            'Assign the filter criteria to a SelectionFilter object
            Dim acSelFtr As New SelectionFilter(acTypValAr)
            'Get multiple selection options
            Dim selPickPoint As New PromptSelectionOptions()
            selPickPoint.MessageForAdding = TextCommands.cMsgPromptSelDimLines
            ' Disallowing duplicates stops one entity from yielding two overlapping texts.
            ' Entities on locked layers are rejected.
            selPickPoint.AllowDuplicates = False
            selPickPoint.RejectObjectsOnLockedLayers = True
            ' GetSelection applies the filter while the user picks, so non-matching entities are
            ' not added to the result.
            Dim selRes As PromptSelectionResult = ed.GetSelection(selPickPoint, acSelFtr)
            'selection status
            If selRes.Status = PromptStatus.OK Then
                Dim tm As DatabaseServices.TransactionManager = db.TransactionManager
                Dim tr As Transaction = tm.StartTransaction
                Try
                    ' All selected entities share one transaction, so the texts for the whole
                    ' selection are committed together.
                    For Each objId As ObjectId In selRes.Value.GetObjectIds
                        ' Each selected object is read as a Line; its start and end points define
                        ' the segment.
                        Dim dimensionLine As Line = tr.GetObject(objId, OpenMode.ForRead)
                        ' Line endpoints are stored in world coordinates. Converting them to UCS
                        ' puts them in the same space as picked points, so the placement code and
                        ' the final UCS transform apply unchanged.
                        Dim pickPoint As Point3d = CustF.Wcs2Ucs(dimensionLine.StartPoint)
                        Dim secondPoint As Point3d = CustF.Wcs2Ucs(dimensionLine.EndPoint)
                        Dim baseLine As New LineSegment3d(pickPoint, secondPoint)
                        Dim midPoint As Point3d = baseLine.MidPoint
                        Dim angle As Double = CustF.Angle(pickPoint, secondPoint)
                        Dim offsetPoint As Point3d = CustF.PolarPoint(midPoint, angle + CustF.Deg2Rad(90), defTextOffset + defTextHeight / 2)
                        ' Same placement and length formatting as the Enter branch, repeated for
                        ' each line in turn.
                        Dim dimText As String = Converter.DistanceToString(pickPoint.DistanceTo(secondPoint), DistanceUnitFormat.Decimal, linearPrecision)
                        'Get Curret Space
                        Dim blockTbl As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                        Dim blockTableRec As BlockTableRecord = tr.GetObject(blockTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                        'Get TextStyleRecord
                        Dim textStyleR As TextStyleTableRecord = Nothing
                        Dim textStyleT As TextStyleTable = tr.GetObject(db.TextStyleTableId, OpenMode.ForRead)
                        textStyleR = TryCast(tr.GetObject(textStyleT(currTextStyle), OpenMode.ForRead), TextStyleTableRecord)
                        'Draw DBText
                        Dim dimensionedText As New DBText
                        dimensionedText.TextString = dimText
                        dimensionedText.HorizontalMode = TextHorizontalMode.TextCenter
                        dimensionedText.VerticalMode = TextVerticalMode.TextVerticalMid
                        dimensionedText.AlignmentPoint = offsetPoint
                        dimensionedText.Rotation = angle
                        dimensionedText.Height = defTextHeight
                        dimensionedText.ColorIndex = currColor
                        dimensionedText.TextStyleId = textStyleR.ObjectId
                        dimensionedText.TransformBy(currUcsMatrix)
                        blockTableRec.AppendEntity(dimensionedText)
                        tr.AddNewlyCreatedDBObject(dimensionedText, True)
                    Next
                Finally
                    tr.Commit()
                    tm.Dispose()
                    tr.Dispose()
                End Try
            Else
                If selRes.Status = PromptStatus.Cancel Then
                    ed.WriteMessage(TextCommands.cMsgCancel)
                    Exit Sub
                End If
                If selRes.Status = PromptStatus.Error Then Exit Sub
                ' Any other non-OK status is reported with its value placed between two message
                ' strings.
                ed.WriteMessage(String.Concat(TextCommands.cMsgSelectionStatusError, selRes.Status, TextCommands.cMsgPeriod))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the colour index of the layer whose name equals lname, or -1 when no layer matches.
    ''' The transaction only reads and is disposed without a commit.
    ''' </summary>
    Private Shared Function GetColorIndex(ByVal lname As String) As Integer
        Dim aciVal As Integer = -1
        Dim Doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = Doc.Database
        ' Start a transaction
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim acLyrTbl As LayerTable
            Dim acLyrTblId As ObjectId = db.LayerTableId

            acLyrTbl = tr.GetObject(acLyrTblId, OpenMode.ForRead)
            ' Stops at the first matching layer. Layer names are unique in a drawing, so at most
            ' one can match.
            For Each layId As ObjectId In acLyrTbl
                Dim ltr As LayerTableRecord = tr.GetObject(layId, OpenMode.ForRead)
                If lname = ltr.Name Then
                    aciVal = ltr.Color.ColorIndex
                    Return aciVal
                End If
            Next
        End Using
        ' Reached only when the loop finds no match, so the result is the initial -1.
        Return aciVal
    End Function
#End Region
#Region "TextOnLine"
    ''' <summary>
    ''' PXC_TL1, PXC_TL2 and PXC_TL3 differ only in the mode they set and the remembered string they
    ''' pass as the default. TextOnLine and DrawText do the rest.
    ''' </summary>
    <CommandMethod("PXC_TL1")> _
   Public Sub TextOnLine1()
        Try
            ' _DrawTextOn must be set before TextOnLine is called, because TextOnLine uses it to
            ' store the confirmed string and to choose the text height.
            _DrawTextOn = TextCommands.cDrawTextLine
            TextOnLine(_DrawTextLine)
        Catch ex As System.Exception
            TextUtils1.Message(ex)
        End Try
    End Sub
    <CommandMethod("PXC_TL2")> _
   Public Sub TextOnLine2()
        Try
            _DrawTextOn = TextCommands.cDrawTextSpace
            TextOnLine(_DrawTextSpace)
        Catch ex As System.Exception
            TextUtils1.Message(ex)
        End Try
    End Sub
    <CommandMethod("PXC_TL3")> _
   Public Sub TextOnLine3()
        Try
            _DrawTextOn = TextCommands.cDrawTextDimLine
            TextOnLine(_DrawTextDimLine)
        Catch ex As System.Exception
            TextUtils1.Message(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Prompts for the text, offering text as the default, then for the draw-by keyword, and passes
    ''' both to DrawText. The confirmed string is written back into the field for the current mode,
    ''' so the same command offers it next time.
    ''' </summary>
    Public Sub TextOnLine(ByVal text As String)
        Try
            Dim Doc As Document = Application.DocumentManager.MdiActiveDocument
            Dim ed As Editor = Doc.Editor
            'Last text Check/Update
            _DrawTextLastString = text
            ' On a command's first run its field is still Nothing, so the default becomes
            ' TextCommands.cDrawTextNone.
            If _DrawTextLastString Is Nothing Then _DrawTextLastString = TextCommands.cDrawTextNone
            Dim optDrawTextLstString As New PromptStringOptions("")
            optDrawTextLstString.AllowSpaces = True
            optDrawTextLstString.AppendKeywordsToMessage = True
            optDrawTextLstString.DefaultValue = _DrawTextLastString
            optDrawTextLstString.Message = TextCommands.cMsgPromptTextString
            ' AllowSpaces lets the string contain spaces, instead of the space bar ending the
            ' input.
            Dim resDrawTextLstString As PromptResult = ed.GetString(optDrawTextLstString)
            If resDrawTextLstString.Status = PromptStatus.Cancel Then
                ed.WriteMessage(TextCommands.cMsgCancel)
                Exit Sub
            ElseIf resDrawTextLstString.Status = PromptStatus.Error Then
                ed.WriteMessage(TextCommands.cMsgError)
                Exit Sub
                'Draw By Check/Update
            ElseIf _DrawTextBy Is Nothing OrElse _DrawTextBy = TextCommands.cDrawTextBy_NotDefined Then
                _DrawTextBy = TextCommands.cDrawTextBy_Enter
            End If
            'Set keywords
            Dim optDrawTextBy As New PromptKeywordOptions("")
            optDrawTextBy.AllowNone = False
            optDrawTextBy.Keywords.Add(TextCommands.cDrawTextBy_Enter)
            optDrawTextBy.Keywords.Add(TextCommands.cDrawTextBy_Select)
            optDrawTextBy.Keywords.Add(TextCommands.cDrawTextBy_Close)
            optDrawTextBy.AppendKeywordsToMessage = True
            ' The last draw-by choice becomes the default; it is shared by all three text
            ' commands.
            optDrawTextBy.Keywords.Default = _DrawTextBy
            optDrawTextBy.Message = TextCommands.cMsgDrawTextBy
            'Get keywords
            Dim resDrawTextBy As PromptResult = ed.GetKeywords(optDrawTextBy)
            If resDrawTextBy.Status = PromptStatus.OK Then
                _DrawTextBy = resDrawTextBy.StringResult
                ' The per-command string fields are updated only after the keyword prompt
                ' succeeds, so cancelling either prompt leaves the previous text defaults in
                ' place.
                _DrawTextLastString = resDrawTextLstString.StringResult
                ' Copies the string into the field for the running command; for example, PXC_TL2
                ' updates _DrawTextSpace. A mode that matches none of the three cases updates
                ' nothing.
                Select Case _DrawTextOn
                    Case TextCommands.cDrawTextLine
                        _DrawTextLine = _DrawTextLastString
                    Case TextCommands.cDrawTextSpace
                        _DrawTextSpace = _DrawTextLastString
                    Case TextCommands.cDrawTextDimLine
                        _DrawTextDimLine = _DrawTextLastString
                End Select
                ' Enter and Select both go to DrawText, which branches on drawBy. Close ends the
                ' command without drawing.
                Select Case resDrawTextBy.StringResult
                    Case TextCommands.cDrawTextBy_Enter
                        DrawText(_DrawTextOn, _DrawTextBy, _DrawTextLastString)
                    Case TextCommands.cDrawTextBy_Select
                        DrawText(_DrawTextOn, _DrawTextBy, _DrawTextLastString)
                    Case TextCommands.cDrawTextBy_Close
                        Exit Sub
                    Case Else
                        ed.WriteMessage(TextCommands.cMsgUnknownStringError)
                        Exit Sub
                End Select
            ElseIf resDrawTextBy.Status = PromptStatus.Cancel OrElse resDrawTextLstString.Status = PromptStatus.Cancel Then
                ed.WriteMessage(TextCommands.cMsgCancel)
                Exit Sub
            ElseIf resDrawTextBy.Status = PromptStatus.Error OrElse resDrawTextLstString.Status = PromptStatus.Error Then
                ed.WriteMessage(TextCommands.cMsgError)
                Exit Sub
            End If
        Catch ex As System.Exception
            TextUtils1.Message(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Draws text beside segments like DrawDimText does, but uses the given string instead of a
    ''' measured length and picks the height from funcName. It catches its own exceptions and shows
    ''' them through Message.
    ''' </summary>
    Public Sub DrawText(ByVal funcName As String, ByVal drawBy As String, ByVal text As String)
        Try
            Dim Doc As Document = Application.DocumentManager.MdiActiveDocument
            Dim ed As Editor = Doc.Editor
            Dim db As Database = Doc.Database
            'Get current system settings
            Dim currLayer As String = CStr(Application.GetSystemVariable("CLAYER"))
            ' The colour comes from the current layer's own colour index rather than from CECOLOR,
            ' so the text gets a fixed colour equal to the layer's. If no layer matches, the index
            ' is -1.
            Dim currColor As Integer = GetColorIndex(currLayer)
            ' Used only when funcName matches none of the three modes; the height then stays 3.5
            ' with no elevation scaling.
            Dim defTextHeight As Double = 3.5
            Dim currElevation As Double = CDbl(Application.GetSystemVariable("ELEVATION"))
            Dim currTextStyle As String = CStr(Application.GetSystemVariable("TEXTSTYLE"))
            'Get current UCS
            Dim currUcsMatrix As Matrix3d = ed.CurrentUserCoordinateSystem
            'Set text height
            If funcName = TextCommands.cDrawTextSpace Then
                defTextHeight = 2.5 * currElevation
            ElseIf funcName = TextCommands.cDrawTextLine Then
                defTextHeight = 3.5 * currElevation
            ElseIf funcName = TextCommands.cDrawTextDimLine Then
                defTextHeight = 5 * currElevation
            End If
            ' As in DrawDimText, the perpendicular distance below works out to one text height.
            ' For a height of 7.0, the text centre sits 7.0 from the midpoint.
            Dim defTextOffset As Double = defTextHeight / 2
            'Cehck Draw by
            If drawBy = TextCommands.cDrawTextBy_Enter Then
                Dim optPickPoint As New PromptPointOptions("")
                Dim resPickPoint As PromptPointResult
                Dim pickPoint As Point3d
                Dim secondPoint As Point3d
                'Set first point
                optPickPoint.Message = TextCommands.cMsgPromptStPoint
                optPickPoint.AllowNone = False
                resPickPoint = ed.GetPoint(optPickPoint)
                If resPickPoint.Status = PromptStatus.Cancel Then
                    ed.WriteMessage(TextCommands.cMsgCancel)
                    Exit Sub
                ElseIf resPickPoint.Status = PromptStatus.Error Then
                    Exit Sub
                End If
                pickPoint = resPickPoint.Value
                'Set second point
                optPickPoint.Message = TextCommands.cMsgPromptEndPoint
                optPickPoint.BasePoint = pickPoint
                optPickPoint.UseBasePoint = True
                optPickPoint.UseDashedLine = True
                resPickPoint = ed.GetPoint(optPickPoint)
                If resPickPoint.Status = PromptStatus.Cancel Then
                    ed.WriteMessage(TextCommands.cMsgCancel)
                    Exit Sub
                ElseIf resPickPoint.Status = PromptStatus.Error Then
                    Exit Sub
                End If
                secondPoint = resPickPoint.Value
                'selection status
                If resPickPoint.Status = PromptStatus.OK Then
                    Dim tm As DatabaseServices.TransactionManager = db.TransactionManager
                    Dim tr As Transaction = tm.StartTransaction
                    Try
                        Dim baseLine As New LineSegment3d(pickPoint, secondPoint)
                        Dim midPoint As Point3d = baseLine.MidPoint
                        Dim angle As Double = CustF.Angle(pickPoint, secondPoint)
                        Dim offsetPoint As Point3d = CustF.PolarPoint(midPoint, angle + CustF.Deg2Rad(90), defTextOffset + defTextHeight / 2)
                        Dim blockTbl As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                        Dim blockTableRec As BlockTableRecord = tr.GetObject(blockTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                        Dim textStyleR As TextStyleTableRecord = Nothing
                        Dim textStyleT As TextStyleTable = tr.GetObject(db.TextStyleTableId, OpenMode.ForRead)
                        textStyleR = TryCast(tr.GetObject(textStyleT(currTextStyle), OpenMode.ForRead), TextStyleTableRecord)
                        Dim dimensionedText As New DBText
                        ' The string is drawn as given, even when it is the placeholder default
                        ' set in TextOnLine.
                        dimensionedText.TextString = text
                        dimensionedText.HorizontalMode = TextHorizontalMode.TextCenter
                        dimensionedText.VerticalMode = TextVerticalMode.TextVerticalMid
                        dimensionedText.AlignmentPoint = offsetPoint
                        dimensionedText.Rotation = angle
                        dimensionedText.Height = defTextHeight
                        dimensionedText.ColorIndex = currColor
                        dimensionedText.TextStyleId = textStyleR.ObjectId
                        dimensionedText.TransformBy(currUcsMatrix)
                        blockTableRec.AppendEntity(dimensionedText)
                        tr.AddNewlyCreatedDBObject(dimensionedText, True)
                    Finally
                        tr.Commit()
                        tm.Dispose()
                        tr.Dispose()
                    End Try
                End If
            End If
            'Check Draw by
            If drawBy = TextCommands.cDrawTextBy_Select Then
                'Create TypedValue array to define filter criteria
                Dim acTypValAr(0) As TypedValue
                ' The filter restricts the selection to the entity type named in
                ' TextCommands.cSelectLine; each entity is then read as a Line.
                acTypValAr.SetValue(New TypedValue(DxfCode.Start, TextCommands.cSelectLine), 0)
                'Assign the filter criteria to a SelectionFilter object
                Dim acSelFtr As New SelectionFilter(acTypValAr)
                'Get multiple selection options
                Dim selPickPoint As New PromptSelectionOptions()
                selPickPoint.MessageForAdding = TextCommands.cMsgPromptSelDimLines
                selPickPoint.AllowDuplicates = False
                selPickPoint.RejectObjectsOnLockedLayers = True
                Dim selRes As PromptSelectionResult = ed.GetSelection(selPickPoint, acSelFtr)
                'selection status
                If selRes.Status = PromptStatus.OK Then
                    Dim tm As DatabaseServices.TransactionManager = db.TransactionManager
                    Dim tr As Transaction = tm.StartTransaction
                    Try
                        ' One transaction covers the whole selection, so all the texts are
                        ' committed together at the end.
                        For Each objId As ObjectId In selRes.Value.GetObjectIds
                            Dim dimensionLine As Line = tr.GetObject(objId, OpenMode.ForRead)
                            ' Converted to UCS so the same placement calculation and the final
                            ' UCS-to-world transform used for picked points also fit the selected
                            ' lines.
                            Dim pickPoint As Point3d = CustF.Wcs2Ucs(dimensionLine.StartPoint)
                            Dim secondPoint As Point3d = CustF.Wcs2Ucs(dimensionLine.EndPoint)
                            Dim baseLine As New LineSegment3d(pickPoint, secondPoint)
                            Dim midPoint As Point3d = baseLine.MidPoint
                            Dim angle As Double = CustF.Angle(pickPoint, secondPoint)
                            Dim offsetPoint As Point3d = CustF.PolarPoint(midPoint, angle + CustF.Deg2Rad(90), defTextOffset + defTextHeight / 2)
                            Dim blockTbl As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                            Dim blockTableRec As BlockTableRecord = tr.GetObject(blockTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                            Dim textStyleR As TextStyleTableRecord = Nothing
                            Dim textStyleT As TextStyleTable = tr.GetObject(db.TextStyleTableId, OpenMode.ForRead)
                            textStyleR = TryCast(tr.GetObject(textStyleT(currTextStyle), OpenMode.ForRead), TextStyleTableRecord)
                            Dim dimensionedText As New DBText
                            dimensionedText.TextString = text
                            dimensionedText.HorizontalMode = TextHorizontalMode.TextCenter
                            dimensionedText.VerticalMode = TextVerticalMode.TextVerticalMid
                            dimensionedText.AlignmentPoint = offsetPoint
                            dimensionedText.Rotation = angle
                            dimensionedText.Height = defTextHeight
                            dimensionedText.ColorIndex = currColor
                            dimensionedText.TextStyleId = textStyleR.ObjectId
                            dimensionedText.TransformBy(currUcsMatrix)
                            blockTableRec.AppendEntity(dimensionedText)
                            tr.AddNewlyCreatedDBObject(dimensionedText, True)
                        Next
                    Finally
                        tr.Commit()
                        tm.Dispose()
                        tr.Dispose()
                    End Try
                Else
                    If selRes.Status = PromptStatus.Cancel Then
                        ed.WriteMessage(TextCommands.cMsgCancel)
                        Exit Sub
                    End If
                    If selRes.Status = PromptStatus.Error Then Exit Sub
                    ed.WriteMessage(String.Concat(TextCommands.cMsgSelectionStatusError, selRes.Status, TextCommands.cMsgPeriod))
                End If
            End If
        Catch ex As System.Exception
            TextUtils1.Message(ex)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Shows the full exception text, including the stack trace, in a modal error dialog. Every
    ''' command routes the exceptions it catches here.
    ''' </summary>
    Public Shared Sub Message(ByVal ex As System.Exception)
        Try
            ' Any failure while showing the dialog is swallowed, so reporting one error never
            ' raises a second exception.
            System.Windows.Forms.MessageBox.Show(ex.ToString(), TextCommands.cMsgExceptionError, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        Catch
        End Try
    End Sub
End Class
