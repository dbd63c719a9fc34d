''' <summary>The hide/restore, XData and pickfirst commands.</summary>
<Collection("host")>
Public Class PickfirstTests

    Private Shared Function Implied() As String
        Dim r As Autodesk.AutoCAD.EditorInput.PromptSelectionResult = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.SelectImplied()
        ' SelectImplied gives no value when nothing is pickfirst-selected, and the function
        ' returns an empty string for that case.
        If r.Value Is Nothing Then Return ""
        Return String.Join(" ", r.Value.GetObjectIds().Select(Function(id) id.Handle.ToString()))
    End Function

    <Fact>
    Public Sub PickfirstAddsTheNewSelectionToTheOldAndHighlightsIt()
        Drawing("LINE start=0,0,0 end=10,0,0", "LINE start=0,5,0 end=4,8,0", "CIRCLE center=3,3,0 radius=1")
        ' The second PXC_PFA adds C and D to the B already held, so the pickfirst set becomes B C
        ' D, in that order.
        Run("PXC_PFA", "B", "PXC_PFA", "C D")
        Assert.Equal("B C D", Implied())
        ' Handle 11 is B in hexadecimal, the first object of the drawing.
        Dim first As Autodesk.AutoCAD.DatabaseServices.Entity = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.GetObjectId(False, New Autodesk.AutoCAD.DatabaseServices.Handle(11), 0).GetObject(Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
        Assert.True(first.IsHighlighted)
        ' Cancelling PXC_PFA leaves the pickfirst set empty.
        Run("PXC_PFA", "*cancel*")
        Assert.Equal("", Implied())
    End Sub

    <Fact>
    Public Sub ViewportScaleIsPrintedInALayout()
        Host.NewDocument()
        ' TILEMODE 0 switches to a layout, where the command prints the viewport scale 1. In model
        ' space the same command must end without an unhandled exception.
        Assert.Contains("Command: PXC_CvportScale" & vbLf & "1" & vbLf, Run("SETVAR TILEMODE 0", "PXC_CvportScale", "SETVAR TILEMODE 1"))
        Assert.DoesNotContain("Unhandled", Run("PXC_CvportScale"))
    End Sub

    <Fact>
    Public Sub HiddenStringCommandsStopWithoutBringingTheHostDown()
        Drawing("LINE start=0,0,0 end=10,0,0 xdata=ACME/1000:Walls/1070:5", "CIRCLE center=3,3,0 radius=1 xdata=ACME/1000:Doors;OTHER/1040:2.5")
        ' DRAWING runs last in the same input, so the printed B, with its XData as it was loaded,
        ' shows what the earlier commands left behind.
        Dim out As String = Run("PXC_HO", "PXC_UH", "*cancel*", "PXC_GXD", "B", "PXC_SML", "Walls", "PXC_SXD", "Walls", "Doors", "DRAWING")
        Assert.DoesNotContain("Unhandled", out)
        Assert.Contains("Regenerating model.", out)
        Assert.Contains("LINE handle=B layer=0 xdata=ACME/1000:Walls/1070:5 start=0,0,0 end=10,0,0", out)
    End Sub

End Class
