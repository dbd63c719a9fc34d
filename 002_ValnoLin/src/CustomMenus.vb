' Builds a product pull-down menu in the AutoCAD menu bar from licence state, and manages
' workspaces in the main CUI file. AddTBMenu gets a status code, product key, expiry and trial
' flag from the protection calls and turns them into display strings. It stores those strings in
' shared fields and passes them to AddTBMenuCom, which adds the popup and its submenus through the
' COM menu API. AddTBMenuCom disables each item whose constant matches tstatus. PXC_TBAM rebuilds
' the menu from the stored fields, so AddTBMenu must run first to fill them. The workspace
' commands open the CUI file named by MENUNAME, and saveCui saves changed sections and reloads the
' menu through acedCmd.
Imports System.IO
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Customization
Imports Autodesk.AutoCAD.Interop
Imports System.Runtime.InteropServices
''' <summary>
''' Shared members hold the licence display state and build the menu. The instance subs are the
''' command and LISP handlers. Each LISP twin ignores its ResultBuffer and calls the matching
''' command sub, so both entry points behave the same.
''' </summary>
Public Class CustomMenus


#Region "tool box menu"

    Shared Sub New()
    End Sub
    ''' <summary>
    ''' These six fields keep the last values AddTBMenu computed, so PXC_TBAM can rebuild the menu
    ''' later without asking the protection layer again. Until AddTBMenu has run they are all
    ''' Nothing, and the About labels are built from whatever they hold.
    ''' </summary>
    Public Shared sProductStatus As String
    Public Shared sProductStatusLab As String
    Public Shared sProductKey As String
    Public Shared sSubExpiry As String
    Public Shared sDllExpiry As String
    Public Shared sDllVersion As String

    ''' <summary>
    ''' Native command runner exported by the host executable. It takes a pointer to a result-buffer
    ''' chain whose first text entry is the command name and whose later entries are its inputs.
    ''' saveCui uses it to run CUIUNLOAD and MENU synchronously, and its integer result is not read
    ''' there.
    ''' </summary>
    <DllImport("acad.exe", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function acedCmd(ByVal vlist As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Entry point that works out the licence state and then builds the menu. A nonzero code from
    ''' CM_CheckProtection sets status and tstatus to FAIL, and the rest of the method branches on
    ''' tstatus. After the menu is built it runs the follow-up checks in a fixed order.
    ''' </summary>
    Public Shared Sub AddTBMenu()
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = acDoc.Editor
        ' The protection check runs before secureData, and its code stays in ss. On the FAIL path
        ' ss is not reassigned, so the Select Case further down still sees this code.
        Dim ss As Integer = CM_CheckProtection(0)

        Call sData.secureData()
        If ss <> 0 Then
            status = "FAIL"
            tstatus = "FAIL"
            ' Codes 809 and 810 get a "nearly there" alert, codes 985 and 13 get no alert here,
            ' and every other nonzero code gets the general failure alert. All of them still mark
            ' the run as FAIL.
            If ss = 809 Or ss = 810 Then
                Autodesk.AutoCAD.ApplicationServices.Application.ShowAlertDialog("You are nearly there... " & vbLf & vbLf & ErrorText(ss) & vbLf)
            ElseIf ss <> 985 And ss <> 13 Then
                Autodesk.AutoCAD.ApplicationServices.Application.ShowAlertDialog("ValnoLin protection check failed. " & vbLf & vbLf & ErrorText(ss) & vbLf)
            End If
        End If
        Dim cusProductStatus As String = Nothing
        Dim cusProductStatusLab As String = Nothing
        Dim cusProductKey As String = Nothing
        Dim cusSubExpiry As String = Nothing
        ' The DLL expiry and version come from StartApp and are kept on the success path only. The
        ' FAIL branch clears them to Nothing.
        Dim cusDllExpiry As String = StartApp.dllendst
        Dim cusDllVersion As String = StartApp.version
        ' Start value for the expiry. It is overwritten on the success path and not used on the
        ' FAIL path.
        Dim dtm As New DateTime(1969, 1, 1)
        ' The licence type from sData decides the branches below. Type 3 goes to the single-user
        ' maintenance path and is kept out of the Trial and Subscription results.
        Dim cusLicense As Integer = sData.licType

        If tstatus <> "FAIL" Then
            ' The builder is handed to CM_GetProductKeyA and read back as the product key. An
            ' empty result makes every licensed branch below fail, because each licensed branch
            ' needs a nonempty key.
            Dim sb As New System.Text.StringBuilder()
            sb.Capacity = 30 '30 characters
            ss = CM_GetProductKeyA(sb)
            cusProductKey = sb.ToString

            Dim iValue As Integer = 0
            ' iValue is read as seconds since 1970-01-01 and added to that date to give the
            ' subscription expiry. For example, 86400 gives 1970-01-02, and the value -1 gives
            ' 1969-12-31 23:59:59.
            ss = CM_GetExpiryDate(iValue)
            Dim dt As New DateTime(1970, 1, 1)
            Dim dtn As DateTime = DateTime.Now
            dtm = dt.AddSeconds(iValue)
            cusSubExpiry = dtm.ToString
            ' Clears the expiry text when the date falls in 1969. With iValue = -1 the date string
            ' contains 1969, so the shown expiry is blank. With iValue = 0 the date is 1970-01-01,
            ' which is still shown.
            If cusSubExpiry.Contains("1969") Then
                cusSubExpiry = ""
            End If

            'check state of license
            ' 1. Trial
            ' 2. Subscription
            ' 3. Single activation
            ' 4. Unlimited

            'Trial
            Dim i As Integer = 0
            ' After the call, i is read as the trial flag: 1 means trial and 0 means not trial.
            ' The branches are tested in order, and the first one that matches sets the status.
            Call CM_IsItTrial(i)
            If i = 1 And cusLicense <> 3 Then
                cusProductStatus = "Trial"
                cusProductStatusLab = "Trial"
            ElseIf i = 0 And dtm > dtn And cusProductKey <> "" And cusLicense <> 3 Then
                cusProductStatus = "Subscription"
                cusProductStatusLab = "Subscription"
            ElseIf i = 0 And cusLicense = 3 And cusProductKey <> "" Then
                cusProductStatus = "Single User License"
                cusProductStatusLab = "Maintenance"
                cusSubExpiry = sData.expiryDate.ToString
                ' When the maintenance expiry is earlier than sData.cdt, the user gets a warning
                ' box. ExpireLicense is then called with a reason text. The status strings set
                ' above are still used for the menu.
                If sData.expiryDate < sData.cdt Then
                    System.Windows.Forms.MessageBox.Show("Your maintenance contract has expired. " & vbLf & "You are required to update your maintenance " & vbLf & "contract to use this version. " & vbLf & vbLf & "Maintenance contract expiry date: " & sData.expiryDate.ToString & vbLf & "Your product key: " & cusProductKey & vbLf & vbLf & "Maintenance contract can be updated at www.ValnoLin.example", "ValnoLin ToolBox", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
                    Call ExpireLicense("Maintenance contract expired")
                End If
            ElseIf i = 0 And iValue = -1 And cusProductKey <> "" Then
                cusProductStatus = "Unlimited"
                cusProductStatusLab = "Unlimited"
                cusSubExpiry = "No Limit"
            Else
                cusProductStatus = "Not Licensed"
                cusProductStatusLab = Nothing
            End If

        ElseIf tstatus = "FAIL" Then
            ' Maps the protection code kept from the first check to a short status. If tstatus was
            ' already FAIL while ss is 0, Case Else gives an empty status.
            Select Case ss
                Case 13
                    cusProductStatus = "No Internet Access"
                Case 737
                    cusProductStatus = "Disabled"
                Case 538
                    cusProductStatus = "Expired"
                Case 758
                    cusProductStatus = "Expired"
                Case 809
                    cusProductStatus = "Email not verified"
                Case 810
                    cusProductStatus = "Email not verified"
                Case 985
                    cusProductStatus = "Email not verified"
                Case Else
                    cusProductStatus = ""
            End Select
            cusProductStatusLab = "Product"
            cusDllExpiry = Nothing
            cusDllVersion = Nothing
        End If

        ' Copies the results into the shared fields before the menu is built, so a later PXC_TBAM
        ' call shows the same values.
        sProductStatus = cusProductStatus
        sProductStatusLab = cusProductStatusLab
        sProductKey = cusProductKey
        sSubExpiry = cusSubExpiry
        sDllExpiry = cusDllExpiry
        sDllVersion = cusDllVersion

        Call AddTBMenuCom(sProductStatus, sProductStatusLab, sProductKey, sSubExpiry, sDllExpiry, sDllVersion)

        ' AppTime runs only when the protection check did not fail. The four checks after it run
        ' on both paths, after the menu exists.
        If tstatus <> "FAIL" Then
            Call AppTime()
        End If

        Call CheckFile1()
        Call CheckDeveloperId()
        Call CheckProductCode()
        Call CheckLicense()

    End Sub

    ''' <summary>
    ''' Adds the product popup to the menu bar, or prints a prompt if a popup with the bar name is
    ''' already on the bar. The six strings feed only the About labels. Item enabling reads the
    ''' shared tstatus directly. Any exception escaping the steps below is shown through Message and
    ''' does not propagate.
    ''' </summary>
    Public Shared Sub AddTBMenuCom(ByVal ProductStatus As String, ByVal ProductStatusLab As String, ByVal ProductKey As String, ByVal SubExpiry As String, ByVal DllExpiry As String, ByVal DllVersion As String)

        Try
            Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
            Dim ed As Editor = acDoc.Editor
            Dim acadversion As String = StartApp.acadVersion
            ' IntPtr.Size = 8 means a 64-bit process. The two unsupported version strings stop the
            ' method only in that case, before any COM work is done.
            If (acadversion = KeyLevel.UnsupportedVersion1 Or acadversion = KeyLevel.UnsupportedVersion2) And IntPtr.Size = 8 Then
                Autodesk.AutoCAD.ApplicationServices.Application.ShowAlertDialog(KeyLevel.UnsupportedVersionPrefix & acadversion & KeyLevel.UnsupportedVersionSuffix)
                Exit Sub
            End If
            ' For four listed host versions, the named system variable is set to 1 before the menu
            ' is built. Other versions leave it unchanged.
            If acadversion = KeyLevel.SysVarVersion1 Or acadversion = KeyLevel.SysVarVersion2 Or acadversion = KeyLevel.SysVarVersion3 Or acadversion = KeyLevel.SysVarVersion4 Then
                Autodesk.AutoCAD.ApplicationServices.Application.SetSystemVariable(KeyLevel.SysVarName, 1)
            End If

            ' The instance can be Nothing. The Visible line skips Nothing, and the next probe then
            ' throws on the missing object, so the method exits quietly.
            Dim acadApp As AcadApplication = GetOrCreateAcadInstance()
            If acadApp IsNot Nothing Then acadApp.Visible = True
            Try
                ' This probe makes sure the application has at least one menu group. If it has
                ' none, or if there is no application, the method leaves without showing an error.
                acadApp.MenuGroups.Item(0)
            Catch
                Exit Sub
            End Try

            Dim acadMenuBar As AcadMenuBar = acadApp.MenuBar
            Dim oMenuGroup As AcadMenuGroup = acadApp.MenuGroups.Item(0)
            Dim oMenus As AcadPopupMenus = oMenuGroup.Menus
            Dim oMenu As AcadPopupMenu = Nothing
            Dim strBarName As String = KeyLevel.MenuBarName

            Dim i As Integer = 0
            ' Finds the first bar entry whose name contains the bar name as a substring. A match
            ' means the popup is already shown, and the build is skipped.
            Do While i < acadMenuBar.Count AndAlso oMenu Is Nothing
                If acadMenuBar.Item(i).Name.Contains(strBarName) Then
                    oMenu = acadMenuBar.Item(i)
                End If
                i += 1
            Loop

            Dim tagMatchIndex As Integer = 0
            Dim j As Integer = 0
            ' The loop stops at the first tag match at index 1 or higher. A match at index 0
            ' leaves tagMatchIndex at 0, so it counts as not found. For example, with 8 bar
            ' entries and a tag match at 3, menuPosition is 4, right after that entry. With no
            ' match it is 9, the end of the bar.
            Do While j < acadMenuBar.Count AndAlso tagMatchIndex = 0
                If acadMenuBar.Item(j).TagString.Contains(KeyLevel.MenuTagString) Then tagMatchIndex = j
                j += 1
            Loop
            Dim menuPosition As Integer = 0
            If tagMatchIndex > 0 Then
                menuPosition = tagMatchIndex + 1
            Else
                menuPosition = acadMenuBar.Count + 1
            End If

            ' Only a popup that is not yet on the bar gets built. Adding it to the first group's
            ' Menus creates an empty popup that the submenus below fill.
            If oMenu Is Nothing Then
                Try
                    oMenu = oMenus.Add(strBarName)
                Catch
                    ' If Add throws, the first menu group is searched for a popup whose name
                    ' contains strBarName. Only an exact name match is put on the bar at menuPosition,
                    ' and that ends the method. Otherwise oMenu is still Nothing, and the first
                    ' AddSubMenu below throws into the outer handler, which shows the error
                    ' through Message.
                    Dim acadMenuGroups As AcadMenuGroups = acadApp.Application.MenuGroups
                    ' The loop stops at the first popup name containing strBarName. A longer name
                    ' that only contains it is not equal, so it is not inserted.
                    Dim acadMenuGroup As AcadMenuGroup = Nothing
                    Dim sMenuName As String = Nothing
                    Dim acadMenuGroupName As String = acadMenuGroups.Item(0).Name
                    acadMenuGroup = acadMenuGroups.Item(acadMenuGroupName)

                    Dim k As Integer = 0
                    Do While k < acadMenuGroup.Menus.Count AndAlso sMenuName Is Nothing
                        If acadMenuGroup.Menus.Item(k).Name.Contains(strBarName) Then sMenuName = acadMenuGroup.Menus.Item(k).Name
                        k += 1
                    Loop
                    If sMenuName = strBarName Then
                        acadMenuGroup.Menus.InsertMenuInMenuBar(strBarName, menuPosition)
                        Exit Sub
                    End If
                End Try
                ' Each Add call uses Count as the index, which appends to the end. Item(Count - 1)
                ' then refers to the entry just added, so each Enable line acts on the item added
                ' just before it. Moving an Enable line without its Add would change a different
                ' item.
                Dim ProductMenu As AcadPopupMenu = oMenu.AddSubMenu(oMenu.Count, KeyLevel.ProductMenuName)

                ProductMenu.AddMenuItem(ProductMenu.Count, KeyLevel.ProductLabel1, KeyLevel.ProductMacro1)
                ' An item is disabled only when tstatus equals its own constant. Each item
                ' therefore has its own cut-off status, and no item is disabled by any other
                ' value.
                ProductMenu.Item(ProductMenu.Count - 1).Enable = tstatus <> KeyLevel.ProductDisabled1
                ProductMenu.AddMenuItem(ProductMenu.Count, KeyLevel.ProductLabel2, KeyLevel.ProductMacro2)
                ProductMenu.Item(ProductMenu.Count - 1).Enable = tstatus <> KeyLevel.ProductDisabled2
                ProductMenu.AddMenuItem(ProductMenu.Count, KeyLevel.ProductLabel3, KeyLevel.ProductMacro3)
                ProductMenu.Item(ProductMenu.Count - 1).Enable = tstatus <> KeyLevel.ProductDisabled3
                ProductMenu.AddMenuItem(ProductMenu.Count, KeyLevel.ProductLabel4, KeyLevel.ProductMacro4)
                ProductMenu.Item(ProductMenu.Count - 1).Enable = tstatus <> KeyLevel.ProductDisabled4
                ProductMenu.AddMenuItem(ProductMenu.Count, KeyLevel.ProductLabel5, KeyLevel.ProductMacro5)
                ProductMenu.Item(ProductMenu.Count - 1).Enable = tstatus <> KeyLevel.ProductDisabled5
                ProductMenu.AddSeparator(ProductMenu.Count)
                ProductMenu.AddMenuItem(ProductMenu.Count, KeyLevel.ProductLabel6, KeyLevel.ProductMacro6)
                ProductMenu.Item(ProductMenu.Count - 1).Enable = tstatus <> KeyLevel.ProductDisabled6
                ProductMenu.AddMenuItem(ProductMenu.Count, KeyLevel.ProductLabel7, KeyLevel.ProductMacro7)
                ProductMenu.Item(ProductMenu.Count - 1).Enable = tstatus <> KeyLevel.ProductDisabled7
                ProductMenu.AddMenuItem(ProductMenu.Count, KeyLevel.ProductLabel8, KeyLevel.ProductMacro8)
                ProductMenu.Item(ProductMenu.Count - 1).Enable = tstatus <> KeyLevel.ProductDisabled8
                ProductMenu.AddMenuItem(ProductMenu.Count, KeyLevel.ProductLabel9, KeyLevel.ProductMacro9)
                ProductMenu.Item(ProductMenu.Count - 1).Enable = tstatus <> KeyLevel.ProductDisabled9
                ProductMenu.AddMenuItem(ProductMenu.Count, KeyLevel.ProductLabel10, KeyLevel.ProductMacro10)
                ProductMenu.Item(ProductMenu.Count - 1).Enable = tstatus <> KeyLevel.ProductDisabled10
                ProductMenu.AddMenuItem(ProductMenu.Count, KeyLevel.ProductLabel11, KeyLevel.ProductMacro11)
                ProductMenu.Item(ProductMenu.Count - 1).Enable = tstatus <> KeyLevel.ProductDisabled11
                ProductMenu.AddMenuItem(ProductMenu.Count, KeyLevel.ProductLabel12, KeyLevel.ProductMacro12)
                ProductMenu.Item(ProductMenu.Count - 1).Enable = tstatus <> KeyLevel.ProductDisabled12
                ProductMenu.AddSeparator(ProductMenu.Count)
                ProductMenu.AddMenuItem(ProductMenu.Count, KeyLevel.ProductLabel13, KeyLevel.ProductMacro13)
                ProductMenu.Item(ProductMenu.Count - 1).Enable = tstatus <> KeyLevel.ProductDisabled13
                ProductMenu.AddMenuItem(ProductMenu.Count, KeyLevel.ProductLabel14, KeyLevel.ProductMacro14)
                ProductMenu.Item(ProductMenu.Count - 1).Enable = tstatus <> KeyLevel.ProductDisabled14
                ProductMenu.AddSeparator(ProductMenu.Count)
                ProductMenu.AddMenuItem(ProductMenu.Count, KeyLevel.ProductLabel15, KeyLevel.ProductMacro15)
                ProductMenu.Item(ProductMenu.Count - 1).Enable = tstatus <> KeyLevel.ProductDisabled15
                ProductMenu.AddMenuItem(ProductMenu.Count, KeyLevel.ProductLabel16, KeyLevel.ProductMacro16)
                ProductMenu.Item(ProductMenu.Count - 1).Enable = tstatus <> KeyLevel.ProductDisabled16

                ' Submenus are added in a fixed order, and each goes to the end of the popup.
                ' Their order on screen is the order of these AddSubMenu calls.
                Dim ToolBoxSubMenu As AcadPopupMenu = oMenu.AddSubMenu(oMenu.Count, KeyLevel.ToolBoxMenuName)

                ToolBoxSubMenu.AddMenuItem(ToolBoxSubMenu.Count, KeyLevel.ToolBoxLabel1, KeyLevel.ToolBoxMacro1)
                ToolBoxSubMenu.Item(ToolBoxSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ToolBoxDisabled1
                ToolBoxSubMenu.AddMenuItem(ToolBoxSubMenu.Count, KeyLevel.ToolBoxLabel2, KeyLevel.ToolBoxMacro2)
                ToolBoxSubMenu.Item(ToolBoxSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ToolBoxDisabled2
                ToolBoxSubMenu.AddMenuItem(ToolBoxSubMenu.Count, KeyLevel.ToolBoxLabel3, KeyLevel.ToolBoxMacro3)
                ToolBoxSubMenu.Item(ToolBoxSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ToolBoxDisabled3
                ToolBoxSubMenu.AddSeparator(ToolBoxSubMenu.Count)
                ToolBoxSubMenu.AddMenuItem(ToolBoxSubMenu.Count, KeyLevel.ToolBoxLabel4, KeyLevel.ToolBoxMacro4)
                ToolBoxSubMenu.Item(ToolBoxSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ToolBoxDisabled4
                ToolBoxSubMenu.AddMenuItem(ToolBoxSubMenu.Count, KeyLevel.ToolBoxLabel5, KeyLevel.ToolBoxMacro5)
                ToolBoxSubMenu.Item(ToolBoxSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ToolBoxDisabled5
                ToolBoxSubMenu.AddMenuItem(ToolBoxSubMenu.Count, KeyLevel.ToolBoxLabel6, KeyLevel.ToolBoxMacro6)
                ToolBoxSubMenu.Item(ToolBoxSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ToolBoxDisabled6
                ToolBoxSubMenu.AddMenuItem(ToolBoxSubMenu.Count, KeyLevel.ToolBoxLabel7, KeyLevel.ToolBoxMacro7)
                ToolBoxSubMenu.Item(ToolBoxSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ToolBoxDisabled7

                Dim SystemSubMenu As AcadPopupMenu = oMenu.AddSubMenu(oMenu.Count, KeyLevel.SystemMenuName)

                SystemSubMenu.AddMenuItem(SystemSubMenu.Count, KeyLevel.SystemLabel1, KeyLevel.SystemMacro1)
                SystemSubMenu.Item(SystemSubMenu.Count - 1).Enable = tstatus <> KeyLevel.SystemDisabled1
                SystemSubMenu.AddMenuItem(SystemSubMenu.Count, KeyLevel.SystemLabel2, KeyLevel.SystemMacro2)
                SystemSubMenu.Item(SystemSubMenu.Count - 1).Enable = tstatus <> KeyLevel.SystemDisabled2
                SystemSubMenu.AddMenuItem(SystemSubMenu.Count, KeyLevel.SystemLabel3, KeyLevel.SystemMacro3)
                SystemSubMenu.Item(SystemSubMenu.Count - 1).Enable = tstatus <> KeyLevel.SystemDisabled3
                SystemSubMenu.AddMenuItem(SystemSubMenu.Count, KeyLevel.SystemLabel4, KeyLevel.SystemMacro4)
                SystemSubMenu.Item(SystemSubMenu.Count - 1).Enable = tstatus <> KeyLevel.SystemDisabled4
                SystemSubMenu.AddMenuItem(SystemSubMenu.Count, KeyLevel.SystemLabel5, KeyLevel.SystemMacro5)
                SystemSubMenu.Item(SystemSubMenu.Count - 1).Enable = tstatus <> KeyLevel.SystemDisabled5
                SystemSubMenu.AddMenuItem(SystemSubMenu.Count, KeyLevel.SystemLabel6, KeyLevel.SystemMacro6)
                SystemSubMenu.Item(SystemSubMenu.Count - 1).Enable = tstatus <> KeyLevel.SystemDisabled6
                SystemSubMenu.AddMenuItem(SystemSubMenu.Count, KeyLevel.SystemLabel7, KeyLevel.SystemMacro7)
                SystemSubMenu.Item(SystemSubMenu.Count - 1).Enable = tstatus <> KeyLevel.SystemDisabled7
                SystemSubMenu.AddMenuItem(SystemSubMenu.Count, KeyLevel.SystemLabel8, KeyLevel.SystemMacro8)
                SystemSubMenu.Item(SystemSubMenu.Count - 1).Enable = tstatus <> KeyLevel.SystemDisabled8
                SystemSubMenu.AddMenuItem(SystemSubMenu.Count, KeyLevel.SystemLabel9, KeyLevel.SystemMacro9)
                SystemSubMenu.Item(SystemSubMenu.Count - 1).Enable = tstatus <> KeyLevel.SystemDisabled9
                SystemSubMenu.AddMenuItem(SystemSubMenu.Count, KeyLevel.SystemLabel10, KeyLevel.SystemMacro10)
                SystemSubMenu.Item(SystemSubMenu.Count - 1).Enable = tstatus <> KeyLevel.SystemDisabled10
                SystemSubMenu.AddSeparator(SystemSubMenu.Count)
                SystemSubMenu.AddMenuItem(SystemSubMenu.Count, KeyLevel.SystemLabel11, KeyLevel.SystemMacro11)
                SystemSubMenu.Item(SystemSubMenu.Count - 1).Enable = tstatus <> KeyLevel.SystemDisabled11
                SystemSubMenu.AddMenuItem(SystemSubMenu.Count, KeyLevel.SystemLabel12, KeyLevel.SystemMacro12)
                SystemSubMenu.Item(SystemSubMenu.Count - 1).Enable = tstatus <> KeyLevel.SystemDisabled12
                SystemSubMenu.AddMenuItem(SystemSubMenu.Count, KeyLevel.SystemLabel13, KeyLevel.SystemMacro13)
                SystemSubMenu.Item(SystemSubMenu.Count - 1).Enable = tstatus <> KeyLevel.SystemDisabled13
                SystemSubMenu.AddMenuItem(SystemSubMenu.Count, KeyLevel.SystemLabel14, KeyLevel.SystemMacro14)
                SystemSubMenu.Item(SystemSubMenu.Count - 1).Enable = tstatus <> KeyLevel.SystemDisabled14
                SystemSubMenu.AddMenuItem(SystemSubMenu.Count, KeyLevel.SystemLabel15, KeyLevel.SystemMacro15)
                SystemSubMenu.Item(SystemSubMenu.Count - 1).Enable = tstatus <> KeyLevel.SystemDisabled15
                SystemSubMenu.AddMenuItem(SystemSubMenu.Count, KeyLevel.SystemLabel16, KeyLevel.SystemMacro16)
                SystemSubMenu.Item(SystemSubMenu.Count - 1).Enable = tstatus <> KeyLevel.SystemDisabled16
                SystemSubMenu.AddSeparator(SystemSubMenu.Count)
                SystemSubMenu.AddMenuItem(SystemSubMenu.Count, KeyLevel.SystemLabel17, KeyLevel.SystemMacro17)
                SystemSubMenu.Item(SystemSubMenu.Count - 1).Enable = tstatus <> KeyLevel.SystemDisabled17
                SystemSubMenu.AddSeparator(SystemSubMenu.Count)
                ' The Enable line here follows AddSeparator, so it applies to the separator just
                ' added, not to a menu item.
                SystemSubMenu.Item(SystemSubMenu.Count - 1).Enable = tstatus <> KeyLevel.SystemSeparatorDisabled
                SystemSubMenu.AddMenuItem(SystemSubMenu.Count, KeyLevel.SystemLabel18, KeyLevel.SystemMacro18)
                SystemSubMenu.Item(SystemSubMenu.Count - 1).Enable = tstatus <> KeyLevel.SystemDisabled18
                SystemSubMenu.AddMenuItem(SystemSubMenu.Count, KeyLevel.SystemLabel19, KeyLevel.SystemMacro19)
                SystemSubMenu.Item(SystemSubMenu.Count - 1).Enable = tstatus <> KeyLevel.SystemDisabled19

                Dim ESSubMenu As AcadPopupMenu = oMenu.AddSubMenu(oMenu.Count, KeyLevel.ESMenuName)

                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel1, KeyLevel.ESMacro1)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled1
                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel2, KeyLevel.ESMacro2)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled2
                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel3, KeyLevel.ESMacro3)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled3
                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel4, KeyLevel.ESMacro4)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled4
                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel5, KeyLevel.ESMacro5)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled5
                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel6, KeyLevel.ESMacro6)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled6
                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel7, KeyLevel.ESMacro7)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled7
                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel8, KeyLevel.ESMacro8)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled8
                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel9, KeyLevel.ESMacro9)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled9
                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel10, KeyLevel.ESMacro10)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled10
                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel11, KeyLevel.ESMacro11)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled11
                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel12, KeyLevel.ESMacro12)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled12
                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel13, KeyLevel.ESMacro13)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled13
                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel14, KeyLevel.ESMacro14)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled14
                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel15, KeyLevel.ESMacro15)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled15
                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel16, KeyLevel.ESMacro16)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled16
                ESSubMenu.AddSeparator(ESSubMenu.Count)
                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel17, KeyLevel.ESMacro17)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled17
                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel18, KeyLevel.ESMacro18)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled18
                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel19, KeyLevel.ESMacro19)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled19
                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel20, KeyLevel.ESMacro20)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled20
                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel21, KeyLevel.ESMacro21)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled21
                ESSubMenu.AddSeparator(ESSubMenu.Count)
                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel22, KeyLevel.ESMacro22)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled22
                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel23, KeyLevel.ESMacro23)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled23
                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel24, KeyLevel.ESMacro24)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled24
                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel25, KeyLevel.ESMacro25)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled25
                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel26, KeyLevel.ESMacro26)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled26
                ESSubMenu.AddMenuItem(ESSubMenu.Count, KeyLevel.ESLabel27, KeyLevel.ESMacro27)
                ESSubMenu.Item(ESSubMenu.Count - 1).Enable = tstatus <> KeyLevel.ESDisabled27

                Dim TOOLSMenu1 As AcadPopupMenu = oMenu.AddSubMenu(oMenu.Count, KeyLevel.ToolsMenuName)

                TOOLSMenu1.AddMenuItem(TOOLSMenu1.Count, KeyLevel.ToolsLabel1, KeyLevel.ToolsMacro1)
                TOOLSMenu1.Item(TOOLSMenu1.Count - 1).Enable = tstatus <> KeyLevel.ToolsDisabled1
                TOOLSMenu1.AddMenuItem(TOOLSMenu1.Count, KeyLevel.ToolsLabel2, KeyLevel.ToolsMacro2)
                TOOLSMenu1.Item(TOOLSMenu1.Count - 1).Enable = tstatus <> KeyLevel.ToolsDisabled2
                TOOLSMenu1.AddMenuItem(TOOLSMenu1.Count, KeyLevel.ToolsLabel3, KeyLevel.ToolsMacro3)
                TOOLSMenu1.Item(TOOLSMenu1.Count - 1).Enable = tstatus <> KeyLevel.ToolsDisabled3
                TOOLSMenu1.AddMenuItem(TOOLSMenu1.Count, KeyLevel.ToolsLabel4, KeyLevel.ToolsMacro4)
                TOOLSMenu1.Item(TOOLSMenu1.Count - 1).Enable = tstatus <> KeyLevel.ToolsDisabled4
                TOOLSMenu1.AddMenuItem(TOOLSMenu1.Count, KeyLevel.ToolsLabel5, KeyLevel.ToolsMacro5)
                TOOLSMenu1.Item(TOOLSMenu1.Count - 1).Enable = tstatus <> KeyLevel.ToolsDisabled5
                TOOLSMenu1.AddMenuItem(TOOLSMenu1.Count, KeyLevel.ToolsLabel6, KeyLevel.ToolsMacro6)
                TOOLSMenu1.Item(TOOLSMenu1.Count - 1).Enable = tstatus <> KeyLevel.ToolsDisabled6
                TOOLSMenu1.AddMenuItem(TOOLSMenu1.Count, KeyLevel.ToolsLabel7, KeyLevel.ToolsMacro7)
                TOOLSMenu1.Item(TOOLSMenu1.Count - 1).Enable = tstatus <> KeyLevel.ToolsDisabled7
                TOOLSMenu1.AddMenuItem(TOOLSMenu1.Count, KeyLevel.ToolsLabel8, KeyLevel.ToolsMacro8)
                TOOLSMenu1.Item(TOOLSMenu1.Count - 1).Enable = tstatus <> KeyLevel.ToolsDisabled8
                TOOLSMenu1.AddMenuItem(TOOLSMenu1.Count, KeyLevel.ToolsLabel9, KeyLevel.ToolsMacro9)
                TOOLSMenu1.Item(TOOLSMenu1.Count - 1).Enable = tstatus <> KeyLevel.ToolsDisabled9
                TOOLSMenu1.AddMenuItem(TOOLSMenu1.Count, KeyLevel.ToolsLabel10, KeyLevel.ToolsMacro10)
                TOOLSMenu1.Item(TOOLSMenu1.Count - 1).Enable = tstatus <> KeyLevel.ToolsDisabled10
                TOOLSMenu1.AddMenuItem(TOOLSMenu1.Count, KeyLevel.ToolsLabel11, KeyLevel.ToolsMacro11)
                TOOLSMenu1.Item(TOOLSMenu1.Count - 1).Enable = tstatus <> KeyLevel.ToolsDisabled11
                TOOLSMenu1.AddMenuItem(TOOLSMenu1.Count, KeyLevel.ToolsLabel12, KeyLevel.ToolsMacro12)
                TOOLSMenu1.Item(TOOLSMenu1.Count - 1).Enable = tstatus <> KeyLevel.ToolsDisabled12
                TOOLSMenu1.AddSeparator(TOOLSMenu1.Count)
                TOOLSMenu1.AddMenuItem(TOOLSMenu1.Count, KeyLevel.ToolsLabel13, KeyLevel.ToolsMacro13)
                TOOLSMenu1.Item(TOOLSMenu1.Count - 1).Enable = tstatus <> KeyLevel.ToolsDisabled13
                TOOLSMenu1.AddMenuItem(TOOLSMenu1.Count, KeyLevel.ToolsLabel14, KeyLevel.ToolsMacro14)
                TOOLSMenu1.Item(TOOLSMenu1.Count - 1).Enable = tstatus <> KeyLevel.ToolsDisabled14
                TOOLSMenu1.AddMenuItem(TOOLSMenu1.Count, KeyLevel.ToolsLabel15, KeyLevel.ToolsMacro15)
                TOOLSMenu1.Item(TOOLSMenu1.Count - 1).Enable = tstatus <> KeyLevel.ToolsDisabled15
                TOOLSMenu1.AddMenuItem(TOOLSMenu1.Count, KeyLevel.ToolsLabel16, KeyLevel.ToolsMacro16)
                TOOLSMenu1.Item(TOOLSMenu1.Count - 1).Enable = tstatus <> KeyLevel.ToolsDisabled16
                TOOLSMenu1.AddMenuItem(TOOLSMenu1.Count, KeyLevel.ToolsLabel17, KeyLevel.ToolsMacro17)
                TOOLSMenu1.Item(TOOLSMenu1.Count - 1).Enable = tstatus <> KeyLevel.ToolsDisabled17
                TOOLSMenu1.AddMenuItem(TOOLSMenu1.Count, KeyLevel.ToolsLabel18, KeyLevel.ToolsMacro18)
                TOOLSMenu1.Item(TOOLSMenu1.Count - 1).Enable = tstatus <> KeyLevel.ToolsDisabled18
                TOOLSMenu1.AddSeparator(TOOLSMenu1.Count)

                ' Line and Spline are nested inside the tools submenu, between two separators,
                ' before its last item. They are added after its first eighteen items, so they
                ' appear below them.
                Dim LineMenu As AcadPopupMenu = TOOLSMenu1.AddSubMenu(TOOLSMenu1.Count, KeyLevel.LineMenuName)

                LineMenu.AddMenuItem(LineMenu.Count, KeyLevel.LineLabel1, KeyLevel.LineMacro1)
                LineMenu.Item(LineMenu.Count - 1).Enable = tstatus <> KeyLevel.LineDisabled1
                LineMenu.AddMenuItem(LineMenu.Count, KeyLevel.LineLabel2, KeyLevel.LineMacro2)
                LineMenu.Item(LineMenu.Count - 1).Enable = tstatus <> KeyLevel.LineDisabled2
                LineMenu.AddMenuItem(LineMenu.Count, KeyLevel.LineLabel3, KeyLevel.LineMacro3)
                LineMenu.Item(LineMenu.Count - 1).Enable = tstatus <> KeyLevel.LineDisabled3
                LineMenu.AddMenuItem(LineMenu.Count, KeyLevel.LineLabel4, KeyLevel.LineMacro4)
                LineMenu.Item(LineMenu.Count - 1).Enable = tstatus <> KeyLevel.LineDisabled4
                LineMenu.AddMenuItem(LineMenu.Count, KeyLevel.LineLabel5, KeyLevel.LineMacro5)
                LineMenu.Item(LineMenu.Count - 1).Enable = tstatus <> KeyLevel.LineDisabled5
                LineMenu.AddMenuItem(LineMenu.Count, KeyLevel.LineLabel6, KeyLevel.LineMacro6)
                LineMenu.Item(LineMenu.Count - 1).Enable = tstatus <> KeyLevel.LineDisabled6
                LineMenu.AddMenuItem(LineMenu.Count, KeyLevel.LineLabel7, KeyLevel.LineMacro7)
                LineMenu.Item(LineMenu.Count - 1).Enable = tstatus <> KeyLevel.LineDisabled7
                LineMenu.AddMenuItem(LineMenu.Count, KeyLevel.LineLabel8, KeyLevel.LineMacro8)
                LineMenu.Item(LineMenu.Count - 1).Enable = tstatus <> KeyLevel.LineDisabled8
                LineMenu.AddMenuItem(LineMenu.Count, KeyLevel.LineLabel9, KeyLevel.LineMacro9)
                LineMenu.Item(LineMenu.Count - 1).Enable = tstatus <> KeyLevel.LineDisabled9
                LineMenu.AddMenuItem(LineMenu.Count, KeyLevel.LineLabel10, KeyLevel.LineMacro10)
                LineMenu.Item(LineMenu.Count - 1).Enable = tstatus <> KeyLevel.LineDisabled10

                Dim SplineMenu As AcadPopupMenu = TOOLSMenu1.AddSubMenu(TOOLSMenu1.Count, KeyLevel.SplineMenuName)

                SplineMenu.AddMenuItem(SplineMenu.Count, KeyLevel.SplineLabel1, KeyLevel.SplineMacro1)
                SplineMenu.Item(SplineMenu.Count - 1).Enable = tstatus <> KeyLevel.SplineDisabled1
                SplineMenu.AddMenuItem(SplineMenu.Count, KeyLevel.SplineLabel2, KeyLevel.SplineMacro2)
                SplineMenu.Item(SplineMenu.Count - 1).Enable = tstatus <> KeyLevel.SplineDisabled2
                SplineMenu.AddMenuItem(SplineMenu.Count, KeyLevel.SplineLabel3, KeyLevel.SplineMacro3)
                SplineMenu.Item(SplineMenu.Count - 1).Enable = tstatus <> KeyLevel.SplineDisabled3
                SplineMenu.AddMenuItem(SplineMenu.Count, KeyLevel.SplineLabel4, KeyLevel.SplineMacro4)
                SplineMenu.Item(SplineMenu.Count - 1).Enable = tstatus <> KeyLevel.SplineDisabled4
                SplineMenu.AddMenuItem(SplineMenu.Count, KeyLevel.SplineLabel5, KeyLevel.SplineMacro5)
                SplineMenu.Item(SplineMenu.Count - 1).Enable = tstatus <> KeyLevel.SplineDisabled5
                SplineMenu.AddMenuItem(SplineMenu.Count, KeyLevel.SplineLabel6, KeyLevel.SplineMacro6)
                SplineMenu.Item(SplineMenu.Count - 1).Enable = tstatus <> KeyLevel.SplineDisabled6
                SplineMenu.AddMenuItem(SplineMenu.Count, KeyLevel.SplineLabel7, KeyLevel.SplineMacro7)
                SplineMenu.Item(SplineMenu.Count - 1).Enable = tstatus <> KeyLevel.SplineDisabled7
                SplineMenu.AddMenuItem(SplineMenu.Count, KeyLevel.SplineLabel8, KeyLevel.SplineMacro8)
                SplineMenu.Item(SplineMenu.Count - 1).Enable = tstatus <> KeyLevel.SplineDisabled8
                SplineMenu.AddMenuItem(SplineMenu.Count, KeyLevel.SplineLabel9, KeyLevel.SplineMacro9)
                SplineMenu.Item(SplineMenu.Count - 1).Enable = tstatus <> KeyLevel.SplineDisabled9
                SplineMenu.AddMenuItem(SplineMenu.Count, KeyLevel.SplineLabel10, KeyLevel.SplineMacro10)
                SplineMenu.Item(SplineMenu.Count - 1).Enable = tstatus <> KeyLevel.SplineDisabled10

                TOOLSMenu1.AddSeparator(TOOLSMenu1.Count)
                TOOLSMenu1.AddMenuItem(TOOLSMenu1.Count, KeyLevel.ToolsLabel19, KeyLevel.ToolsMacro19)
                TOOLSMenu1.Item(TOOLSMenu1.Count - 1).Enable = tstatus <> KeyLevel.ToolsDisabled19

                ' The main item and the sub menu after it set only HelpString, not Enable, so
                ' tstatus never disables them.
                oMenu.AddSeparator(oMenu.Count)
                oMenu.AddMenuItem(oMenu.Count, KeyLevel.MainLabel1, KeyLevel.MainMacro1)
                oMenu.Item(oMenu.Count - 1).HelpString = KeyLevel.MainHelp1
                oMenu.AddSeparator(oMenu.Count)

                Dim SubMenu As AcadPopupMenu = oMenu.AddSubMenu(oMenu.Count, KeyLevel.SubMenuName)

                SubMenu.AddMenuItem(SubMenu.Count, KeyLevel.SubMenuLabel1, KeyLevel.SubMenuMacro1)
                SubMenu.Item(SubMenu.Count - 1).HelpString = KeyLevel.SubMenuHelp1

                SubMenu.AddSeparator(SubMenu.Count)

                SubMenu.AddMenuItem(SubMenu.Count, KeyLevel.SubMenuLabel2, KeyLevel.SubMenuMacro2)
                SubMenu.Item(SubMenu.Count - 1).HelpString = KeyLevel.SubMenuHelp2
                SubMenu.AddMenuItem(SubMenu.Count, KeyLevel.SubMenuLabel3, KeyLevel.SubMenuMacro3)
                SubMenu.Item(SubMenu.Count - 1).HelpString = KeyLevel.SubMenuHelp3
                SubMenu.AddMenuItem(SubMenu.Count, KeyLevel.SubMenuLabel4, KeyLevel.SubMenuMacro4)
                SubMenu.Item(SubMenu.Count - 1).HelpString = KeyLevel.SubMenuHelp4
                SubMenu.AddSeparator(SubMenu.Count)

                SubMenu.AddMenuItem(SubMenu.Count, KeyLevel.SubMenuLabel5, KeyLevel.SubMenuMacro5)
                SubMenu.Item(SubMenu.Count - 1).HelpString = KeyLevel.SubMenuHelp5

                Dim AboutSubMenu As AcadPopupMenu = oMenu.AddSubMenu(oMenu.Count, KeyLevel.AboutMenuName)

                ' The About entries show the licence values as disabled labels. Their macro is a
                ' single space, and because they are disabled they cannot be run. The status, key,
                ' expiry and version text is fixed when the menu is built, and a later rebuild is
                ' needed to change it.
                AboutSubMenu.AddMenuItem(AboutSubMenu.Count, KeyLevel.AboutStatusLabel + ProductStatus, " ")
                AboutSubMenu.Item(AboutSubMenu.Count - 1).Enable = False
                AboutSubMenu.Item(AboutSubMenu.Count - 1).HelpString = KeyLevel.AboutStatusHelp

                AboutSubMenu.AddSeparator(AboutSubMenu.Count)

                AboutSubMenu.AddMenuItem(AboutSubMenu.Count, KeyLevel.AboutKeyLabel + ProductKey, " ")
                AboutSubMenu.Item(AboutSubMenu.Count - 1).Enable = False
                AboutSubMenu.Item(AboutSubMenu.Count - 1).HelpString = KeyLevel.AboutKeyHelp

                ' The expiry label starts with the status label, for example "Maintenance" or
                ' "Trial", followed by the label constant and the expiry text.
                AboutSubMenu.AddMenuItem(AboutSubMenu.Count, ProductStatusLab + KeyLevel.AboutExpiryLabel + SubExpiry, " ")
                AboutSubMenu.Item(AboutSubMenu.Count - 1).Enable = False
                AboutSubMenu.Item(AboutSubMenu.Count - 1).HelpString = KeyLevel.AboutExpiryHelp

                AboutSubMenu.AddMenuItem(AboutSubMenu.Count, KeyLevel.AboutVersionLabel + DllVersion, KeyLevel.AboutVersionMacro)
                AboutSubMenu.Item(AboutSubMenu.Count - 1).Enable = False
                AboutSubMenu.Item(AboutSubMenu.Count - 1).HelpString = KeyLevel.AboutVersionHelp

                AboutSubMenu.AddSeparator(AboutSubMenu.Count)

                AboutSubMenu.AddMenuItem(AboutSubMenu.Count, KeyLevel.AboutLabel1, KeyLevel.AboutMacro1)
                AboutSubMenu.Item(AboutSubMenu.Count - 1).Enable = tstatus <> KeyLevel.AboutDisabled1
                AboutSubMenu.Item(AboutSubMenu.Count - 1).HelpString = KeyLevel.AboutHelp1

                ' Puts the finished popup on the bar at the position found above, either after the
                ' tagged entry or at the end.
                oMenu.InsertInMenuBar(menuPosition)
            Else
                ' The popup was already on the bar, so nothing is rebuilt. A prompt is printed on
                ' the command line of the active document.
                Dim doc As AcadDocument = acadApp.ActiveDocument
                doc.Utility.Prompt(KeyLevel.MenuLoadedPrompt)
            End If
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Command that rebuilds the menu from the values AddTBMenu last stored. If the stored values
    ''' are Nothing, the About labels are built without them.
    ''' </summary>
    <CommandMethod("PXC_TBAM")> _
    Public Shared Sub TBMenuCom()

        AddTBMenuCom(sProductStatus, sProductStatusLab, sProductKey, sSubExpiry, sDllExpiry, sDllVersion)

    End Sub

    ''' <summary>
    ''' LISP entry point. Its arguments are ignored, and it runs the same rebuild as the command.
    ''' </summary>
    <LispFunction("VALNOLIN_TBAM")> _
    Public Sub TBMenuCom(ByVal args As ResultBuffer)

        TBMenuCom()

    End Sub

    ''' <summary>
    ''' First casts the in-process application object to the COM type. If that throws, it tries to
    ''' create a new COM application. If both fail it returns Nothing, which the caller has to
    ''' handle.
    ''' </summary>
    Public Shared Function GetOrCreateAcadInstance() As AcadApplication

        Dim acadApp As AcadApplication = Nothing
        Try
            acadApp = CType(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication, AcadApplication)
        Catch
            Try
                acadApp = New AcadApplication()
            Catch
            End Try
        End Try
        Return acadApp
    End Function

#End Region

#Region "Add workspaces"

    ''' <summary>
    ''' Creates a named workspace in the main CUI file, saves and reloads the menu, and makes the
    ''' new workspace current. An empty or cancelled prompt does nothing. Errors before the prompt
    ''' are swallowed without a message.
    ''' </summary>
    <CommandMethod("PXC_AWS")> _
    Public Sub addws()

        Try

            ' MENUNAME has no extension. For example, on version "2010" a name ending in acad
            ' becomes acad.cuix, and on "2008" it becomes acad.cui.
            Dim menuName As String = Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("MENUNAME")
            Dim cuiextens As String = Nothing
            If StartApp.acadVersion = "2007" Or StartApp.acadVersion = "2008" Or StartApp.acadVersion = "2009" Then
                cuiextens = ".cui"
            Else
                cuiextens = ".cuix"
            End If

            menuName += cuiextens

            ' Without the file, CustomizationSection cannot be opened. The user is told, and the
            ' command stops.
            If Not File.Exists(menuName) Then
                Autodesk.AutoCAD.ApplicationServices.Application.ShowAlertDialog(vbLf & "Can't find menu file. " & vbLf & menuName)
                Return
            End If
            Dim cui As New CustomizationSection(menuName)

            Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor

            Dim result As PromptResult = ed.GetString(vbLf & "Enter name of workspace to create <exit>: ")


            Dim newWorkspaceName As String
            Try
                If PromptStatus.OK = result.Status AndAlso result.StringResult <> "" Then
                    newWorkspaceName = result.StringResult

                    ' IndexOfWorkspaceName returns -1 for a name that is not present. Only a new
                    ' name creates a workspace, and a duplicate name only prints a message.
                    If -1 = cui.Workspaces.IndexOfWorkspaceName(newWorkspaceName) Then
                        Dim newWorkspace As New Workspace(cui, newWorkspaceName)
                        ' The file is saved before saveCui reloads the menu, so the reload
                        ' includes the new workspace and setting WSCURRENT can find it.
                        cui.Save()
                        saveCui()
                        Autodesk.AutoCAD.ApplicationServices.Application.SetSystemVariable("WSCURRENT", newWorkspaceName)
                        ' When RIBBONSTATE reads 1 after the switch, a ribbon close command is
                        ' queued on the active document.
                        If CShort(Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("RIBBONSTATE")) = 1 Then
                            Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.SendStringToExecute(".ribbonclose ", True, False, False)
                        End If
                    Else
                        ed.WriteMessage("A workspace with this name already exists")
                    End If
                End If
            Catch ex As System.Exception
                ed.WriteMessage("Exception: {0}", ex.Message)
            End Try
        Catch ex As System.Exception
        End Try

    End Sub


    <LispFunction("PXC_AWS")> _
    Public Sub addws(ByVal args As ResultBuffer)
        addws()
    End Sub
#End Region

#Region "Remove workspaces"

    ''' <summary>
    ''' Deletes a named workspace from the main CUI file, then saves and reloads. An empty or
    ''' cancelled prompt does nothing, and an unknown name only prints a message.
    ''' </summary>
    <CommandMethod("PXC_DWS")> _
    Public Sub remws()

        Try

            Dim menuName As String = Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("MENUNAME")


            Dim cuiextens As String = Nothing
            If StartApp.acadVersion = "2007" Or StartApp.acadVersion = "2008" Or StartApp.acadVersion = "2009" Then
                cuiextens = ".cui"
            Else
                cuiextens = ".cuix"
            End If

            menuName += cuiextens

            If Not File.Exists(menuName) Then
                Autodesk.AutoCAD.ApplicationServices.Application.ShowAlertDialog(vbLf & "Can't find menu file. " & vbLf & menuName)
                Return
            End If
            Dim cui As New CustomizationSection(menuName)

            Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor

            Dim result As PromptResult = ed.GetString(vbLf & "Enter name of workspace to remove <exit>: ")


            Dim workspaceName As String
            If PromptStatus.OK = result.Status AndAlso result.StringResult <> "" Then
                workspaceName = result.StringResult

                If -1 <> cui.Workspaces.IndexOfWorkspaceName(workspaceName) Then
                    ' The deletion is saved to disk first, because saveCui opens the file again
                    ' from disk before reloading.
                    cui.deleteWorkspace(workspaceName)
                    cui.Save()
                    saveCui()
                Else
                    ed.WriteMessage("No workspace exists with this name")
                End If
            End If
        Catch ex As System.Exception
            Message(ex)
        End Try

    End Sub


    <LispFunction("PXC_DWS")> _
    Public Sub remws(ByVal args As ResultBuffer)
        remws()
    End Sub

#End Region

#Region "save workspace"

    ''' <summary>
    ''' Saves the current workspace layout over the workspace of the same name, but only when that
    ''' name exists in the main CUI file. Otherwise it prints a message and changes nothing.
    ''' </summary>
    <CommandMethod("pxc_sws")> _
    Public Sub savews()

        Try
            Dim currentWorkspaceName As String = Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("WSCURRENT")
            Dim menuName As String = Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("MENUNAME")

            Dim cuiextens As String = Nothing
            If StartApp.acadVersion = "2007" Or StartApp.acadVersion = "2008" Or StartApp.acadVersion = "2009" Then
                cuiextens = ".cui"
            Else
                cuiextens = ".cuix"
            End If

            menuName += cuiextens

            If Not File.Exists(menuName) Then
                Autodesk.AutoCAD.ApplicationServices.Application.ShowAlertDialog(vbLf & "Can't find menu file. " & vbLf & menuName)
                Return
            End If
            Dim cui As New CustomizationSection(menuName)

            Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor

            If -1 <> cui.Workspaces.IndexOfWorkspaceName(currentWorkspaceName) Then
                ' The command name, the workspace name and "y" are passed as one array, so the
                ' command runs with the name and then "y" as its inputs.
                Dim commandArgs(2) As Object
                commandArgs(0) = ".-wssave"
                commandArgs(1) = currentWorkspaceName
                commandArgs(2) = "y"
                CommandLine.Command(commandArgs)
            Else
                ed.WriteMessage("No workspace exists with this name")
            End If

        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    <LispFunction("pxc_sws")> _
    Public Sub savews(ByVal args As ResultBuffer)
        savews()

    End Sub


#End Region

#Region "save cui"

    ''' <summary>
    ''' Saves the current workspace first, then saves every modified CUI section, then unloads and
    ''' reloads the main menu by its base name. The current workspace is set again at the end, after
    ''' the reload.
    ''' </summary>
    <CommandMethod("PXC_SCUI")> _
    Public Sub saveCui()

        savews()

        Dim currentWorkspaceName As String = Nothing
        Dim cuiFileName As String = Nothing
        Dim enterpriseCUI As CustomizationSection = Nothing

        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = acDoc.Editor

        ' The workspace name is read before the reload, so it can be restored at the end.
        currentWorkspaceName = Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("WSCURRENT")
        cuiFileName = Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("MENUNAME")

        Dim cuiextens As String = Nothing
        If StartApp.acadVersion = "2007" Or StartApp.acadVersion = "2008" Or StartApp.acadVersion = "2009" Then
            cuiextens = ".cui"
        Else
            cuiextens = ".cuix"
        End If

        cuiFileName += cuiextens

        If Not File.Exists(cuiFileName) Then
            Autodesk.AutoCAD.ApplicationServices.Application.ShowAlertDialog(vbLf & "Can't find menu file. " & vbLf & cuiFileName)
            Return
        End If
        Dim cui As New CustomizationSection(cuiFileName)


        'work out if there is an enterprise menu
        Dim enterpriseFile As String
        Dim isEnterprise As Boolean
        enterpriseFile = Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("ENTERPRISEMENU")
        ' An ENTERPRISEMENU value of "." is treated as no enterprise file. Any other value is
        ' opened as a section.
        If enterpriseFile.Equals(".") Then
            isEnterprise = False
        Else
            enterpriseCUI = New CustomizationSection(enterpriseFile)
            isEnterprise = True
        End If

        ' The array has one slot for each listed partial file, but only files that exist are
        ' loaded. They are packed from slot 0, so i ends as the number of filled slots. For
        ' example, with 3 listed files and the second missing, slots 0 and 1 are filled and slot 2
        ' stays Nothing.
        Dim partialCUIs As CustomizationSection() = New CustomizationSection(cui.PartialCuiFiles.Count - 1) {}
        Dim i As Integer = 0
        For Each pcuiFile As String In cui.PartialCuiFiles
            If File.Exists(pcuiFile) Then
                partialCUIs(i) = New CustomizationSection(pcuiFile)
                i += 1
            Else
                Continue For
            End If
        Next

        Dim partialCUICount As Integer = i

        If cui.IsModified Then
            cui.Save()
        End If

        Dim j As Integer
        ' The loop stops at the filled count, so empty trailing slots are never read. With no
        ' partial files the array is empty and the loop does not run.
        For j = 0 To partialCUICount - 1
            If partialCUIs(j).IsModified Then
                partialCUIs(j).Save()
            End If
        Next j

        ' AndAlso keeps enterpriseCUI, which is Nothing when there is no enterprise file, from
        ' being read.
        If isEnterprise AndAlso enterpriseCUI.IsModified Then
            enterpriseCUI.Save()
        End If

        ' CUIUNLOAD and MENU both take the base name without path or extension.
        Dim strMenuName As String = cui.CUIFileBaseName

        Dim cmdEcho As Object = Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("CMDECHO")
        Dim fileDia As Object = Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("FILEDIA")

        ' FILEDIA 0 makes MENU take the file name from the command line instead of opening a file
        ' dialog. CMDECHO 0 keeps both commands off the command line. Both old values are put back
        ' after the reload, also when it fails.
        Autodesk.AutoCAD.ApplicationServices.Application.SetSystemVariable("CMDECHO", 0)
        Autodesk.AutoCAD.ApplicationServices.Application.SetSystemVariable("FILEDIA", 0)

        Try
            ' Define result buffer for command 
            Dim result As New ResultBuffer()
            ' The first buffer runs CUIUNLOAD on the menu, and the second loads it again with
            ' MENU. The unload has to come first. Each buffer is disposed after its native call
            ' has returned.
            result.Add(New TypedValue(LispDataType.Text, "_CUIUNLOAD"))
            result.Add(New TypedValue(LispDataType.Text, strMenuName))
            acedCmd(result.UnmanagedObject)
            result.Dispose()

            result = New ResultBuffer()
            result.Add(New TypedValue(LispDataType.Text, "_menu"))
            result.Add(New TypedValue(LispDataType.Text, strMenuName))
            acedCmd(result.UnmanagedObject)
            result.Dispose()
        Finally
            Autodesk.AutoCAD.ApplicationServices.Application.SetSystemVariable("CMDECHO", cmdEcho)
            Autodesk.AutoCAD.ApplicationServices.Application.SetSystemVariable("FILEDIA", fileDia)
        End Try

        ' The reload can change the current workspace, so the name saved before the reload is set
        ' again here.
        Autodesk.AutoCAD.ApplicationServices.Application.SetSystemVariable("WSCURRENT", currentWorkspaceName)

    End Sub


    <LispFunction("PXC_SCUI")> _
    Public Sub saveCui(ByVal args As ResultBuffer)
        saveCui()
    End Sub


    ''' <summary>
    ''' Gets the running application through its registered ProgID and prints a prompt. It has no
    ''' handler, so a failure to find the running object propagates to the caller.
    ''' </summary>
    Public Shared Sub Hello()

        Dim acadApp As AcadApplication = CType(Marshal.GetActiveObject(KeyLevel.AcadProgId), AcadApplication)

        Dim doc As AcadDocument = acadApp.ActiveDocument
        doc.Utility.Prompt(KeyLevel.HelloPrompt)
    End Sub

#End Region

#Region "common"

    ''' <summary>
    ''' Shows the full exception text, including type and stack trace, in an error box. If showing
    ''' the box throws, that exception is swallowed, so callers in catch blocks never get a second
    ''' exception.
    ''' </summary>
    Public Shared Sub Message(ByVal ex As System.Exception)
        Try
            System.Windows.Forms.MessageBox.Show(ex.ToString, KeyLevel.ErrorCaption, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        Catch
        End Try
    End Sub
#End Region

End Class
