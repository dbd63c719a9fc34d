''' <summary>Text labels, text arithmetic, text boxes and divide.</summary>
<Collection("host")>
Public Class TextTests

    ''' <summary>
    ''' Two lines are measured: the 10-unit line gets "10.0000" centred at (5,2.5), and the 3-4-5
    ''' line from (0,5) to (4,8) gets "5.0000" at its midpoint (2,6.5). That label is shifted 2.5
    ''' along the normal (-0.6,0.8), which lands it at (0.5,8.5), and it is rotated atan(3/4) ≈
    ''' 36.87°.
    ''' </summary>
    <Fact>
    Public Sub MeasuredLengthIsWrittenAboveEachLine()
        Drawing("LINE start=0,0,0 end=10,0,0", "LINE start=0,5,0 end=4,8,0")
        ' With ELEVATION 100 and DIMTXT 0.025 the printed text height is 2.5, and the label offset
        ' above each line equals that height.
        Dim out As String = Run("SETVAR ELEVATION 100", "SETVAR DIMTXT 0.025", "PXC_DML", "", "0,0", "10,0", "PXC_DML", "Select", "C", "PXC_DML", "", "*cancel*")
        Assert.Contains("TEXT handle=D layer=0 alignment=5,2.5,0 halign=center valign=mid text=10.0000 height=2.5", Printed())
        Assert.Contains("TEXT handle=E layer=0 alignment=0.5,8.5,0 halign=center valign=mid text=5.0000 height=2.5 rotation=36.8698976458", Printed())
        Assert.Contains("Measure lines by [Enter/Select/Close] <Select>: ", out)
    End Sub

    ''' <summary>
    ''' With ELEVATION 1 the three commands give heights of 3.5, 2.5 and 5. On the vertical pick
    ''' from (0,0) to (0,4), the "Dim" label sits 5 to the left of the midpoint (0,2) and is rotated
    ''' 90.
    ''' </summary>
    <Fact>
    Public Sub LabelsTakeEachCommandsHeightAndAreRemembered()
        Drawing("LINE start=0,0,0 end=10,0,0")
        Dim out As String = Run("SETVAR ELEVATION 1", "PXC_TL1", "Hello", "", "0,0", "10,0", "PXC_TL2", "World", "Select", "B", "PXC_TL3", "Dim", "Enter", "0,0", "0,4", "PXC_TL2", "", "Close")
        Assert.Contains("text=Hello height=3.5", Printed())
        Assert.Contains("alignment=5,2.5,0 halign=center valign=mid text=World height=2.5", Printed())
        Assert.Contains("alignment=-5,2,0 halign=center valign=mid text=Dim height=5 rotation=90", Printed())
        ' The second PXC_TL2 run offers the previous text as its default.
        Assert.Contains("Enter text <World>: ", out)
    End Sub

    ''' <summary>
    ''' Object D ("abc") is rejected, while B and C both get +2. The later runs multiply the
    ''' attribute 9 by 3 to give 27.00. The MTEXT, now 6, becomes sqrt(6) ≈ 2.45. Every result is
    ''' written with two decimals.
    ''' </summary>
    <Fact>
    Public Sub TextArithmeticRewritesNumbersAndRefusesLetters()
        Drawing("TEXT position=0,10,0 text=12.5 height=1", "MTEXT location=0,20,0 contents=4 height=1", "TEXT position=0,30,0 text=abc height=1", "INSERT name=Tag position=50,50,0", "ATTRIB tag=NO text=9 position=50,50,0 height=1")
        Dim out As String = Run("PXC_MTV", "", "B C D", "+", "2", "PXC_MTV", "AttText", "F", "*", "3", "PXC_MTV", "Text", "C", "Root")
        Assert.Contains("Invalid TEXT String Format", out)
        ' The count message uses the plural for two objects and the singular for one.
        Assert.Contains("2 Selected Objects Modified", out)
        Assert.Contains("1 Selected Object Modified", out)
        Assert.Contains("TEXT handle=B layer=0 position=0,10,0 text=14.50", Printed())
        Assert.Contains("MTEXT handle=C layer=0 location=0,20,0 contents=2.45", Printed())
        Assert.Contains("ATTRIB handle=F layer=0 position=50,50,0 text=27.00", Printed())
    End Sub

    ''' <summary>
    ''' Text "%" counts as invalid and is skipped, yet the remaining text and the DIMENSION override
    ''' are still changed: 7 becomes 9.00 and 4 becomes 6.00.
    ''' </summary>
    <Fact>
    Public Sub TextArithmeticSkipsTextThatIsNoNumberAndChangesDimensions()
        Drawing("TEXT position=0,10,0 text=% height=1", "TEXT position=0,20,0 text=7 height=1", "DIMENSION position=5,5,0 text=4")
        Dim out As String = Run("PXC_MTV", "", "B C D", "+", "2")
        Assert.Contains("Invalid TEXT String Format", out)
        Assert.Contains("2 Selected Objects Modified", out)
        Assert.Contains("TEXT handle=C layer=0 position=0,20,0 text=9.00", Printed())
        Assert.Contains("DIMENSION handle=D layer=0 position=5,5,0 text=6.00", Printed())
    End Sub

    <Fact>
    Public Sub HiddenStringsCommandEndsAtItsKeywordPrompt()
        Drawing("TEXT position=0,10,0 text=12.5 height=1")
        ' DRAWING after the cancel prints the drawing, so the final assert shows the text is still
        ' unchanged.
        Dim out As String = Run("PXC_TAD", "B", "", "*cancel*", "DRAWING")
        Assert.Contains("Invalid option keyword.", out)
        Assert.DoesNotContain("Unhandled", out)
        Assert.Contains("text=12.5 height=1", out)
    End Sub

    ''' <summary>
    ''' There are six PXC_TB runs. The first two draw the same rounded frame, once with explicit
    ''' options and once with defaults and reversed corners. The third frames text B, and the last
    ''' three draw nothing.
    ''' </summary>
    <Fact>
    Public Sub TextBoxFramesCornersInEitherOrderAndAroundText()
        Drawing("TEXT position=0,0,0 text=AB height=1")
        Dim out As String = Run("PXC_TB", "Rounded", "Standard", "0,0", "10,5", "PXC_TB", "", "", "10,5", "0,0", "PXC_TB", "Square", "Standard", "Text", "B", "PXC_TB", "", "PXC_TB", "Rounded", "Standard", "Exit", "PXC_TB", "*cancel*")
        ' Only the LWPOLYLINE lines are kept from the printed drawing.
        Dim frames As String() = Printed().Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.StartsWith("LWPOLYLINE")).ToArray()
        Assert.Equal(3, frames.Length)
        ' The comparison starts at "vertices" so that the differing handles are ignored.
        Assert.Equal(frames(0).Substring(frames(0).IndexOf("vertices")), frames(1).Substring(frames(1).IndexOf("vertices")))
        ' Each corner is cut back 0.5, and the bulge -0.4142135624 equals -tan(22.5°), which gives
        ' a quarter-circle arc.
        Assert.Contains("vertices=4.5,0;0,4.5;0,0.5;4.5,5;5.5,5;10,0.5;10,4.5;5.5,0 bulges=-0.4142135624;0;", frames(0))
        ' One "_-Layer p" appears per PXC_TB run, including the runs that end without a frame.
        Assert.Equal(6, Text.RegularExpressions.Regex.Matches(out, "Command: _-Layer p").Count)
        Assert.Contains("Command cancelled.", out)
    End Sub

    <Fact>
    Public Sub TextBoxStopsWhenTheTextPickIsCancelled()
        Drawing("TEXT position=0,0,0 text=AB height=1")
        Dim out As String = Run("PXC_TB", "Square", "Standard", "Text", "*cancel*", "DRAWING")
        Assert.Contains("Select text to frame [Cancel]: *Cancel*" & vbLf & "Command cancelled.", out)
        Assert.DoesNotContain("handle=C", out)
    End Sub

    ''' <summary>
    ''' Integer 4 over the 10-unit pick gives points at 2.5, 5 and 7.5 with handles C to E. Objects
    ''' mode instead sends a DIVIDE command for B.
    ''' </summary>
    <Fact>
    Public Sub DivideDrawsPointsOrSendsDivideWithTheCount()
        Drawing("LINE start=0,0,0 end=10,0,0")
        Dim out As String = Run("PXC_DI", "Points", "0,0", "10,0", "Integer", "4", "", "PXC_DI", "Objects", "B", "Distance", "2", "Repeat", "5", "Exit", "PXC_DI", "*cancel*")
        Assert.Contains("POINT handle=C layer=0 position=2.5,0,0", Printed())
        Assert.Contains("POINT handle=E layer=0 position=7.5,0,0", Printed())
        Assert.Contains("4 segments of 2.5 along a length of 10.", out)
        Assert.Contains("Command: _.DIVIDE B 2" & vbLf, out)
        Assert.Contains("PXC_DI cancelled.", out)
    End Sub

    ''' <summary>
    ''' Point C cannot be divided, so no DIVIDE is sent. The 0.6 line D with Distance 0.2 becomes
    ''' 0.6/0.2 = 3 segments.
    ''' </summary>
    <Fact>
    Public Sub DivideStopsOnCancelOrAnObjectItCannotDivideAndTakesShortCurves()
        Drawing("LINE start=0,0,0 end=10,0,0", "POINT position=5,5,0", "LINE start=0,20,0 end=0.6,20,0")
        Dim out As String = Run("PXC_DI", "Points", "0,0", "10,0", "Integer", "4", "", "PXC_DI", "Points", "*cancel*", "PXC_DI", "Objects", "C",
                                "PXC_DI", "Objects", "D", "Distance", "0.2", "", "PXC_DI", "Objects", "D", "Integer", "2", "")
        ' The four points are the three from the first run plus the drawn POINT, so the cancelled
        ' run adds none.
        Assert.Equal(4, Text.RegularExpressions.Regex.Matches(Printed(), "POINT handle=").Count)
        Assert.DoesNotContain("Command: _.DIVIDE C", out)
        Assert.Contains("Command: _.DIVIDE D 3" & vbLf, out)
        Assert.Contains("Command: _.DIVIDE D 2" & vbLf, out)
    End Sub

End Class
