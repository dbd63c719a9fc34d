' Provides the PXC_TB command, which draws a frame in the current space around a rectangle taken
' either from two picked corners or from a picked DBText or MText padded by its text height. TB
' asks for a style and then a variant. It gets the rectangle from GetCorner, or from GetTextSize
' through the shared initpoint and endpoint fields, and puts its corners into one fixed order. It
' then hands them to one of eight drawing methods chosen by the style and variant pair. The
' drawing methods other than TextBox3 scale their offsets, radii and band widths by CELTSCALE, and
' each adds its entities in one transaction that it commits. The last chosen style and variant
' stay in shared fields and become the next run's defaults, and exceptions are shown in a message
' box by Message.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Public Class TextBoxes

    ''' <summary>
    ''' Last variant keyword chosen; Nothing before the first run. Being Shared, it survives between
    ''' runs in the session and seeds the default of the variant prompt.
    ''' </summary>
    Private Shared texttype As String
    ''' <summary>
    ''' Last style keyword chosen; Nothing before the first run. Being Shared, it survives between
    ''' runs and seeds the default of the style prompt.
    ''' </summary>
    Private Shared textstyle As String
    ''' <summary>
    ''' initpoint and endpoint hold two opposite corners of the rectangle to frame. TB writes them
    ''' from the two picks, or GetTextSize writes them from the padded text extents, and TB reads
    ''' both when putting the corners in order.
    ''' </summary>
    Private Shared initpoint As Point3d
    Private Shared endpoint As Point3d
    ''' <summary>
    ''' TB sets this False before calling GetTextSize, and GetTextSize sets it True on cancel so TB
    ''' knows to stop.
    ''' </summary>
    Private Shared textPickCancelled As Boolean
    ''' <summary>
    ''' Reset to False at the start of each TB run and set True on the text path, where it makes TB
    ''' skip the opposite-corner prompt because GetTextSize has already filled initpoint and
    ''' endpoint.
    ''' </summary>
    Private Shared dyngotpoints As Boolean
    ''' <summary>
    ''' Height of the picked text. GetTextSize uses it as the padding added on every side of the
    ''' text extents.
    ''' </summary>
    Private Shared txtsize As Double
    ''' <summary>
    ''' Instance field read from StartApp.acadVersion; TB compares it with "171" to decide whether
    ''' the CORNER_TEXT keyword is offered.
    ''' </summary>
    Private sversion As String = StartApp.acadVersion
    ''' <summary>
    ''' cornerRadius × CELTSCALE is the corner radius and inset of the STYLE_ROUNDED frames. TB uses twice it as
    ''' the least height for the TEXTTYPE_LARGE variant.
    ''' </summary>
    Private Shared cornerRadius As Double = 4.5

    ''' <summary>
    ''' Asks for a style, then a variant, then either two corners or a text to frame, and draws the
    ''' matching frame in the current space. STYLE_CROSSED with the TEXTTYPE_LARGE variant has no drawing
    ''' method, so nothing is drawn for it.
    ''' </summary>
    <CommandMethod("PXC_TB")> _
    Public Sub TB()

        Try
            'Get Current document and Database
            Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim ed As Editor = acDoc.Editor

            're-Initialize global variables
            dyngotpoints = False

            ' Runs before the first prompt, so it takes effect even if the user cancels straight
            ' away.
            CommandLine.Command("_-Style", "w")

            'Opions definition
            If textstyle Is Nothing Then
                ' First run in the session: no remembered style yet.
                textstyle = TEXTSTYLE_DEFAULT
            End If
            ' The remembered style is offered as the default, except TEXTSTYLE_SQUARE, which is replaced
            ' by TEXTSTYLE_EXIT.
            If textstyle = TEXTSTYLE_SQUARE Then
                textstyle = TEXTSTYLE_EXIT
            End If
            Dim pKeyOpts As New PromptKeywordOptions("")

            ' With AllowNone and a default keyword, pressing Enter accepts the default, so the
            ' remembered style can be reused with one keystroke.
            pKeyOpts.AllowNone = True
            pKeyOpts.Keywords.Add(TEXTSTYLE_SQUARE)
            pKeyOpts.Keywords.Add(TEXTSTYLE_ROUNDED)
            pKeyOpts.Keywords.Add(TEXTSTYLE_CROSSED)
            pKeyOpts.Keywords.Add(TEXTSTYLE_EXIT)
            pKeyOpts.Keywords.Default = textstyle
            pKeyOpts.Message = STYLE_SELECT
            'Prompting User to enter Keyword
            Dim styleTag As String = Nothing
            Dim kRes As PromptResult = ed.GetKeywords(pKeyOpts)
            'If enter Option Proceed else exit
            If kRes.Status = PromptStatus.OK Then
                textstyle = kRes.StringResult
                ' styleTag drives both which variant keywords are offered below and which drawing
                ' method the dispatch at the end calls.
                Select Case textstyle
                    Case TEXTSTYLE_SQUARE
                        styleTag = STYLE_SQUARE
                    Case TEXTSTYLE_ROUNDED
                        styleTag = STYLE_ROUNDED
                    Case TEXTSTYLE_CROSSED
                        styleTag = STYLE_CROSSED
                    ' TEXTSTYLE_EXIT ends the command without drawing.
                    Case TEXTSTYLE_EXIT
                        CommandLine.Command("_-Layer", "p")
                        Exit Sub
                End Select
            ElseIf kRes.Status = PromptStatus.Cancel Then
                ed.WriteMessage(COMMAND_CANCELLED)
                CommandLine.Command("_-Layer", "p")
                Exit Sub
            Else
                ' On any status other than OK or Cancel, styleTag stays Nothing, no dispatch
                ' below matches, and nothing is drawn.
                ed.WriteMessage(PROMPT_ERROR & kRes.Status.ToString)
            End If

            If texttype Is Nothing Then
                texttype = TEXTTYPE_DEFAULT
            End If
            If texttype = TEXTTYPE_BLANK Then
                texttype = TEXTTYPE_EXIT
            End If
            ' A remembered TEXTTYPE_LARGE is not offered as the default once STYLE_SQUARE is
            ' chosen; TEXTTYPE_BLANK is offered instead.
            If texttype = TEXTTYPE_LARGE And styleTag = STYLE_SQUARE Then
                texttype = TEXTTYPE_BLANK
            End If
            Dim pKeyOpte As New PromptKeywordOptions("")
            pKeyOpte.AllowNone = True

            ' TEXTTYPE_BLANK is offered only for STYLE_SQUARE and STYLE_ROUNDED.
            If styleTag = STYLE_SQUARE Or styleTag = STYLE_ROUNDED Then
                pKeyOpte.Keywords.Add(TEXTTYPE_BLANK)
            End If
            pKeyOpte.Keywords.Add(TEXTTYPE_LARGE)
            pKeyOpte.Keywords.Add(TEXTTYPE_NARROW)
            pKeyOpte.Keywords.Add(TEXTTYPE_STANDARD)
            ' texttype has been adjusted above so the default follows the remembered variant with
            ' the substitutions for BLANK and for LARGE with square.
            pKeyOpte.Keywords.Default = texttype
            pKeyOpte.Message = TEXTTYPE_SELECT

            'Prompting User to enter Keyword
            Dim variantTag As String = Nothing
            Dim eRes As PromptResult = ed.GetKeywords(pKeyOpte)
            'If enter Option Proceed else exit
            If eRes.Status = PromptStatus.OK Then
                texttype = eRes.StringResult
                ' Only TEXTTYPE_LARGE, TEXTTYPE_NARROW and TEXTTYPE_STANDARD map to a variant that the drawing
                ' dispatch below handles.
                If texttype = TEXTTYPE_LARGE Then
                    variantTag = VARIANT_LARGE
                End If
                If texttype = TEXTTYPE_NARROW Then
                    variantTag = VARIANT_NARROW
                End If
                If texttype = TEXTTYPE_STANDARD Then
                    variantTag = VARIANT_STANDARD
                End If
                If texttype = TEXTTYPE_EXIT Then
                    Exit Sub
                End If
            ElseIf eRes.Status = PromptStatus.Cancel Then
                ed.WriteMessage(COMMAND_CANCELLED)
                CommandLine.Command("_-Layer", "p")
                Exit Sub
            Else
                ed.WriteMessage(PROMPT_ERROR & eRes.Status.ToString)
            End If

            'get first point
            Dim pPtOptA As New PromptPointOptions("")
            pPtOptA.AllowNone = False
            ' When sversion is "171", the CORNER_TEXT keyword is not offered and the default becomes
            ' CORNER_EXIT.
            If sversion <> "171" Then pPtOptA.Keywords.Add(CORNER_TEXT)
            pPtOptA.Keywords.Add(CORNER_EXIT)
            If sversion <> "171" Then
                pPtOptA.Keywords.Default = CORNER_TEXT
            Else
                pPtOptA.Keywords.Default = CORNER_EXIT
            End If
            pPtOptA.AppendKeywordsToMessage = True
            pPtOptA.Message = FIRST_CORNER_SELECT
            ' Status Keyword means CORNER_TEXT or CORNER_EXIT was chosen instead of a point. OK
            ' means a first corner was picked, and it falls through to the opposite-corner prompt
            ' below.
            Dim pPtRes As PromptPointResult = ed.GetPoint(pPtOptA)
            If pPtRes.Status = PromptStatus.Keyword Then
                Select Case pPtRes.StringResult
                    Case CORNER_TEXT
                        ' Marks the text path, so the second corner prompt is skipped and the
                        ' rectangle comes from GetTextSize.
                        dyngotpoints = True
                        textPickCancelled = False
                        GetTextSize()
                        ' GetTextSize sets textPickCancelled True when the user chose its cancel keyword
                        ' or the pick was cancelled.
                        If textPickCancelled = False Then
                            Dim ht1 As Double = cornerRadius * 2 * CDbl(Application.GetSystemVariable("celtscale"))
                            Dim yspace As Double
                            yspace = endpoint.Y - initpoint.Y
                            ' This check applies only to the TEXTTYPE_LARGE variant and only on the
                            ' text-selection path. TextBox2b insets both ends of its left side by
                            ' cornerRadius × CELTSCALE, so a box lower than about twice that would make
                            ' the side run backwards. For example, with CELTSCALE 1, ht1 is 9, and
                            ' text 2.5 high padded to 7.5 is refused.
                            If yspace < ht1 And variantTag = VARIANT_LARGE Then
                                ed.WriteMessage("Large format is not applicable to selected text" & vbLf & _
                                "Text is too large to fit inside the textbox. ")
                                CommandLine.Command("_-Layer", "p")
                                Exit Sub
                            End If
                        ElseIf textPickCancelled = True Then
                            CommandLine.Command("_-Layer", "p")
                            Exit Sub
                        End If
                    Case CORNER_EXIT
                        'abort command
                        CommandLine.Command("_-Layer", "p")
                        Exit Sub
                    ' Any other keyword only prints an error. dyngotpoints stays False, so the
                    ' opposite-corner prompt still runs.
                    Case Else
                        ed.WriteMessage(PROMPT_ERROR)
                End Select
            ElseIf pPtRes.Status = PromptStatus.Cancel Then
                ed.WriteMessage(COMMAND_CANCELLED)
                CommandLine.Command("_-Layer", "p")
                Exit Sub
            ElseIf pPtRes.Status = PromptStatus.Error Then
                ed.WriteMessage(PROMPT_ERROR)
                CommandLine.Command("_-Layer", "p")
                Exit Sub
            End If

            'select second point of polyline
            If dyngotpoints = False Then
                ' Only the two-corner path gets here. GetCorner shows a rectangle anchored at the
                ' first pick while the user moves to the opposite corner.
                Dim pPtOptB As New PromptCornerOptions("", pPtRes.Value)
                pPtOptB.AllowNone = True
                pPtOptB.AppendKeywordsToMessage = False
                pPtOptB.UseDashedLine = False
                pPtOptB.Message = OPPOSITE_CORNER_SELECT
                Dim pPtResb As PromptPointResult = ed.GetCorner(pPtOptB)
                ' AllowNone is True, so Enter returns None and ends the command without a message.
                If pPtResb.Status = PromptStatus.None Then
                    'abort command
                    CommandLine.Command("_-Layer", "p")
                    Exit Sub
                ElseIf pPtResb.Status = PromptStatus.Cancel Then
                    ed.WriteMessage(COMMAND_CANCELLED)
                    CommandLine.Command("_-Layer", "p")
                    Exit Sub
                ElseIf pPtResb.Status = PromptStatus.Error Then
                    ed.WriteMessage(PROMPT_ERROR)
                    CommandLine.Command("_-Layer", "p")
                    Exit Sub
                End If
                initpoint = pPtRes.Value
                endpoint = pPtResb.Value
            End If

            'determine point location
            Dim p1 As New Point3d(0, 0, 0)
            Dim p2 As New Point3d(0, 0, 0)
            Dim p3 As New Point3d(0, 0, 0)
            Dim p4 As New Point3d(0, 0, 0)
            Dim p5 As New Point3d(0, 0, 0)
            Dim p6 As New Point3d(0, 0, 0)
            ' The four branches cover the four diagonals two picks can form, and each leaves p1
            ' lower left, p2 upper left, p3 upper right and p4 lower right, the clockwise order
            ' every drawing method expects. For example, picks (10,5) then (0,0) take the third
            ' branch: p1 (0,0), p2 (0,5), p3 (10,5), p4 (10,0). If both picks share an X or a Y,
            ' no branch matches and p1 to p4 stay at the origin.
            If initpoint.X < endpoint.X And initpoint.Y < endpoint.Y Then
                ' Here initpoint is the lower left corner; p5 and p6 are the other two corners,
                ' reached by moving straight up and straight right from it.
                p5 = CustF.PolarPoint(initpoint, CustF.Deg2Rad(90), endpoint.Y - initpoint.Y)
                p6 = CustF.PolarPoint(initpoint, CustF.Deg2Rad(0), endpoint.X - initpoint.X)
                p1 = initpoint
                p2 = p5
                p3 = endpoint
                p4 = p6
            ElseIf initpoint.X < endpoint.X And initpoint.Y > endpoint.Y Then
                p5 = New Point3d(initpoint.X, endpoint.Y, initpoint.Z)
                p6 = New Point3d(endpoint.X, initpoint.Y, endpoint.Z)
                p1 = p5
                p2 = initpoint
                p3 = p6
                p4 = endpoint
            ElseIf initpoint.X > endpoint.X And initpoint.Y > endpoint.Y Then
                p5 = New Point3d(endpoint.X, initpoint.Y, endpoint.Z)
                p6 = New Point3d(initpoint.X, endpoint.Y, initpoint.Z)
                p1 = endpoint
                p2 = p5
                p3 = initpoint
                p4 = p6
            ElseIf initpoint.X > endpoint.X And initpoint.Y < endpoint.Y Then
                p5 = New Point3d(initpoint.X, endpoint.Y, initpoint.Z)
                p6 = New Point3d(endpoint.X, initpoint.Y, endpoint.Z)
                p1 = p6
                p2 = endpoint
                p3 = p5
                p4 = initpoint
            End If

            'draw normal textbox
            If variantTag = VARIANT_STANDARD And styleTag = STYLE_CROSSED Then
                ' Each draw call below is guarded by a distinct style and variant pair, so at most
                ' one frame is drawn per run. A Nothing tag, left by a failed prompt or by
                ' TEXTTYPE_BLANK, matches none of them.
                TextBox1(p1, p2, p3, p4)

            End If

            'draw narrow from textbox
            If variantTag = VARIANT_NARROW And styleTag = STYLE_CROSSED Then
                TextBox1a(p1, p2, p3, p4)

            End If

            'draw normal textbox
            If variantTag = VARIANT_STANDARD And styleTag = STYLE_ROUNDED Then
                TextBox2(p1, p2, p3, p4)

            End If

            'draw narrow from textbox
            If variantTag = VARIANT_NARROW And styleTag = STYLE_ROUNDED Then
                TextBox2a(p1, p2, p3, p4)

            End If

            'draw large from textbox
            If variantTag = VARIANT_LARGE And styleTag = STYLE_ROUNDED Then
                TextBox2b(p1, p2, p3, p4)

            End If

            If variantTag = VARIANT_STANDARD And styleTag = STYLE_SQUARE Then
                TextBox3(p1, p2, p3, p4)

            End If

            If variantTag = VARIANT_NARROW And styleTag = STYLE_SQUARE Then
                TextBox3a(p1, p2, p3, p4)

            End If

            If variantTag = VARIANT_LARGE And styleTag = STYLE_SQUARE Then
                TextBox3b(p1, p2, p3, p4)

            End If

            If variantTag = VARIANT_EXIT Then
                CommandLine.Command("_-Layer", "p")
                Exit Sub
            End If

        Catch ex As System.Exception
            CommandLine.Command("_-Layer", "p")
            Message(ex)
            Exit Sub

        End Try
        ' Reached after drawing or when no dispatch matched. The same "_-Layer" "p" call also ends
        ' most of the early exits above and the Catch.
        CommandLine.Command("_-Layer", "p")
    End Sub

    ''' <summary>
    ''' Draws the frame as four separate lines, one per side of the pt1..pt4 rectangle, each
    ''' extended past both of its corners by 2 × CELTSCALE so the ends cross. With CELTSCALE 1 and
    ''' corners (0,0) to (10,5), the left line runs from (0,-2) to (0,7) and the top line from
    ''' (-2,5) to (12,5).
    ''' </summary>
    Public Sub TextBox1(ByVal pt1 As Point3d, ByVal pt2 As Point3d, _
                         ByVal pt3 As Point3d, ByVal pt4 As Point3d)

        Try

            'get the current database
            Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim acCurDb As Database = acDoc.Database
            Dim hscale As Double = Application.GetSystemVariable("celtscale")
            Dim txthdia As Double = hscale * 2
            ' Each pair pushes one corner outward along the two sides that meet there: p1 and p2
            ' move the lower left corner down and left, p3 and p4 move the upper left corner up
            ' and left, and so on clockwise.
            Dim p1 As Point3d = CustF.PolarPoint(pt1, CustF.Deg2Rad(270), txthdia)
            Dim p2 As Point3d = CustF.PolarPoint(pt1, CustF.Deg2Rad(180), txthdia)
            Dim p3 As Point3d = CustF.PolarPoint(pt2, CustF.Deg2Rad(90), txthdia)
            Dim p4 As Point3d = CustF.PolarPoint(pt2, CustF.Deg2Rad(180), txthdia)
            Dim p5 As Point3d = CustF.PolarPoint(pt3, CustF.Deg2Rad(90), txthdia)
            Dim p6 As Point3d = CustF.PolarPoint(pt3, CustF.Deg2Rad(0), txthdia)
            Dim p7 As Point3d = CustF.PolarPoint(pt4, CustF.Deg2Rad(270), txthdia)
            Dim p8 As Point3d = CustF.PolarPoint(pt4, CustF.Deg2Rad(0), txthdia)


            ' The current space is opened for write, so the lines go into whichever space is
            ' active. If an exception skips Commit, disposing the transaction discards the lines.
            Using pTrans As Transaction = acCurDb.TransactionManager.StartTransaction
                Dim acBlockTable As BlockTableRecord
                acBlockTable = DirectCast(pTrans.GetObject(acCurDb.CurrentSpaceId, OpenMode.ForWrite),  _
                                                    BlockTableRecord)

                'create line 1
                Dim line1 As New Line(p1, p3)
                acBlockTable.AppendEntity(line1)
                pTrans.AddNewlyCreatedDBObject(line1, True)

                'create line 2
                Dim line2 As New Line(p4, p6)
                acBlockTable.AppendEntity(line2)
                pTrans.AddNewlyCreatedDBObject(line2, True)

                'create line 3
                Dim line3 As New Line(p5, p7)
                acBlockTable.AppendEntity(line3)
                pTrans.AddNewlyCreatedDBObject(line3, True)

                'create line 4
                Dim line4 As New Line(p8, p2)
                acBlockTable.AppendEntity(line4)
                pTrans.AddNewlyCreatedDBObject(line4, True)

                ' Save the new objects to the database

                pTrans.Commit()
            End Using

        Catch ex As System.Exception
            Message(ex)

        End Try

    End Sub

    Public Sub TextBox1a(ByVal pt1 As Point3d, ByVal pt2 As Point3d, _
                        ByVal pt3 As Point3d, ByVal pt4 As Point3d)

        Try

            'get the current database
            Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim acCurDb As Database = acDoc.Database
            Dim hscale As Double = Application.GetSystemVariable("celtscale")
            Dim txthdia As Double = hscale * 3
            Dim hdia As Double = hscale * 1

            'Starting point (1)
            Dim p1 As Point3d = CustF.PolarPoint(pt1, CustF.Deg2Rad(270), txthdia)
            Dim p2 As Point3d = CustF.PolarPoint(pt1, CustF.Deg2Rad(180), txthdia)
            Dim p3 As Point3d = CustF.PolarPoint(pt2, CustF.Deg2Rad(90), txthdia)
            Dim p4 As Point3d = CustF.PolarPoint(pt2, CustF.Deg2Rad(180), txthdia)
            Dim p5 As Point3d = CustF.PolarPoint(pt3, CustF.Deg2Rad(90), txthdia)
            Dim p6 As Point3d = CustF.PolarPoint(pt3, CustF.Deg2Rad(0), txthdia)
            Dim p7 As Point3d = CustF.PolarPoint(pt4, CustF.Deg2Rad(270), txthdia)
            Dim p8 As Point3d = CustF.PolarPoint(pt4, CustF.Deg2Rad(0), txthdia)

            'connecting point (2)
            Dim p9 As Point3d = CustF.PolarPoint(p1, CustF.Deg2Rad(180), hdia)
            Dim p10 As Point3d = CustF.PolarPoint(p2, CustF.Deg2Rad(270), hdia)
            Dim p11 As Point3d = CustF.PolarPoint(p3, CustF.Deg2Rad(180), hdia)
            Dim p12 As Point3d = CustF.PolarPoint(p4, CustF.Deg2Rad(90), hdia)
            Dim p13 As Point3d = CustF.PolarPoint(p5, CustF.Deg2Rad(0), hdia)
            Dim p14 As Point3d = CustF.PolarPoint(p6, CustF.Deg2Rad(90), hdia)
            Dim p15 As Point3d = CustF.PolarPoint(p7, CustF.Deg2Rad(0), hdia)
            Dim p16 As Point3d = CustF.PolarPoint(p8, CustF.Deg2Rad(270), hdia)


            Using pTrans As Transaction = acCurDb.TransactionManager.StartTransaction
                Dim acBlockTable As BlockTableRecord
                acBlockTable = DirectCast(pTrans.GetObject(acCurDb.CurrentSpaceId, OpenMode.ForWrite),  _
                                                    BlockTableRecord)

                'create line 1
                Dim line1 As New Line(p1, p3)
                acBlockTable.AppendEntity(line1)
                pTrans.AddNewlyCreatedDBObject(line1, True)

                'create line 2
                Dim line2 As New Line(p4, p6)
                acBlockTable.AppendEntity(line2)
                pTrans.AddNewlyCreatedDBObject(line2, True)

                'create line 3
                Dim line3 As New Line(p5, p7)
                acBlockTable.AppendEntity(line3)
                pTrans.AddNewlyCreatedDBObject(line3, True)

                'create line 4
                Dim line4 As New Line(p8, p2)
                acBlockTable.AppendEntity(line4)
                pTrans.AddNewlyCreatedDBObject(line4, True)

                'create line 5
                Dim line5 As New Line(p9, p11)
                acBlockTable.AppendEntity(line5)
                pTrans.AddNewlyCreatedDBObject(line5, True)

                'create line 6
                Dim line6 As New Line(p12, p14)
                acBlockTable.AppendEntity(line6)
                pTrans.AddNewlyCreatedDBObject(line6, True)

                'create line 7
                Dim line7 As New Line(p13, p15)
                acBlockTable.AppendEntity(line7)
                pTrans.AddNewlyCreatedDBObject(line7, True)

                'create line 8
                Dim line8 As New Line(p16, p10)
                acBlockTable.AppendEntity(line8)
                pTrans.AddNewlyCreatedDBObject(line8, True)

                ' Save the new objects to the database

                pTrans.Commit()
            End Using

        Catch ex As System.Exception
            Message(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Rounded rectangle with corner radius cornerRadius × CELTSCALE, drawn as one closed zero-width
    ''' polyline. Expects the corner order set up by TB.
    ''' </summary>
    Public Sub TextBox2(ByVal pt1 As Point3d, ByVal pt2 As Point3d, _
                        ByVal pt3 As Point3d, ByVal pt4 As Point3d)

        Try

            'get the current database
            Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim acCurDb As Database = acDoc.Database
            Dim hscale As Double = Application.GetSystemVariable("celtscale")
            ' p1..p8 sit txthdia in from each corner along its two sides, where a straight side
            ' ends and a corner arc begins. With CELTSCALE 1 that is 4.5, so a width or height
            ' under 9 makes neighbouring points pass each other.
            Dim txthdia As Double = hscale * cornerRadius
            Dim p1 As Point3d = CustF.PolarPoint(pt1, CustF.Deg2Rad(90), txthdia)
            Dim p2 As Point3d = CustF.PolarPoint(pt1, CustF.Deg2Rad(0), txthdia)
            Dim p3 As Point3d = CustF.PolarPoint(pt2, CustF.Deg2Rad(270), txthdia)
            Dim p4 As Point3d = CustF.PolarPoint(pt2, CustF.Deg2Rad(0), txthdia)
            Dim p5 As Point3d = CustF.PolarPoint(pt3, CustF.Deg2Rad(270), txthdia)
            Dim p6 As Point3d = CustF.PolarPoint(pt3, CustF.Deg2Rad(180), txthdia)
            Dim p7 As Point3d = CustF.PolarPoint(pt4, CustF.Deg2Rad(90), txthdia)
            Dim p8 As Point3d = CustF.PolarPoint(pt4, CustF.Deg2Rad(180), txthdia)

            Using pTrans As Transaction = acCurDb.TransactionManager.StartTransaction
                Dim acBlockTable As BlockTableRecord
                acBlockTable = DirectCast(pTrans.GetObject(acCurDb.CurrentSpaceId, OpenMode.ForWrite), _
                                           BlockTableRecord)

                ' create polyline
                Dim polyline As New Polyline

                ' Vertices run clockwise, starting at the bottom end of the lower left arc. Each
                ' arc vertex carries a negative bulge, which turns the segment to the next vertex
                ' into a clockwise arc, and the following vertex has bulge 0 for a straight side.
                ' Closed adds the bottom side from p8 back to p2.
                polyline.AddVertexAt(0, New Point2d(p2.X, p2.Y), Math.Tan(-0.39269908169872414), 0, 0)
                polyline.AddVertexAt(1, New Point2d(p1.X, p1.Y), 0, 0, 0)
                polyline.AddVertexAt(2, New Point2d(p3.X, p3.Y), Math.Tan(-0.39269908169872414), 0, 0)
                polyline.AddVertexAt(3, New Point2d(p4.X, p4.Y), 0, 0, 0)
                polyline.AddVertexAt(4, New Point2d(p6.X, p6.Y), Math.Tan(-0.39269908169872414), 0, 0)
                polyline.AddVertexAt(5, New Point2d(p5.X, p5.Y), 0, 0, 0)
                polyline.AddVertexAt(6, New Point2d(p7.X, p7.Y), Math.Tan(-0.39269908169872414), 0, 0)
                polyline.AddVertexAt(7, New Point2d(p8.X, p8.Y), 0, 0, 0)
                polyline.Closed = True

                acBlockTable.AppendEntity(polyline)
                pTrans.AddNewlyCreatedDBObject(polyline, True)


                ' Save the new objects to the database

                pTrans.Commit()
            End Using
        Catch ex As System.Exception
            Message(ex)

        End Try
    End Sub

    ''' <summary>
    ''' Draws the same rounded frame as TextBox2, then continues the same polyline into a second,
    ''' open outline along the bottom and right sides of the box.
    ''' </summary>
    Public Sub TextBox2a(ByVal pt1 As Point3d, ByVal pt2 As Point3d, _
                         ByVal pt3 As Point3d, ByVal pt4 As Point3d)

        Try

            'get the current database
            Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim acCurDb As Database = acDoc.Database
            Dim hscale As Double = Application.GetSystemVariable("celtscale")
            Dim txthdia As Double = hscale * cornerRadius
            Dim p1 As Point3d = CustF.PolarPoint(pt1, CustF.Deg2Rad(90), txthdia)
            Dim p2 As Point3d = CustF.PolarPoint(pt1, CustF.Deg2Rad(0), txthdia)
            Dim p3 As Point3d = CustF.PolarPoint(pt2, CustF.Deg2Rad(270), txthdia)
            Dim p4 As Point3d = CustF.PolarPoint(pt2, CustF.Deg2Rad(0), txthdia)
            Dim p5 As Point3d = CustF.PolarPoint(pt3, CustF.Deg2Rad(270), txthdia)
            Dim p6 As Point3d = CustF.PolarPoint(pt3, CustF.Deg2Rad(180), txthdia)
            Dim p7 As Point3d = CustF.PolarPoint(pt4, CustF.Deg2Rad(90), txthdia)
            Dim p8 As Point3d = CustF.PolarPoint(pt4, CustF.Deg2Rad(180), txthdia)

            ' The runs p10 to p11 and p12 to p13 reuse the frame's own straight lengths (p8.X −
            ' p2.X and p5.Y − p7.Y), so the second outline follows the bottom and right sides
            ' whatever the box size. The angled moves between them are fixed CELTSCALE multiples;
            ' traced at CELTSCALE 1, they place both runs about 1.75 outside the sides.
            Dim p9 As Point3d = CustF.PolarPoint(p2, CustF.Deg2Rad(165.48058905), hscale * 2.256371852)
            Dim p10 As Point3d = CustF.PolarPoint(p9, CustF.Deg2Rad(329.51941095), hscale * 4.565217841)
            Dim p11 As Point3d = CustF.PolarPoint(p10, CustF.Deg2Rad(0), p8.X - p2.X)
            Dim p12 As Point3d = CustF.PolarPoint(p11, CustF.Deg2Rad(45), hscale * 6.363961031)
            Dim p13 As Point3d = CustF.PolarPoint(p12, CustF.Deg2Rad(90), p5.Y - p7.Y)
            Dim p14 As Point3d = CustF.PolarPoint(p13, CustF.Deg2Rad(120.48058905), hscale * 4.565217841)


            Using pTrans As Transaction = acCurDb.TransactionManager.StartTransaction
                Dim acBlockTable As BlockTableRecord
                acBlockTable = DirectCast(pTrans.GetObject(acCurDb.CurrentSpaceId, OpenMode.ForWrite),  _
                                                    BlockTableRecord)

                ' create polyline
                Dim polyline As New Polyline

                polyline.AddVertexAt(0, New Point2d(p2.X, p2.Y), Math.Tan(-0.39269908169872414), 0, 0)
                polyline.AddVertexAt(1, New Point2d(p1.X, p1.Y), 0, 0, 0)
                polyline.AddVertexAt(2, New Point2d(p3.X, p3.Y), Math.Tan(-0.39269908169872414), 0, 0)
                polyline.AddVertexAt(3, New Point2d(p4.X, p4.Y), 0, 0, 0)
                polyline.AddVertexAt(4, New Point2d(p6.X, p6.Y), Math.Tan(-0.39269908169872414), 0, 0)
                polyline.AddVertexAt(5, New Point2d(p5.X, p5.Y), 0, 0, 0)
                polyline.AddVertexAt(6, New Point2d(p7.X, p7.Y), Math.Tan(-0.39269908169872414), 0, 0)
                polyline.AddVertexAt(7, New Point2d(p8.X, p8.Y), 0, 0, 0)
                ' The polyline is not Closed, so the bottom side comes from this explicit return
                ' to p2. From p2 the bulge then starts the second outline, and p14 ends the path.
                polyline.AddVertexAt(8, New Point2d(p2.X, p2.Y), -0.12738821, 0, 0)
                polyline.AddVertexAt(9, New Point2d(p9.X, p9.Y), (Math.Tan(0.26599331843491525)), 0, 0)
                polyline.AddVertexAt(10, New Point2d(p10.X, p10.Y), 0, 0, 0)
                polyline.AddVertexAt(11, New Point2d(p11.X, p11.Y), (Math.Tan(0.39269908169872414)), 0, 0)
                polyline.AddVertexAt(12, New Point2d(p12.X, p12.Y), 0, 0, 0)
                polyline.AddVertexAt(13, New Point2d(p13.X, p13.Y), (Math.Tan(0.26599331843491525)), 0, 0)
                polyline.AddVertexAt(14, New Point2d(p14.X, p14.Y), 0, 0, 0)


                acBlockTable.AppendEntity(polyline)
                pTrans.AddNewlyCreatedDBObject(polyline, True)
                pTrans.Commit()
            End Using
        Catch ex As System.Exception
            Message(ex)

        End Try
    End Sub

    ''' <summary>
    ''' Draws a rounded frame like TextBox2 whose right and bottom parts are drawn as a wide band,
    ''' while the top and left stay zero width. It also shares the height limit that TB checks for
    ''' TEXTTYPE_LARGE.
    ''' </summary>
    Public Sub TextBox2b(ByVal pt1 As Point3d, ByVal pt2 As Point3d, _
                         ByVal pt3 As Point3d, ByVal pt4 As Point3d)

        Try

            'get the current database
            Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim acCurDb As Database = acDoc.Database
            Dim hscale As Double = Application.GetSystemVariable("celtscale")
            Dim txthdia As Double = hscale * cornerRadius
            ' Band width and its thin end width: 1.75 and 0.2 at CELTSCALE 1.
            Dim hdia As Double = hscale * 3.5 / 2
            Dim hstart As Double = 0.2 * hscale
            ' Moves the bottom and right sides outward by half the band width, 0.875 at CELTSCALE
            ' 1. Wide segments are centred on their path, so their inner edge then lies on the
            ' picked box line. pt2 is not moved because the top and left are thin.
            pt1 = CustF.PolarPoint(pt1, CustF.Deg2Rad(270), hdia / 2)
            pt4 = CustF.PolarPoint(pt4, CustF.Deg2Rad(0), hdia / 2)
            pt4 = CustF.PolarPoint(pt4, CustF.Deg2Rad(270), hdia / 2)
            pt3 = CustF.PolarPoint(pt3, CustF.Deg2Rad(0), hdia / 2)

            Dim p1 As Point3d = CustF.PolarPoint(pt1, CustF.Deg2Rad(90), txthdia)
            Dim p2 As Point3d = CustF.PolarPoint(pt1, CustF.Deg2Rad(0), txthdia)
            Dim p3 As Point3d = CustF.PolarPoint(pt2, CustF.Deg2Rad(270), txthdia)
            Dim p4 As Point3d = CustF.PolarPoint(pt2, CustF.Deg2Rad(0), txthdia)
            Dim p5 As Point3d = CustF.PolarPoint(pt3, CustF.Deg2Rad(270), txthdia)
            Dim p6 As Point3d = CustF.PolarPoint(pt3, CustF.Deg2Rad(180), txthdia)
            Dim p7 As Point3d = CustF.PolarPoint(pt4, CustF.Deg2Rad(90), txthdia)
            Dim p8 As Point3d = CustF.PolarPoint(pt4, CustF.Deg2Rad(180), txthdia)

            Using pTrans As Transaction = acCurDb.TransactionManager.StartTransaction
                Dim acBlockTable As BlockTableRecord
                acBlockTable = DirectCast(pTrans.GetObject(acCurDb.CurrentSpaceId, OpenMode.ForWrite), _
                                           BlockTableRecord)

                ' create polyline
                Dim polyline As New Polyline

                polyline.AddVertexAt(0, New Point2d(p3.X, p3.Y), Math.Tan(-0.39269908169872414), 0, 0)
                polyline.AddVertexAt(1, New Point2d(p4.X, p4.Y), 0, 0, 0)
                ' A vertex's widths apply to the segment leaving it. The upper right arc grows
                ' from hstart to hdia, the right side, lower right arc and bottom keep hdia, and
                ' the lower left arc narrows back to hstart. The closing left side uses the zero
                ' widths of p1.
                polyline.AddVertexAt(2, New Point2d(p6.X, p6.Y), Math.Tan(-0.39269908169872414), hstart, hdia)
                polyline.AddVertexAt(3, New Point2d(p5.X, p5.Y), 0, hdia, hdia)
                polyline.AddVertexAt(4, New Point2d(p7.X, p7.Y), Math.Tan(-0.39269908169872414), hdia, hdia)
                polyline.AddVertexAt(5, New Point2d(p8.X, p8.Y), 0, hdia, hdia)
                polyline.AddVertexAt(6, New Point2d(p2.X, p2.Y), Math.Tan(-0.39269908169872414), hdia, hstart)
                polyline.AddVertexAt(7, New Point2d(p1.X, p1.Y), 0, 0, 0)
                polyline.Closed = True

                acBlockTable.AppendEntity(polyline)
                pTrans.AddNewlyCreatedDBObject(polyline, True)


                ' Save the new objects to the database

                pTrans.Commit()
            End Using
        Catch ex As System.Exception
            Message(ex)

        End Try
    End Sub

    ''' <summary>
    ''' Plain closed rectangle through the four ordered corners, with no CELTSCALE offsets.
    ''' </summary>
    Public Sub TextBox3(ByVal pt1 As Point3d, ByVal pt2 As Point3d, _
                        ByVal pt3 As Point3d, ByVal pt4 As Point3d)

        Try

            'get the current database
            Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim acCurDb As Database = acDoc.Database

            Using pTrans As Transaction = acCurDb.TransactionManager.StartTransaction
                Dim acBlockTable As BlockTableRecord
                acBlockTable = DirectCast(pTrans.GetObject(acCurDb.CurrentSpaceId, OpenMode.ForWrite),  _
                                                    BlockTableRecord)

                ' create polyline
                Dim polyline As New Polyline

                polyline.AddVertexAt(0, New Point2d(pt1.X, pt1.Y), 0, 0, 0)
                polyline.AddVertexAt(1, New Point2d(pt2.X, pt2.Y), 0, 0, 0)
                polyline.AddVertexAt(2, New Point2d(pt3.X, pt3.Y), 0, 0, 0)
                polyline.AddVertexAt(3, New Point2d(pt4.X, pt4.Y), 0, 0, 0)
                polyline.Closed = True

                acBlockTable.AppendEntity(polyline)
                pTrans.AddNewlyCreatedDBObject(polyline, True)

                ' Save the new objects to the database

                pTrans.Commit()
            End Using

        Catch ex As System.Exception
            Message(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Draws the rectangle as an open polyline that returns to pt1 and then continues into a
    ''' zero-width outline offset wid1 below the bottom side and right of the right side. With
    ''' CELTSCALE 1 and corners (0,0) to (10,5): pt5 (1.75,0), pt6 (1.75,-1.75), pt10 (11.75,-1.75),
    ''' pt8 (11.75,3.25), pt7 (10,3.25). pt9 serves only to build pt10.
    ''' </summary>
    Public Sub TextBox3a(ByVal pt1 As Point3d, ByVal pt2 As Point3d, _
                         ByVal pt3 As Point3d, ByVal pt4 As Point3d)

        Try

            'get the current database
            Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim acCurDb As Database = acDoc.Database
            Dim hscale As Double = Application.GetSystemVariable("celtscale")
            Dim wid1 As Double = hscale * 1.75

            'create point 5
            Dim pt5 As Point3d = CustF.PolarPoint(pt1, CustF.Deg2Rad(0), wid1)
            Dim pt6 As Point3d = CustF.PolarPoint(pt5, CustF.Deg2Rad(270), wid1)

            'create point 7
            Dim pt7 As Point3d = CustF.PolarPoint(pt3, CustF.Deg2Rad(270), wid1)
            Dim pt8 As Point3d = CustF.PolarPoint(pt7, CustF.Deg2Rad(0), wid1)

            'create point 9
            Dim pt9 As Point3d = CustF.PolarPoint(pt4, CustF.Deg2Rad(0), wid1)
            Dim pt10 As Point3d = CustF.PolarPoint(pt9, CustF.Deg2Rad(270), wid1)

            Using pTrans As Transaction = acCurDb.TransactionManager.StartTransaction
                Dim acBlockTable As BlockTableRecord
                acBlockTable = DirectCast(pTrans.GetObject(acCurDb.CurrentSpaceId, OpenMode.ForWrite),  _
                                                    BlockTableRecord)

                ' create polyline
                Dim polyline As New Polyline

                polyline.AddVertexAt(0, New Point2d(pt1.X, pt1.Y), 0, 0, 0)
                polyline.AddVertexAt(1, New Point2d(pt2.X, pt2.Y), 0, 0, 0)
                polyline.AddVertexAt(2, New Point2d(pt3.X, pt3.Y), 0, 0, 0)
                polyline.AddVertexAt(3, New Point2d(pt4.X, pt4.Y), 0, 0, 0)
                ' Repeating pt1 draws the bottom side, which Closed would otherwise supply, and
                ' lets the path carry on to the offset outline.
                polyline.AddVertexAt(4, New Point2d(pt1.X, pt1.Y), 0, 0, 0)
                polyline.AddVertexAt(5, New Point2d(pt5.X, pt5.Y), 0, 0, 0)
                polyline.AddVertexAt(6, New Point2d(pt6.X, pt6.Y), 0, 0, 0)
                polyline.AddVertexAt(7, New Point2d(pt10.X, pt10.Y), 0, 0, 0)
                polyline.AddVertexAt(8, New Point2d(pt8.X, pt8.Y), 0, 0, 0)
                polyline.AddVertexAt(9, New Point2d(pt7.X, pt7.Y), 0, 0, 0)

                acBlockTable.AppendEntity(polyline)
                pTrans.AddNewlyCreatedDBObject(polyline, True)

                pTrans.Commit()
            End Using

        Catch ex As System.Exception
            Message(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Follows the same path as TextBox3a, but the outline sits wid1/2 out and the segments from
    ''' pt6 onward are wid1 wide, so they form a solid band whose inner edge lies on the bottom and
    ''' right sides. With CELTSCALE 1 and corners (0,0) to (10,5): pt6 (1.75,-0.875), pt10
    ''' (10.875,-0.875), pt8 (10.875,2.375), pt7 (10,2.375). The bottom band then spans y from -1.75
    ''' to 0.
    ''' </summary>
    Public Sub TextBox3b(ByVal pt1 As Point3d, ByVal pt2 As Point3d, ByVal pt3 As Point3d, ByVal pt4 As Point3d)

        Try
            Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim acCurDb As Database = acDoc.Database
            Dim hscale As Double = Application.GetSystemVariable("celtscale")
            Dim wid1 As Double = hscale * 1.75
            'P5
            Dim pt5 As Point3d = CustF.PolarPoint(pt1, CustF.Deg2Rad(0), wid1)
            Dim pt6 As Point3d = CustF.PolarPoint(pt5, CustF.Deg2Rad(270), wid1 / 2)
            'P7
            Dim pt7 As Point3d = CustF.PolarPoint(pt3, CustF.Deg2Rad(270), wid1 + (wid1 / 2))
            Dim pt8 As Point3d = CustF.PolarPoint(pt7, CustF.Deg2Rad(0), wid1 / 2)
            'P9
            Dim pt9 As Point3d = CustF.PolarPoint(pt4, CustF.Deg2Rad(0), wid1 / 2)
            Dim pt10 As Point3d = CustF.PolarPoint(pt9, CustF.Deg2Rad(270), wid1 / 2)

            Using pTrans As Transaction = acCurDb.TransactionManager.StartTransaction
                Dim acBlockTable As BlockTableRecord
                acBlockTable = DirectCast(pTrans.GetObject(acCurDb.CurrentSpaceId, OpenMode.ForWrite),  _
                                                    BlockTableRecord)

                ' create polyline
                Dim polyline As New Polyline

                polyline.AddVertexAt(0, New Point2d(pt1.X, pt1.Y), 0, 0, 0)
                polyline.AddVertexAt(1, New Point2d(pt2.X, pt2.Y), 0, 0, 0)
                polyline.AddVertexAt(2, New Point2d(pt3.X, pt3.Y), 0, 0, 0)
                polyline.AddVertexAt(3, New Point2d(pt4.X, pt4.Y), 0, 0, 0)
                polyline.AddVertexAt(4, New Point2d(pt1.X, pt1.Y), 0, 0, 0)
                polyline.AddVertexAt(5, New Point2d(pt5.X, pt5.Y), 0, 0, 0)
                ' pt8 also carries wid1, so the last leg back to pt7 is wide and caps the top end
                ' of the right-hand band.
                polyline.AddVertexAt(6, New Point2d(pt6.X, pt6.Y), 0, wid1, wid1)
                polyline.AddVertexAt(7, New Point2d(pt10.X, pt10.Y), 0, wid1, wid1)
                polyline.AddVertexAt(8, New Point2d(pt8.X, pt8.Y), 0, wid1, wid1)
                polyline.AddVertexAt(9, New Point2d(pt7.X, pt7.Y), 0, 0, 0)

                acBlockTable.AppendEntity(polyline)
                pTrans.AddNewlyCreatedDBObject(polyline, True)

                pTrans.Commit()
            End Using

        Catch ex As System.Exception
            Message(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Lets the user pick one DBText or MText. Stores its padded extents in initpoint/endpoint and
    ''' its height in txtsize. Choosing CANCEL_UC or cancelling the pick sets textPickCancelled
    ''' instead, so TB stops.
    ''' </summary>
    Public Sub GetTextSize()

        Try

            'get the current document and database
            Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim ed As Editor = acDoc.Editor

            ' The exact-match flag admits only DBText and MText themselves; any other pick shows
            ' INVALID_OBJECT and asks again.
            Dim PPE1 As New PromptEntityOptions(SELECT_TEXT)
            PPE1.SetRejectMessage(INVALID_OBJECT)
            PPE1.AddAllowedClass(GetType(DBText), True)
            PPE1.AddAllowedClass(GetType(MText), True)
            PPE1.Keywords.Add(CANCEL_UC)
            PPE1.AllowNone = False

            'get entity
            Dim res As PromptEntityResult
            ' Repeatedly call GetEntity until the user clicks somewhere
            ' that contains something, or cancels

            Do
                ' A keyword other than CANCEL_UC prints PROMPT_ERROR and repeats the prompt. So
                ' does any status other than OK or Cancel.
                res = ed.GetEntity(PPE1)

                If res.Status = PromptStatus.Keyword Then
                    Select Case res.StringResult
                        Case CANCEL_UC
                            textPickCancelled = True
                            Exit Sub

                    End Select
                    ed.WriteMessage(PROMPT_ERROR)
                End If

            Loop While res.Status <> PromptStatus.OK And res.Status <> PromptStatus.Cancel

            If res.Status = PromptStatus.Error Then
                ed.WriteMessage(PROMPT_ERROR)
                Exit Sub
            ElseIf res.Status = PromptStatus.Cancel Then
                ed.WriteMessage(COMMAND_CANCELLED)
                textPickCancelled = True
                Exit Sub

            ElseIf res.Status = PromptStatus.OK Then

                Dim tm As Autodesk.AutoCAD.DatabaseServices.TransactionManager = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager
                ' The transaction is committed in Finally and then disposed, so it ends even when
                ' reading the entity throws; the exception then reaches the outer Catch.
                Dim pTrans As Transaction = tm.StartTransaction()
                Try
                    Dim pObjectId As ObjectId = res.ObjectId
                    ' The third argument lets an erased entity still be opened; the runtime type
                    ' name then picks which text height to read.
                    Dim item As Entity = DirectCast(pTrans.GetObject(pObjectId, OpenMode.ForRead, True), Entity)
                    Dim pType As String = (item.GetType.Name)
                    Select Case pType
                        Case PARAMETER_DBText
                            Dim dbtxt As DBText = DirectCast(pTrans.GetObject(pObjectId, OpenMode.ForRead, True), DBText)
                            txtsize = dbtxt.Height
                            ' GeometricExtents gives the lower left and upper right corners of the
                            ' box around the text.
                            initpoint = (item.GeometricExtents.MinPoint)
                            endpoint = (item.GeometricExtents.MaxPoint)
                        Case PARAMETER_MText
                            Dim mtext As MText = DirectCast(pTrans.GetObject(pObjectId, OpenMode.ForWrite, True), MText)
                            txtsize = mtext.TextHeight
                            initpoint = (item.GeometricExtents.MinPoint)
                            endpoint = (item.GeometricExtents.MaxPoint)
                        Case Else
                            ed.WriteMessage(PROMPT_ERROR2 & pType & "]")
                    End Select
                Finally
                    pTrans.Commit()
                    pTrans.Dispose()
                End Try
                ' Grows the box by one text height on every side. Text 3.5 high with extents (0,0)
                ' to (30,3.5) gives initpoint (-3.5,-3.5) and endpoint (33.5,7), a 10.5-high box.
                ' Because initpoint is then lower left, TB's first ordering branch handles it.
                initpoint = New Point3d((initpoint.X - txtsize), (initpoint.Y - txtsize), initpoint.Z)
                endpoint = New Point3d((endpoint.X + txtsize), (endpoint.Y + txtsize), endpoint.Z)
            End If

        Catch ex As System.Exception
            Message(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Shows the full exception text from ToString, including the stack trace, in an error message
    ''' box titled TITLE_TXT. The empty Catch swallows any failure to show it, so reporting an error
    ''' cannot throw out of a caller's Catch.
    ''' </summary>
    Public Shared Sub Message(ByVal ex As System.Exception)

        Try
            System.Windows.Forms.MessageBox.Show(ex.ToString, TITLE_TXT, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)

        Catch

        End Try

    End Sub

End Class
