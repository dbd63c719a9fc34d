''' <summary>The plug-in's start, its menu, the licence commands and the workspace commands.</summary>
<Collection("host")>
Public Class StartTests

    <Fact>
    Public Sub LoadRefusesThePastEndDateAndKeepsTheCommands()
        ' HostFixture keeps the status the load left. The plug-in reports exp, yet its commands
        ' are still registered.
        Assert.Equal("exp", HostFixture.StatusAfterLoad)
        Assert.Contains("PXC_TBAM", Host.CommandNames)
        Assert.Contains("PXC_TBLICW", Host.CommandNames)
    End Sub

    <Fact>
    Public Sub MenuIsBuiltOnceAndAnItemRunsItsCommand()
        Host.NewDocument()
        ' The menu command is given twice, once typed and once as a LISP call. MENUPICK then picks
        ' the about item by its label, and the output shows that this runs PXC_TBLICT.
        Dim out As String = Host.Run("PXC_TBAM" & vbLf & "(VALNOLIN_TBAM)" & vbLf & "MENUBAR" & vbLf & "MENUPICK " & ValnoLin.KeyLevel.AboutLabel1)
        Assert.Contains(ValnoLin.KeyLevel.MenuLoadedPrompt, out)
        ' The menu bar listing must show ValnoLin somewhere after Modify and before Window.
        Assert.Matches("Modify\n(.*\n)*ValnoLin\n(.*\n)*Window\n", out)
        Assert.Contains("Command: PXC_TBLICT" & vbLf & "You have a complete and full license", out)
    End Sub

    <Fact>
    Public Sub AddTBMenuBuildsTheFailStateMenuThenRefusesTheMissingFile()
        Host.NewDocument()
        Dim thrown As Exception = Nothing
        ' Record.Exception keeps the throw from failing the test, and HostFixture.Printed captures
        ' the alerts printed before it.
        Dim out As String = HostFixture.Printed(Sub() thrown = Record.Exception(Sub() ValnoLin.CustomMenus.AddTBMenu()))
        Assert.StartsWith("File is not available.", thrown.Message)
        Assert.Contains("** Alert: ValnoLin protection check failed.", out)
        Assert.Contains("** Alert: File is not available. Please re-download the files.", out)
        Assert.Equal("FAIL", ValnoLin.Apps.tstatus)
        Dim bar As Autodesk.AutoCAD.Interop.AcadMenuBar = New Autodesk.AutoCAD.Interop.AcadApplication().MenuBar
        ' After the failed check, of the items tested only the product and about items stay
        ' enabled, and the about status item carries the Disabled suffix.
        Assert.True(bar.FindItem(ValnoLin.KeyLevel.ProductLabel1).Enable)
        Assert.False(bar.FindItem(ValnoLin.KeyLevel.ToolBoxLabel1).Enable)
        Assert.False(bar.FindItem(ValnoLin.KeyLevel.LineLabel1).Enable)
        Assert.NotNull(bar.FindItem(ValnoLin.KeyLevel.AboutStatusLabel & "Disabled"))
        Assert.True(bar.FindItem(ValnoLin.KeyLevel.AboutLabel1).Enable)
    End Sub

    <Fact>
    Public Sub LicenceCommandsReportTheRefusal()
        Host.NewDocument()
        ' Four licence commands run in one input. The last one leaves Apps.status as wrongDid,
        ' where the load had left exp.
        Dim out As String = Host.Run("PXC_TBLICW" & vbLf & "PXC_TBLICSE" & vbLf & "PXC_TBLICK" & vbLf & "PXC_TBLICID")
        Assert.Contains("** Alert: File is not available.", out)
        Assert.Contains("Your License expires on: " & New Date(1970, 1, 1).ToString(), out)
        Assert.Contains("The product key associated with this license is : " & vbLf & "Command: PXC_TBLICID", out)
        Assert.Contains("** Alert: Your License is invalid : . So you need", out)
        Assert.Equal("wrongDid", ValnoLin.Apps.status)
    End Sub

    <Fact>
    Public Sub WorkspacesAreCreatedSavedAndRemovedInTheMenuFile()
        Host.NewDocument()
        ' A fresh folder for each run keeps the menu file written here apart from the file of any
        ' other run.
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "valnolin-ws-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        IO.File.WriteAllText(IO.Path.Combine(folder, "site.cuix"), "WORKSPACE Drafting" & vbLf)
        ' MENUNAME is given without its extension and points at site.cuix. The LISP form of
        ' PXC_AWS repeats the name and gets the already-exists message. PXC_DWS with an unknown
        ' name gets the no-workspace message.
        Dim out As String = Host.Run(String.Join(vbLf, "SETVAR MENUNAME " & IO.Path.Combine(folder, "site"), "SETVAR WSCURRENT Drafting",
                                                 "PXC_AWS", "Site plan", "(PXC_AWS)", "Site plan", "pxc_sws", "PXC_DWS", "Nothing here"))
        Assert.Contains("Command: .-wssave Drafting y" & vbLf & "Command: _CUIUNLOAD site" & vbLf & "Command: _menu site" & vbLf & "Command: .ribbonclose", out)
        Assert.Contains("A workspace with this name already exists", out)
        Assert.Contains("Command: .-wssave Site plan y", out)
        Assert.Contains("No workspace exists with this name", out)
        ' Line endings are normalised, so the comparison holds whichever newline the writer used.
        Assert.Equal("WORKSPACE Drafting" & vbLf & "WORKSPACE Site plan", IO.File.ReadAllText(IO.Path.Combine(folder, "site.cuix")).Replace(vbCrLf, vbLf).Trim())

        ' The delete asks for site PLAN and removes Site plan, so workspace names match without
        ' regard to case. PXC_SCUI then looks for none.cuix, which doesn't exist.
        out = Host.Run(String.Join(vbLf, "PXC_DWS", "site PLAN", "SETVAR MENUNAME " & IO.Path.Combine(folder, "none"), "PXC_SCUI"))
        Assert.Equal("WORKSPACE Drafting", IO.File.ReadAllText(IO.Path.Combine(folder, "site.cuix")).Trim())
        Assert.Contains("** Alert: " & vbLf & "Can't find menu file. " & vbLf & IO.Path.Combine(folder, "none.cuix"), out)
    End Sub

    <Fact>
    Public Sub ErrorTextMapsTheLastThreeDigitsOfPositiveCodesOnly()
        ' 2739 and 1793 give no text, while -793 and 123 come back as their own digits.
        Assert.Null(ValnoLin.Copym.ErrorText(2739))
        Assert.Null(ValnoLin.Copym.ErrorText(1793))
        Assert.Equal("-793", ValnoLin.Copym.ErrorText(-793))
        Assert.Equal("123", ValnoLin.Copym.ErrorText(123))
    End Sub

    <Fact>
    Public Sub SecureDataParsesTheLicenceTypeAndExpiry()
        Try
            Dim data As Byte() = Text.Encoding.ASCII.GetBytes("331122030001002003004")
            Assert.Equal(3, ValnoLin.sData.licStatus(data))
            ValnoLin.sData.licExpiryDate(data)
            Assert.Equal(New Date(2030, 12, 31), ValnoLin.sData.expiryDate)
            ' A non-numeric buffer fails with FormatException, and this expiry buffer fails with
            ' ArgumentOutOfRangeException.
            Assert.Throws(Of FormatException)(Sub() ValnoLin.sData.licStatus(Text.Encoding.ASCII.GetBytes("x")))
            Assert.Throws(Of ArgumentOutOfRangeException)(Sub() ValnoLin.sData.licExpiryDate(Text.Encoding.ASCII.GetBytes("301132030")))
        Finally
            ' licType is held on sData itself, so it is reset here for the tests that follow.
            ValnoLin.sData.licType = 0
        End Try
    End Sub

End Class
