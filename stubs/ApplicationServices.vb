' Part of the AutoCAD stand-in: Autodesk.AutoCAD.ApplicationServices, the application with its one
' document, alerts and system variables.
Imports System.Globalization
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.ApplicationServices

    Public NotInheritable Class Application
        Private Shared interop As Interop.AcadApplication

        Public Shared ReadOnly Property DocumentManager As New DocumentCollection()

        Public Shared ReadOnly Property StatusBar As Windows.StatusBar
            Get
                Return DocumentManager.MdiActiveDocument.StatusBar
            End Get
        End Property

        ''' <summary>AutoCAD 2010's release, R18.0.</summary>
        Public Shared ReadOnly Property Version As New Version(18, 0, 55, 0)

        Public Shared ReadOnly Property AcadApplication As Object
            Get
                If interop Is Nothing Then interop = New Interop.AcadApplication()
                Return interop
            End Get
        End Property

        ''' <summary>
        ''' Writes the message as a line of output and returns at once; AutoCAD instead shows a
        ''' modal alert box and waits until the user closes it.
        ''' </summary>
        Public Shared Sub ShowAlertDialog(ByVal message As String)
            AcadHost.Output.StartLine()
            AcadHost.Output.WriteLine("** Alert: " & message)
        End Sub

        Public Shared Function GetSystemVariable(ByVal name As String) As Object
            Return DocumentManager.MdiActiveDocument.Variables.GetValue(name)
        End Function

        Public Shared Sub SetSystemVariable(ByVal name As String, ByVal value As Object)
            DocumentManager.MdiActiveDocument.Variables.SetValue(name, value)
        End Sub
    End Class

    Public Class DocumentCollection
        Public Property MdiActiveDocument As Document
    End Class

    Public Class Document
        Public ReadOnly Property Database As New Database()
        Public ReadOnly Property Editor As Editor
        Public ReadOnly Property Name As String
        Public ReadOnly Property StatusBar As New Windows.StatusBar()
        Friend ReadOnly Variables As SystemVariables

        Public Sub New(ByVal name As String, ByVal menuName As String)
            Me.Name = name
            Editor = New Editor(Me)
            Variables = New SystemVariables(menuName)
        End Sub

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return Database.TransactionManager
            End Get
        End Property

        ''' <summary>The text is queued and read as typed input after the running command ends.</summary>
        Public Sub SendStringToExecute(ByVal command As String, ByVal activate As Boolean, ByVal wrapUpInactiveDoc As Boolean, ByVal echoCommand As Boolean)
            ' Only the command text is used: activate, wrapUpInactiveDoc and echoCommand are
            ' ignored here, while AutoCAD uses them to decide whether the document is activated
            ' first and whether the command is echoed.
            AcadHost.Host.QueueTyped(command)
        End Sub
    End Class

    ''' <summary>The document's system variables, each typed as AutoCAD types it. A name the host
    ''' doesn't hold throws, as AutoCAD does; names are case-insensitive.</summary>
    Friend Class SystemVariables
        Private ReadOnly values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(ByVal menuName As String)
            ' Every document starts from these fixed values; AutoCAD takes them from the drawing,
            ' the template and the user's profile.
            For Each name As String In {"CMDECHO", "FILEDIA", "TILEMODE", "REGENMODE", "LUNITS", "DIMLUNIT"}
                values(name) = 1S
            Next
            values("LUNITS") = 2S : values("DIMLUNIT") = 2S
            For Each name As String In {"EXPERT", "UCSFOLLOW", "DISTMODE", "USERLOOP"}
                values(name) = 0S
            Next
            values("RIBBONSTATE") = 1S
            values("OSMODE") = 4133S
            values("SURFTAB1") = 6S : values("SURFTAB2") = 6S
            values("PDMODE") = 0S : values("LUPREC") = 4S
            For Each name As String In {"USERR1", "USERR2", "ELEVATION"}
                values(name) = 0.0
            Next
            values("CELTSCALE") = 1.0
            values("PDSIZE") = 0.0
            values("DIMTXT") = 0.18
            values("VIEWSIZE") = 9.0
            values("VIEWCTR") = New Point3d(6.2, 4.5, 0)
            values("VIEWDIR") = New Point3d(0, 0, 1)
            values("VSMIN") = New Point3d(-6.2, -4.5, 0)
            values("VSMAX") = New Point3d(18.6, 13.5, 0)
            values("CECOLOR") = "BYLAYER"
            values("CLAYER") = "0"
            values("TEXTSTYLE") = "Standard"
            values("MENUNAME") = menuName
            values("WSCURRENT") = "2D Drafting & Annotation"
            values("ENTERPRISEMENU") = "."
        End Sub

        Public Function GetValue(ByVal name As String) As Object
            Dim value As Object = Nothing
            If name Is Nothing OrElse Not values.TryGetValue(name, value) Then Throw New Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidInput)
            Return value
        End Function

        ''' <summary>The value is converted to the variable's type; one that won't convert is refused.</summary>
        Public Sub SetValue(ByVal name As String, ByVal value As Object)
            Dim old As Object = GetValue(name)
            Try
                If TypeOf old Is Point3d Then
                    If Not TypeOf value Is Point3d Then Throw New InvalidCastException()
                    values(name) = value
                Else
                    values(name) = Convert.ChangeType(value, old.GetType(), CultureInfo.InvariantCulture)
                End If
            Catch ex As System.Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
                Throw New Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidInput)
            End Try
        End Sub
    End Class

End Namespace
