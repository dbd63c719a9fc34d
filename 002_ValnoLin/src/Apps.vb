' These are license gates for an AutoCAD plug-in, built on calls into the Copym licensing wrapper
' and two shared status strings. LicCheck and the PXC_TBLICW command run the same sequence: hash a
' companion file and compare it with a stored hex string, compare the developer ID and product
' code read from the license, then ask Copym.CM_CheckProtection whether the license holds. A
' failed check records a code in status or tstatus and then calls ExpireLicense, which throws, so
' callers must let that exception end the work. Command handlers catch exceptions and pass them to
' Message, which hides a few before showing a dialog. Expiry values from Copym are Unix-epoch
' seconds, turned into dates by adding them to the epoch start.
Imports Autodesk
Imports Microsoft
Imports System.Security
Imports System.Security.Permissions
Imports System.Windows.Forms
Imports Application = Autodesk.AutoCAD.ApplicationServices.Application

Public Class Apps

    Const moduleName As String = "PxCadmsg.dll"
    Const productKey As String = "OQ"
    Const productCode As String = "VALNOLIN-001"
    ''' <summary>
    ''' Compared, case-insensitively, with the developer ID read from the license and also with the
    ''' MD5 hex digest of the companion file in CheckFile, so both must match this one string.
    ''' </summary>
    Const developerId As String = "2f96bffbc27c5b9fabcbfd4e0cb8a989"
    Public Shared compDate As Date = New Date(2010, 6, 1)
    ''' <summary>
    ''' Holds the outcome code of the most recent check. Each check overwrites it, so a later
    ''' passing check replaces an earlier failure code with goodResult. CheckLicense reads it
    ''' together with tstatus.
    ''' </summary>
    Public Shared status As String = ""
    ''' <summary>
    ''' Set to valid or expired by the protection checks. LicCheck skips the Copym protection call
    ''' once this holds valid, so a success is remembered for the rest of the session.
    ''' </summary>
    Public Shared tstatus As String = ""
    ''' <summary>
    ''' Opened with Process.Start, which hands it to the default browser, when the user answers Yes
    ''' to an upgrade prompt.
    ''' </summary>
    Public Shared toolboxUrl As String = "http://www.calvorix.example/?page_id=350"

    '   get the end date that would restrict the dll from running
    Public Shared Sub finddll()
        Dim todayDt As Date = Date.Now
        Dim endDate As Date = StartApp.dllenddt

        ' Once the current time passes StartApp.dllenddt, the user is offered the download page.
        ' ExpireLicense then throws whatever the answer was, so a Yes does not let execution go
        ' on.
        If (todayDt > endDate) Then
            status = "exp"
            If DialogResult.Yes = MessageBox.Show("You are using an old version of ValnoLin. The released date of this version is 1 February 2010, which is 7 weeks ago. Click YES to go to our support site to download an updated version.", _
                "Upgrade", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                System.Diagnostics.Process.Start(toolboxUrl)
            End If
            ExpireLicense("This version has an end date of 1 February 2010. You are going to stop using it now. Use PXC_TBLICW instead to check your updated license then please update your ValnoLin to the latest version.")
        End If

    End Sub

    ''' <summary>
    ''' Prints the expiry date with a trial or non-trial label on the active document's command
    ''' line. An expiry output of 86400 prints the epoch start plus one day, and an output left at 0
    ''' prints the epoch start itself.
    ''' </summary>
    Public Shared Sub ReturnDemoExpiryDate()
        Dim expiryDate As Integer = 0
        Dim returnValue As Integer = Copym.CM_GetExpiryDate(expiryDate)
        Dim cp_start As New DateTime(1970, 1, 1)
        Dim now As DateTime = DateTime.Now
        Dim cp_current As DateTime = cp_start.AddSeconds(expiryDate)
        Dim returnValue2 As Integer = 0
        returnValue = Copym.CM_IsItTrial(returnValue2)
        ' CM_IsItTrial reports through its output integer. Any nonzero value counts as True here
        ' and picks the trial wording.
        If returnValue2 Then
            Dim editor = Application.DocumentManager.MdiActiveDocument.Editor
            editor.WriteMessage("This is a Trial License and its expiry date is: " + cp_current.ToString)
        Else
            Dim editor = Application.DocumentManager.MdiActiveDocument.Editor
            editor.WriteMessage("This is NOT a Trial License and its expiry date is: " + cp_current.ToString)
        End If
    End Sub

