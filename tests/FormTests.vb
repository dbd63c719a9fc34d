''' <summary>The update check of the 001 part, and the two forms (each in a process of its own with
''' a display, since a process without one can't open a form).</summary>
<Collection("host")>
Public Class FormTests

    Private Shared Function Opened(ByVal form As String) As String
        ' xvfb-run -a starts the probe under a free virtual display. With --answer the probe
        ' prints and closes each window it finds, so the process ends without a user.
        Dim start As New Diagnostics.ProcessStartInfo("xvfb-run", "-a mono """ & GetType(FormProbe).Assembly.Location & """ " & form & " --answer") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = IO.Path.GetDirectoryName(GetType(FormProbe).Assembly.Location)}
        Using probe As Diagnostics.Process = Diagnostics.Process.Start(start)
            ' Output is read to its end before WaitForExit, so a full pipe buffer can't leave both
            ' processes waiting on each other.
            Dim out As String = probe.StandardOutput.ReadToEnd()
            probe.WaitForExit()
            Return out
        End Using
    End Function

    <Fact>
    Public Sub UpdateCheckStopsAtTheHiddenAddressAndTheHostGoesOn()
        Host.NewDocument()
        Dim out As String = Drawings.Run("PXC_UPDATE", "PXC_TBLICT")
        ' The host reports the ArgumentNullException as unhandled, yet the next command still runs
        ' and prints its licence text.
        Assert.Contains("** Unhandled exception: System.ArgumentNullException: Value cannot be null." & vbLf & "Parameter name: url", out)
        Assert.Contains("You have a complete and full license", out)
    End Sub

    <Fact>
    Public Sub LicenceFormShowsItsNoticeReportsTheRefusalAndClosesOnOk()
        Dim out As String = Opened("WinForm")
        Assert.Contains("Open: WinForm [ortoPhoto] RichTextBox: ValnoLin is licensed software.", out)
        Assert.Contains("Button: OK", out)
        Assert.Contains("Open: MessageBoxForm", out)
        Assert.Contains("** Alert: No valid license was detected on this computer.", out)
        Assert.Contains("Exception: No valid license was detected on this computer. This is either because CalvoRix ValnoLin stopped working after 4 February 2010", out)
    End Sub

    <Fact>
    Public Sub AboutBoxStopsAtItsHiddenTitleFormat()
        ' AboutBox1 throws while it is built or shown, and FormProbe prints the type name of the
        ' inner exception.
        Assert.Contains("Exception: ArgumentNullException", Opened("AboutBox1"))
    End Sub

End Class
