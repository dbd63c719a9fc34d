' Part of the AutoCAD stand-in: Autodesk.AutoCAD.Windows, the status bar with its panes and tray
' items, and the tray's bubble windows. The host's own commands click a pane or tray item by its
' text and close the bubble windows, so the handlers the plug-in wires run.
Namespace Autodesk.AutoCAD.Windows

    Public Enum PaneStyles
        Normal = 1
        NoBorders = 2
        PopOut = 4
        Command = 8
        Stretch = 16
    End Enum

    Public Enum StatusBarMouseButton
        Left = 0
        Right = 1
        Middle = 2
    End Enum

    Public Class StatusBarMouseDownEventArgs
        Inherits EventArgs
        Public ReadOnly Property Button As StatusBarMouseButton

        Friend Sub New(ByVal button As StatusBarMouseButton)
            Me.Button = button
        End Sub
    End Class

    Public Delegate Sub StatusBarMouseDownEventHandler(ByVal sender As Object, ByVal e As StatusBarMouseDownEventArgs)

    ''' <summary>What pane and tray item share: text, tool tip, visibility and the click event.</summary>
    Public MustInherit Class StatusBarItem
        Public Property ToolTipText As String = ""
        Public Property Visible As Boolean = True
        Public Property Icon As System.Drawing.Icon
        Public Event MouseDown As StatusBarMouseDownEventHandler

        Friend Sub Click()
            RaiseEvent MouseDown(Me, New StatusBarMouseDownEventArgs(StatusBarMouseButton.Left))
        End Sub

        Public Shared Operator =(ByVal a As StatusBarItem, ByVal b As StatusBarItem) As Boolean
            Return ReferenceEquals(a, b)
        End Operator

        Public Shared Operator <>(ByVal a As StatusBarItem, ByVal b As StatusBarItem) As Boolean
            Return Not ReferenceEquals(a, b)
        End Operator
    End Class

    Public Class Pane
        Inherits StatusBarItem
        Public Property Text As String = ""
        Public Property MinimumWidth As Integer
        Public Property Style As PaneStyles = PaneStyles.Normal
    End Class

    Public Enum TrayItemBubbleWindowCloseReason
        FailedToCreate = 0
        NoIcons = 1
        TimedOut = 2
        ClosedByUser = 3
        HyperlinkClicked = 4
        DocumentDeactivated = 5
    End Enum

    Public Class TrayItemBubbleWindowClosedEventArgs
        Inherits EventArgs
        Public ReadOnly Property CloseReason As TrayItemBubbleWindowCloseReason

        Friend Sub New(ByVal reason As TrayItemBubbleWindowCloseReason)
            CloseReason = reason
        End Sub
    End Class

    Public Delegate Sub TrayItemBubbleWindowClosedEventHandler(ByVal sender As Object, ByVal e As TrayItemBubbleWindowClosedEventArgs)

    Public Class TrayItemBubbleWindow
        Public Property Title As String = ""
        Public Property Text As String = ""
        Public Property HyperText As String = ""
        Public Property HyperLink As String = ""
        Public Event Closed As TrayItemBubbleWindowClosedEventHandler

        Friend Sub Close(ByVal reason As TrayItemBubbleWindowCloseReason)
            RaiseEvent Closed(Me, New TrayItemBubbleWindowClosedEventArgs(reason))
        End Sub
    End Class

    Public Class TrayItem
        Inherits StatusBarItem
        Friend ReadOnly Bubbles As New List(Of TrayItemBubbleWindow)

        ''' <summary>Shows the bubble: its title and text are printed.</summary>
        Public Sub ShowBubbleWindow(ByVal bubble As TrayItemBubbleWindow)
            Bubbles.Add(bubble)
            AcadHost.Output.StartLine()
            AcadHost.Output.WriteLine("** Bubble: " & bubble.Title & " - " & bubble.Text)
        End Sub

        ''' <summary>Closes every bubble the item shows, as closed by the program.</summary>
        Public Sub CloseBubbleWindows()
            For Each bubble As TrayItemBubbleWindow In Bubbles.ToArray()
                Bubbles.Remove(bubble)
                bubble.Close(TrayItemBubbleWindowCloseReason.DocumentDeactivated)
            Next
        End Sub
    End Class

    Public Class PaneCollection
        Inherits Collections.ObjectModel.Collection(Of Pane)
    End Class

    Public Class TrayItemCollection
        Inherits Collections.ObjectModel.Collection(Of TrayItem)
    End Class

    ''' <summary>AutoCAD's status bar; it starts with the host's own tray item.</summary>
    Public Class StatusBar
        Public ReadOnly Property Panes As New PaneCollection()
        Public ReadOnly Property TrayItems As New TrayItemCollection()

        Public Sub New()
            TrayItems.Add(New TrayItem With {.ToolTipText = "Communication Center", .Icon = System.Drawing.SystemIcons.Information})
        End Sub

        ''' <summary>Host side: clicks the first pane or tray item whose text or tool tip is this.</summary>
        Friend Function Click(ByVal text As String) As Boolean
            Dim item As StatusBarItem = Panes.FirstOrDefault(Function(p) String.Equals(p.Text, text, StringComparison.OrdinalIgnoreCase))
            If item Is Nothing Then item = TrayItems.FirstOrDefault(Function(t) String.Equals(t.ToolTipText, text, StringComparison.OrdinalIgnoreCase))
            If item Is Nothing Then Return False
            item.Click()
            Return True
        End Function

        ''' <summary>Host side: the user closes every open bubble window.</summary>
        Friend Function CloseBubbles() As Integer
            Dim count As Integer = 0
            For Each tray As TrayItem In TrayItems
                For Each bubble As TrayItemBubbleWindow In tray.Bubbles.ToArray()
                    tray.Bubbles.Remove(bubble)
                    bubble.Close(TrayItemBubbleWindowCloseReason.ClosedByUser)
                    count += 1
                Next
            Next
            Return count
        End Function
    End Class

End Namespace
