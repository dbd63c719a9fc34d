' Part of the AutoCAD stand-in: Autodesk.AutoCAD.EditorInput, the command line: messages and prompts
' answered from the host's typed input.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.EditorInput

    Public Enum PromptStatus
        None = 5000
        [Error] = -5001
        Keyword = -5005
        Cancel = -5002
        OK = 5100
        Other = 5000
    End Enum

    Public Class PromptResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property StringResult As String

        Friend Sub New(ByVal status As PromptStatus, ByVal text As String)
            Me.Status = status
            StringResult = text
        End Sub
    End Class

    Public Class Editor
        Private ReadOnly document As Document

        Friend Sub New(ByVal document As Document)
            Me.document = document
        End Sub

        ''' <summary>Written as it is; with arguments, formatted with String.Format.</summary>
        Public Sub WriteMessage(ByVal message As String, ParamArray parameter As Object())
            AcadHost.Output.Write(If(parameter.Length = 0, message, String.Format(message, parameter)))
        End Sub

        ''' <summary>UCS to world, of model space or paper space as TILEMODE says.</summary>
        Public Property CurrentUserCoordinateSystem As Matrix3d
            Get
                Return If(document.Database.TileMode, document.Database.ModelUcs, document.Database.PaperUcs)
            End Get
            Set(ByVal value As Matrix3d)
                If document.Database.TileMode Then document.Database.ModelUcs = value Else document.Database.PaperUcs = value
            End Set
        End Property

        ''' <summary>In a layout this is the overall viewport; in model space, none.</summary>
        Public ReadOnly Property CurrentViewportObjectId As ObjectId
            Get
                Return If(document.Database.TileMode, ObjectId.Null, document.Database.PaperSpaceVportId)
            End Get
        End Property

        Public Function GetString(ByVal message As String) As PromptResult
            Dim answer As String = AcadHost.Host.Ask(message)
            If answer Is Nothing Then Return New PromptResult(PromptStatus.Cancel, "")
            Return New PromptResult(PromptStatus.OK, answer)
        End Function
    End Class

End Namespace
