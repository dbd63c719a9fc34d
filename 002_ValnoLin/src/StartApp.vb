''' <summary>
''' The plug-in's start: AutoCAD creates it when the assembly loads and calls Initialize. It also holds
''' the build's end date, its version and the host's release.
''' </summary>
Public Class StartApp
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

    ''' <summary>The end date that finddll's message states.</summary>
    Public Shared ReadOnly dllenddt As Date = New Date(2010, 2, 1)
    Public Shared ReadOnly dllendst As String = dllenddt.ToString("d MMMM yyyy", Globalization.CultureInfo.InvariantCulture)
    Public Shared ReadOnly version As String = Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()

    ''' <summary>The host's release year, from its version number, such as "2010" for R18.0.</summary>
    Public Shared Function acadVersion() As String
        Dim release As Version = Autodesk.AutoCAD.ApplicationServices.Application.Version
        Select Case release.Major.ToString() & "." & release.Minor.ToString()
            Case "17.0" : Return "2007"
            Case "17.1" : Return "2008"
            Case "17.2" : Return "2009"
            Case "18.0" : Return "2010"
            Case "18.1" : Return "2011"
            Case "18.2" : Return "2012"
            Case "19.0" : Return "2013"
            Case "19.1" : Return "2014"
            Case Else : Return release.ToString(2)
        End Select
    End Function

    Public Sub Initialize() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize
        Try
            Apps.finddll()
            Apps.Dllworth()
            CustomMenus.AddTBMenu()
        Catch ex As Exception
            Apps.Message(ex)
        End Try
    End Sub

    Public Sub Terminate() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate
    End Sub

End Class