#Region "REPLACEMENT CODE FOR APPTIME"

    ''' <summary>
    ''' Whole days until the license expiry, found by subtracting now from the epoch-based date.
    ''' TimeSpan.Days truncates toward zero, so 13.9 days gives 13 and a license that expired half a
    ''' day ago gives 0, not -1.
    ''' </summary>
    Public Shared Function ReturnDaysToExpire() As Integer
        Dim expiryDate As Integer = 0
        Dim returnValue As Integer = Copym.CM_GetExpiryDate(expiryDate)
        Dim cp_start As New DateTime(1970, 1, 1)
        Dim now As DateTime = DateTime.Now
        Dim cp_current As DateTime = cp_start.AddSeconds(expiryDate)
        Dim tte As TimeSpan = cp_current - now
        ReturnDaysToExpire = tte.Days
        Return ReturnDaysToExpire
    End Function

    ''' <summary>
    ''' Same day count, measured against StartApp.dllenddt instead of the license. Past that date
    ''' the result is negative or zero.
    ''' </summary>
    Public Shared Function ReturnDaysDllExpire() As Integer
        Dim endDate As Date = StartApp.dllenddt
        Dim cp_current As DateTime = DateTime.Now
        Dim tte As TimeSpan = endDate - cp_current
        ReturnDaysDllExpire = tte.Days
        Return ReturnDaysDllExpire
    End Function

    ''' <summary>
    ''' Offers an upgrade when fewer than 14 whole days remain before StartApp.dllenddt. Negative
    ''' counts also pass the test, so after that date the prompt shows a negative number. A count of
    ''' 1 reads "1 day", and 5 reads "5 days".
    ''' </summary>
    Public Shared Sub Dllworth()
        Try
            Dim expireDays As Integer = ReturnDaysDllExpire()
            If expireDays < 14 Then
                Dim msg As String = String.Concat("ValnoLin dll will upgrade to newer version in ", expireDays, If(expireDays = 1, " day", " days"), ". Do you want to update it now?")
                If DialogResult.Yes = MessageBox.Show(msg, "Upgrade" _
                                                            , MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                    System.Diagnostics.Process.Start(toolboxUrl)
                End If
            End If
        Catch ex As Exception
            ' Let someone know something went wrong
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Throws a plain System.Exception carrying the text. No statement after a call to it in the
    ''' same method is reached. The text reaches the user only if a catcher such as Message shows
    ''' it.
    ''' </summary>
    Public Shared Sub ExpireLicense(ByVal textString As String)
        Throw New System.Exception(textString)
    End Sub

    ''' <summary>
    ''' Throws when either status field holds noLicense. The noFile comparison matches only that
    ''' exact casing and leads to no action.
    ''' </summary>
    Public Shared Sub CheckLicense()
        Dim editor = Application.DocumentManager.MdiActiveDocument.Editor

        If (status = "noLicense" OrElse tstatus = "noLicense") Then
            ExpireLicense("No valid license was detected on this computer. This is either because CalvoRix ValnoLin stopped working after 4 February 2010 or that this version has not been released yet. Please use PXC_TBLICW to check if a new version is released. ")
        ElseIf (status = "noFile" OrElse tstatus = "noFile") Then
            'check result of checking files
        End If

    End Sub

    ''' <summary>
    ''' Behaves exactly like ExpireLicense: the text becomes the message of a thrown
    ''' System.Exception.
    ''' </summary>
    Public Shared Sub LogTime(ByVal textString As String)
        Throw New System.Exception(textString)
    End Sub

    ''' <summary>
    ''' Splits the 32-bit feature word from CM_GetFeatures into its four bytes, in BitConverter's
    ''' machine byte order, and derives a day count. Bytes 10, 5, 20, 15 give (10 \ 5) * 20 - 15 =
    ''' 25. That lies in 1 to 29, so nothing is thrown. Any other count, or a zero feature word,
    ''' sets status and throws through LogTime. A zero second byte makes the integer division throw
    ''' DivideByZeroException.
    ''' </summary>
    Public Shared Sub AppTimeold()
        Dim editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim Features As Integer = 0
        Dim i As Integer
        Dim type1 As Integer
        Dim type2 As Integer
        Dim Duration As Integer
        Dim remainDay As Integer
        Dim returnID(3) As Byte

        Dim returnValue As Integer = Copym.CM_GetFeatures(Features)
        If (Features <> 0) Then

            returnID = BitConverter.GetBytes(Features)
            i = BitConverter.ToInt32(returnID, 0)
            Dim returnValueString As String = BitConverter.ToString(returnID)
            type1 = Convert.ToInt32(returnID.GetValue(0))
            type2 = Convert.ToInt32(returnID.GetValue(1))
            Duration = Convert.ToInt32(returnID.GetValue(2))
            remainDay = Convert.ToInt32(returnID.GetValue(3))
            ' Uses integer division, so the first two bytes 7 and 2 give 3 before the
            ' multiplication.
            remainDay = (type1 \ type2) * Duration - remainDay
        End If

        If (Features <> 0) Then
            If (remainDay < 30 AndAlso remainDay > 0) Then
            Else
                status = "outapptime"
                LogTime("Unable to read Features")
            End If
        Else
            status = "noapptime"
            LogTime("Unable to read Features")
        End If

    End Sub

    ''' <summary>
    ''' Runs CM_CheckProtectionAlg1 with a fixed four-value vector. It passes only when the call
    ''' returns 0 and result comes back as exactly 29. In every other case it shows an error box,
    ''' sets status to noLicense and throws through LogTime.
    ''' </summary>
    Public Shared Sub talked()
        Dim vectorString(0 To 3) As Integer
        Dim result As Integer = 0
        vectorString(0) = 120
        vectorString(1) = 10
        vectorString(2) = 21
        vectorString(3) = 223
        Dim returnValue As Integer = Copym.CM_CheckProtectionAlg1(0, vectorString, result)
        ' The integer return code is used as a Boolean here, so any nonzero code takes this
        ' branch, as does any result other than 29.
        If returnValue OrElse (result <> 29) Then
            MessageBox.Show("An error has occurred. Please retry or reboot your computer then call support for ValnoLin Dodo's Toolbox.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            status = "noLicense"
            LogTime("Unable to use result")
        End If

        If (result <> 0) Then
            If (result < 30 AndAlso result > 0) Then
            Else
                status = "outResult"
                LogTime("Unable to read Features")
            End If
        Else
            status = "noResult"
            LogTime("Unable to read Features")
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Runs the file, developer ID and product code checks, each of which throws on failure, before
    ''' looking at the license itself. The Copym protection call runs only while tstatus is not
    ''' valid and more days remain than the threshold: 4 when CM_IsItTrial returns 1, otherwise 14.
    ''' A trial with 3 days left therefore skips the call.
    ''' </summary>
    Public Shared Sub LicCheck()
        Dim editor = Application.DocumentManager.MdiActiveDocument.Editor
        CheckFile("PxCadmsg.dll")
        CheckDeveloperId()
        CheckProductCode()
        'check if expired or not
        Dim returnValue As Integer
        Dim type As Integer
        returnValue = Copym.CM_IsItTrial(type)
        ' And does not short-circuit, so ReturnDaysToExpire is evaluated even when tstatus is
        ' already valid.
        If (tstatus <> "valid") And (ReturnDaysToExpire > If(type = 1, 4, 14)) Then
            returnValue = Copym.CM_CheckProtection(0)
            If (returnValue <> 0) Then
                Application.ShowAlertDialog("Starting to check your license again as an update is detected.")
                ' The first failure leads to a second call with argument 1. If that second call
                ' returns 0, tstatus is left unchanged rather than set to valid, so the next
                ' LicCheck repeats the whole check.
                returnValue = Copym.CM_CheckProtection(1)
                If (returnValue <> 0) Then
                    tstatus = "expired"
                    Application.ShowAlertDialog(Copym.ErrorText(returnValue))
                    Application.ShowAlertDialog("Your license has now expired, do you want an update? you need to call MasterKey to get your updated license")
                    ExpireLicense("No valid license was detected on this computer. This is either because CalvoRix ValnoLin stopped working after 04 Feb 2010 or that this version has not been released yet. Please use PXC_TBLICW to check if a new version is released.")
                    Exit Sub
                End If
            Else
                tstatus = "valid"
            End If
        End If
    End Sub

#Region "Return Functions for about dialog"

    ''' <summary>
    ''' Forces the protection call with argument 1 whatever tstatus holds. Codes 809 and 909 get one
    ''' explanation, codes 985 and 13 get no dialog, and every other nonzero code gets the generic
    ''' dialog. In each failing case both status fields become expired. Exceptions thrown by the
    ''' three earlier checks are caught below and shown through Message.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("PXC_TBLICW")> _
    Public Shared Sub LicCheckForceWebCheck()
        Try
            CheckFile("PxCadmsg.dll")
            CheckDeveloperId()
            CheckProductCode()
            'check if expired or not
            Dim returnValue As Integer
            returnValue = Copym.CM_CheckProtection(1)
            If (returnValue <> 0) Then
                status = "expired"
                tstatus = "expired"
                If (returnValue <> 0) Then
                    status = "expired"
                    tstatus = "expired"
                    If returnValue = 809 OrElse returnValue = 909 Then
                        Application.ShowAlertDialog("There are two reasons for you getting this message: one is that the License Key you have is a trial version which is now expired. The other is that this version is not available now. Water demand after 1 July 2010 will be allowed to use to develop final demand and supply model. So you may need to activate the new version as soon as possible. The detail error returned is: " _
                                                    + Copym.ErrorText(returnValue) + ". This licence will no longer work, try activating ValnoLin, if that does not work reinstall the latest version.")
                    ElseIf returnValue = 985 OrElse returnValue = 13 Then
                    Else
                        Application.ShowAlertDialog("There is an error with your license: " + Copym.ErrorText(returnValue) + ". It is likely your license has expired. If the error remains, restart you computer then try activating ValnoLin, otherwise reinstall the latest version. If you are still having problems, have your Licence Key and Activation code ready and log a support ticket with CalvoRix support by emailing support.calvorix.example.")
                    End If
                End If
            Else
                ' if return value = 0, show the end date
                Dim editor = Application.DocumentManager.MdiActiveDocument.Editor
                ' Prints the expiry before the fields are set to valid. ReturnDate catches its own
                ' exceptions, so a failure there does not stop the two assignments.
                ReturnDate()
                status = "valid"
                tstatus = "valid"
            End If
        Catch ex As Exception
            ' Let someone know something went wrong
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Prints the expiry date. For a trial, meaning any nonzero CM_IsItTrial output, the date comes
    ''' from the epoch seconds. For a non-trial license whose sData.licType is 3, sData.expiryDate
    ''' is printed instead.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("PXC_TBLICSE")> _
    Public Shared Sub ReturnDate()
        Try
            Dim returnValue As Integer = 0
            Copym.CM_GetExpiryDate(returnValue)
            Dim editor = Application.DocumentManager.MdiActiveDocument.Editor
            Dim cp_start As Date = New Date(1970, 1, 1)
            Dim now As Date = Date.Now
            Dim cp_current As Date = cp_start.AddSeconds(returnValue)
            Dim v As Integer = 0
            Copym.CM_IsItTrial(v)

            If (v <> 0) Then
                editor.WriteMessage("Your License expires on: " + cp_current.ToString)
            Else
                If (sData.licType = 3) Then
                    editor.WriteMessage("Your License expires on: " + sData.expiryDate.ToString)
                Else
                    editor.WriteMessage("Your License expires on: " + cp_current.ToString)
                End If

            End If
        Catch ex As Exception
            ' Let someone know something went wrong
            Message(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Only an output of exactly 1 is reported as a trial here, while ReturnDate treats any nonzero
    ''' output as a trial. A non-trial license is then described by sData.licType, where 3 gives the
    ''' hourly wording.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("PXC_TBLICT")> _
    Public Shared Sub ReturnLicenseType()
        Try
            Dim v As Integer = 0
            Copym.CM_IsItTrial(v)
            Dim editor = Application.DocumentManager.MdiActiveDocument.Editor

            If (v = 1) Then
                editor.WriteMessage("You have a free Trial License that no longer expires.")
            Else
                If (sData.licType = 3) Then
                    editor.WriteMessage("You have an hourly license which only adds the elapse time to your computation time.")
                Else
                    editor.WriteMessage("You have a complete and full license that has a fixed expiry date")
                End If
            End If
        Catch ex As Exception
            ' Let someone know something went wrong
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copym fills the StringBuilder, whose capacity is set to 30 beforehand. The text is printed
    ''' as it comes back, and the return code is not shown.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("PXC_TBLICK")> _
    Public Shared Sub ReturnProductKey()
        Try
            Dim stringb As New System.Text.StringBuilder
            stringb.Capacity = 30
            Dim returnValue As Integer = Copym.CM_GetProductKeyA(stringb)
            Dim editor = Application.DocumentManager.MdiActiveDocument.Editor
            editor.WriteMessage("The product key associated with this license is : " + stringb.ToString)
        Catch ex As Exception
            ' Let someone know something went wrong
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Like CheckDeveloperId, but on success it also prints the ID. On a mismatch the alert
    ''' includes ErrorText for the CM_GetDid return code. The exception from ExpireLicense is caught
    ''' by this method's own Catch and shown through Message, so the command ends with a dialog.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("PXC_TBLICID")> _
    Public Shared Sub ReturnDeveloperId()
        Try
            Dim stringb As New System.Text.StringBuilder
            stringb.Capacity = 6
            Dim returnValue As Integer = Copym.CM_GetDid(stringb)
            If (stringb.ToString.ToUpper = ValnoLin.Apps.developerId.ToUpper) Then
                Dim editor = Application.DocumentManager.MdiActiveDocument.Editor
                status = "goodResult"
                editor.WriteMessage("The Developer Id associated with this license is :" + stringb.ToString)
            Else
                Dim editor = Application.DocumentManager.MdiActiveDocument.Editor
                status = "wrongDid"
                Application.ShowAlertDialog("Your License is invalid : " + Copym.ErrorText(returnValue) + ". So you need to get a new license to continue using this software.")
                ExpireLicense("No valid license was detected on this computer as the License Key has invalid developer ID. This is either because CalvoRix ValnoLin stopped working after 04 Feb 2010 or that this version has not been released yet. Please use PXC_TBLICW to check if a new version is released.")
            End If
        Catch ex As Exception
            ' Let someone know something went wrong
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Has no Catch, so the exception from ExpireLicense on a mismatch rises to the caller:
    ''' LicCheck, or PXC_TBLICW, which catches it.
    ''' </summary>
    Public Shared Sub CheckDeveloperId()
        Dim stringb As New System.Text.StringBuilder
        stringb.Capacity = 6
        Dim returnValue As Integer = Copym.CM_GetDid(stringb)
        If (stringb.ToString.ToUpper = ValnoLin.Apps.developerId.ToUpper) Then
            status = "goodResult"
        Else
            Dim editor = Application.DocumentManager.MdiActiveDocument.Editor
            status = "wrongDid"
            Application.ShowAlertDialog("The Developer Id on the License is invalid.")
            ExpireLicense("No valid license was detected on this computer as the License Key has invalid developer ID. This is either because CalvoRix ValnoLin stopped working after 04 Feb 2010 or that this version has not been released yet. Please use PXC_TBLICW to check if a new version is released.")
        End If
    End Sub

    ''' <summary>
    ''' Reads the product code into a 30-character buffer and compares it with productCode
    ''' case-insensitively. On a mismatch it sets wrongCode, alerts and throws.
    ''' </summary>
    Public Shared Sub CheckProductCode()
        Dim stringb As New System.Text.StringBuilder
        stringb.Capacity = 30
        Dim returnValue As Integer = Copym.CM_GetProductCode(stringb)
        If (stringb.ToString.ToUpper = ValnoLin.Apps.productCode.ToUpper) Then
            status = "goodResult"
        Else
            Dim editor = Application.DocumentManager.MdiActiveDocument.Editor
            status = "wrongCode"
            Application.ShowAlertDialog("The Product Code on the License is invalid.")
            ExpireLicense("No valid license was detected on this computer as the License Key has invalid product code. This is either because CalvoRix ValnoLin stopped working after 04 Feb 2010 or that this version has not been released yet. Please use PXC_TBLICW to check if a new version is released.")
        End If
    End Sub

    ''' <summary>
    ''' Writes a bare line feed, so later command-line output starts on a new line.
    ''' </summary>
    Public Shared Sub ImputBlankLine()
        Dim editor = Application.DocumentManager.MdiActiveDocument.Editor
        editor.WriteMessage(vbLf)
    End Sub

    ''' <summary>
    ''' Reports the missing license both on the command line and in an alert, sets noLicense, then
    ''' throws.
    ''' </summary>
    Public Shared Sub NoLicense()
        Dim editor = Application.DocumentManager.MdiActiveDocument.Editor
        editor.WriteMessage("No valid license was detected on this computer. This is either because CalvoRix ValnoLin stopped working after 04 Feb 2010 or that this version has not been released yet. Please use either PXC_TBLICW to check if a new version is released.")
        Application.ShowAlertDialog("No valid license was detected on this computer. This is either because CalvoRix ValnoLin stopped working after 04 Feb 2010 or that this version has not been released yet. Please use PXC_TBLICW to check if a new version is released. ")
        status = "noLicense"
        ExpireLicense("No valid license was detected on this computer. This is either because CalvoRix ValnoLin stopped working after 04 Feb 2010 or that this version has not been released yet. Please use PXC_TBLICW to check if a new version is released.")
    End Sub

    ''' <summary>
    ''' Same outcome as NoLicense, but without any output before the throw.
    ''' </summary>
    Public Shared Sub NoLicense2()
        status = "noLicense"
        ExpireLicense("No valid license was detected on this computer. This is either because CalvoRix ValnoLin stopped working after 4 February 2010 or that this version has not been released yet. Please use PXC_TBLICW to check if a new version is released.")
    End Sub

    ''' <summary>
    ''' Returns the install folder stored in the registry with a trailing backslash appended, so a
    ''' stored value D:\Tools yields D:\Tools\ and CheckFile can add a bare file name.
    ''' </summary>
    Public Shared Function GetDLLFile() As String
        Dim dllName As String = "ValnoLinName"
        Dim dllPath As String = Nothing
        Dim mainKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey( _
            "SOFTWARE\CalvoRix\ValnoLin\3.2.14.14")
        ' When the key is missing, this returns Nothing. CheckFile then uses the bare file name,
        ' which GetFullPath resolves against the current directory. If the key exists but has no
        ' ValnoLinName value, ToString on Nothing throws NullReferenceException.
        If (Not mainKey Is Nothing) Then
            dllPath = mainKey.GetValue(dllName).ToString + "\"
            Return dllPath
        End If
        Return dllPath
    End Function

    Public Shared Sub CheckFile1()
        CheckFile("PxCadmsg.dll")
    End Sub

    ''' <summary>
    ''' Verifies the companion file by its MD5 digest. The file name is prefixed with the registry
    ''' folder. A missing file sets nofile, and a digest that differs from developerId sets
    ''' mismatch; both paths alert and then throw. A match sets goodResult.
    ''' </summary>
    Public Shared Sub CheckFile(ByVal fileName As String)
        Dim fileName1 = fileName
        fileName = GetDLLFile() + "" + fileName
        Dim abspath As String = System.IO.Path.GetFullPath(fileName)
        fileName1 = fileName1 + ".txt"
        Dim abspath1 As String = System.IO.Path.GetFullPath(fileName1)
        If (System.IO.File.Exists(abspath)) Then
            ' HashFromFile receives the joined name rather than abspath. A relative name resolves
            ' against the current directory, the same directory GetFullPath used for the existence
            ' test.
            Dim hash As String = Apps.HashFromFile(fileName)
            If (developerId.ToUpper <> hash.ToUpper) Then
                Application.ShowAlertDialog("PxCadmsg.dll has been modified from the original file (" + hash + " instead of " + developerId.ToUpper + "). Please re-download the files or activate. May be an old version not matched to server.")
                status = "mismatch"
                ExpireLicense("Modified File Detected. This version is no longer working, try activating ValnoLin, if that does not work reinstall the latest version.")
                Exit Sub
            Else
                status = "goodResult"
            End If
        Else
            Application.ShowAlertDialog("File is not available. Please re-download the files.")
            status = "nofile"
            ExpireLicense("File is not available. Please re-download the files and do not tamper the files. This version is no longer working, try activating ValnoLin, if that does not work reinstall the latest version.")
        End If
    End Sub


    ''' <summary>
    ''' Computes the MD5 of the whole file. Throws FileNotFoundException when the path is absent.
    ''' </summary>
    Public Shared Function HashFromFile(ByVal filePath As String) As String
        If Not System.IO.File.Exists(filePath) Then
            Throw New System.IO.FileNotFoundException("File path for hash code not found", filePath)
        End If

        Dim hashValue() As Byte
        Dim algorthim As System.Security.Cryptography.MD5 = New System.Security.Cryptography.MD5CryptoServiceProvider()

        Using fileStream As System.IO.Stream = New System.IO.FileStream(filePath _
           , System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
            hashValue = algorthim.ComputeHash(fileStream)
        End Using
        ' BitConverter.ToString gives uppercase hex pairs joined by dashes, so bytes AB and 01
        ' become "AB-01" and then "AB01". The full digest becomes 32 characters.
        Dim hashString As String = System.BitConverter.ToString(hashValue)
        hashString = hashString.Replace("-", String.Empty)
        Return hashString
    End Function

    ''' <summary>
    ''' Shows an exception's full ToString, stack trace included, in an error box. Messages
    ''' containing "Init fail", "NRE" or "no message" are dropped silently. The empty Catch swallows
    ''' any failure while showing the box.
    ''' </summary>
    Public Shared Sub Message(ByVal ex As Exception)
        Dim editor = Application.DocumentManager.MdiActiveDocument.Editor
        Try
            If ex.Message.Contains("Init fail") Then
                Exit Sub
            End If
            If ex.Message.Contains("NRE") Then
                Exit Sub
            End If
            If ex.Message.Contains("no message") Then
                Exit Sub
            End If
            MessageBox.Show(ex.ToString(), "ValnoLinTB", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Four structures with the same shape: a Value of a different type in each, plus IsValid,
    ''' Code, Count and IsSet fields.
    ''' </summary>
    Private Class ResultSet

        Friend Structure IntegerResult
            Dim Value As Integer
            Dim IsValid As Boolean
            Dim Code As Integer
            Dim Count As Integer
            Dim IsSet As Boolean
        End Structure

        ''' <summary>
        ''' The only one of the four declared Public with Public fields; the others use Friend and
        ''' Dim.
        ''' </summary>
        Public Structure StringResult
            Public Value As String
            Public IsValid As Boolean
            Public Code As Integer
            Public Count As Integer
            Public IsSet As Boolean
        End Structure

        Friend Structure TableResult
            Dim Value As DataTable
            Dim IsValid As Boolean
            Dim Code As Integer
            Dim Count As Integer
            Dim IsSet As Boolean
        End Structure

        Friend Structure DoubleResult
            Dim Value As Double
            Dim IsValid As Boolean
            Dim Code As Integer
            Dim Count As Integer
            Dim IsSet As Boolean
        End Structure

    End Class

End Class
