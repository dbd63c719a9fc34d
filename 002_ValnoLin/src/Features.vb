' Enforces the licensed feature set: AppTime reads the feature bitmask from the native library
' and, when the read-track bit is clear, warns the user and hands off to Apps.ExpireLicense.
' Message shows an exception's full text unless it contains one of three filter strings.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports System.Windows.Forms
Partial Public Class Features

    Public Shared Sub AppTime()

        Dim cdoc As Document = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim editor As Editor = cdoc.Editor

        ' Starts at 0, so if the call does not write it, every bit tests clear and the warning
        ' path below runs.
        Dim Features As Integer = 0
        Dim statusCode As Integer = Copym.CM_GetFeatures(Features)

        Dim allFeatures As Integer = Features
        Dim Readtrack As Integer = &H1
        Dim Addtrack As Integer = &H2
        Dim DelTrack As Integer = &H4
        Dim Slotfunctionality As Integer = &H8

        Dim Rtrack As Integer = BitStatus(allFeatures, Readtrack)
        Dim Atrack As Integer = BitStatus(allFeatures, Addtrack)
        Dim Dtrack As Integer = BitStatus(allFeatures, DelTrack)
        Dim stack As Integer = BitStatus(allFeatures, Slotfunctionality)

        If Rtrack = 0 Then
            MessageBox.Show(Msg.mr, Msg.mt, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Apps.ExpireLicense(Msg.mv)
            GoTo EndCode
        End If
EndCode:
    End Sub

    ''' <summary>
    ''' Returns the masked value itself, not 0 or 1: 11 And 8 gives 8, so callers compare the result
    ''' against 0.
    ''' </summary>
    Public Shared Function BitStatus(ByVal value As Integer, ByVal bitMask As Integer) As Integer
        Return value And bitMask
    End Function

    Public Shared Sub Message(ByVal ex As Exception)
        Dim document As Document = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim editor As Editor = document.Editor
        Try
            If ex.Message.Contains(Msg.omFp) OrElse
               ex.Message.Contains(Msg.omFc) OrElse
               ex.Message.Contains(Msg.omFs) Then
                Return
            End If
            MessageBox.Show(ex.ToString(), Msg.omFn, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch
        End Try
    End Sub

End Class
