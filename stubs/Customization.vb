' Part of the AutoCAD stand-in: stands in for the menu customization file (Autodesk.AutoCAD.Customization), kept as plain text lines "WORKSPACE <name>" and "PARTIAL <path>".
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.IO

Namespace Autodesk.AutoCAD.Customization

    ''' <summary>One customization file. Blank lines and lines starting with ";" are ignored when read.</summary>
    Public Class CustomizationSection
        Private ReadOnly mFileName As String
        Private ReadOnly mWorkspaces As New WorkspaceCollection()
        Private ReadOnly mPartials As New List(Of String)
        Private mModified As Boolean

        Public Sub New(ByVal fileName As String)
            If Not File.Exists(fileName) Then Throw New FileNotFoundException("Customization file not found: " & fileName, fileName)
            mFileName = fileName
            Dim lines As String() = File.ReadAllLines(fileName)
            For n As Integer = 0 To lines.Length - 1
                Dim line As String = lines(n).Trim()
                If line = "" OrElse line.StartsWith(";") Then Continue For
                Dim cut As Integer = line.IndexOfAny(New Char() {" "c, ControlChars.Tab})
                Dim keyword As String = If(cut < 0, line, line.Substring(0, cut)).ToUpperInvariant()
                Dim value As String = If(cut < 0, "", line.Substring(cut + 1).Trim())
                Try
                    If keyword = "WORKSPACE" Then
                        Dim ws As New Workspace(Me, value)
                    ElseIf keyword = "PARTIAL" AndAlso value <> "" Then
                        mPartials.Add(value)
                    Else
                        Throw New ArgumentException("expected ""WORKSPACE <name>"" or ""PARTIAL <path>"", found """ & line & """")
                    End If
                Catch ex As ArgumentException
                    Throw New InvalidDataException(fileName & ":" & (n + 1) & ": " & ex.Message, ex)
                End Try
            Next
            mModified = False
        End Sub

        Public ReadOnly Property Workspaces As WorkspaceCollection
            Get
                Return mWorkspaces
            End Get
        End Property

        ''' <summary>The partial menu files named in this file, as written there.</summary>
        Public ReadOnly Property PartialCuiFiles As ReadOnlyCollection(Of String)
            Get
                Return mPartials.AsReadOnly()
            End Get
        End Property

        ''' <summary>True once a workspace has been added or deleted since the file was read or saved.</summary>
        Public ReadOnly Property IsModified As Boolean
            Get
                Return mModified
            End Get
        End Property

        Friend Sub MarkModified()
            mModified = True
        End Sub

        ''' <summary>The file name without folder and extension, e.g. "acad" for /x/acad.cuix.</summary>
        Public ReadOnly Property CUIFileBaseName As String
            Get
                Return Path.GetFileNameWithoutExtension(mFileName)
            End Get
        End Property

        ''' <summary>Writes the workspaces and partial files back to the file it was read from.</summary>
        Public Sub Save()
            Dim lines As New List(Of String)
            For i As Integer = 0 To mWorkspaces.Count - 1
                lines.Add("WORKSPACE " & mWorkspaces.Item(i).Name)
            Next
            For Each p As String In mPartials
                lines.Add("PARTIAL " & p)
            Next
            File.WriteAllLines(mFileName, lines)
            mModified = False
        End Sub

        ''' <summary>Removes the named workspace (case-insensitive). Returns False, changing nothing, when there is none.</summary>
        Public Function DeleteWorkspace(ByVal name As String) As Boolean
            Dim i As Integer = mWorkspaces.IndexOfWorkspaceName(name)
            If i < 0 Then Return False
            mWorkspaces.RemoveAt(i)
            mModified = True
            Return True
        End Function
    End Class

    Public Class WorkspaceCollection
        Private ReadOnly mItems As New List(Of Workspace)

        Friend Sub New()
        End Sub

        ''' <summary>The position of the named workspace, compared case-insensitively; -1 when absent.</summary>
        Public Function IndexOfWorkspaceName(ByVal name As String) As Integer
            If name Is Nothing Then Return -1
            Return mItems.FindIndex(Function(w) String.Equals(w.Name, name.Trim(), StringComparison.OrdinalIgnoreCase))
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return mItems.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Workspace
            Get
                Return mItems(index)
            End Get
        End Property

        Friend Sub Add(ByVal ws As Workspace)
            mItems.Add(ws)
        End Sub

        Friend Sub RemoveAt(ByVal index As Integer)
            mItems.RemoveAt(index)
        End Sub
    End Class

    Public Class Workspace
        Private ReadOnly mName As String

        ''' <summary>Creates the workspace inside parent and marks parent modified. A blank or duplicate name is refused.</summary>
        Public Sub New(ByVal parent As CustomizationSection, ByVal name As String)
            If parent Is Nothing Then Throw New ArgumentNullException("parent")
            If name Is Nothing OrElse name.Trim() = "" Then Throw New ArgumentException("A workspace needs a name.", "name")
            If name.IndexOfAny(New Char() {ControlChars.Cr, ControlChars.Lf}) >= 0 Then Throw New ArgumentException("A workspace name cannot contain a line break.", "name")
            mName = name.Trim()
            If parent.Workspaces.IndexOfWorkspaceName(mName) <> -1 Then
                Throw New ArgumentException("A workspace named """ & mName & """ already exists.", "name")
            End If
            parent.Workspaces.Add(Me)
            parent.MarkModified()
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return mName
            End Get
        End Property
    End Class

End Namespace
