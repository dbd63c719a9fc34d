' The PXC_UPDATE command reads a small XML feed from xmlUrl and compares the version it advertises
' with the file version of a file whose folder comes from the registry. It then tells the user
' that an update is offered, that the running build is newer, or that it is current. Any exception
' from the check goes to Message, which picks a dialog by searching the exception text. GetPathReg
' supplies the folder. BomTypes holds value structures that share one set of position and flag
' fields.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Xml
Imports Microsoft.Win32
Imports System.Net.NetworkInformation
Imports System.Diagnostics.FileVersionInfo
Imports System.Diagnostics
Imports System.IO

Public Class NetUpdate
	''' <summary>
	''' Shared and read each time the command runs, so a change made before the call redirects the
	''' next check.
	''' </summary>
	Public Shared xmlUrl As String = d.gx
	<CommandMethod("PXC_UPDATE")>
	Public Shared Sub netUpdate()
		Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
		Dim ed As Editor = acDoc.Editor
		' Created outside the Try so that the Finally block can close it.
		Dim objReader As New XmlTextReader(xmlUrl)
		' With no resolver, the reader does not fetch external resources such as DTDs that the
		' feed refers to.
		objReader.XmlResolver = Nothing

		Dim verNew As System.Version = Nothing
		Dim updateUrl As String = ""
		Dim updateText As String = ""
		ed.WriteMessage(d.dq, d.ds)
		Try
			If Not NetworkInterface.GetIsNetworkAvailable Then ' 判断网络连接
				MessageBox.Show(d.du, d.dw, MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return
			End If
			' Skips the declaration, comments and whitespace, so nothing is parsed unless the root
			' element has the name d.dy.
			objReader.MoveToContent()
			Dim elementName As String = ""
			If (objReader.NodeType = XmlNodeType.Element _
						AndAlso objReader.Name = d.dy) Then
				' This is a flat scan in which elementName keeps the most recent start tag and
				' each text node is assigned by that name. A repeated element overwrites the
				' earlier value, and text under any other name is ignored.
				While objReader.Read()
					If (objReader.NodeType = XmlNodeType.Element) Then
						elementName = objReader.Name
					Else
						If ((objReader.NodeType = XmlNodeType.Text) _
										AndAlso (objReader.HasValue)) Then
							Select Case elementName
								Case d.ea
									' The text must parse as a Version of two to four numeric
									' parts. Anything else throws and ends up in Message.
									verNew = New Version(objReader.Value)
								Case d.ec
									updateUrl = objReader.Value
								Case d.ee
									updateText = objReader.Value
							End Select
						End If
					End If
				End While
			End If
			Dim valnolinVersionInfo As FileVersionInfo = Nothing
			Dim filename As String = GetPathReg(d.eg, d.ei) & d.ek
			If File.Exists(filename) Then
				valnolinVersionInfo = FileVersionInfo.GetVersionInfo(filename)
			End If
			' Version compares part by part as numbers, so 1.2.10 ranks above 1.2.9.
			Dim verNow As New Version(valnolinVersionInfo.FileVersion)
			If verNow < verNew Then  '需要更新
				Dim caption As String = d.em
				Dim MsgUpdate As String = updateText & d.eo & verNew.ToString() & "]"
				If DialogResult.Yes = MessageBox.Show(MsgUpdate, caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
					Dim target As Uri = Nothing
					' Yes opens the address only if it is an absolute http or https URL; otherwise
					' the dialog closes with no action.
					If Uri.TryCreate(updateUrl, UriKind.Absolute, target) _
						AndAlso (target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps) Then
						Process.Start(target.AbsoluteUri)
					End If
				End If
			ElseIf verNow > verNew Then    '测试版
				Dim beTa As String = d.eq & verNow.ToString() & d.es & verNew.ToString() & d.eu
				Dim msg As String = d.ew
				MessageBox.Show(beTa & msg, d.ez, MessageBoxButtons.OK, MessageBoxIcon.None)
			ElseIf verNow = verNew Then '当前为最新版
				MessageBox.Show(d.fb & verNow.ToString() & d.fd, d.ff, MessageBoxButtons.OK, MessageBoxIcon.None)
			End If
		Catch ex As System.Exception
			Message(ex)
		Finally
			' The reader and its stream are closed however the check ends.
			objReader.Close()
		End Try
	End Sub

	''' <summary>
	''' Reads one value under HKEY_LOCAL_MACHINE and returns Nothing when the key is absent. Using
	''' disposes the key on either path.
	''' </summary>
	Public Shared Function GetPathReg(ByVal valnolinKey As String, ByVal Name As String) As String
		Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(valnolinKey)
			If Not (key Is Nothing) Then
				Return key.GetValue(Name).ToString
			Else
				Return Nothing
			End If
		End Using
	End Function
	''' <summary>
	''' Tests the message for each substring in order and shows only the first match. Unmatched
	''' exceptions show their full ToString text. The empty Catch keeps failures inside this handler
	''' from reaching the command.
	''' </summary>
	Public Shared Sub Message(ByVal ex As System.Exception)
		Try
			If ex.Message.Contains(d.fh) Then
				Dim caption As String = d.fj
				Dim MsgUpdate As String = d.fl
				If DialogResult.Yes = MessageBox.Show(MsgUpdate, caption, MessageBoxButtons.YesNo, MessageBoxIcon.Error) Then
					Process.Start(d.fn)
				End If
				Return
			ElseIf ex.Message.Contains(d.fp) Then
				MessageBox.Show(d.ft, d.fr, MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return
			ElseIf ex.Message.Contains(d.fv) Then
				MessageBox.Show(d.fz, d.fx, MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return
			ElseIf ex.Message.Contains(d.gb) Then
				MessageBox.Show(d.gf, d.gd, MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return
			ElseIf ex.Message.Contains(d.gh) OrElse ex.Message.Contains(d.gj) Then
				MessageBox.Show(d.gn, d.gl, MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return
			ElseIf ex.Message.Contains(d.gp) Then
				MessageBox.Show(d.gt, d.gr, MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return
			Else
				MessageBox.Show(ex.ToString, d.gv, MessageBoxButtons.OK, MessageBoxIcon.Error)
			End If
		Catch
		End Try
	End Sub

	''' <summary>
	''' Each structure differs only in its value field's type, and being Private it is visible only
	''' inside NetUpdate.
	''' </summary>
	Private Class BomTypes
		Friend Structure bom_layer
			Dim layer As Integer
			Dim curent_interest As Boolean
			Dim HostPosX As Integer
			Dim HostPosY As Integer
			Dim getvalue As Boolean
		End Structure

		Public Structure bom_maxnum_content
			Dim maxvalue As String
			Dim curent_interest As Boolean
			Dim HostPosX As Integer
			Dim HostPosY As Integer
			Dim getvalue As Boolean
		End Structure

		Friend Structure bom_content_table
			Dim table As DataTable
			Dim curent_interest As Boolean
			Dim HostPosX As Integer
			Dim HostPosY As Integer
			Dim getvalue As Boolean
		End Structure

		Friend Structure bom_area
			Dim areavalue As Double
			Dim curent_interest As Boolean
			Dim HostPosX As Integer
			Dim HostPosY As Integer
			Dim getvalue As Boolean
		End Structure
	End Class
End Class
