' Exposes entry points of a native protection library through Declare statements, and adds two
' managed helpers around them. One helper shortens strings the library fills, cutting them at a
' marker from Msg. The other turns the library's integer return codes into message text from Msg.
' Callers pass flag constants from the nested option classes into the check and read calls, then
' read results back through ByRef integers or caller-sized StringBuilder buffers.
Imports System.Runtime.InteropServices
Friend NotInheritable Class Copym

    Private Const kCopyMinder As String = "PxCadmsg.dll"

    ''' <summary>
    ''' StringBuilder parameters are marshalled as writable text buffers, so each one needs enough
    ''' capacity before the call for what the library writes back.
    ''' </summary>
    Public Declare Function CM_SetPath Lib "PxCadmsg.dll" (ByVal Path As System.Text.StringBuilder) As Integer

    Public Declare Function CM_CheckProtection Lib "PxCadmsg.dll" (ByVal Options As Integer) As Integer

    Public Declare Function CM_CheckProtectionAlg1 Lib "PxCadmsg.dll" (ByVal Options As Integer, ByVal algVars() As Integer, ByRef algResult As Integer) As Integer

    Public Declare Function CM_GetDid Lib "PxCadmsg.dll" (ByVal did As System.Text.StringBuilder) As Integer

    Public Declare Function CM_GetExpiryDate Lib "PxCadmsg.dll" (ByRef expiry As Integer) As Integer

    Public Declare Function CM_GetFeatures Lib "PxCadmsg.dll" (ByRef features As Integer) As Integer

    Public Declare Function CM_GetLocalExecsLeft Lib "PxCadmsg.dll" (ByRef localexecs As Integer) As Integer

    Public Declare Function CM_GetWebExecsLeft Lib "PxCadmsg.dll" (ByRef webexecs As Integer) As Integer

    Public Declare Function CM_GetNextWebAccess Lib "PxCadmsg.dll" (ByRef nextaccess As Integer) As Integer

    Public Declare Function CM_GetProductCode Lib "PxCadmsg.dll" (ByVal prodcode As System.Text.StringBuilder) As Integer

    Public Declare Function CM_GetProductKeyA Lib "PxCadmsg.dll" (ByVal prodKey As System.Text.StringBuilder) As Integer

    Public Declare Function CM_IsItTrial Lib "PxCadmsg.dll" (ByRef trial As Integer) As Integer

    Public Declare Function CM_EndNetworkUser Lib "PxCadmsg.dll" () As Integer

    Public Declare Function CM_GetNetworkUserID Lib "PxCadmsg.dll" (ByRef netUserID As Integer) As Integer

    Public Declare Function CM_EndNetworkUserID Lib "PxCadmsg.dll" (ByVal netUserID As Integer) As Integer

    Public Declare Function CM_SDA_Read Lib "PxCadmsg.dll" (<MarshalAs(UnmanagedType.LPArray)> ByVal buffer As Byte(), ByVal offset As Int32, ByVal numBytesToRead As Integer, ByRef numBytesRead As Integer, ByVal flags As Integer) As Integer

    Public Declare Function CM_SDA_Write Lib "PxCadmsg.dll" (<MarshalAs(UnmanagedType.LPArray)> ByVal buffer As Byte(), ByVal offset As Int32, ByVal numBytesToWrite As Integer, ByRef numBytesWritten As Integer, ByVal flags As Integer) As Integer

    Public Shared Function TrimCopyMinderString(ByVal inputString As String) As String
        ' A marker at index 0, or no marker (-1), leaves the input unchanged; a marker at index 5
        ' gives Substring(0, 4), so the character just before the marker is dropped too. A Nothing
        ' input throws on IndexOf.
        Dim i As Integer = inputString.IndexOf(Msg.cmrc)
        If i >= 1 Then
            Return inputString.Substring(0, i - 1)
        End If
        Return inputString

    End Function

    ''' <summary>
    ''' Each value is a distinct bit, so options combine with Or (NoExecCheck Or NoExpiryCheck = 6)
    ''' and widen to the Integer Options argument.
    ''' </summary>
    Public Class CheckProtectionOptions
        Public Const CopyMinderDefault As Int16 = 0
        Public Const ForceWebAccess As Int16 = 1
        Public Const NoExecCheck As Int16 = 2
        Public Const NoExpiryCheck As Int16 = 4
        Public Const NoNewNetUser As Int16 = 8
    End Class

    Public Class SDAReadFlags
        Public Const GetSDASize As Integer = 1
    End Class

    Public Shared Function ErrorText(ByVal ret_Code As Integer) As String
        Select Case ret_Code
            Case 13
                Return Msg.cmef13
            Case 81
                Return Msg.cmef81
            Case 88
                Return Msg.cmef88
            Case 538
                Return Msg.cmef538
            Case 546
                Return Msg.cmef546
            Case 704
                Return Msg.cmef704
            Case 733
                Return Msg.cmef733
            Case 737
                Return Msg.cmef737
            Case 758
                Return Msg.cmef758
            Case 809
                Return Msg.cmef809
            Case 810
                Return Msg.cmef810
            Case 909
                Return Msg.cmef909
            Case Else
                ' Codes not listed above are grouped by their last three digits: 2793 Mod 1000 =
                ' 793 and 5739 Mod 1000 = 739 both give Msg.cmw2. VB Mod keeps the dividend's
                ' sign, so -793 stays -793 and falls to the generic text with the raw code
                ' appended.
                If ret_Code Mod 1000 = 793 OrElse ret_Code Mod 1000 = 739 Then
                    Return Msg.cmw2
                Else
                    Return Msg.cmef & ret_Code.ToString()
                End If
        End Select
    End Function
End Class
