' Decodes the license record kept in the native library's secure data area. secureData reads 21
' bytes and, on success, passes them to licStatus and licExpiryDate, which parse ASCII digit
' characters and store the results in shared fields. licregVersionNumber parses the remaining
' bytes the same way. The shared fields hold decoded values only after secureData has succeeded,
' and every caller sees the same copy.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput

Public Class sData

    Public Shared licType As Integer
    ''' <summary>
    ''' expiryDate comes from bytes 1 to 8 and cdt from the assembly file's last write time; both
    ''' stay at DateTime.MinValue until licExpiryDate runs.
    ''' </summary>
    Public Shared expiryDate As DateTime, cdt As DateTime

    Public Shared Sub secureData()
        Dim buffer As Byte(), numBytesToRead As Integer = 21, bytesRead As Integer = 0, retStatus As Integer
        buffer = New Byte(numBytesToRead - 1) {} ' Initialize byte array to 21 entries (0-20)
        ' Read the full data
        retStatus = Copym.CM_SDA_Read(buffer, 0, buffer.Length, bytesRead, 0)
        If retStatus = 0 Then
            licStatus(buffer)
            licExpiryDate(buffer)
        Else
            Application.ShowAlertDialog(Msg.cpy)
        End If

    End Sub
    Public Shared Function licStatus(ByVal sda1 As Byte()) As Integer

        ' Each byte is taken as a character and parsed as a number, so byte 51 ('3') gives 3; a
        ' byte that is not a digit character makes Convert.ToInt32 throw FormatException.
        licType = Convert.ToInt32(Convert.ToString(ChrW(sda1(0))))

        Select Case licType
            Case 1 'Site License
            Case 2 'Networked License
            Case 3 'Standalone License
            Case 4 'Evaluation License
            Case 5 'Single User Activation
            Case 6 'Site License Disable
        End Select

        Return licType
    End Function
    Public Shared Sub licExpiryDate(ByVal sda1 As Byte())

        Dim cdateTime As DateTime = Apps.compDate
        Dim edayTens As Integer = Convert.ToInt32(Convert.ToString(ChrW(sda1(1))))
        Dim edayUnits As Integer = Convert.ToInt32(Convert.ToString(ChrW(sda1(2))))
        Dim eMonthTens As Integer = Convert.ToInt32(Convert.ToString(ChrW(sda1(3))))
        Dim eMonthUnits As Integer = Convert.ToInt32(Convert.ToString(ChrW(sda1(4))))
        Dim eYearThousands As Integer = Convert.ToInt32(Convert.ToString(ChrW(sda1(5))))
        Dim eYearHundreds As Integer = Convert.ToInt32(Convert.ToString(ChrW(sda1(6))))
        Dim eYearTens As Integer = Convert.ToInt32(Convert.ToString(ChrW(sda1(7))))
        Dim eYearUnits As Integer = Convert.ToInt32(Convert.ToString(ChrW(sda1(8))))
        ' Digits are rejoined as text before parsing, so tens '1' and units '2' give "12" and then
        ' 12; a zero-padded pair such as '0','7' gives 7.
        Dim edayNumber As Integer = Convert.ToInt32(edayTens.ToString + edayUnits.ToString)
        Dim eMonthNumber As Integer = Convert.ToInt32(eMonthTens.ToString + eMonthUnits.ToString)
        Dim eYearNumber As Integer = Convert.ToInt32(eYearThousands.ToString + eYearHundreds.ToString + eYearTens.ToString + eYearUnits.ToString)
        ' The DateTime constructor throws ArgumentOutOfRangeException for impossible values such
        ' as month 13 or day 0.
        expiryDate = New DateTime(eYearNumber, eMonthNumber, edayNumber)

        Dim assemb As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim fi As IO.FileInfo = New IO.FileInfo(assemb.Location)
        ' Records when the loaded assembly file was last written, kept alongside the expiry date.
        cdt = fi.LastWriteTime
    End Sub

    Public Shared Sub licregVersionNumber(ByVal sda1 As Byte())

        Dim major As Integer = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Major
        Dim minor As Integer = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Minor
        Dim build As Integer = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Build
        Dim revision As Integer = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Revision
        Dim configuredVersionNumber As String = major.ToString() + "." + minor.ToString() + "." + build.ToString() + "." + revision.ToString()
        ' Bytes 9 to 20 form four three-digit groups; characters '0','1','5' parse as 15, so
        ' leading zeros vanish once the groups are joined with dots.
        Dim changeversionNum1 As Integer = Convert.ToInt32(Convert.ToString(ChrW(sda1(9))) + Convert.ToString(ChrW(sda1(10))) + Convert.ToString(ChrW(sda1(11))))
        Dim changeversionNum2 As Integer = Convert.ToInt32(Convert.ToString(ChrW(sda1(12))) + Convert.ToString(ChrW(sda1(13))) + Convert.ToString(ChrW(sda1(14))))
        Dim changeversionNum3 As Integer = Convert.ToInt32(Convert.ToString(ChrW(sda1(15))) + Convert.ToString(ChrW(sda1(16))) + Convert.ToString(ChrW(sda1(17))))
        Dim changeversionNum4 As Integer = Convert.ToInt32(Convert.ToString(ChrW(sda1(18))) + Convert.ToString(ChrW(sda1(19))) + Convert.ToString(ChrW(sda1(20))))
        Dim changeversionNumber As String = changeversionNum1.ToString + "." + changeversionNum2.ToString + "." + changeversionNum3.ToString + "." + changeversionNum4.ToString
    End Sub

    Public Shared Sub Message(ByVal ex As Exception)
        Try
            Dim document As Document = Application.DocumentManager.MdiActiveDocument
            Dim editor As Editor = document.Editor
            If ex.Message.Contains(Msg.sdFp) OrElse
               ex.Message.Contains(Msg.sdFc) OrElse
               ex.Message.Contains(Msg.sdFs) Then
                Return
            End If
            System.Windows.Forms.MessageBox.Show(ex.ToString(), Msg.sdFn, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        Catch
        End Try
    End Sub

End Class
