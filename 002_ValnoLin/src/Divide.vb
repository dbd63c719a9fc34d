Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports System.Runtime.InteropServices
Imports ValnoLin.Globals


''' <summary>
''' Implements PXC_DI. State passes between the prompts and the drawing steps through Shared fields,
''' not through parameters.
''' </summary>
Public Class Divide

    ''' <summary>
    ''' Both fields are Shared, so the last choices persist for the session and become the next
    ''' defaults.
    ''' </summary>
    Private Shared divideMode As String            'Character string that determines whether or not the 'PXC_DI' command will be repeated.
    Private Shared divideBy As String            'Character string that determines the values to be divided by (either Points or Objects).
    Private acadVer As String = StartApp.acadVersion()

    ''' <summary>
    ''' Native acedCmd from acad.exe, called with a pointer to a result buffer chain. It returns an
    ''' integer status.
    ''' </summary>
    <DllImport("acad.exe", EntryPoint:="acedCmd", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function acedCmd(ByVal vlist As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Method to implement the ACad command 'PXC_DI'.
    ''' This method allows the user to divide a selected 
    ''' entitiy into 'n' number of equal segments of equal 
    ''' length, OR specific length.
    ''' </summary>
    <CommandMethod("PXC_DI")> _
    Public Sub DI()

        Try

            Dim ed As Editor = _
                    Application.DocumentManager.MdiActiveDocument.Editor

            'Gets values as whole numbers from the current system variables:
            Dim pointStyle As Short = DirectCast(Application.GetSystemVariable(sysPDMODE), Short)
            Dim pointSize As Double = DirectCast(Application.GetSystemVariable(sysPDSIZE), Double)

            ' These system variable changes stay in effect after the command ends.
            If pointStyle = 0 Then                                  'If result is 0, then...
                Application.SetSystemVariable(sysPDMODE, 3)         'reset system variable to centesimal
            End If

            If pointSize = 0 Then                                   'If result is 0, then...
                Application.SetSystemVariable(sysPDSIZE, -2.0)      'reset system variable
            End If

            'Current default value to C_DIVIDE:
            If divideBy Is Nothing Then
                divideBy = _curdefdivide      'Sets character string to be 'Points'.
            End If

            Dim kop As New PromptKeywordOptions("")
            kop.AllowNone = True

            ' When the version string is "17.2", only the Objects keyword is offered.
            If acadVer <> "17.2" Then
                kop.Keywords.Add(__points)
            End If

            kop.Keywords.Add(__objects)
            kop.Keywords.Default = divideBy
            kop.Message = _keyword_divide

            Dim pkr As PromptResult = _
                    ed.GetKeywords(kop)

            'If the result of the selection completes successfully, then...
            If pkr.Status = PromptStatus.OK Then

                'Get the keyword as string: 
                divideBy = pkr.StringResult

                If divideBy = __points Then
                    CommandLine.Command(_ucs_cmd, "w")
                    divideMode = p_di_point

                    'Call the method to allow the user to selecte the points and valid integer:
                    DividePoints()

                    ' userBreak is shared and is set by DividePoints and DivGetSpaceQty. When it
                    ' is set, nothing is drawn.
                    If userBreak Then
                        Exit Sub
                    End If

                    'Call the method to draw the points along the segment:
                    DrawPoints()

                End If

                If divideBy = __objects Then
                    divideMode = p_di_entity

                    'Call the method to allow the user to select an entity:
                    Call DrawPointsObject()
                End If

                ' After a finished or interrupted point run, the command is issued again with the
                ' "p" keyword.
                If divideMode = p_di_point Then
                    CommandLine.Command(_ucs_cmd, "p")
                End If

            ElseIf (pkr.Status = PromptStatus.Cancel) Then
                ed.WriteMessage(_cancel_PXC_DI)
            Else
                ed.WriteMessage(_invalid_PXC_DI & pkr.Status.ToString())
            End If

        Catch ex As System.Exception
            Call Divide.Message(ex)

        End Try


    End Sub


    ''' <summary>
    ''' Shared, so the integer/distance choice is kept between runs as the default keyword.
    ''' </summary>
    Private Shared segmentMode As String     'Character string that determines wether the point segments are ...
    'Global parameters to DividePoints():
    Private Shared firstPoint As Point3d     'Common point to both arguments in command.
    Private Shared secondPoint As Point3d     'To point to define entity.
    Private Shared segmentCount As Integer     'Numeric variable to divide by (interger value).
    Private Shared segmentDistance As Double          'Numeric variable to divide by (distance value).
    Private Shared userBreak As Boolean     'Boolean value to set to true when user interrupts command.

    ''' <summary>
    ''' Method to prompt the user to select two points and divide by either
    ''' a user defined distance, or interger value.
    ''' </summary>
    Public Sub DividePoints()

        Try
            ' The run counts as interrupted until DivGetSpaceQty accepts a count or distance, so
            ' every other exit below, an error included, leaves nothing to draw or divide.
            userBreak = True

            Dim ed As Editor = _
                    Application.DocumentManager.MdiActiveDocument.Editor

            'Wrap in If...Then statement to determine whether or not 
            'the command is instigated through the Divide by Points option:
            If divideMode = p_di_point Then

                'Get first point over the segment from user:        
                Dim gp As PromptPointOptions
                gp = New PromptPointOptions(" ")

                gp.Message = _select_point

                Dim pr As PromptPointResult
                pr = ed.GetPoint(gp)

                'If the User cancels the selection, then...
                If pr.Status = PromptStatus.Cancel Then

                    ed.WriteMessage(_cancel_PXC_DI)
                    ' Every exit from the point path issues _ucs_cmd with "p", as DI does after
                    ' a point run.
                    CommandLine.Command(_ucs_cmd, "p")                                  'Sends 'Point' keyword back to 'Divide' method.
                    Exit Sub

                ElseIf pr.Status = PromptStatus.Error Then

                    ed.WriteMessage(_invalid_PXC_DI)
                    CommandLine.Command(_ucs_cmd, "p")                                  'Sends 'Point' keyword back to 'Divide' method.
                    Exit Sub

                End If
                'Assigns the selected point to the global variable:
                firstPoint = pr.Value

                'Get second point for the end of the segment.
                Dim pro As PromptPointOptions
                pro = New PromptPointOptions(" ")

                'Sets the point result to the base point of the curve:
                pro.BasePoint = firstPoint
                ' With a base point, the prompt drags a rubber-band line from the first point.
                pro.UseBasePoint = True

                pro.Message = _select_second_point

                Dim pr2 As PromptPointResult
                pr2 = ed.GetPoint(pro)

                'If the User cancels the selection, then...
                If pr2.Status = PromptStatus.Cancel Then

                    ed.WriteMessage(_cancel_PXC_DI)
                    CommandLine.Command(_ucs_cmd, "p")                                  'Sends 'Point' keyword back to 'Divide' method.
                    Exit Sub

                ElseIf pr2.Status = PromptStatus.Error Then

                    ed.WriteMessage(_invalid_PXC_DI)
                    CommandLine.Command(_ucs_cmd, "p")                                  'Sends 'Point' keyword back to 'Divide' method.
                    Exit Sub

                End If
                'If none of the above conditions are met, and the user 
                'selected a point, then assign the point to the global variable:
                secondPoint = pr2.Value

            End If

            ' DirectCast needs LUPREC to come back boxed as a Short; any other type throws and is
            ' caught below. The value is the number of decimal places used for every rounding
            ' here.
            Dim ds As Integer = _
                DirectCast(Application.GetSystemVariable(sysLUPREC), Short)

            Dim length As Double
            ' In object mode curveLength must already hold the picked curve's length, because
            ' DrawPointsObject sets it before calling this method. In point mode only the two
            ' picked points count.
            If divideMode = p_di_entity Then
                length = System.Math.Round(curveLength, ds)
            Else
                length = System.Math.Round(firstPoint.DistanceTo(secondPoint), ds)
            End If

            'Current default value to S_DIVIDE:
            If segmentMode Is Nothing Then
                segmentMode = _curdef_S_DIVIDE   'Sets character string to be 'Integer'
            End If

            Dim ko As New PromptKeywordOptions("")
            ko.AllowNone = True

            ko.Keywords.Add(_integer_variable)
            ko.Keywords.Add(_distance_variable)
            ko.Keywords.Default = segmentMode
            ko.Message = _select_method

            Dim pk As PromptResult = _
                    ed.GetKeywords(ko)


            'If the result of the selection completes successfully, then...
            If pk.Status = PromptStatus.OK Then

                'Get the keyword as string:
                segmentMode = pk.StringResult

                If segmentMode = _integer_variable Then

                    Dim loopstr As String
                    Dim pkp As PromptKeywordOptions = New PromptKeywordOptions("")
                    pkp.AllowNone = True

                    pkp.Keywords.Add(__repeat_divide)
                    pkp.Keywords.Add(__exit)

                    pkp.Keywords.Default = __exit

                    pkp.Message = _select_again
                    Dim re As PromptResult

                    Do
                        ' A True result means the count or distance prompt was interrupted, and
                        ' userBreak is already set.
                        If DivGetSpaceQty(length, segmentMode) Then : Exit Sub : End If        'If the user interrupts the procedure, then exit

                        ed.WriteMessage(_divide_result, segmentCount, If(segmentCount = 1, _segment, _segments), segmentDistance, length)

                        ' The loop prompts for the count again until the exit keyword or Cancel.
                        ' Choosing exit leaves the last count and distance in place for
                        ' DrawPoints.
                        re = ed.GetKeywords(pkp)
                        loopstr = re.StringResult

                    Loop Until (loopstr = __exit Or (re.Status = PromptStatus.Cancel))

                    ' Cancel sets userBreak so DI skips DrawPoints.
                    If (re.Status = PromptStatus.Cancel) Then               'If the user escapes out of the procedure...
                        ed.WriteMessage(_cancel_PXC_DIV_int_break)
                        If (divideMode = p_di_point) Then
                            CommandLine.Command(_ucs_cmd, "p")
                        End If
                        userBreak = True
                        Exit Sub
                    End If

                    If (re.Status = PromptStatus.Error) Then               'If the prompt fails...
                        ed.WriteMessage(_cancel_PXC_DI)             'Display error message
                        If divideMode = p_di_point Then               'If the command is instigated through the point divide method...
                            CommandLine.Command(_ucs_cmd, "p")            'Send back to the 'Divide' method, respecting the point selection
                        End If
                        userBreak = True                                  'Set boolean to true to break loop
                        Exit Sub                                    'Exit subroutine
                    End If

                End If

                If segmentMode = _distance_variable Then
                    'Call the GetSpaceQty() function with the current length and 'distance' selection:

                    Dim rloopstr As String
                    Dim pkg As PromptKeywordOptions = New PromptKeywordOptions("")
                    pkg.AllowNone = True

                    pkg.Keywords.Add(__repeat_divide)
                    pkg.Keywords.Add(__exit)

                    pkg.Keywords.Default = __exit

                    pkg.Message = _select_again
                    Dim re As PromptResult

                    Do

                        ' Same flow as the integer branch, but the value asked for is a distance.
                        If DivGetSpaceQty(length, segmentMode) Then : Exit Sub : End If        'If the user interrupts the procedure, then exit

                        ed.WriteMessage(_divide_result, segmentCount, If(segmentCount = 1, _segment, _segments), segmentDistance, length)

                        re = ed.GetKeywords(pkg)
                        rloopstr = re.StringResult

                    Loop Until (rloopstr = __exit Or (re.Status = PromptStatus.Cancel))

                    If (re.Status = PromptStatus.Cancel) Then               'If the user escapes out of the procedure...
                        ed.WriteMessage(_cancel_PXC_DIV_int_break)
                        If (divideMode = p_di_point) Then
                            CommandLine.Command(_ucs_cmd, "p")
                        End If
                        userBreak = True
                        Exit Sub
                    End If

                    If (re.Status = PromptStatus.Error) Then               'If the prompt fails...
                        ed.WriteMessage(_cancel_PXC_DI)             'Display error message
                        If divideMode = p_di_point Then               'If the command is instigated through the point divide method...
                            CommandLine.Command(_ucs_cmd, "p")            'Send back to the 'Divide' method, respecting the point selection
                        End If
                        userBreak = True                                  'Set boolean to true to break loop
                        Exit Sub                                    'Exit subroutine
                    End If

                End If

            ElseIf (pk.Status = PromptStatus.Cancel) Then
                ' Escaping the integer/distance choice also marks the run as interrupted.
                ed.WriteMessage(_cancel_PXC_DIV_int_break)                  'Display cancel message
                userBreak = True                                                  'Set boolean to true to break loop
                If divideMode = p_di_point Then               'If the command is instigated through the point divide method...
                    CommandLine.Command(_ucs_cmd, "p")            'Send back to the 'Divide' method, respecting the point selection
                End If
                Exit Sub
            Else
                ed.WriteMessage(_unexpected_status & pk.Status.ToString())
            End If

        Catch ex As System.Exception
            Call Divide.Message(ex)

        End Try


    End Sub


    ''' <summary>
    ''' Set only by DrawPointsObject from the picked curve. Point mode does not use it.
    ''' </summary>
    Private Shared curveLength As Double      'Returns total length of the selected curve.

    ''' <summary>
    ''' This function tests the number of points the user wishes to divide
    ''' by the length of the curve.
    ''' </summary>
    Public Shared Function DivGetSpaceQty(ByVal length As Double, _
                                          ByVal mode As String) As Boolean

        Dim ed As Editor = _
            Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor

        ' This clears any break left from an earlier call, so only this call's prompts decide the
        ' result.
        userBreak = False                                                                         'Set boolean to false to prepare
        Dim ds As Integer = DirectCast(Application.GetSystemVariable(sysLUPREC), Short)

        ' An Integer compared with Nothing tests for 0. So only the first run, or a stored 0,
        ' falls back to 2 segments. Both values are shared, so later runs offer the previous
        ' values as defaults even when the new length differs.
        If segmentCount = Nothing Then               'Set integer to default value if it does not exist.
            segmentCount = 2
        End If

        If segmentDistance = Nothing Then
            ' Rounds to LUPREC places. For example, length 10.5 with LUPREC 2 gives a default of
            ' 5.25.
            segmentDistance = System.Math.Round(length / 2, ds)                       'Set distance to default value if it does not exist, and round accordingly.
        End If

        'If the value is set to 'integer'...
        If mode = _integer_variable Then

            Dim pio As New PromptIntegerOptions(_point_divide & length & _enter_integer)

            pio.AllowNone = True
            pio.DefaultValue = segmentCount
            pio.AllowZero = False
            pio.LowerLimit = 2                                                      'We will never need to divide something by one...                              
            ' The count can be at most the whole part of the length, and never less than 2. For
            ' example, a length of 7.8 allows 2 to 7 segments, and a length of 1.5 allows 2.
            pio.UpperLimit = System.Math.Max(2, CInt(Fix(length)))                  'The length will dictate the maximum value allowed.

            Dim pir As PromptIntegerResult

            Do
                pir = ed.GetInteger(pio)

                ' The prompt text is swapped after the first attempt, so every retry shows the
                ' message with the length in it.
                pio.Message = _pXC_integer_message & length & _pXC_integer_message2                   'Just in case user makes an error in the selection
            Loop Until pir.Status = PromptStatus.OK Or pir.Status = PromptStatus.Cancel     'Loop through the prompt until condition is met

            If pir.Status = PromptStatus.Cancel Then                                'If the user escapes out of the Integer Selection...
                ed.WriteMessage(_PXC_DI_cancel_integer)                                 'Display error message
                If divideMode = p_di_point Then                       'If the command is instigated through the point divide method...
                    CommandLine.Command(_ucs_cmd, "p")                    'Send back to the 'Divide' method, respecting the point selection
                End If
                userBreak = True                                               'Set boolean to true to break the loop
                Return userBreak
            End If

            If pir.Status = PromptStatus.Error Then                               'If the prompt fails, then...
                ed.WriteMessage(_invalid_entry_pXC_DI_integer)                       'Display error message
                If divideMode = p_di_point Then                       'If the command is instigated through the point divide method...
                    CommandLine.Command(_ucs_cmd, "p")                    'Send back to the 'Divide' method, respecting the point selection
                End If
                userBreak = True                                               'Set boolean to true to break loop
                Return userBreak
            End If

            If pir.Status = PromptStatus.OK Then                                    'If the selection is ok, then...
                segmentCount = pir.Value                                                     'Assign the integer selection
                ' For example, length 10 in 3 parts with LUPREC 2 gives 3.33.
                segmentDistance = System.Math.Round(length / segmentCount, ds)                           'Calculate and round the distance accordingly
            End If

        Else                                                                        'If the value is set to distance instead...
            Dim pdo As New PromptDistanceOptions(_point_divide & length & _enter_length)

            pdo.AllowNone = True
            pdo.DefaultValue = segmentDistance
            pdo.AllowZero = False
            'The length of the segments should be greater than the first selection we make,
            'but we will resrict the user to have a minimum of two points which is determined
            'by the user if they half the length.
            Dim pdr As PromptDoubleResult
            Do
                pdr = ed.GetDistance(pdo)

                pdo.Message = _pXC_distance_message & length / 2 & _pXC_distance_message2 & length & __new_length_message
            Loop Until pdr.Value <= length / 2                                              'Loop through function until the distance less than the half the length is acquired.

            If pdr.Status = PromptStatus.Cancel Then                                        'If the user escapes out of the Distance Selection...
                ed.WriteMessage(_cancel_PXC_DI_distance)                                    'Display error message
                If divideMode = p_di_point Then                                    'If the command is instigated through the point divide method...
                    CommandLine.Command(_ucs_cmd, "p")                             'Send back to the 'Divide' method, respecting the point selection
                End If
                userBreak = True                                                           'Set boolean to true to break the loop
                Return userBreak
            End If

            If pdr.Status = PromptStatus.Error Then                                       'If the prompt fails, then...
                ed.WriteMessage(_invalid_entry_pXC_DI_distance)                             'Display error message
                If divideMode = p_di_point Then                                    'If the command is instigated through the point divide method...
                    CommandLine.Command(_ucs_cmd, "p")                             'Send back to the 'Divide' method, respecting the point selection
                End If
                userBreak = True                                                           'Set boolean to true to break loop
                Return userBreak
            End If

            If pdr.Status = PromptStatus.OK Then                                                'If the selection is ok, then...
                ' The count is the number of whole spacings in the length (their ratio rounded to
                ' LUPREC places first), and the spacing the user typed is then replaced by an even
                ' one. For example, length 10.7 and spacing 3.2 give 3 segments, and then 10.7 / 3
                ' rounds to 3.57 when LUPREC is 2.
                segmentCount = CInt(Fix(System.Math.Round(length / pdr.Value, ds)))                                          'Calculate and round the integer accordingly
                segmentDistance = System.Math.Round(length / segmentCount, ds)                                       'Calculate and round the distance accordingly
            End If

        End If

        ' Returning False means segmentCount and segmentDistance now hold the accepted values.
        userBreak = False                                                                      'Set boolean to false to continue procedure
        Return userBreak

    End Function


    ''' <summary>
    ''' This method draws points along the specified segment or curve by using
    ''' the global distance quantity set by the user.
    ''' </summary>
    Public Sub DrawPoints()

        Try

            'I have to move this up before the variable declarations because it causes
            'the loop to crash as the variable are updated dynamically.
            'Draws points at user defined distance intervals:
            Dim ls As New LineSegment3d(firstPoint, secondPoint)
            Dim pointVar As Point3d
            ' Spacing starts at one segment length, so the first marker sits one segment in from
            ' firstPoint, not on it. The loop places segmentCount - 1 markers, so neither end
            ' point is marked. For example, 4 segments on a length of 10 put markers at 2.5, 5 and
            ' 7.5.
            Dim spacing As Double = segmentDistance

            'Document resides in the primary database at the time of command execution:
            Dim acCurDb As Database
            acCurDb = Application.DocumentManager.MdiActiveDocument.Database

            Dim acTransMgr As Autodesk.AutoCAD.DatabaseServices.TransactionManager = _
                acCurDb.TransactionManager

            'Starts a transaction:
            Using acTrans As Transaction = _
                acTransMgr.StartTransaction()

                ' Opens the Block table for read.
                Dim acBlkTbl As BlockTable
                ' GetObject on the transaction manager works through the transaction started
                ' above.
                acBlkTbl = acTransMgr.GetObject(acCurDb.BlockTableId, _
                                                OpenMode.ForRead, False)

                ' Opens the Model space Block table 
                ' record for write.
                Dim acBlkTblRec As BlockTableRecord
                acBlkTblRec = acTransMgr.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), _
                                                OpenMode.ForWrite, False)

                'Begin loop that ends after one point fewer than the number of segments.
                For i As Integer = 0 To segmentCount - 2 Step 1

                    'While the loop is executing, the value of the spacing variable will get closer to the
                    'value of the length of the segment itself, the value will also be dynamically updated.
                    pointVar = ls.EvaluatePoint(spacing / ls.Length)

                    'Starts a new point.
                    Using acDbPoint As New DBPoint(pointVar)

                        ' Adds the DBPoint to the model space and the transaction,
                        ' and draws it to the screen.
                        acBlkTblRec.AppendEntity(acDbPoint)
                        acTrans.AddNewlyCreatedDBObject(acDbPoint, True)

                    End Using

                    ' Spacing grows by the rounded segmentDistance, so markers can drift slightly
                    ' from exact divisions. For example, length 10 in 3 parts with LUPREC 2 puts
                    ' markers at 3.33 and 6.66.
                    spacing += segmentDistance

                Next

                ' Commits the changes to the database.
                acTrans.Commit()
                acTrans.Dispose()

            End Using

        Catch ex As System.Exception
            Call Divide.Message(ex)

        End Try


    End Sub

    ''' <summary>
    ''' As with the DrawPoints() method above, this method draws points along 
    ''' the curve, only in this case, user has to select a curve rather than
    ''' two points.
    ''' </summary>
    Public Sub DrawPointsObject()

        Try

            Dim ed As Editor = _
                Application.DocumentManager.MdiActiveDocument.Editor

            Dim peo As PromptEntityOptions = New PromptEntityOptions(_first_entity_selection)        'Get the first entity from user
            peo.AllowNone = True
            Dim per As PromptEntityResult = ed.GetEntity(peo)

            ' A Cancel only prints a message. An empty reply, allowed by AllowNone, ends the
            ' method silently.
            If per.Status = PromptStatus.Cancel Then
                ed.WriteMessage(_cancel_PXC_DI_selection)
            End If

            If per.Status = PromptStatus.OK Then 'If the user selects something, then...
                Dim doc As Document = _
                    Application.DocumentManager.MdiActiveDocument

                ' The transaction stays open while DividePoints prompts the user, and it is
                ' committed whether or not the run was interrupted.
                Using acTrans As Transaction = doc.Database.TransactionManager.StartTransaction() 'Start Transaction
                    Dim objGood As ObjectId = per.ObjectId 'Set local variable 

                    Dim ent As Autodesk.AutoCAD.DatabaseServices.Entity = acTrans.GetObject(objGood, OpenMode.ForRead)
                    Dim objID As ObjectId = ent.ObjectId
                    Dim objName As String = ent.GetType.Name

                    ' The match is on the exact runtime type name. Any other curve type, including
                    ' a derived one with a different name, goes to Case Else.
                    Select Case objName
                        Case "Arc"
                            Dim arcGood As Arc = acTrans.GetObject(objGood, OpenMode.ForWrite)
                            curveLength = arcGood.Length
                            Call DividePoints()
                        Case "Circle"
                            Dim circleGood As Circle = acTrans.GetObject(objGood, OpenMode.ForWrite)
                            curveLength = circleGood.Circumference
                            Call DividePoints()
                        Case "Ellipse"
                            Dim ellipseGood As Ellipse = acTrans.GetObject(objGood, OpenMode.ForWrite)
                            ' Ellipse, Leader and Spline are measured as the distance from the
                            ' start to the end parameter.
                            curveLength = ellipseGood.GetDistanceAtParameter(ellipseGood.EndParam)
                            Call DividePoints()
                        Case "Leader"
                            Dim leadGood As Leader = acTrans.GetObject(objGood, OpenMode.ForWrite)
                            curveLength = leadGood.GetDistanceAtParameter(leadGood.EndParam)
                            Call DividePoints()
                        Case "Line"
                            Dim lineGood As Line = acTrans.GetObject(objGood, OpenMode.ForWrite)
                            curveLength = lineGood.Length
                            Call DividePoints()
                        Case "Polyline"
                            Dim polyPGood As Polyline = acTrans.GetObject(objGood, OpenMode.ForWrite)
                            curveLength = polyPGood.Length
                            Call DividePoints()
                        Case "Polyline3d"
                            Dim poly3dGood As Polyline3d = acTrans.GetObject(objGood, OpenMode.ForWrite)
                            curveLength = poly3dGood.Length
                            Call DividePoints()
                        Case "Spline"
                            Dim splineGood As Spline = acTrans.GetObject(objGood, OpenMode.ForWrite)
                            curveLength = splineGood.GetDistanceAtParameter(splineGood.EndParam)
                            Call DividePoints()
                        Case "Helix"
                            Dim helycoidalCurveGood As Helix = acTrans.GetObject(objGood, OpenMode.ForWrite)
                            curveLength = helycoidalCurveGood.TotalLength
                            Call DividePoints()
                        Case Else

                            ed.WriteMessage(_invalid_divide_selection & objName & "]")
                            userBreak = True
                    End Select

                    ' The division command runs only when the prompts in DividePoints finished
                    ' without a break.
                    If Not userBreak Then

                        ' The variable is set to 0 while the command runs and given back its
                        ' earlier value afterwards, also when the command fails.
                        Dim savedCmdEcho As Object = Application.GetSystemVariable(sysCMDECHO)
                        Application.SetSystemVariable(sysCMDECHO, 0)
                        Try

                            Dim tv As ResultBuffer = New ResultBuffer() 'Create temporary result buffer
                            ' acedCmd reads this result buffer as a command list.
                            tv.Add(New TypedValue(LispDataType.Text, _divide_cmd)) ' Make it a point
                            tv.Add(New TypedValue(LispDataType.ObjectId, objID)) 'Set point to selected entity
                            ' The last prompt's segmentCount is passed as the number of parts.
                            tv.Add(New TypedValue(LispDataType.Int16, segmentCount)) 'Filtered value
                            ' The buffer must be passed as its unmanaged pointer, because acedCmd is a
                            ' native export of acad.exe.
                            acedCmd(tv.UnmanagedObject) 'Run the command based on the contents of the result buffer
                            tv.Dispose() 'Dispose of the object
                        Finally
                            Application.SetSystemVariable(sysCMDECHO, savedCmdEcho)
                        End Try

                    End If

                    acTrans.Commit() 'Commit transactions

                End Using

            End If


        Catch ex As System.Exception
            Call Divide.Message(ex)

        End Try


    End Sub


    ''' <summary>
    ''' Shows the full exception text. Any failure while showing the box is swallowed, so this
    ''' handler never throws itself.
    ''' </summary>
    Public Shared Sub Message(ByVal ex As System.Exception)
        Try
            System.Windows.Forms.MessageBox.Show(ex.ToString(), _error_caption, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand)
        Catch
        End Try
    End Sub


End Class
