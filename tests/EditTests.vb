''' <summary>The line, transform, break, block, selection, colour and status-bar commands.</summary>
<Collection("host")>
Public Class EditTests

    ''' <summary>
    ''' The first PXC_COR copies B so that 0,0 lands on 10,0, then turns the copy 90 degrees about
    ''' 10,0, which gives C from 10,0 to 10,10. The second copy moves by nothing and takes the
    ''' remembered 90 with Enter, which gives D along the Y axis. PXC_MOR moves B itself up by 5
    ''' and, with Enter at the angle, leaves it unturned. Enter at the selection prompt of the last
    ''' copy makes the copy fail.
    ''' </summary>
    <Fact>
    Public Sub CopyRotateMovesThenTurnsAboutTheSecondPoint()
        Drawing("LINE start=0,0,0 end=10,0,0")
        Dim out As String = Run("PXC_COR", "B", "0,0", "10,0", "90", "PXC_COR", "B", "0,0", "0,0", "", "PXC_MOR", "B", "0,0", "0,5", "", "PXC_COR", "", "PXC_MOR", "B", "*cancel*")
        Assert.Contains("LINE handle=B layer=0 start=0,5,0 end=10,5,0", Printed())
        Assert.Contains("LINE handle=C layer=0 start=10,0,0 end=10,10,0", Printed())
        Assert.Contains("LINE handle=D layer=0 start=0,0,0 end=0,10,0", Printed())
        Assert.Contains("Specify rotation angle in degrees <90>: ", out)
        Assert.Contains("Selection failed. No objects were copied.", out)
    End Sub

    <Fact>
    Public Sub BreakAtIntersectionSendsBreakAndRestoresOsmode()
        Drawing("LINE start=0,0,0 end=10,0,0", "POINT position=3,3,0")
        ' C is the point, so it is refused before B is picked at 4,0. OSMODE is set to 7 first so
        ' the test can check that it is put back after the break string is sent.
        Dim out As String = Run("SETVAR OSMODE 7", "PXC_BI", "C", "B@4,0", "4,0", "", "PXC_BMI")
        Assert.Contains("Object must be a line", out)
        Assert.Contains("Command: break B 4,0,0" & vbLf, out)
        Assert.Equal(7S, Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("OSMODE"))
        Assert.Contains("This command is coming soon.", out)
    End Sub

    <Fact>
    Public Sub BlockScaleSetsTheScalesOfInsertsOnly()
        Drawing("INSERT name=Door position=5,5,0", "LINE start=0,0,0 end=10,0,0")
        ' The first selection holds the insert and a line, and only the insert is counted. In the
        ' second run Enter keeps the X and Y factors 2 and 3, so only Z changes, to 0.5.
        Dim out As String = Run("PXC_BKS", "B C", "2", "3", "4", "PXC_BKS", "B", "", "", "0.5")
        Assert.Contains("1 found", out)
        Assert.Contains("Specify Y scale factor <3>: ", out)
        Assert.Contains("INSERT handle=B layer=0 name=Door position=5,5,0 scale=2,3,0.5", Printed())
    End Sub

    <Fact>
    Public Sub SelectSimilarFiltersByTheLayersOfTheFirstSelection()
        Drawing("LINE layer=Walls start=0,0,0 end=1,0,0", "LINE layer=Doors start=0,0,0 end=1,0,0", "LINE layer=0 start=0,0,0 end=1,0,0", "LINE layer=Wall start=0,0,0 end=1,0,0")
        ' The picked lines are on Walls, Doors and Wall, so ALL keeps the three lines on those
        ' layers and drops the one on layer 0. Walls and Wall count as two separate layers.
        Dim out As String = Run("PXC_MSS", "", "B C E", "ALL", "PXC_MSS", "Color", "PXC_MSS", "*cancel*")
        Assert.Contains("Select objects by Layer (Walls,Doors,Wall): ALL" & vbLf & "3 found", out)
        Assert.Contains("Selection by Color is not available yet.", out)
        Assert.Contains("Command ended.", out)
    End Sub

    <Fact>
    Public Sub GetColorReportsHowEachColourIsDefined()
        Drawing("LAYER name=Walls colour=1", "LINE layer=Walls start=0,0,0 end=1,0,0", "LINE colour=30 start=0,0,0 end=1,0,0", "LINE colour=255,127,0 start=0,0,0 end=1,0,0", "LINE colour=BYBLOCK start=0,0,0 end=1,0,0")
        Dim out As String = Run("PXC_GETCOLOR", "B C D E")
        Assert.Contains("Color is defined by layer.Color: BYLAYERLayer: Walls (the object takes its color from this layer)Layer color index: 1.", out)
        Assert.Contains("Color value: Color [A=255, R=255, G=127, B=0] (System.Drawing.Color)", out)
        Assert.Contains("Nearest ACI index: 30 (EntityColor.LookUpAci)", out)
        ' 16744192 is 255×65536 + 127×256 + 0, the same red, green and blue as the true colour of
        ' D.
        Assert.Contains("RGB lookup value: 16744192 (EntityColor.LookUpRgb)", out)
        Assert.Contains("Nearest color in the ACI table: 30", out)
        Assert.Contains("Color is ByBlock", out)
    End Sub

    <Fact>
    Public Sub StatusBarPanesAndTrayItemsRunTheirHandlers()
        Host.NewDocument()
        ' CLICK looks for a pane by its text first and only then for a tray item by its tool tip,
        ' and every click reports the left button. CLOSEBUBBLE closes each open bubble as closed
        ' by the user.
        Dim out As String = Run("PXC_PANETEST", "CLICK Test", "PXC_MyTray", "CLICK New Communication Center", "PXC_TRAYTEST", "CLOSEBUBBLE")
        Assert.Contains("Pane Name - Test Mouse Down - Left", out)
        Assert.Contains("Found an existing TrayItem ToolTip - Communication Center", out)
        Assert.Contains("New TrayItem ToolTip - New Communication Center Mouse Down", out)
        Assert.Contains("BubbleWindow Title - Title Closed by - ClosedByUser", out)
    End Sub

    <Fact>
    Public Sub JoinLinesKeepsTheFarEndsAndCircleRadiusIsShown()
        Drawing("LINE start=0,0,0 end=10,0,0", "LINE start=25,0,0 end=12,0,0", "CIRCLE center=30,0,0 radius=4")
        ' The join keeps the far ends 0,0 and 25,0 of B and C and deletes C. The circle D, of
        ' radius 4, is picked later at 34,0, a point on its edge.
        Dim out As String = Run("PXC_JL", "B", "C", "PXC_Gc1", "D", "PXC_SLE", "B", "PXC_SHE", "B", "PXC_XX", "PXC_X2", "2", "ALL", "PXC_X1", "*cancel*", "PXC_ListIt", "D@34,0")
        Assert.Contains("LINE handle=B layer=0 start=0,0,0 end=25,0,0", Printed())
        Assert.DoesNotContain("handle=C", Printed())
        Assert.Contains("** Alert: 4", out)
        Assert.Contains("Handle = d", out)
        Assert.DoesNotContain("Unhandled", out)
    End Sub

End Class
