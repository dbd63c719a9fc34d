' Supplies Database extension methods that turn user-coordinate points into world coordinates,
' plus test commands that add a pane and tray items to the application status bar. UcsToWcs relies
' on GetUcsMatrix, which asks IsPaperSpaceActive whether to read the model or the paper UCS
' variables. Each tray command keeps its added TrayItem in its own shared field, so later runs
' reuse it and only show another bubble window. The mouse and close handlers report events to the
' command line.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.EditorInput

Public Module dbExtensions
    ''' <summary>
    ''' Set by TrayTest at most once per session; while it is not Nothing, TrayTest adds no further
    ''' tray item.
    ''' </summary>
    Private _myTrayItem As TrayItem

    <Extension()> _
    Public Function UcsToWcs(ByVal pt As Point3d, ByVal db As Database) As Point3d
        ' Example: with a UCS whose origin is (10,0,0) and whose axes match the world axes, the
        ' point (1,2,0) becomes (11,2,0).
        Return pt.TransformBy(GetUcsMatrix(db))
    End Function

    <Extension()> _
    Public Function IsPaperSpaceActive(ByVal db As Database) As Boolean
        ' TileMode True means the model tab is current, so paper space cannot be active.
        If (db.TileMode = True) Then Return False

        ' On a layout, paper space counts as active only when the active document editor's current
        ' viewport is the paper space viewport rather than a floating model viewport.
        Return (db.PaperSpaceVportId = Application.DocumentManager.MdiActiveDocument.Editor.CurrentViewportObjectId)
    End Function

    <Extension()> _
    Public Function GetUcsMatrix(ByVal db As Database) As Matrix3d
        Dim ucsOrigin = db.Ucsorg
        Dim ucsXDir = db.Ucsxdir
        Dim ucsYDir = db.Ucsydir
        ' Paper space keeps its own UCS in separate variables, so these replace the model values
        ' when it is active.
        If db.IsPaperSpaceActive() Then
            ucsOrigin = db.Pucsorg
            ucsXDir = db.Pucsxdir
            ucsYDir = db.Pucsydir
        End If
        ' Maps the world frame onto the UCS frame, with Z taken as X cross Y, which gives the
        ' matrix that turns UCS coordinates into world coordinates.
        Return Matrix3d.AlignCoordinateSystem(Point3d.Origin, Vector3d.XAxis, Vector3d.YAxis, Vector3d.ZAxis, ucsOrigin, ucsXDir, ucsYDir, ucsXDir.CrossProduct(ucsYDir))
    End Function

    'test status bar
    <CommandMethod("PXC_PANETEST")> _
    Public Sub DoIt()
        Dim ed As Editor = _
            Application.DocumentManager.MdiActiveDocument.Editor
        ed.WriteMessage(vbLf + "Command: " + _
            "(Segment 1 of 4) ")

        ' Get access to the StatusBar
        Dim sb As StatusBar = Application.StatusBar
        ' A new pane is added on every run with no check for an earlier one, so repeated runs
        ' stack panes.
        Dim newPane As Pane = New Pane
        newPane.Text = "Test"
        newPane.ToolTipText = "Test Pane"
        newPane.Visible = True
        newPane.MinimumWidth = 40
        newPane.Style = PaneStyles.Command
        AddHandler newPane.MouseDown, AddressOf pane_MouseDown
        sb.Panes.Add(newPane)

        For Each pan As Pane In sb.Panes
            ed.WriteMessage(vbLf + "Pane ToolTip - {0}", pan.Text)
        Next

        ed.WriteMessage(vbLf + "Command: " + _
            "(Segment 2 of 4)")

        ' The second listing reads the active document's status bar, not the application status
        ' bar the pane was added to.
        sb = Application.DocumentManager.MdiActiveDocument.StatusBar
        For Each pan As Pane In sb.Panes
            ed.WriteMessage(vbLf + "Pane ToolTip - {0}", pan.Text)
        Next
    End Sub

    Private Sub pane_MouseDown(ByVal sender As Object, ByVal e As StatusBarMouseDownEventArgs)
        Dim senderPane As Pane = CType(sender, Pane)
        Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(vbLf + "Pane Name - {0} Mouse Down - {1}", senderPane.Text, e.Button)
    End Sub

    Private Sub trayItem_MouseDown(ByVal sender As Object, ByVal e As StatusBarMouseDownEventArgs)
        Dim item As TrayItem = CType(sender, TrayItem)
        Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(vbLf + "ToolTip - {0} Mouse Down - {1}", item.ToolTipText, e.Button)

        'close any bubble window before clicking,otherwise the old one will be overlapped
        item.CloseBubbleWindows()
    End Sub

    Private Sub OnTrayItemBubbleWindowClosed(ByVal sender As Object, ByVal e As TrayItemBubbleWindowClosedEventArgs)
        Dim bubbleWindow As TrayItemBubbleWindow = CType(sender, TrayItemBubbleWindow)
        Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(vbLf + "BubbleWindow Title - {0} Closed by - {1}", bubbleWindow.Title, e.CloseReason)

    End Sub

    'test tray
    <CommandMethod("PXC_MyTray")> _
    Public Sub TrayTest()
        ' Get access to the StatusBar TrayItems collection
        Dim sb As StatusBar = Application.StatusBar
        Dim tiColl As TrayItemCollection = sb.TrayItems

        'lets see if there is any item in tray
        Dim oldTrayItem As TrayItem = Nothing
        Dim bw As TrayItemBubbleWindow
        ' After the loop, oldTrayItem holds the last item in the collection, or Nothing when the
        ' tray is empty.
        For Each ti As TrayItem In tiColl
            Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(vbLf + "Found an existing TrayItem ToolTip - {0}", ti.ToolTipText)
            oldTrayItem = ti
        Next

        'if we found something in tray, make a new one that looks like it
        If (oldTrayItem <> Nothing) AndAlso (_myTrayItem = Nothing) Then
            _myTrayItem = New TrayItem
            _myTrayItem.Visible = True
            _myTrayItem.Icon = oldTrayItem.Icon
            _myTrayItem.ToolTipText = "New " + oldTrayItem.ToolTipText
            tiColl.Add(_myTrayItem)

            AddHandler _myTrayItem.MouseDown, _
                    AddressOf myTrayItem_MouseDown
        End If

        'Demonstrate TrayItemBubbleWindow
        bw = New TrayItemBubbleWindow()

        bw.Text = "This is a BubbleWindow from DOT NET!"
        bw.Title = "Title"
        bw.HyperLink = "http://www.autodesk.com"
        bw.HyperText = "Click here to go to our web page"
        ' With an empty tray no item was made, so there is nothing to show the bubble on.
        If _myTrayItem IsNot Nothing Then _myTrayItem.ShowBubbleWindow(bw)
        ' The close handler is attached after the window is shown, and a fresh bubble window is
        ' built on every run.
        AddHandler bw.Closed, AddressOf OnTrayItemBubbleWindowClosed

    End Sub

    Private Sub myTrayItem_MouseDown(ByVal sender As Object, ByVal e As StatusBarMouseDownEventArgs)
        Dim item As TrayItem = CType(sender, TrayItem)
        Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(vbLf + "New TrayItem ToolTip - {0} Mouse Down", item.ToolTipText)

        'close any bubble window before clicking,otherwise the old one will be overlapped
        item.CloseBubbleWindows()
    End Sub

    ' define statusbar class
    Public Class TestStatusBarTray
        ''' <summary>
        ''' Shared and separate from _myTrayItem, so this command adds its own tray item once per
        ''' session however many class instances run it.
        ''' </summary>
        Private Shared _newTrayItem As TrayItem

        <CommandMethod("PXC_TRAYTEST")> _
        Public Sub DoIt()
            Dim ed As Editor = _
                Application.DocumentManager.MdiActiveDocument.Editor
            ed.WriteMessage(vbLf + _
                "TestImplementations still working on TrayItem - ")

            ' Get access to the StatusBar TrayItems collection
            Dim sb As StatusBar = Application.StatusBar
            Dim tiColl As TrayItemCollection = sb.TrayItems

            'lets see if there is any item in tray
            Dim oldTrayItem As TrayItem = Nothing
            Dim bw As TrayItemBubbleWindow
            For Each ti As TrayItem In tiColl
                ed.WriteMessage(vbLf + _
                    "Found an existing TrayItem ToolTip - {0}", _
                    ti.ToolTipText)
                oldTrayItem = ti
            Next

            'if we found something in tray, make a new one that looks like it
            If (oldTrayItem <> Nothing) AndAlso (_newTrayItem = Nothing) Then
                _newTrayItem = New TrayItem

                _newTrayItem.Visible = True
                _newTrayItem.Icon = oldTrayItem.Icon
                _newTrayItem.ToolTipText = "New " + oldTrayItem.ToolTipText

                tiColl.Add(_newTrayItem)

                ' Uses the module's trayItem_MouseDown, which also closes any open bubble windows
                ' so a new one does not overlap them.
                AddHandler _newTrayItem.MouseDown, AddressOf trayItem_MouseDown
            End If

            'Demonstrate TrayItemBubbleWindow
            bw = New TrayItemBubbleWindow()

            bw.Text = "This is a BubbleWindow from DOT NET!"
            bw.Title = "Title"
            bw.HyperLink = "http://www.autodesk.com"
            bw.HyperText = "Click here to go to our web page"

            If _newTrayItem IsNot Nothing Then _newTrayItem.ShowBubbleWindow(bw)
            AddHandler bw.Closed, AddressOf OnTrayItemBubbleWindowClosed
        End Sub
    End Class
End Module
