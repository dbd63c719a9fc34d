''' <summary>The drafting commands of T1.vb, run through the host as typed.</summary>
<Collection("host")>
Public Class T1Tests

    <Fact>
    Public Sub UcsByPickedPointsSendsThePointsAndRestoresTheVariables()
        Host.NewDocument()
        ' USERR1 is set to 2.5 so the test can check that PXC_UA puts it back. The last PXC_U3 is
        ' cancelled at its X-axis prompt.
        Dim out As String = Run("SETVAR USERR1 2.5", "PXC_UA", "1,1", "5,5", "PXC_UO", "2,2", "PXC_UZA", "0,0", "0,0,5", "PXC_U3", "0,0", "1,0", "0,1", "PXC_U3", "0,0", "*cancel*")
        ' PXC_UA zooms to the two picked points, turns the UCS about X, zooms again, and only then
        ' moves the origin to the first point.
        Assert.Contains("Command: zoom z 1,1,0 5,5,0" & vbLf & "Command: ucs x 90" & vbLf & "Command: zoom z 1,1,0 5,5,0" & vbLf & "Command: ucs o 1,1,0", out)
        Assert.Contains("Command: ucs o 2,2,0", out)
        Assert.Contains("Command: ucs za 0,0,0 0,0,5", out)
        Assert.Contains("Command: ucs 3 0,0,0 1,0,0 0,1,0", out)
        Assert.Contains("X-axis: *Cancel*" & vbLf & vbLf & "*Cancel*", out)
        Assert.Equal(2.5, Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("USERR1"))
    End Sub

    <Fact>
    Public Sub UcsPresetsSendTheirOptions()
        Host.NewDocument()
        Dim out As String = Run("PXC_UW", "PXC_UE", "PXC_UF", "PXC_UV", "PXC_UX", "PXC_UY", "PXC_UZ", "PXC_UP", "PXC_UR", "PXC_US", "PXC_UL")
        ' Each preset is checked as a whole command line up to its newline, so any extra text sent
        ' after the option fails the test.
        For Each sent As String In {"ucs w", "ucs e", "ucs f", "ucs v", "ucs x", "ucs y", "ucs z", "ucs p", "ucs r", "ucs s", "list ucs ? * """""}
            Assert.Contains("Command: " & sent & vbLf, out)
        Next
    End Sub

    <Fact>
    Public Sub ZoomPresetsAndZoomWindowWithUcsTurns()
        Host.NewDocument()
        Dim out As String = Run("PXC_ZA", "PXC_ZC", "PXC_ZE", "PXC_ZP", "PXC_ZO", "PXC_ZW", "PXC_UCF", "PXC_UCT", "PXC_UCBB")
        ' Three of the expected strings pair a zoom window with a UCS turn on the next command
        ' line.
        For Each sent As String In {"zoom a", "zoom c", "zoom e", "zoom p", "zoom o", "zoom w", "zoom w" & vbLf & "Command: ucs x 90", "ucs r 90", "zoom w" & vbLf & "Command: ucs x 180"}
            Assert.Contains("Command: " & sent & vbLf, out)
        Next
    End Sub

    <Fact>
    Public Sub IsometricViewsQueueTheViewAndZoomFromTheViewVariables()
        Host.NewDocument()
        ' The VIEWCTR and VIEWSIZE set here reappear in every queued zoom c, so each view keeps
        ' the current centre and height.
        Dim out As String = Run("SETVAR VIEWCTR 120.5,80,0", "SETVAR VIEWSIZE 50", "PXC_I1a", "PXC_I1", "PXC_I2", "PXC_I3", "PXC_I4")
        Assert.Contains("Command: .ucs p" & vbLf & "Command: _VPOINT -0.91,-1.08,1.00 .zoom c 120.5,80,0 50" & vbLf, out)
        For Each view As String In {"swiso", "seiso", "neiso", "nwiso"}
            Assert.Contains("Command: .-view " & view & " .zoom c 120.5,80,0 50" & vbLf, out)
        Next
    End Sub

    <Fact>
    Public Sub NamedViewsAreSavedRestoredAndListed()
        Host.NewDocument()
        Dim out As String = Run("PXC_VF", "PXC_VBB", "PXC_V3", "PXC_R10", "PXC_LSV")
        For Each sent As String In {"view front """"", "view bottom """"", "view s 3", "view r 10", "list view * """""}
            Assert.Contains("Command: " & sent & vbLf, out)
        Next
    End Sub

    <Fact>
    Public Sub MultilineStartsOneLengthBeforeTheFirstPoint()
        Host.NewDocument()
        ' Points 1,1 and 4,5 are 5 apart. One such length back from 1,1 along that direction is
        ' -2,-3, and that is the second point mline receives.
        Dim out As String = Run("PXC_LM", "1,1", "4,5", "PXC_LLM", "0,0", "*cancel*")
        Assert.Contains("Command: mline 4,5,0 -2,-3,0 """"" & vbLf, out)
        Assert.Contains("Specify next point: *Cancel*" & vbLf & vbLf & "*Cancel*", out)
    End Sub

    <Fact>
    Public Sub DistanceAndRunningTotal()
        Host.NewDocument()
        ' From 1,1 to 4,-3 gives dx 3, dy -4, a distance of 5 and an angle of atan2(-4,3) =
        ' -53.13, printed as 306.87. The running total adds 5 from 0,0 to 3,4 and 4 more up to
        ' 3,8, and Enter ends it at 9.
        Dim out As String = Run("PXC_D", "1,1", "4,-3", "PXC_AD", "0,0", "3,4", "3,8", "", "PXC_D", "*cancel*")
        Assert.Contains("Distance = 5.00, Angle in XY plane = 306.87, Delta X = 3.00, Delta Y = -4.00, Delta Z = 0.00", out)
        Assert.Contains("Distance = 4.00, Total distance = 9.00", out)
        Assert.Contains("*Cancel*" & vbLf & vbLf & "Distance measurement cancelled.", out)
    End Sub

    <Fact>
    Public Sub PolylineShapesRememberTheirValues()
        Host.NewDocument()
        ' Enter at the second prompt takes the value typed in the first run, which the prompt
        ' shows as its default.
        Dim out As String = Run("PXC_FR", "2.5", "PXC_FR", "", "PXC_CS", "7", "PXC_CS", "")
        Assert.Contains("Specify radius <2.5>: " & vbLf & "Command: pline a 2.5 r 360", out)
        Assert.Contains("Specify minimum arc length <7>: " & vbLf & "Command: pline d 7", out)
    End Sub

    <Fact>
    Public Sub OffsetsBothSidesOfEachPickedCurve()
        Drawing("LINE start=0,0,0 end=10,0,0", "POINT position=5,5,0")
        ' C, a point, is refused, and B is picked at 5,0.1. The command sends 20 for the 40 typed,
        ' and its two side points differ from 5,0 by ±2.1213203436 in both X and Y, one on each
        ' side of the line.
        Dim out As String = Run("PXC_CO", "40", "C", "B@5,0.1", "", "PXC_CO", "", "*cancel*")
        Assert.Contains("Invalid object", out)
        Assert.Contains("Command: offset 20 B 7.1213203436,2.1213203436,0 """" offset 20 B 2.8786796564,-2.1213203436,0 """"", out)
        Assert.Contains("Specify offset distance <40>: ", out)
    End Sub

    <Fact>
    Public Sub WrappersSendTheirCommands()
        Host.NewDocument()
        Dim out As String = Run("PXC_CP", "PXC_WP", "PXC_UM", "PXC_UB", "PXC_SS", "PXC_SSP")
        For Each sent As String In {"color c", "table W", "move m last m", "block b", "scale c", "style Standard"}
            Assert.Contains("Command: " & sent & vbLf, out)
        Next
    End Sub

    <Fact>
    Public Sub SurftabPresetsSetTheMeshDensity()
        Host.NewDocument()
        Run("PXC_S3")
        ' SURFTAB1 is a short, so zero is compared as 0S. The value left by PXC_S3 is kept to
        ' check that it isn't zero.
        Dim three As Object = Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("SURFTAB1")
        Run("PXC_S0")
        Assert.Equal(0S, Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("SURFTAB1"))
        Assert.NotEqual(0S, three)
        Assert.Contains("Command: hide", Run("PXC_S"))
    End Sub

    <Fact>
    Public Sub CountsASelectionWithThePlural()
        Drawing("LINE start=0,0,0 end=10,0,0", "CIRCLE center=5,5,0 radius=1")
        ' ALL holds both objects and B holds one, which covers the plural and the singular
        ' wording.
        Dim out As String = Run("PXC_CE", "ALL", "PXC_CE", "B", "PXC_CE", "*cancel*")
        Assert.Contains("2 objects selected.", out)
        Assert.Contains("1 object selected.", out)
    End Sub

    <Fact>
    Public Sub DrawingFileCommandsQueueTheirStrings()
        Host.NewDocument()
        Dim out As String = Run("PXC_CD", "PXC_CDA", "PXC_OD", "PXC_ND", "PXC_QS", "PXC_SD", "PXC_ST")
        For Each sent As String In {"close", "closeall", "open", ".new", "qsave", "save", "savetime"}
            Assert.Contains("Command: " & sent & vbLf, out)
        Next
    End Sub

    <Fact>
    Public Sub RibbonOpensOrClosesByItsState()
        Host.NewDocument()
        ' The .ribbonclose that PXC_CRB sends doesn't change RIBBONSTATE here, so the first
        ' PXC_ORB still finds the ribbon open and only prints a message. After RIBBONSTATE is set
        ' to 0, PXC_ORB sends .ribbon and PXC_CRB prints a message instead.
        Dim out As String = Run("PXC_CRB", "PXC_ORB", "SETVAR RIBBONSTATE 0", "PXC_ORB", "PXC_CRB")
        Assert.Matches("Command: PXC_CRB\nCommand: .ribbonclose\nCommand: PXC_ORB\n\n.+\n(.*\n)*Command: PXC_ORB\nCommand: .ribbon\nCommand: PXC_CRB\n\n.+", out)
    End Sub

    <Fact>
    Public Sub GetIntegerRefusesZeroAndTakesTheDefault()
        Host.NewDocument()
        ' 0 is refused and the prompt asks again, and Enter then takes the default 1.
        Dim out As String = Run("PXC_GetInteger", "0", "", "PXC_GetInteger", "7")
        Assert.Contains("Value must be nonzero.", out)
        Assert.Contains("You picked 1.", out)
        Assert.Contains("You picked 7.", out)
    End Sub

End Class
