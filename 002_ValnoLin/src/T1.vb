' Registers AutoCAD commands, most of them thin wrappers that pass a command name and options to
' CommandLine.Command or queue text with SendStringToExecute. A smaller group prompts first for
' points, numbers or objects and then builds the input those commands need. UA, UO, UZA and U3
' save the user variables and snap setting they change and set them back on both their cancel and
' success paths. CO and MO build LISP-style result buffers and hand them to the native acedCmd
' entry point; MO relies on OnKeywordInput throwing to end its selection prompt. Values typed at
' the FR, CS, CO and MO prompts live in Shared fields and become the next run's defaults. Most
' commands send any exception to Message, which shows it in a message box.
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors


Imports System.Runtime.InteropServices

''' <summary>
''' Instance command methods run on an object that AutoCAD creates for each document. MO, and the
''' helpers it calls, are Shared, so they can reach only the Shared fields and never the instance Ed
''' field.
''' </summary>
Public Class T1

    ''' <summary>
    ''' Radius typed at the FR prompt. It starts at 0 and is offered as the default on later runs.
    ''' Because it is Shared, the value is common to every open document for the rest of the
    ''' session.
    ''' </summary>
    Private Shared ovalRadius As Double
    ''' <summary>
    ''' Value for CS. A 0 here, whether left from startup or typed by the user, is replaced by 15
    ''' before the prompt is shown, so the prompt never offers 0 as its default.
    ''' </summary>
    Private Shared minArcValue As Double
    ''' <summary>
    ''' Total distance for CO, which is split in half for each of the two offsets it runs. Before
    ''' prompting, a 0 is replaced by 100, so the first run offers 100 and makes two offsets of 50.
    ''' </summary>
    Private Shared coOffset As Double
    ''' <summary>
    ''' Step between MO's successive offsets. Before prompting, a 0 becomes 20. With 20 and three
    ''' offsets, the distances used are 20, 40 and 60 from the same source object.
    ''' </summary>
    Private Shared offsetDistance As Double
    ''' <summary>
    ''' Number of offsets MO makes for each selected object, kept between runs. It starts at 0, and
    ''' the MO prompt loop asks again whenever it receives 0 with an OK status.
    ''' </summary>
    Private Shared offsetCount As Integer

    ''' <summary>
    ''' Native entry point that runs a command from a result-buffer chain. CO and MO pass
    ''' ResultBuffer.UnmanagedObject, which belongs to the managed buffer, so each call comes before
    ''' that buffer is disposed. The integer status it returns is not read anywhere in this class.
    ''' </summary>
    <DllImport("acad.exe", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl, PreserveSig:=True, EntryPoint:="acedCmd")> _
    Private Shared Function acedCmd(ByVal vlist As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Filled when the object is constructed, so it holds the editor of whichever document was
    ''' active when AutoCAD created this instance. UM, UB, S0 and the other Surftab commands write
    ''' through it, while most other commands fetch the editor again at call time.
    ''' </summary>
    Private Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

    ''' <summary>
    ''' C runtime console read, used here only by Getch, which falls back to Console.Read if this
    ''' call throws.
    ''' </summary>
    <DllImport("msvcrt.dll", EntryPoint:="_getch")> _
    Private Shared Function _getch() As Integer
    End Function

    ''' <summary>
    ''' Flow of PXC_UA: read the saved variables, change OSMODE and USERR1, start the line command,
    ''' take two points, then zoom, rotate the UCS, zoom again and move the origin to the first
    ''' point.
    ''' </summary>
    <CommandMethod("PXC_UA")> _
    Public Sub UA()
        Try

            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            Ed.WriteMessage(vbLf & My.Resources.UA)
            ' DirectCast needs the boxed value to be exactly Double here, and exactly Short for
            ' OSMODE on the next line. Any other boxed type throws InvalidCastException, which the
            ' Catch hands to Message.
            Dim savedUserR1 As Double = DirectCast(Application.GetSystemVariable("USERR1"), Double)
            Dim savedOsmode As Integer = DirectCast(Application.GetSystemVariable("OSMODE"), Short)
            ' Both old values are read before either one is changed, so every return below can
            ' restore them. The OSMODE value is widened from Short to Integer when it is saved.
            Application.SetSystemVariable("OSMODE", 512)
            Application.SetSystemVariable("USERR1", 0)

            ' This runs before any point is picked, so it has already happened even when the user
            ' cancels the first prompt.
            CommandLine.Command("line ", "w")

            Dim PtOptions As PromptPointOptions = New PromptPointOptions(" ")
            PtOptions.UseBasePoint = False
            PtOptions.Message = My.Resources.specifybasept
            Dim PtResult As PromptPointResult = Ed.GetPoint(PtOptions)
            ' Any status other than OK, including a cancel or an empty reply, restores both
            ' variables and runs pedit with option p before returning.
            If PtResult.Status <> PromptStatus.OK Then
                Ed.WriteMessage(vbLf + My.Resources.Cancel)
                Application.SetSystemVariable("USERR1", savedUserR1)
                Application.SetSystemVariable("OSMODE", savedOsmode)
                CommandLine.Command("pedit ", "p")
                Return
            End If
            Dim PlvPt As Point3d = PtResult.Value
            ' The first point becomes the base point, so the second prompt rubber-bands from it.
            ' UseBasePoint was explicitly False for the first prompt, so that prompt had no
            ' anchor.
            PtOptions.BasePoint = PlvPt
            PtOptions.UseBasePoint = True
            PtOptions.Message = My.Resources.secondpt
            PtResult = Ed.GetPoint(PtOptions)
            Dim PtSecond As Point3d = PtResult.Value
            If PtResult.Status <> PromptStatus.OK Then
                Ed.WriteMessage(vbLf + My.Resources.Cancel)
                Application.SetSystemVariable("USERR1", savedUserR1)
                Application.SetSystemVariable("OSMODE", savedOsmode)
                CommandLine.Command("pedit", "p")
                Return
            End If
            ' Zoom runs once before and once after the UCS rotation, with the same two points both
            ' times. TransformToUcs is set True only between the two zooms, so the first zoom and
            ' the rotation run with whatever value it already had.
            CommandLine.Command("zoom", "z", PlvPt, PtSecond)
            CommandLine.Command("ucs", "x", My.Resources.ninety)
            ' Set through the type name, so the value stays in effect for later commands. In this
            ' class only UA sets it True; UO, UZA, U3, LM and LLM only ever set it False, and only
            ' when UCSFOLLOW is 0.
            CommandLine.TransformToUcs = True
            CommandLine.Command("zoom", "z", PlvPt, PtSecond)
            ' The origin moves to the first picked point only after the rotation and the second
            ' zoom.
            CommandLine.Command("ucs", "o", PlvPt)
            ' Success path: the same two variables are put back as on the cancel paths. An
            ' exception skips these lines.
            Application.SetSystemVariable("USERR1", savedUserR1)
            Application.SetSystemVariable("OSMODE", savedOsmode)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the UCS origin to one picked point. While prompting, USERR2 is held at 512; the saved
    ''' value is written back on cancel and again after the move.
    ''' </summary>
    <CommandMethod("PXC_UO")> _
    Public Sub UO()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            Ed.WriteMessage(vbLf & My.Resources.OriginSet)
            Dim savedUserR2 As Double = DirectCast(Application.GetSystemVariable("USERR2"), Double)
            Application.SetSystemVariable("USERR2", 512)
            Dim PtOptions As PromptPointOptions = New PromptPointOptions(" ")
            PtOptions.Message = My.Resources.specifyorigintopoint
            Dim PtResult As PromptPointResult = Ed.GetPoint(PtOptions)
            If PtResult.Status <> PromptStatus.OK Then
                Ed.WriteMessage(vbLf + My.Resources.Cancel)
                Application.SetSystemVariable("USERR2", savedUserR2)

                Return
            End If
            Dim PlvPt As Point3d = PtResult.Value
            ' TransformToUcs is cleared only when UCSFOLLOW is 0. Otherwise it keeps whatever
            ' value an earlier command left, for example True after PXC_UA.
            If DirectCast(Application.GetSystemVariable("UCSFOLLOW"), Short) = 0 Then
                CommandLine.TransformToUcs = False
            End If
            CommandLine.Command("ucs", "o", PlvPt)
            Application.SetSystemVariable("USERR2", savedUserR2)

        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the UCS to world and then prints a confirmation. The message is written after the
    ''' command call, so an exception from that call skips it.
    ''' </summary>
    <CommandMethodAttribute("PXC_UW")> _
    Public Sub UW()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            CommandLine.Command("ucs", "w")
            Ed.WriteMessage(vbLf + My.Resources.WorldSet)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same prompt and restore pattern as UA, but it holds USERR2 at 512 and USERR1 at 0, and it
    ''' starts no command before the prompts.
    ''' </summary>
    <CommandMethod("PXC_UZA")> _
    Public Sub UZA()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            Ed.WriteMessage(vbLf & My.Resources.ZMessage)
            Dim savedUserR1 As Double = DirectCast(Application.GetSystemVariable("USERR1"), Double)
            Dim savedUserR2 As Double = DirectCast(Application.GetSystemVariable("USERR2"), Double)
            Application.SetSystemVariable("USERR2", 512)
            Application.SetSystemVariable("USERR1", 0)
            Dim PtOptions As PromptPointOptions = New PromptPointOptions(" ")
            PtOptions.UseBasePoint = False
            PtOptions.Message = My.Resources.specifybasept
            Dim PtResult As PromptPointResult = Ed.GetPoint(PtOptions)
            If PtResult.Status <> PromptStatus.OK Then
                Ed.WriteMessage(vbLf + My.Resources.Cancel)
                Application.SetSystemVariable("USERR1", savedUserR1)
                Application.SetSystemVariable("USERR2", savedUserR2)
                Return
            End If
            Dim PlvPt As Point3d = PtResult.Value
            PtOptions.BasePoint = PlvPt
            PtOptions.UseBasePoint = True
            PtOptions.Message = My.Resources.secondpt
            PtResult = Ed.GetPoint(PtOptions)
            Dim PtSecond As Point3d = PtResult.Value
            ' The second point was already copied out of the result before this check. It is used
            ' only when the status is OK.
            If PtResult.Status <> PromptStatus.OK Then
                Ed.WriteMessage(vbLf + My.Resources.Cancel)
                Application.SetSystemVariable("USERR1", savedUserR1)
                Application.SetSystemVariable("USERR2", savedUserR2)
                Return
            End If
            If DirectCast(Application.GetSystemVariable("UCSFOLLOW"), Short) = 0 Then
                CommandLine.TransformToUcs = False
            End If
            ' Both the UCS command name and its option come from resources here, and the two
            ' picked points follow them as input.
            CommandLine.Command(My.Resources.ucs, My.Resources.X, PlvPt, PtSecond)

            Application.SetSystemVariable("USERR1", savedUserR1)
            Application.SetSystemVariable("USERR2", savedUserR2)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Defines a UCS from three picked points. USERR1 and USERR2 are saved and set the same way as
    ''' in UZA and restored on all three cancel paths and on success.
    ''' </summary>
    <CommandMethodAttribute("PXC_U3")> _
    Public Sub U3()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            Ed.WriteMessage(vbLf & My.Resources.ThreePtOrigin)
            Dim savedUserR1 As Double = DirectCast(Application.GetSystemVariable("USERR1"), Double)
            Dim savedUserR2 As Double = DirectCast(Application.GetSystemVariable("USERR2"), Double)
            Application.SetSystemVariable("USERR2", 512)
            Application.SetSystemVariable("USERR1", 0)

            Dim PtOptions As PromptPointOptions = New PromptPointOptions(" ")
            PtOptions.UseBasePoint = False
            PtOptions.Message = My.Resources.specifyorigin
            Dim PtResult As PromptPointResult = Ed.GetPoint(PtOptions)
            If PtResult.Status <> PromptStatus.OK Then
                Ed.WriteMessage(vbLf + My.Resources.Cancel)
                Application.SetSystemVariable("USERR1", savedUserR1)
                Application.SetSystemVariable("USERR2", savedUserR2)
                Return
            End If
            Dim PlvPt As Point3d = PtResult.Value

            ' The base point is set once and never changed, so both the second and the third
            ' prompts rubber-band from the origin point rather than from the previous pick.
            PtOptions.BasePoint = PlvPt
            PtOptions.UseBasePoint = True
            PtOptions.Message = My.Resources.secondptucs
            PtResult = Ed.GetPoint(PtOptions)
            If PtResult.Status <> PromptStatus.OK Then
                Ed.WriteMessage(vbLf + My.Resources.Cancel)
                Application.SetSystemVariable("USERR1", savedUserR1)
                Application.SetSystemVariable("USERR2", savedUserR2)
                Return
            End If
            Dim Plvpt2 As Point3d = PtResult.Value
            PtOptions.Message = My.Resources.thirdpt
            PtResult = Ed.GetPoint(PtOptions)

            If PtResult.Status <> PromptStatus.OK Then
                Ed.WriteMessage(vbLf + My.Resources.Cancel)
                Application.SetSystemVariable("USERR1", savedUserR1)
                Application.SetSystemVariable("USERR2", savedUserR2)
                Return
            End If
            Dim PlvPt3 As Point3d = PtResult.Value
            If DirectCast(Application.GetSystemVariable("UCSFOLLOW"), Short) = 0 Then
                CommandLine.TransformToUcs = False
            End If
            ' The three points are passed in pick order: origin, second point, third point.
            ' Swapping them would give a different UCS.
            CommandLine.Command("ucs", "3", PlvPt, Plvpt2, PlvPt3)

            Application.SetSystemVariable("USERR1", savedUserR1)
            Application.SetSystemVariable("USERR2", savedUserR2)

        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' UE, UF, UX, UY, UZ, UP, UR and US each pass the UCS resource and one literal option letter,
    ''' with no further arguments. They differ only in that letter.
    ''' </summary>
    <CommandMethodAttribute("PXC_UE")> _
    Public Sub UE()
        Try
            CommandLine.Command(My.Resources.UCS, "e")

        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_UF")> _
    Public Sub UF()
        Try
            CommandLine.Command(My.Resources.UCS, "f")

        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the other single-option UCS wrappers, with option v, but it also prints a message
    ''' after the call.
    ''' </summary>
    <CommandMethodAttribute("PXC_UV")> _
    Public Sub UV()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            CommandLine.Command(My.Resources.UCS, "v")
            Ed.WriteMessage(vbLf + My.Resources.previousUCSRestored)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_UX")> _
    Public Sub UX()
        Try
            CommandLine.Command(My.Resources.UCS, "x")

        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_UY")> _
    Public Sub UY()
        Try

            CommandLine.Command(My.Resources.UCS, "y")

        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_UZ")> _
    Public Sub UZ()
        Try
            CommandLine.Command(My.Resources.UCS, "z")

        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_UP")> _
    Public Sub UP()
        Try
            CommandLine.Command(My.Resources.UCS, "p")

        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_UR")> _
    Public Sub UR()
        Try
            CommandLine.Command(My.Resources.UCS, "r")

        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_US")> _
    Public Sub US()
        Try
            CommandLine.Command(My.Resources.UCS, "s")

        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the list resource, the UCS resource, the only resource, the pattern "*" and an empty
    ''' string as one argument sequence.
    ''' </summary>
    <CommandMethodAttribute("PXC_UL")> _
    Public Sub Ulist()
        Try
            CommandLine.Command(My.Resources.list, My.Resources.UCS, My.Resources.only, "*", "")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' CP passes the color resource with option c; WP passes the Table resource with option W.
    ''' Neither one prompts on its own.
    ''' </summary>
    <CommandMethodAttribute("PXC_CP")> _
    Public Sub CP()
        Try
            CommandLine.Command(My.Resources.color, "c")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_WP")> _
    Public Sub WP()
        Try
            CommandLine.Command(My.Resources.Table, "W")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' CommandFlags.Transparent lets ZA, ZC, ZE, ZP, ZO and ZW start while another command is
    ''' waiting for input. They differ only in the single-letter option that follows the Z resource.
    ''' </summary>
    <CommandMethodAttribute("PXC_ZA", CommandFlags.Transparent)> _
    Public Sub ZA()
        Try
            CommandLine.Command(My.Resources.Z, "a")
        Catch ex As System.Exception
            Message(ex)
        End Try

    End Sub

    <CommandMethodAttribute("PXC_ZC", CommandFlags.Transparent)> _
    Public Sub ZC()
        Try
            CommandLine.Command(My.Resources.Z, "c")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_ZE", CommandFlags.Transparent)> _
    Public Sub ZE()
        Try
            CommandLine.Command(My.Resources.Z, "e")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_ZP", CommandFlags.Transparent)> _
    Public Sub ZP()
        Try
            CommandLine.Command(My.Resources.Z, "p")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_ZO", CommandFlags.Transparent)> _
    Public Sub ZO()
        Try
            CommandLine.Command(My.Resources.Z, "o")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_ZW", CommandFlags.Transparent)> _
    Public Sub ZW()
        Try
            CommandLine.Command(My.Resources.Z, "w")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Transparent view-preset command: zoom w first, then a UCS call with option x and the ninety
    ''' resource. UCB, UCL, UCR and UCBB follow the same zoom-then-UCS order with other option
    ''' chains.
    ''' </summary>
    <CommandMethodAttribute("PXC_UCF", CommandFlags.Transparent)> _
    Public Sub UCF()
        Try
            CommandLine.Command("zoom", "w")
            CommandLine.Command(My.Resources.ucs, "x", My.Resources.ninety)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_UCB", CommandFlags.Transparent)> _
    Public Sub UCB()
        Try
            CommandLine.Command("zoom", "w")
            ' One call chains two UCS steps: option z with the oneEighty and two7Zero resources,
            ' then option x with oneEighty.
            CommandLine.Command(My.Resources.ucs, "z", My.Resources.oneEighty, My.Resources.two7Zero, "x", My.Resources.oneEighty)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_UCL", CommandFlags.Transparent)> _
    Public Sub UCL()
        Try
            CommandLine.Command("zoom", "w")
            ' UCL and UCR share one shape: option z with a resource angle, the E resource, then
            ' option x with the same angle resource. Only the angle resource differs, ninety here
            ' and two7Zero in UCR.
            CommandLine.Command(My.Resources.ucs, "z", My.Resources.ninety, My.Resources.E, "x", My.Resources.ninety)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_UCR", CommandFlags.Transparent)> _
    Public Sub UCR()
        Try
            CommandLine.Command("zoom", "w")
            CommandLine.Command(My.Resources.ucs, "z", My.Resources.two7Zero, My.Resources.E, "x", My.Resources.two7Zero)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike its neighbours, UCT runs no zoom before its UCS call; it uses option r with the
    ''' ninety resource.
    ''' </summary>
    <CommandMethodAttribute("PXC_UCT", CommandFlags.Transparent)> _
    Public Sub UCT()
        Try
            CommandLine.Command(My.Resources.ucs, "r", My.Resources.ninety)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_UCBB", CommandFlags.Transparent)> _
    Public Sub UCBB()
        Try
            CommandLine.Command("zoom", "w")
            CommandLine.Command(My.Resources.ucs, "x", My.Resources.oneEighty)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Switches to a named view while keeping the current center and height, then restores the
    ''' previous UCS. I2, I3 and I4 are identical apart from the view name in the queued string.
    ''' </summary>
    <CommandMethodAttribute("PXC_I1")> _
    Public Sub I1()
        Try
            CommandLine.Command("zoom", "w")
            ' Center and size are read after the zoom w and before the view change, so the queued
            ' zoom c puts the new view back at that center and height.
            Dim viewCenter As Point3d = DirectCast(Application.GetSystemVariable("VIEWCTR"), Point3d)
            Dim viewSize As Double = DirectCast(Application.GetSystemVariable("VIEWSIZE"), Double)
            ' Example: a center of (10,20,0) and a size of 50 produce the command text ".-view
            ' swiso .zoom c 10,20,0 50 ".
            Dim viewString As String = viewCenter.X.ToString & "," & viewCenter.Y.ToString & "," & viewCenter.Z.ToString
            Dim comd As String = ".-view swiso .zoom c " & viewString & " " & viewSize.ToString & " "
            ' The string is queued, not run here: it executes after this command returns, so the
            ' .ucs p call below runs before the view change. Arguments are activate True, no
            ' wrap-up of inactive documents, and no echo.
            Application.DocumentManager.MdiActiveDocument.SendStringToExecute(comd, True, False, False)
            CommandLine.Command(".ucs", "p")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same as I1, except that REGENMODE is set to 1 and the view comes from _VPOINT with a fixed
    ''' direction vector instead of a named view. I1b, I2a, I2b, I3a, I3b, I4a and I4b follow this
    ''' pattern with other vectors.
    ''' </summary>
    <CommandMethodAttribute("PXC_I1a")> _
    Public Sub I1a()
        Try
            CommandLine.Command("zoom", "w")
            Application.SetSystemVariable("REGENMODE", 1)
            Dim viewCenter As Point3d = DirectCast(Application.GetSystemVariable("VIEWCTR"), Point3d)
            Dim viewSize As Double = DirectCast(Application.GetSystemVariable("VIEWSIZE"), Double)
            Dim viewString As String = viewCenter.X.ToString & "," & viewCenter.Y.ToString & "," & viewCenter.Z.ToString

            Dim comd As String = "_VPOINT -0.91,-1.08,1.00 .zoom c " & viewString & " " & viewSize.ToString & " "
            Application.DocumentManager.MdiActiveDocument.SendStringToExecute(comd, True, False, False)
            CommandLine.Command(".ucs", "p")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_I1b")> _
    Public Sub I1b()
        Try
            CommandLine.Command("zoom", "w")
            Application.SetSystemVariable("REGENMODE", 1)
            Dim viewCenter As Point3d = DirectCast(Application.GetSystemVariable("VIEWCTR"), Point3d)
            Dim viewSize As Double = DirectCast(Application.GetSystemVariable("VIEWSIZE"), Double)
            Dim viewString As String = viewCenter.X.ToString & "," & viewCenter.Y.ToString & "," & viewCenter.Z.ToString
            Dim comd As String = "_VPOINT -0.81,-1.16,1.00 .zoom c " & viewString & " " & viewSize.ToString & " "
            Application.DocumentManager.MdiActiveDocument.SendStringToExecute(comd, True, False, False)
            CommandLine.Command(".ucs", "p")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Identical to I1 apart from the view name written into the queued string.
    ''' </summary>
    <CommandMethodAttribute("PXC_I2")> _
    Public Sub I2()
        Try
            CommandLine.Command("zoom", "w")
            Dim viewCenter As Point3d = DirectCast(Application.GetSystemVariable("VIEWCTR"), Point3d)
            Dim viewSize As Double = DirectCast(Application.GetSystemVariable("VIEWSIZE"), Double)
            Dim viewString As String = viewCenter.X.ToString & "," & viewCenter.Y.ToString & "," & viewCenter.Z.ToString
            Dim comd As String = ".-view seiso .zoom c " & viewString & " " & viewSize.ToString & " "
            Application.DocumentManager.MdiActiveDocument.SendStringToExecute(comd, True, False, False)
            CommandLine.Command(".ucs", "p")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_I2a")> _
    Public Sub I2a()
        Try
            CommandLine.Command("zoom", "w")
            Application.SetSystemVariable("REGENMODE", 1)
            Dim viewCenter As Point3d = DirectCast(Application.GetSystemVariable("VIEWCTR"), Point3d)
            Dim viewSize As Double = DirectCast(Application.GetSystemVariable("VIEWSIZE"), Double)
            Dim viewString As String = viewCenter.X.ToString & "," & viewCenter.Y.ToString & "," & viewCenter.Z.ToString
            Dim comd As String = "_VPOINT 1.08,-0.91,1.00 .zoom c " & viewString & " " & viewSize.ToString & " "
            Application.DocumentManager.MdiActiveDocument.SendStringToExecute(comd, True, False, False)
            CommandLine.Command(".ucs", "p")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_I2b")> _
    Public Sub I2b()
        Try
            CommandLine.Command("zoom", "w")
            Application.SetSystemVariable("REGENMODE", 1)
            Dim viewCenter As Point3d = DirectCast(Application.GetSystemVariable("VIEWCTR"), Point3d)
            Dim viewSize As Double = DirectCast(Application.GetSystemVariable("VIEWSIZE"), Double)
            Dim viewString As String = viewCenter.X.ToString & "," & viewCenter.Y.ToString & "," & viewCenter.Z.ToString
            Dim comd As String = "_VPOINT 1.16,-0.81,1.00 .zoom c " & viewString & " " & viewSize.ToString & " "
            Application.DocumentManager.MdiActiveDocument.SendStringToExecute(comd, True, False, False)
            CommandLine.Command(".ucs", "p")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_I3")> _
    Public Sub I3()
        Try
            CommandLine.Command("zoom", "w")
            Dim viewCenter As Point3d = DirectCast(Application.GetSystemVariable("VIEWCTR"), Point3d)
            Dim viewSize As Double = DirectCast(Application.GetSystemVariable("VIEWSIZE"), Double)
            Dim viewString As String = viewCenter.X.ToString & "," & viewCenter.Y.ToString & "," & viewCenter.Z.ToString
            Dim comd As String = ".-view neiso .zoom c " & viewString & " " & viewSize.ToString & " "
            Application.DocumentManager.MdiActiveDocument.SendStringToExecute(comd, True, False, False)
            CommandLine.Command(".ucs", "p")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Here REGENMODE is set before the zoom w, whereas I1a, I1b, I2a and I2b set it after; the
    ''' rest of the sequence is unchanged.
    ''' </summary>
    <CommandMethodAttribute("PXC_I3a")> _
    Public Sub I3a()
        Try
            Application.SetSystemVariable("REGENMODE", 1)
            CommandLine.Command("zoom", "w")
            Dim viewCenter As Point3d = DirectCast(Application.GetSystemVariable("VIEWCTR"), Point3d)
            Dim viewSize As Double = DirectCast(Application.GetSystemVariable("VIEWSIZE"), Double)
            Dim viewString As String = viewCenter.X.ToString & "," & viewCenter.Y.ToString & "," & viewCenter.Z.ToString
            Dim comd As String = "_VPOINT 0.91,1.08,1.00 .zoom c " & viewString & " " & viewSize.ToString & " "
            Application.DocumentManager.MdiActiveDocument.SendStringToExecute(comd, True, False, False)
            CommandLine.Command(".ucs", "p")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_I3b")> _
    Public Sub I3b()
        Try
            Application.SetSystemVariable("REGENMODE", 1)
            CommandLine.Command("zoom", "w")
            Dim viewCenter As Point3d = DirectCast(Application.GetSystemVariable("VIEWCTR"), Point3d)
            Dim viewSize As Double = DirectCast(Application.GetSystemVariable("VIEWSIZE"), Double)
            Dim viewString As String = viewCenter.X.ToString & "," & viewCenter.Y.ToString & "," & viewCenter.Z.ToString
            Dim comd As String = "_VPOINT 0.81,1.16,1.00 .zoom c " & viewString & " " & viewSize.ToString & " "
            Application.DocumentManager.MdiActiveDocument.SendStringToExecute(comd, True, False, False)
            CommandLine.Command(".ucs", "p")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_I4")> _
    Public Sub I4()
        Try
            CommandLine.Command("zoom", "w")
            Dim viewCenter As Point3d = DirectCast(Application.GetSystemVariable("VIEWCTR"), Point3d)
            Dim viewSize As Double = DirectCast(Application.GetSystemVariable("VIEWSIZE"), Double)
            Dim viewString As String = viewCenter.X.ToString & "," & viewCenter.Y.ToString & "," & viewCenter.Z.ToString
            Dim comd As String = ".-view nwiso .zoom c " & viewString & " " & viewSize.ToString & " "
            Application.DocumentManager.MdiActiveDocument.SendStringToExecute(comd, True, False, False)
            CommandLine.Command(".ucs", "p")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_I4a")> _
    Public Sub I4a()
        Try
            Application.SetSystemVariable("REGENMODE", 1)
            CommandLine.Command("zoom", "w")
            Dim viewCenter As Point3d = DirectCast(Application.GetSystemVariable("VIEWCTR"), Point3d)
            Dim viewSize As Double = DirectCast(Application.GetSystemVariable("VIEWSIZE"), Double)
            Dim viewString As String = viewCenter.X.ToString & "," & viewCenter.Y.ToString & "," & viewCenter.Z.ToString
            Dim comd As String = "_VPOINT -1.08,0.91,1.00 .zoom c " & viewString & " " & viewSize.ToString & " "
            Application.DocumentManager.MdiActiveDocument.SendStringToExecute(comd, True, False, False)
            CommandLine.Command(".ucs", "p")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_I4b")> _
    Public Sub I4b()
        Try
            Application.SetSystemVariable("REGENMODE", 1)
            CommandLine.Command("zoom", "w")
            Dim viewCenter As Point3d = DirectCast(Application.GetSystemVariable("VIEWCTR"), Point3d)
            Dim viewSize As Double = DirectCast(Application.GetSystemVariable("VIEWSIZE"), Double)
            Dim viewString As String = viewCenter.X.ToString & "," & viewCenter.Y.ToString & "," & viewCenter.Z.ToString
            Dim comd As String = "_VPOINT -1.16,0.81,1.00 .zoom c " & viewString & " " & viewSize.ToString & " "
            Application.DocumentManager.MdiActiveDocument.SendStringToExecute(comd, True, False, False)
            CommandLine.Command(".ucs", "p")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' VF, VB, VL, VR, VT and VBB each pass the view resource, one option resource and an empty
    ''' string. They differ only in which option resource they pass.
    ''' </summary>
    <CommandMethodAttribute("PXC_VF")> _
    Public Sub VF()
        Try
            CommandLine.Command(My.Resources.view, My.Resources.f, "")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_VB")> _
    Public Sub VB()
        Try
            CommandLine.Command(My.Resources.view, My.Resources.bb, "")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_VL")> _
    Public Sub VL()
        Try
            CommandLine.Command(My.Resources.view, My.Resources.l, "")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_VR")> _
    Public Sub VR()
        Try
            CommandLine.Command(My.Resources.view, My.Resources.r, "")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_VT")> _
    Public Sub VT()
        Try
            CommandLine.Command(My.Resources.view, My.Resources.T, "")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_VBB")> _
    Public Sub VBB()
        Try
            CommandLine.Command(My.Resources.view, My.Resources.B, "")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' V1 to V9 pass option "s" with the names "1" to "9", and V10 takes its name from the ten
    ''' resource. Each prints the same message after the call.
    ''' </summary>
    <CommandMethodAttribute("PXC_V1")> _
    Public Sub V1()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            CommandLine.Command(My.Resources.view, "s", "1")
            Ed.WriteMessage(vbLf + My.Resources.ViewRestored)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_V2")> _
    Public Sub V2()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            CommandLine.Command(My.Resources.view, "s", "2")
            Ed.WriteMessage(vbLf + My.Resources.ViewRestored)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_V3")> _
    Public Sub V3()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            CommandLine.Command(My.Resources.view, "s", "3")
            Ed.WriteMessage(vbLf + My.Resources.ViewRestored)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_V4")> _
    Public Sub V4()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            CommandLine.Command(My.Resources.view, "s", "4")
            Ed.WriteMessage(vbLf + My.Resources.ViewRestored)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_V5")> _
    Public Sub V5()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            CommandLine.Command(My.Resources.view, "s", "5")
            Ed.WriteMessage(vbLf + My.Resources.ViewRestored)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_V6")> _
    Public Sub V6()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            CommandLine.Command(My.Resources.view, "s", "6")
            Ed.WriteMessage(vbLf + My.Resources.ViewRestored)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_V7")> _
    Public Sub V7()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            CommandLine.Command(My.Resources.view, "s", "7")
            Ed.WriteMessage(vbLf + My.Resources.ViewRestored)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_V8")> _
    Public Sub V8()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            CommandLine.Command(My.Resources.view, "s", "8")
            Ed.WriteMessage(vbLf + My.Resources.ViewRestored)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_V9")> _
    Public Sub V9()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            CommandLine.Command(My.Resources.view, "s", "9")
            Ed.WriteMessage(vbLf + My.Resources.ViewRestored)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_V10")> _
    Public Sub V10()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            CommandLine.Command(My.Resources.view, "s", My.Resources.ten)
            Ed.WriteMessage(vbLf + My.Resources.ViewRestored)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' R1 to R9 pass option "r" with the names "1" to "9", and R10 uses the ten resource. The
    ''' numbering matches V1 to V10, so R3 works with the name that V3 passes.
    ''' </summary>
    <CommandMethodAttribute("PXC_R1")> _
    Public Sub R1()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            CommandLine.Command(My.Resources.view, "r", "1")
            Ed.WriteMessage(vbLf + My.Resources.ViewReported)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_R2")> _
    Public Sub R2()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

            CommandLine.Command(My.Resources.view, "r", "2")
            Ed.WriteMessage(vbLf + My.Resources.ViewReported)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_R3")> _
    Public Sub R3()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            CommandLine.Command(My.Resources.view, "r", "3")
            Ed.WriteMessage(vbLf + My.Resources.ViewReported)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_R4")> _
    Public Sub R4()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            CommandLine.Command(My.Resources.view, "r", "4")
            Ed.WriteMessage(vbLf + My.Resources.ViewReported)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_R5")> _
    Public Sub R5()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            CommandLine.Command(My.Resources.view, "r", "5")
            Ed.WriteMessage(vbLf + My.Resources.ViewReported)

        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_R6")> _
    Public Sub R6()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            CommandLine.Command(My.Resources.view, "r", "6")
            Ed.WriteMessage(vbLf + My.Resources.ViewReported)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_R7")> _
    Public Sub R7()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            CommandLine.Command(My.Resources.view, "r", "7")
            Ed.WriteMessage(vbLf + My.Resources.ViewReported)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_R8")> _
    Public Sub R8()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            CommandLine.Command(My.Resources.view, "r", "8")
            Ed.WriteMessage(vbLf + My.Resources.ViewReported)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_R9")> _
    Public Sub R9()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

            CommandLine.Command(My.Resources.view, "r", "9")
            Ed.WriteMessage(vbLf + My.Resources.ViewReported)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_R10")> _
    Public Sub R10()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

            CommandLine.Command(My.Resources.view, "r", My.Resources.ten)
            Ed.WriteMessage(vbLf + My.Resources.ViewReported)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the list and view resources, the pattern "*" and an empty string, in the same form
    ''' Ulist uses for UCS entries.
    ''' </summary>
    <CommandMethodAttribute("PXC_LSV")> _
    Public Sub VList()
        Try
            CommandLine.Command(My.Resources.list, My.Resources.view, "*", "")

        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    '***************************MULTIPLE LINE*************************************************
    <CommandMethodAttribute("PXC_LM")> _
    Public Sub LM()
        ' Takes a start point and an end point, works out a third point on the same line, and
        ' passes the end point and that point to the mlinecom resource command. EXPERT is cleared
        ' only around that call.
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            Ed.WriteMessage(vbLf & My.Resources.firstpt)
            Dim PtOptions As PromptPointOptions = New PromptPointOptions(" ")
            PtOptions.UseBasePoint = False
            PtOptions.Message = My.Resources.secondptline
            Dim PtResult As PromptPointResult = Ed.GetPoint(PtOptions)
            If PtResult.Status <> PromptStatus.OK Then
                Ed.WriteMessage(vbLf + My.Resources.Cancel)
                Return
            End If
            Dim Plstartpoint As Point3d = PtResult.Value
            PtOptions.BasePoint = Plstartpoint
            PtOptions.UseBasePoint = True
            PtOptions.Message = My.Resources.nextpt
            PtResult = Ed.GetPoint(PtOptions)
            ' The end point is copied out before the status check, but it is used only after the
            ' OK test below passes.
            Dim Plendpoint As Point3d = PtResult.Value
            If PtResult.Status <> PromptStatus.OK Then
                Ed.WriteMessage(vbLf + My.Resources.Cancel)
                Return
            End If
            ' fdis is the same distance as dirline.Length, so the parameter below is -1 for any
            ' two distinct points. That places Plpoint0 on the extension of the line beyond the
            ' start point.
            Dim fdis As Double = Plstartpoint.DistanceTo(Plendpoint)
            Dim dirline = New LineSegment3d(Plstartpoint, Plendpoint)
            Dim Plpoint0 As Point3d = dirline.EvaluatePoint(-fdis / dirline.Length)

            ' Same UCSFOLLOW rule as UO: TransformToUcs is cleared only when UCSFOLLOW is 0.
            If DirectCast(Application.GetSystemVariable("UCSFOLLOW"), Short) = 0 Then
                CommandLine.TransformToUcs = False
            End If


            ' EXPERT is read as a boxed Short and saved as Integer, then set to 0 for the command
            ' and restored right after. An exception between these steps skips the restore.
            Dim savedExpert As Integer = DirectCast(Application.GetSystemVariable("EXPERT"), Short)
            Application.SetSystemVariable("EXPERT", 0)
            ' The end point is passed first and the extended point second, followed by an empty
            ' string.
            CommandLine.Command(My.Resources.mlinecom, Plendpoint, Plpoint0, "")

            Application.SetSystemVariable("EXPERT", savedExpert)

        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same point prompts and Plpoint0 calculation as LM, followed by two extra line commands, all
    ''' run while EXPERT is 0.
    ''' </summary>
    <CommandMethodAttribute("PXC_LLM")> _
    Public Sub LLM()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            Ed.WriteMessage(vbLf & My.Resources.firstpt)
            Dim PtOptions As PromptPointOptions = New PromptPointOptions(" ")
            PtOptions.UseBasePoint = False
            PtOptions.Message = My.Resources.secondptline
            Dim PtResult As PromptPointResult = Ed.GetPoint(PtOptions)
            If PtResult.Status <> PromptStatus.OK Then
                Ed.WriteMessage(vbLf + My.Resources.Cancel)
                Return
            End If
            Dim Plstartpoint As Point3d = PtResult.Value
            PtOptions.BasePoint = Plstartpoint
            PtOptions.UseBasePoint = True
            PtOptions.Message = My.Resources.nextpt
            PtResult = Ed.GetPoint(PtOptions)
            Dim Plendpoint As Point3d = PtResult.Value
            If PtResult.Status <> PromptStatus.OK Then
                Ed.WriteMessage(vbLf + My.Resources.Cancel)
                Return
            End If
            Dim fdis As Double = Plstartpoint.DistanceTo(Plendpoint)
            Dim dirline = New LineSegment3d(Plstartpoint, Plendpoint)
            Dim Plpoint0 As Point3d = dirline.EvaluatePoint(-fdis / dirline.Length)

            If DirectCast(Application.GetSystemVariable("UCSFOLLOW"), Short) = 0 Then
                CommandLine.TransformToUcs = False
            End If
            Dim savedExpert As Integer = DirectCast(Application.GetSystemVariable("EXPERT"), Short)
            Application.SetSystemVariable("EXPERT", 0)


            ' Runs first with the same arguments as LM, so the line calls below start only after
            ' it has been issued.
            CommandLine.Command(My.Resources.mlinecom, Plendpoint, Plpoint0, "")
            ' Both line calls start with two empty strings and use Plstartpoint; the second one
            ' ends with the close resource instead of a repeated point.
            CommandLine.Command("line", "", "", Plstartpoint, Plstartpoint)
            CommandLine.Command("line", "", "", Plstartpoint, My.Resources.close)
            Application.SetSystemVariable("EXPERT", savedExpert)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Measures between two picked points and prints the distance, the angle and the X, Y and Z
    ''' differences. DISTMODE is held at 512 throughout and restored at the end.
    ''' </summary>
    <CommandMethodAttribute("PXC_D")> _
    Public Sub D()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            Dim savedDistmode As Integer = DirectCast(Application.GetSystemVariable("DISTMODE"), Short)
            Application.SetSystemVariable("DISTMODE", 512)

            Dim PtOptions As PromptPointOptions = New PromptPointOptions(" ")
            PtOptions.UseBasePoint = False
            ' AllowNone lets Enter finish the prompt with status None. That skips the whole
            ' measurement block without showing any message.
            PtOptions.AllowNone = True
            PtOptions.UseDashedLine = True
            PtOptions.Message = My.Resources.firstpt
            Dim PtResult As PromptPointResult = Ed.GetPoint(PtOptions)
            If PtResult.Status = PromptStatus.OK Then
                Dim Plpoint1 As Point3d = PtResult.Value
                ' USERLOOP is set only after a first point is accepted, and this command never
                ' reads it back.
                Application.SetSystemVariable("USERLOOP", 128)
                PtOptions.BasePoint = Plpoint1
                PtOptions.UseBasePoint = True
                PtOptions.Message = My.Resources.secondptdistance
                PtResult = Ed.GetPoint(PtOptions)
                If PtResult.Status = PromptStatus.OK Then
                    Dim Plpoint2 As Point3d = PtResult.Value
                    ' The DIMLUNIT value is passed as the precision argument of each
                    ' DistanceToString call below, so it controls the number of decimal places
                    ' shown.
                    Dim dimLunit As Integer = DirectCast(Application.GetSystemVariable("DIMLUNIT"), Short)
                    ' Example: from (0,0,0) to (3,4,0), deltaX is 3, deltaY is 4, deltaZ is 0, and
                    ' the distance printed first is 5.
                    Dim deltaX As Double = Plpoint2.X - Plpoint1.X
                    Dim deltaY As Double = Plpoint2.Y - Plpoint1.Y
                    Dim deltaZ As Double = Plpoint2.Z - Plpoint1.Z
                    Dim xyAngle As Double = CustF.Rad2Deg(CustF.Angle(Plpoint1, Plpoint2))
                    ' A negative angle is shifted into the 0 to 360 range: -90 becomes 270, while
                    ' 0 through 359 are left unchanged.
                    If xyAngle < 0 Then xyAngle = 360.0 + xyAngle
                    Dim sdis As String = Converter.DistanceToString(Plpoint1.DistanceTo(Plpoint2), DistanceUnitFormat.Decimal, dimLunit)
                    ' Five values fill the inclinedtheta format in this order: distance, angle,
                    ' deltaX, deltaY, deltaZ. The angle is formatted with DistanceToString, like
                    ' the distances.
                    Ed.WriteMessage(vbLf + My.Resources.inclinedtheta, _
                        sdis, _
                        Converter.DistanceToString(xyAngle, DistanceUnitFormat.Decimal, dimLunit), _
                        Converter.DistanceToString(deltaX, DistanceUnitFormat.Decimal, dimLunit), _
                        Converter.DistanceToString(deltaY, DistanceUnitFormat.Decimal, dimLunit), _
                        Converter.DistanceToString(deltaZ, DistanceUnitFormat.Decimal, dimLunit))
                End If
            End If
            ' PtResult holds whichever prompt ran last, so a cancel at either the first or the
            ' second point prints this message.
            If PtResult.Status = PromptStatus.Cancel Then
                Ed.WriteMessage(vbLf + My.Resources.distancekeyword)
            End If

            Application.SetSystemVariable("DISTMODE", savedDistmode)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Running distance: each new point is measured from the previous one and printed with the
    ''' total so far. The loop ends only through a cancel or any other non-OK status.
    ''' </summary>
    <CommandMethodAttribute("PXC_AD")> _
    Public Sub AD()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            Dim PtOptions As PromptPointOptions = New PromptPointOptions(" ")
            PtOptions.UseBasePoint = False
            PtOptions.AllowNone = True
            PtOptions.UseDashedLine = True
            PtOptions.Message = My.Resources.firstpt
            Dim PtResult As PromptPointResult = Ed.GetPoint(PtOptions)
            If PtResult.Status = PromptStatus.OK Then
                Dim istart As Point3d = PtResult.Value
                ' icount selects the prompt text and the message form: 0 means the first segment,
                ' and any higher value means a running total is shown.
                Dim icount As Integer = 0
                Dim ddis As Double = 0.0
                Dim totalDistance As Double = 0.0
                While True
                    PtOptions.BasePoint = istart
                    PtOptions.UseBasePoint = True
                    If icount < 1 Then
                        PtOptions.Message = My.Resources.nextpt
                    End If
                    If icount >= 1 Then
                        PtOptions.Message = My.Resources.pressescape
                    End If
                    PtResult = Ed.GetPoint(PtOptions)
                    ' Escape prints the exit message and returns directly, so the check after the
                    ' loop never runs for a cancel made inside the loop.
                    If PtResult.Status = PromptStatus.Cancel Then
                        Ed.WriteMessage(vbLf + My.Resources.[exit])
                        Return
                    End If
                    ' Because AllowNone is True, Enter returns status None and ends the command
                    ' here without any message.
                    If PtResult.Status <> PromptStatus.OK Then
                        Return
                    End If
                    Dim panother As Point3d = PtResult.Value
                    Dim dimLunit As Integer = DirectCast(Application.GetSystemVariable("DIMLUNIT"), Short)
                    ' The first segment prints its length alone. Example: from (0,0) to (3,4) it
                    ' prints 5, and totalDistance becomes 5 a few lines below.
                    If icount = 0 Then
                        ddis = istart.DistanceTo(panother)
                        Ed.WriteMessage(vbLf + My.Resources.partialDistance, Converter.DistanceToString(ddis, DistanceUnitFormat.Decimal, dimLunit))

                    Else
                        ddis = istart.DistanceTo(panother)
                        ' totalDistance does not yet include this segment, so ddis is added to it for the
                        ' total shown.
                        Ed.WriteMessage(vbLf + My.Resources.Distance_Acumulated, Converter.DistanceToString(ddis, DistanceUnitFormat.Decimal, dimLunit), Converter.DistanceToString(totalDistance + ddis, DistanceUnitFormat.Decimal, dimLunit))
                    End If
                    ' The order matters: the new point becomes the next base point, and the
                    ' segment is added to the total only after printing. Example: a next point at
                    ' (3,10) gives ddis 6 and a printed total of 11.
                    istart = panother
                    totalDistance = totalDistance + ddis
                    icount = icount + 1

                End While

            End If
            ' Reached only when the first point was not OK, since the loop leaves only through
            ' Return. A cancel at the first prompt prints this message; a None reply prints
            ' nothing.
            If PtResult.Status = PromptStatus.Cancel Then
                Ed.WriteMessage(vbLf + My.Resources.distancekeyword)
            End If
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Asks for a radius, stores it in ovalRadius, and passes it to the pline resource command with
    ''' the A and _360 resources. Any non-OK reply leaves the stored radius unchanged.
    ''' </summary>
    <CommandMethodAttribute("PXC_FR")> _
    Public Sub FR()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            Dim pDbleOpt As PromptDoubleOptions = New PromptDoubleOptions(My.Resources.oval_radius)
            pDbleOpt.AllowNone = False
            ' The first run in a session offers 0, because ovalRadius has no other starting value.
            pDbleOpt.DefaultValue = ovalRadius
            Dim pDbleRes As PromptDoubleResult = Ed.GetDouble(pDbleOpt)
            If pDbleRes.Status <> PromptStatus.OK Then
                Ed.WriteMessage(vbLf + My.Resources.Cancel)
                Exit Sub
            Else
                ovalRadius = pDbleRes.Value
            End If

            ' Argument order: the A resource, the radius, option r, then the _360 resource.
            CommandLine.Command(My.Resources.pline, My.Resources.A, ovalRadius, "r", My.Resources._360)

        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Asks for a value, stores it in minArcValue, and passes it with option d to the pline
    ''' resource command, followed by the circles and quadrant resources.
    ''' </summary>
    <CommandMethodAttribute("PXC_CS")> _
    Public Sub CS()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            ' Any 0 is replaced, including one the user typed on an earlier run, so the next
            ' prompt offers 15 again instead.
            If minArcValue = 0 Then minArcValue = 15
            Dim pDbleOpt As PromptDoubleOptions = New PromptDoubleOptions(My.Resources.minarc)
            pDbleOpt.AllowNone = False
            pDbleOpt.DefaultValue = minArcValue
            Dim pDbleRes As PromptDoubleResult = Ed.GetDouble(pDbleOpt)
            If pDbleRes.Status <> PromptStatus.OK Then
                Ed.WriteMessage(vbLf + My.Resources.Cancel)
                Exit Sub
            Else
                minArcValue = pDbleRes.Value
            End If

            ' The empty string comes between the typed value and the two resource arguments.
            CommandLine.Command(My.Resources.pline, "d", minArcValue, "", My.Resources.circles, My.Resources.quadrant)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Repeatedly asks for an object and, for each one, runs two offset sequences through acedCmd,
    ''' one toward each of two points built around the pick. Each uses half of coOffset. Enter or
    ''' Escape ends the loop.
    ''' </summary>
    <CommandMethodAttribute("PXC_CO")> _
    Public Sub CO()
        Try
            Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            If coOffset = 0 Then coOffset = 100
            Dim pDbleOpt As PromptDistanceOptions = New PromptDistanceOptions(My.Resources.offset)
            pDbleOpt.AllowNone = False
            pDbleOpt.DefaultValue = coOffset
            ' AllowZero False rejects 0 at the prompt. GetDistance also accepts two picked points,
            ' whose separation becomes the value.
            pDbleOpt.AllowZero = False
            Dim pDbleRes As PromptDoubleResult = Ed.GetDistance(pDbleOpt)
            ' Escape exits with one message; any other non-OK status, such as None, exits with
            ' another. In both cases coOffset keeps its earlier value.
            If pDbleRes.Status = PromptStatus.Cancel Then
                Ed.WriteMessage(vbLf + My.Resources.[exit])
                Return

            ElseIf pDbleRes.Status <> PromptStatus.OK Then
                Ed.WriteMessage(vbLf + My.Resources.numbernotselectable)
                Return
            Else
                coOffset = pDbleRes.Value
            End If
            ' Each class is added with exact matching, so only these nine types are accepted. A
            ' type derived from one of them but not listed is rejected with the invalidobject
            ' message.
            Dim SelOptions As PromptEntityOptions = New PromptEntityOptions(My.Resources.selectsomething)
            SelOptions.SetRejectMessage(My.Resources.invalidobject)
            SelOptions.AddAllowedClass(GetType(Line), True)
            SelOptions.AddAllowedClass(GetType(Arc), True)
            SelOptions.AddAllowedClass(GetType(Circle), True)
            SelOptions.AddAllowedClass(GetType(Ellipse), True)
            SelOptions.AddAllowedClass(GetType(Polyline2d), True)
            SelOptions.AddAllowedClass(GetType(Polyline), True)
            SelOptions.AddAllowedClass(GetType(Ray), True)
            SelOptions.AddAllowedClass(GetType(Xline), True)
            SelOptions.AddAllowedClass(GetType(Spline), True)
            ' Enter returns status None, which is not OK, so the loop condition fails and the
            ' command ends silently.
            SelOptions.AllowNone = True

            Dim SelResult As PromptEntityResult = Nothing
            Do
                SelResult = Ed.GetEntity(SelOptions)
                If SelResult.Status = PromptStatus.Cancel Then
                    Ed.WriteMessage(vbLf + My.Resources.[exit])
                    Return

                End If
                If SelResult.Status = PromptStatus.OK Then
                    ' The pick point is snapped using the NEA resource as the snap mode before any
                    ' geometry is derived from it.
                    Dim PickedPoint As Point3d = Ed.Snap(My.Resources.NEA, SelResult.PickedPoint)
                    ' PtBack sits 3 units lower in both X and Y than the snapped point, so Ang is
                    ' measured from a fixed diagonal offset rather than from the picked object.
                    Dim PtBack As Point3d = New Point3d(PickedPoint.X - 3.0, PickedPoint.Y - 3.0, PickedPoint.Z)
                    Dim Ang As Double = CustF.Angle(PtBack, PickedPoint)
                    Dim Pl0 As Point3d = CustF.PolarPoint(PtBack, Ang, CustF.Distance(PtBack, PickedPoint))
                    ' Pl1 is placed 3 units from Pl0 along Ang. Pl2 below uses the same
                    ' CustF.PolarPoint call with Ang turned half a turn.
                    Dim Pl1 As Point3d = CustF.PolarPoint(Pl0, Ang, 3)
                    ' Ang is turned 180 degrees in whichever direction stays inside 0 to 360: 45
                    ' degrees becomes 225, and 200 degrees becomes 20.
                    If CustF.Rad2Deg(Ang) <= 180.0 Then
                        Ang = Ang + CustF.Deg2Rad(180.0)
                    Else
                        Ang = Ang - CustF.Deg2Rad(180.0)
                    End If
                    Dim Pl2 As Point3d = CustF.PolarPoint(Pl0, Ang, 3)
                    ' A transaction is opened only to read the picked entity. It is committed in
                    ' the Finally block even if acedCmd throws.
                    Dim acTrans As Autodesk.AutoCAD.DatabaseServices.TransactionManager = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager
                    Dim Myt As Transaction = acTrans.StartTransaction
                    Try
                        Dim acEnt As Entity = Myt.GetObject(SelResult.ObjectId, OpenMode.ForRead)
                        Dim entId As ObjectId = acEnt.ObjectId
                        ' OSMODE is saved and cleared so the side points reach the command
                        ' unsnapped, and CMDECHO is set to 0. After the call, CMDECHO is set to 1
                        ' rather than to a saved value.
                        Dim savedOsmode As Short = DirectCast(Application.GetSystemVariable("OSMODE"), Short)
                        Application.SetSystemVariable("OSMODE", 0)
                        Application.SetSystemVariable("CMDECHO", 0)
                        ' The buffer holds two identical five-entry groups: the chf resource, half
                        ' of coOffset, the entity id, a side point, and an empty string. Only the
                        ' side point differs, Pl1 in the first group and Pl2 in the second.
                        Dim oVlist As New ResultBuffer
                        oVlist.Add(New TypedValue(LispDataType.Text, My.Resources.chf))
                        ' Example: a coOffset of 100 gives 50 for each of the two sequences.
                        oVlist.Add(New TypedValue(LispDataType.Real, coOffset / 2.0))
                        oVlist.Add(New TypedValue(LispDataType.ObjectId, entId))
                        oVlist.Add(New TypedValue(LispDataType.Point3d, Pl1))
                        oVlist.Add(New TypedValue(LispDataType.Text, ""))
                        oVlist.Add(New TypedValue(LispDataType.Text, My.Resources.chf))
                        oVlist.Add(New TypedValue(LispDataType.Real, coOffset / 2.0))
                        oVlist.Add(New TypedValue(LispDataType.ObjectId, entId))
                        oVlist.Add(New TypedValue(LispDataType.Point3d, Pl2))
                        oVlist.Add(New TypedValue(LispDataType.Text, ""))
                        ' Both sequences go to acedCmd in one call. The buffer is disposed right
                        ' after, once its unmanaged pointer is no longer needed.
                        acedCmd(oVlist.UnmanagedObject)
                        oVlist.Dispose()

                        Application.SetSystemVariable("CMDECHO", 1)
                        Application.SetSystemVariable("OSMODE", savedOsmode)
                    Finally
                        Myt.Commit()
                        Myt.Dispose()
                    End Try
                End If

            Loop While SelResult.Status = PromptStatus.OK

        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_MO")> _
    Public Shared Sub MO()
        ' Shared command: it asks for a step distance and a count, accepts one filtered object,
        ' takes a side point, then runs count offsets at step, 2×step and so on, all from the
        ' original object. The outer Try only catches what the inner Catch rethrows through
        ' Message.
        Try
            Try
                Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                If offsetDistance = 0 Then offsetDistance = 20
                Dim pDbleOpt As PromptDistanceOptions = New PromptDistanceOptions(My.Resources.nextoffsetdistance)
                pDbleOpt.AllowNone = False
                pDbleOpt.DefaultValue = offsetDistance
                pDbleOpt.AllowZero = False
                ' Escape exits with one message, any other non-OK status exits with another, and
                ' only OK replaces offsetDistance.
                Dim pDbleRes As PromptDoubleResult = Ed.GetDistance(pDbleOpt)
                If pDbleRes.Status = PromptStatus.Cancel Then
                    Ed.WriteMessage(vbLf + My.Resources.[exit])
                    Return
                ElseIf pDbleRes.Status <> PromptStatus.OK Then
                    Ed.WriteMessage(vbLf + My.Resources.numbernotselectable)
                    Return
                Else
                    offsetDistance = pDbleRes.Value
                End If
                Dim pIntOpt As PromptIntegerOptions = New PromptIntegerOptions(My.Resources.numberofoffsets)
                pIntOpt.AllowNone = False
                pIntOpt.DefaultValue = offsetCount
                ' The range is 1 to 10000. The loop below also asks again, showing the wrongnumber
                ' message, whenever it gets 0 with status OK.
                pIntOpt.AllowZero = False
                pIntOpt.LowerLimit = 1
                pIntOpt.UpperLimit = 10000
                Dim pIntRes As PromptIntegerResult
                Do
                    pIntRes = Ed.GetInteger(pIntOpt)
                    ' After the first prompt the message changes to wrongnumber, so every repeat
                    ' prompt shows that text instead of the original one.
                    pIntOpt.Message = My.Resources.wrongnumber
                Loop While pIntRes.Value = 0 And pIntRes.Status = PromptStatus.OK
                If pIntRes.Status = PromptStatus.Cancel Then
                    Ed.WriteMessage(vbLf + My.Resources.[exit])
                    Return
                ElseIf pIntRes.Status <> PromptStatus.OK Then
                    Ed.WriteMessage(vbLf + My.Resources.numbernotselectable)
                    Return
                Else
                    offsetCount = pIntRes.Value
                End If
                ' The 26 entries, indexed 0 to 25, are an outer Begin_or and End_or pair around
                ' eight Begin_and and End_and groups. Each group holds one DxfCode.Start entry:
                ' arc, circle, XLINE, ellipse, line, MLINE, ray and polylinetype. Adding a type
                ' means adding a group and enlarging the array.
                Dim acTypValAr(25) As TypedValue
                acTypValAr.SetValue(New TypedValue(DxfCode.Operator, My.Resources.Begin_or), 0)
                acTypValAr.SetValue(New TypedValue(DxfCode.Operator, My.Resources.Begin_and), 1)
                acTypValAr.SetValue(New TypedValue(DxfCode.Start, My.Resources.arc), 2)
                acTypValAr.SetValue(New TypedValue(DxfCode.Operator, My.Resources.End_and), 3)
                acTypValAr.SetValue(New TypedValue(DxfCode.Operator, My.Resources.Begin_and), 4)
                acTypValAr.SetValue(New TypedValue(DxfCode.Start, My.Resources.circle), 5)
                acTypValAr.SetValue(New TypedValue(DxfCode.Operator, My.Resources.End_and), 6)
                acTypValAr.SetValue(New TypedValue(DxfCode.Operator, My.Resources.Begin_and), 7)
                acTypValAr.SetValue(New TypedValue(DxfCode.Start, My.Resources.XLINE), 8)
                acTypValAr.SetValue(New TypedValue(DxfCode.Operator, My.Resources.End_and), 9)
                acTypValAr.SetValue(New TypedValue(DxfCode.Operator, My.Resources.Begin_and), 10)
                acTypValAr.SetValue(New TypedValue(DxfCode.Start, My.Resources.ellipse), 11)
                acTypValAr.SetValue(New TypedValue(DxfCode.Operator, My.Resources.End_and), 12)
                acTypValAr.SetValue(New TypedValue(DxfCode.Operator, My.Resources.Begin_and), 13)
                acTypValAr.SetValue(New TypedValue(DxfCode.Start, My.Resources.line), 14)
                acTypValAr.SetValue(New TypedValue(DxfCode.Operator, My.Resources.End_and), 15)
                acTypValAr.SetValue(New TypedValue(DxfCode.Operator, My.Resources.Begin_and), 16)
                acTypValAr.SetValue(New TypedValue(DxfCode.Start, My.Resources.MLINE), 17)
                acTypValAr.SetValue(New TypedValue(DxfCode.Operator, My.Resources.End_and), 18)
                acTypValAr.SetValue(New TypedValue(DxfCode.Operator, My.Resources.Begin_and), 19)
                acTypValAr.SetValue(New TypedValue(DxfCode.Start, My.Resources.ray), 20)
                acTypValAr.SetValue(New TypedValue(DxfCode.Operator, My.Resources.End_and), 21)
                acTypValAr.SetValue(New TypedValue(DxfCode.Operator, My.Resources.Begin_and), 22)
                acTypValAr.SetValue(New TypedValue(DxfCode.Start, My.Resources.polylinetype), 23)
                acTypValAr.SetValue(New TypedValue(DxfCode.Operator, My.Resources.End_and), 24)
                acTypValAr.SetValue(New TypedValue(DxfCode.Operator, My.Resources.End_or), 25)
                Dim selfilter As SelectionFilter = New SelectionFilter(acTypValAr)
                Dim pPtresSelSet As PromptSelectionResult = Nothing
                ' SingleOnly ends selection after one pick, objects on locked layers are refused,
                ' and a keyword taken from the exit resource is offered.
                Dim pPtopts As New PromptSelectionOptions
                pPtopts.RejectObjectsOnLockedLayers = True
                pPtopts.SingleOnly = True
                pPtopts.AllowDuplicates = False
                pPtopts.MessageForAdding = My.Resources.selectoffset
                pPtopts.Keywords.Add(My.Resources.[exit])
                ' The handler is attached to this options object for this run only, and it throws
                ' when the typed keyword equals the salir resource.
                AddHandler pPtopts.KeywordInput, AddressOf OnKeywordInput
                ' An Error status, such as a pick that matches nothing, asks again with the
                ' objectskipped message. Every other status leaves the loop.
                Do
                    pPtresSelSet = Ed.GetSelection(pPtopts, selfilter)
                    If pPtresSelSet.Status = PromptStatus.Error Then
                        pPtopts.MessageForAdding = My.Resources.objectskipped
                    End If
                Loop While pPtresSelSet.Status = PromptStatus.Error

                If pPtresSelSet.Status = PromptStatus.Cancel Then
                    Ed.WriteMessage(vbLf + My.Resources.[exit])
                    Return
                ElseIf pPtresSelSet.Status <> PromptStatus.OK Then
                    Ed.WriteMessage(vbLf + My.Resources.numbernotselectable)
                    Return
                End If
                ' The selection is highlighted before the side point is asked for. Both early
                ' exits below remove the highlight; on success each entity is unhighlighted after
                ' its offsets.
                Highlight(pPtresSelSet)
                Dim pPtOptions As PromptPointOptions = New PromptPointOptions(My.Resources.specifineside)
                ' This single point is the side point for every offset of every selected object.
                Dim pPtResult As PromptPointResult = Ed.GetPoint(pPtOptions)
                If pPtResult.Status = PromptStatus.Cancel Then
                    Ed.WriteMessage(vbLf + My.Resources.[exit])
                    Unlight(pPtresSelSet)
                    Exit Sub
                ElseIf pPtResult.Status <> PromptStatus.OK Then
                    Ed.WriteMessage(vbLf + My.Resources.numbernotselectable)
                    Unlight(pPtresSelSet)
                    Exit Sub
                End If
                If pPtresSelSet.Status = PromptStatus.OK Then
                    Dim acTrans As Autodesk.AutoCAD.DatabaseServices.TransactionManager = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager
                    Dim Myt As Transaction = acTrans.StartTransaction
                    ' OSMODE is read before the Try, so the Finally can always restore it, whether
                    ' the offsets finish or throw.
                    Dim userOsmode As Object = Application.GetSystemVariable("OSMODE")
                    Try
                        ' The loop copes with any number of ids, even though SingleOnly normally
                        ' yields one object.
                        Dim ObjectIds() As ObjectId = pPtresSelSet.Value.GetObjectIds()
                        For Each objId As ObjectId In ObjectIds
                            Dim acEnt As Entity = Myt.GetObject(objId, OpenMode.ForRead)
                            Dim entId As ObjectId = acEnt.ObjectId
                            Dim currentDistance As Double = offsetDistance
                            ' Object snaps are cleared so the side point is passed to the command
                            ' exactly as picked. The user's setting is put back when the offsets end.
                            Application.SetSystemVariable("OSMODE", 0)
                            Dim oVlist As ResultBuffer
                            Dim ctr As Integer
                            ' Each pass builds a fresh five-entry buffer for acedCmd and then adds
                            ' one step. Example: a step of 20 and a count of 3 produce passes at
                            ' 20, 40 and 60, each measured from the original entity.
                            For ctr = 0 To offsetCount - 1
                                oVlist = New ResultBuffer
                                oVlist.Add(New TypedValue(LispDataType.Text, My.Resources.chf))
                                oVlist.Add(New TypedValue(LispDataType.Real, currentDistance))
                                oVlist.Add(New TypedValue(LispDataType.ObjectId, entId))
                                ' The same side point is reused on every pass, so all offsets go
                                ' to the same side.
                                oVlist.Add(New TypedValue(LispDataType.Point3d, pPtResult.Value))
                                oVlist.Add(New TypedValue(LispDataType.Text, ""))
                                acedCmd(oVlist.UnmanagedObject)
                                currentDistance += offsetDistance
                                oVlist.Dispose()
                                If System.Windows.Input.Keyboard.IsKeyDown(System.Windows.Input.Key.X) Then
                                    Ed.WriteMessage(My.Resources.Cancel)
                                End If
                                If System.Windows.Input.Keyboard.IsKeyDown(System.Windows.Input.Key.Escape) Then
                                    Ed.WriteMessage(My.Resources.Cancel)
                                End If
                            Next
                            ' CMDECHO is set to 1 after each object's offsets, whatever value it
                            ' had before.
                            Application.SetSystemVariable("CMDECHO", 1)
                            acEnt.Unhighlight()
                        Next
                    Finally
                        ' Restores the snap setting saved before the Try. The commit then closes
                        ' the read-only transaction.
                        Application.SetSystemVariable("OSMODE", userOsmode)
                        Myt.Commit()
                        Myt.Dispose()
                    End Try

                End If
            Catch innerEx As System.Exception
                ' Matches the exception from OnKeywordInput by its message text, so the Cancel
                ' resource must read the same in both places. Any other exception is shown.
                If innerEx.Message.Contains(My.Resources.Cancel) Then
                    Exit Sub
                End If
                Message(innerEx)
            End Try
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles keyword input only for MO's selection prompt. When the input equals the salir
    ''' resource, throwing ends the prompt; any other keyword returns without changing anything.
    ''' </summary>
    Public Shared Sub OnKeywordInput(ByVal sender As Object, ByVal e As SelectionTextInputEventArgs)
        If e.Input = My.Resources.salir Then
            Throw New System.Exception(My.Resources.Cancel)
        End If
    End Sub

    '******************************Highlight******************************************************
    Private Shared Sub Highlight(ByVal e As PromptSelectionResult)
        ' Highlights every entity in a successful selection. Any other status does nothing, and
        ' errors go to Message instead of reaching the caller.
        Try
            If e.Status = PromptStatus.OK Then
                Dim acTrans As Autodesk.AutoCAD.DatabaseServices.TransactionManager = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager
                ' Entities are opened for read only; Highlight changes only the on-screen display,
                ' and the transaction is committed in the Finally block.
                Dim Myt As Transaction = acTrans.StartTransaction
                Try
                    Dim ObjectIds() As ObjectId = e.Value.GetObjectIds()
                    For Each objId As ObjectId In ObjectIds
                        Dim acEnt As Entity = Myt.GetObject(objId, OpenMode.ForRead)
                        acEnt.Highlight()
                    Next
                Finally
                    Myt.Commit()
                    Myt.Dispose()
                End Try
            End If
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    '******************************UnHighlight********************************
    Private Shared Sub Unlight(ByVal e As PromptSelectionResult)
        ' Mirror of Highlight: it unhighlights every entity in a successful selection, under the
        ' same status check, transaction handling and error handling.
        Try
            If e.Status = PromptStatus.OK Then
                Dim acTrans As Autodesk.AutoCAD.DatabaseServices.TransactionManager = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager
                Dim Myt As Transaction = acTrans.StartTransaction
                Try
                    Dim ObjectIds() As ObjectId = e.Value.GetObjectIds()
                    For Each objId As ObjectId In ObjectIds
                        Dim acEnt As Entity = Myt.GetObject(objId, OpenMode.ForRead)
                        acEnt.Unhighlight()
                    Next
                Finally
                    Myt.Commit()
                    Myt.Dispose()
                End Try
            End If
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the move resource command with option m, the last resource and m again. It then writes
    ''' through the instance Ed field rather than an editor fetched at call time.
    ''' </summary>
    <CommandMethodAttribute("PXC_UM")> _
    Public Sub UM()
        Try
            CommandLine.Command(My.Resources.move, "m", My.Resources.last, "m")
            Ed.WriteMessage(vbLf + My.Resources.previouslymoved)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the block resource with option b, then writes through the instance Ed field, like UM.
    ''' </summary>
    <CommandMethodAttribute("PXC_UB")> _
    Public Sub UB()
        Try
            CommandLine.Command(My.Resources.block, "b")
            Ed.WriteMessage(vbLf + My.Resources.previouslyblocked)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' SS passes the SCALE resource with option c; SSP passes the styl and ez resources. Neither
    ''' prints a message.
    ''' </summary>
    <CommandMethodAttribute("PXC_SS")> _
    Public Sub SS()
        Try
            CommandLine.Command(My.Resources.SCALE, "c")
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_SSP")> _
    Public Sub SSP()
        Try
            CommandLine.Command(My.Resources.styl, My.Resources.ez)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Transparent command that sets both Surftab1 and Surftab2 to 0 without saving the old values,
    ''' then prints the Prev_hidden_snapshot message.
    ''' </summary>
    <CommandMethodAttribute("PXC_S0", CommandFlags.Transparent)> _
    Public Sub S0()
        Try
            Application.SetSystemVariable("Surftab1", 0)
            Application.SetSystemVariable("Surftab2", 0)
            Ed.WriteMessage(vbLf + My.Resources.Prev_hidden_snapshot)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' SA, S1, S2, S3 and S4 each set only Surftab1 to their own fixed value and print the same
    ''' message as S0. None of them saves the previous value.
    ''' </summary>
    <CommandMethodAttribute("PXC_SA", CommandFlags.Transparent)> _
    Public Sub SA()
        Try
            Application.SetSystemVariable("Surftab1", 15359)
            Ed.WriteMessage(vbLf + My.Resources.Prev_hidden_snapshot)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_S1", CommandFlags.Transparent)> _
    Public Sub S1()
        Try
            Application.SetSystemVariable("Surftab1", 39)
            Ed.WriteMessage(vbLf + My.Resources.Prev_hidden_snapshot)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_S2", CommandFlags.Transparent)> _
    Public Sub S2()
        Try
            Application.SetSystemVariable("Surftab1", 12449)
            Ed.WriteMessage(vbLf + My.Resources.Prev_hidden_snapshot)
        Catch ex As System.Exception
            Message(ex)
        End Try

    End Sub

    <CommandMethodAttribute("PXC_S3", CommandFlags.Transparent)> _
    Public Sub S3()
        Try
            Application.SetSystemVariable("Surftab1", 4372)
            Ed.WriteMessage(vbLf + My.Resources.Prev_hidden_snapshot)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_S4", CommandFlags.Transparent)> _
    Public Sub S4()
        Try
            Application.SetSystemVariable("Surftab1", 131)
            Ed.WriteMessage(vbLf + My.Resources.Prev_hidden_snapshot)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_S", CommandFlags.Transparent)> _
    Public Sub S()
        Try
            ' DirectCast needs the boxed value to be exactly Short. If it is not, the cast throws
            ' before Surftab1 changes, and the exception goes to Message.
            Dim savedSurftab1 As Integer = DirectCast(Application.GetSystemVariable("Surftab1"), Short)

            ' The hide command runs at once, while Surftab1 holds 512, and the saved value is set
            ' back after it.
            Application.SetSystemVariable("Surftab1", 512)
            CommandLine.Command(My.Resources.Hide)
            Application.SetSystemVariable("Surftab1", savedSurftab1)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Asks for a selection and reports how many objects it holds. A cancel prints a message, an
    ''' error returns silently, and only an OK result is counted.
    ''' </summary>
    <CommandMethodAttribute("PXC_CE")> _
    Public Sub CE()
        Try
            Dim doc As Document = Application.DocumentManager.MdiActiveDocument
            Dim Ed As Editor = doc.Editor
            Dim selectedCount As Integer
            Dim SelOptions As PromptSelectionOptions = New PromptSelectionOptions
            SelOptions.AllowDuplicates = False
            SelOptions.MessageForAdding = My.Resources.selectentcount
            Dim SelResult As PromptSelectionResult = Ed.GetSelection(SelOptions)
            If SelResult.Status = PromptStatus.Cancel Then
                Ed.WriteMessage(vbLf + My.Resources.Cancel)
                Exit Sub
            End If

            If SelResult.Status = PromptStatus.Error Then
                Exit Sub
            End If
            If SelResult.Status = PromptStatus.OK Then
                If Not SelResult Is Nothing Then
                    selectedCount = SelResult.Value.Count
                    ' The third argument adds a plural suffix: a count of 1 passes an empty
                    ' string, and any other count passes "s", so 3 objects get the "s".
                    Ed.WriteMessage(vbLf & My.Resources.Selected, selectedCount, If(selectedCount = 1, "", "s"))
                End If
            End If
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' CLOSEDWG, CLOSEALLDWG, OPENDWG, SAVEDWG and SAVETIME queue a resource command followed by
    ''' vbCrLf. QUICKSAVE ends with vbCr, and NEWDWG and the ribbon commands end with a space. Each
    ''' string runs after the current command returns.
    ''' </summary>
    <CommandMethodAttribute("PXC_CD")> _
    Public Sub CLOSEDWG()
        Try
            Application.DocumentManager.MdiActiveDocument.SendStringToExecute(My.Resources.Close & vbCrLf, True, False, False)
        Catch ex As System.Exception
            Message(ex)

        End Try
    End Sub

    <CommandMethodAttribute("PXC_CDA")> _
    Public Sub CLOSEALLDWG()
        Try
            Application.DocumentManager.MdiActiveDocument.SendStringToExecute(My.Resources.closeall & vbCrLf, True, False, False)
        Catch ex As System.Exception
            Message(ex)

        End Try
    End Sub

    <CommandMethodAttribute("PXC_OD")> _
    Public Sub OPENDWG()
        Try
            Application.DocumentManager.MdiActiveDocument.SendStringToExecute(My.Resources.Open & vbCrLf, True, False, False)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_ND")> _
    Public Sub NEWDWG()
        Try
            ' Unlike its neighbours, the command name is a literal with a leading dot rather than
            ' a resource.
            Application.DocumentManager.MdiActiveDocument.SendStringToExecute(".new ", True, False, False)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_QS")> _
    Public Sub QUICKSAVE()
        Try
            Application.DocumentManager.MdiActiveDocument.SendStringToExecute(My.Resources.qsave & vbCr, True, False, False)
        Catch ex As System.Exception
            Message(ex)

        End Try
    End Sub

    <CommandMethodAttribute("PXC_SD")> _
    Public Sub SAVEDWG()
        Try
            Application.DocumentManager.MdiActiveDocument.SendStringToExecute(My.Resources.Saves & vbCrLf, True, False, False)
        Catch ex As System.Exception
            Message(ex)


        End Try
    End Sub

    <CommandMethodAttribute("PXC_ST")> _
    Public Sub SAVETIME()
        Try
            Application.DocumentManager.MdiActiveDocument.SendStringToExecute(My.Resources.savetime & vbCrLf, True, False, False)
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_ORB")> _
    Public Sub RIBBON()
        ' The editor and version are read before the Try, so a failure in StartApp.acadVersion
        ' does not reach Message.
        Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim acVs As String = StartApp.acadVersion()
        Try
            ' Two specific version strings end the command with a message; any other value
            ' continues to the RIBBONSTATE check.
            If acVs = "2007" Then
                Ed.WriteMessage(vbLf & "This command is not compatible with AutoCAD " & acVs)
                Exit Sub
            End If
            If acVs = "2008" Then
                Ed.WriteMessage(vbLf & "This command is not compatible with AutoCAD " & acVs)
                Exit Sub
            End If

            ' RIBBONSTATE 0 queues the ribbon command. Any other value prints a message instead.
            If DirectCast(Application.GetSystemVariable("RIBBONSTATE"), Short) = 0 Then
                Application.DocumentManager.MdiActiveDocument.SendStringToExecute(".ribbon ", True, False, False)
            Else
                Ed.WriteMessage(vbLf & "Ribbon all ready open." & vbLf)
            End If
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_CRB")> _
    Public Sub RIBBONCLOSE()
        ' Same structure as RIBBON, except that RIBBONSTATE 1 queues ribbonclose and any other
        ' value prints a message.
        Dim Ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim acVs As String = StartApp.acadVersion()

        Try
            If acVs = "2007" Then
                Ed.WriteMessage(vbLf & "This command is not compatible with AutoCAD " & acVs)
                Exit Sub
            End If
            If acVs = "2008" Then
                Ed.WriteMessage(vbLf & "This command is not compatible with AutoCAD " & acVs)
                Exit Sub
            End If

            If DirectCast(Application.GetSystemVariable("RIBBONSTATE"), Short) = 1 Then
                Application.DocumentManager.MdiActiveDocument.SendStringToExecute(".ribbonclose ", True, False, False)
            Else
                Ed.WriteMessage(vbLf & "Ribbon all ready closed." & vbLf)
            End If
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <CommandMethodAttribute("PXC_GetInteger")> _
    Public Sub integerTest()
        ' Prompts for a positive integer with a default of 1 and echoes it back. The method has no
        ' Try, so an exception here is not passed to Message.
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim IOptions As New PromptIntegerOptions(My.Resources.Get_an_integer)
        IOptions.AllowNegative = False
        IOptions.AllowNone = False
        IOptions.AllowZero = False
        IOptions.DefaultValue = 1
        Dim Rs As PromptIntegerResult = ed.GetInteger(IOptions)

        If Rs.Status = PromptStatus.OK Then
            ' Only an OK reply is echoed; the value fills the You_picked format string.
            ed.WriteMessage(String.Format(My.Resources.You_picked, Rs.Value))
        End If

    End Sub

    Public Shared Sub Message(ByVal ex As System.Exception)
        ' Shows the full exception text, including the stack trace, in a modal error box captioned
        ' with the Error_System resource.
        Try
            System.Windows.Forms.MessageBox.Show(ex.ToString(), My.Resources.Error_System, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        Catch

        End Try

    End Sub

    Private Shared Sub OnKeywordInput1(ByVal sender As Object, ByVal e As SelectionTextInputEventArgs)
        MessageForVar(My.Resources.keyword_entered, e.Input)
    End Sub

    ''' <summary>
    ''' messageFormat is used as a format string and must hold a {0} placeholder for value.
    ''' </summary>
    Private Shared Sub MessageForVar(ByVal messageFormat As String, ByVal value As Object)
        ' The editor is fetched from the active document at call time instead of from the instance
        ' Ed field, which a Shared method cannot reach.
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim Ed As Editor = doc.Editor
        Ed.WriteMessage(String.Format(messageFormat, value))
    End Sub

    ''' <summary>
    ''' Returns the code from _getch. If that native call throws, it falls back to Console.Read.
    ''' </summary>
    Public Shared Function Getch() As Integer
        Try
            Return _getch()
        Catch
            Return Console.Read()
        End Try
    End Function

End Class
