' Part of the AutoCAD stand-in: stands in for the COM side (Autodesk.AutoCAD.Interop), with the menu groups, popup menus and menu bar held in memory.
Imports System.Collections.Generic

Namespace Autodesk.AutoCAD.Interop

    Public Enum AcMenuItemType
        acMenuItem = 0
        acMenuSeparator = 1
        acMenuSubMenu = 2
    End Enum

    ''' <summary>The application object. Every instance shares one set of menus, one menu bar and one document.</summary>
    Public Class AcadApplication
        Private Shared sGroups As AcadMenuGroups
        Private Shared sBar As AcadMenuBar
        Private Shared sDocument As AcadDocument
        Private Shared sVisible As Boolean

        Public Sub New()
            If sGroups Is Nothing Then Reset()
        End Sub

        ''' <summary>Drops all menus and seeds the host's own: group "ACAD" with File ... Help, all on the bar.</summary>
        Public Shared Sub Reset()
            ' This stub seeds a fixed ACAD group. In AutoCAD, that group's menus come from the
            ' loaded customization file.
            sGroups = New AcadMenuGroups()
            sBar = New AcadMenuBar()
            sDocument = New AcadDocument()
            sVisible = False
            Dim group As New AcadMenuGroup("ACAD")
            sGroups.Add(group)
            Dim seed As String()() = {
                New String() {"File", "New...", "^C^C_new ", "Open...", "^C^C_open "},
                New String() {"Edit", "Undo", "^C^C_u ", "Copy", "^C^C_copyclip "},
                New String() {"View", "Redraw", "^C^C_redraw ", "Zoom Extents", "^C^C_zoom _e "},
                New String() {"Insert", "Block...", "^C^C_insert "},
                New String() {"Format", "Layer...", "^C^C_layer "},
                New String() {"Tools", "Options...", "^C^C_options "},
                New String() {"Draw", "Line", "^C^C_line ", "Circle", "^C^C_circle "},
                New String() {"Dimension", "Linear", "^C^C_dimlinear "},
                New String() {"Modify", "Erase", "^C^C_erase ", "Move", "^C^C_move "},
                New String() {"Window", "Close", "^C^C_close "},
                New String() {"Help", "Help", "^C^C_help "}}
            For Each entry As String() In seed
                Dim menu As AcadPopupMenu = group.Menus.Add(entry(0))
                menu.TagString = "ID_Mn" & entry(0)
                For k As Integer = 1 To entry.Length - 1 Step 2
                    menu.AddMenuItem(menu.Count, entry(k), entry(k + 1))
                Next
                menu.InsertInMenuBar(sBar.Count)
            Next
        End Sub

        Friend Shared ReadOnly Property Bar As AcadMenuBar
            Get
                If sBar Is Nothing Then Reset()
                Return sBar
            End Get
        End Property

        Public Property Visible As Boolean
            Get
                Return sVisible
            End Get
            Set(ByVal value As Boolean)
                ' This stub only stores the flag. In AutoCAD, setting Visible shows or hides the
                ' application window.
                sVisible = value
            End Set
        End Property

        Public ReadOnly Property MenuGroups As AcadMenuGroups
            Get
                Return sGroups
            End Get
        End Property

        Public ReadOnly Property MenuBar As AcadMenuBar
            Get
                Return sBar
            End Get
        End Property

        Public ReadOnly Property ActiveDocument As AcadDocument
            Get
                Return sDocument
            End Get
        End Property

        Public ReadOnly Property Application As AcadApplication
            Get
                Return Me
            End Get
        End Property
    End Class

    Public Class AcadDocument
        Private ReadOnly mUtility As New AcadUtility()

        Public ReadOnly Property Utility As AcadUtility
            Get
                Return mUtility
            End Get
        End Property
    End Class

    Public Class AcadUtility
        Public Sub Prompt(ByVal message As String)
            AcadHost.Output.Write(message)
        End Sub
    End Class

    ''' <summary>Shared lookup: an index (any whole number) or a name (compared case-insensitively).</summary>
    Friend NotInheritable Class MenuLookup
        Friend Shared Function Find(Of T)(ByVal list As List(Of T), ByVal index As Object, ByVal getName As Func(Of T, String), ByVal what As String) As T
            If TypeOf index Is String Then
                Dim wanted As String = CStr(index)
                For Each entry As T In list
                    If String.Equals(getName(entry), wanted, StringComparison.OrdinalIgnoreCase) Then Return entry
                Next
                Throw New ArgumentException("No " & what & " named """ & wanted & """.", "index")
            End If
            Dim i As Integer
            Try
                i = CInt(index)
            Catch ex As Exception
                Throw New ArgumentException("Invalid " & what & " index: " & Convert.ToString(index), "index", ex)
            End Try
            If i < 0 OrElse i >= list.Count Then
                Throw New ArgumentException(what & " index " & i & " is out of range (count " & list.Count & ").", "index")
            End If
            Return list(i)
        End Function

        ''' <summary>Where an insert at index lands: beyond the end appends; negative is refused.</summary>
        Friend Shared Function InsertPosition(ByVal index As Integer, ByVal count As Integer) As Integer
            If index < 0 Then Throw New ArgumentException("Index must not be negative: " & index, "index")
            Return Math.Min(index, count)
        End Function
    End Class

    Public Class AcadMenuGroups
        Private ReadOnly mGroups As New List(Of AcadMenuGroup)

        Friend Sub Add(ByVal group As AcadMenuGroup)
            mGroups.Add(group)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mGroups.Count
            End Get
        End Property

        Public Function Item(ByVal index As Object) As AcadMenuGroup
            Return MenuLookup.Find(mGroups, index, Function(g) g.Name, "menu group")
        End Function
    End Class

    Public Class AcadMenuGroup
        Private ReadOnly mName As String
        Private ReadOnly mMenus As AcadPopupMenus

        Friend Sub New(ByVal name As String)
            mName = name
            mMenus = New AcadPopupMenus(Me)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return mName
            End Get
        End Property

        Public ReadOnly Property Menus As AcadPopupMenus
            Get
                Return mMenus
            End Get
        End Property
    End Class

    ''' <summary>The popup menus of one menu group.</summary>
    Public Class AcadPopupMenus
        Private ReadOnly mGroup As AcadMenuGroup
        Private ReadOnly mMenus As New List(Of AcadPopupMenu)

        Friend Sub New(ByVal group As AcadMenuGroup)
            mGroup = group
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mMenus.Count
            End Get
        End Property

        Public Function Item(ByVal index As Object) As AcadPopupMenu
            Return MenuLookup.Find(mMenus, index, Function(m) m.Name, "popup menu")
        End Function

        ''' <summary>Adds a new, empty popup to this group. A name already used in the group is refused.</summary>
        Public Function Add(ByVal name As String) As AcadPopupMenu
            If name Is Nothing OrElse name.Trim() = "" Then Throw New ArgumentException("A popup menu needs a name.", "name")
            For Each m As AcadPopupMenu In mMenus
                If String.Equals(m.Name, name, StringComparison.OrdinalIgnoreCase) Then
                    Throw New ArgumentException("Menu group """ & mGroup.Name & """ already has a popup menu named """ & name & """.", "name")
                End If
            Next
            Dim menu As New AcadPopupMenu(name)
            mMenus.Add(menu)
            Return menu
        End Function

        Public Sub InsertMenuInMenuBar(ByVal name As String, ByVal index As Integer)
            Item(name).InsertInMenuBar(index)
        End Sub
    End Class

    Public Class AcadPopupMenu
        Private ReadOnly mItems As New List(Of AcadPopupMenuItem)
        Private mName As String
        Private mTag As String = ""

        Friend Sub New(ByVal name As String)
            mName = If(name, "")
        End Sub

        Public Property Name As String
            Get
                Return mName
            End Get
            Set(ByVal value As String)
                mName = If(value, "")
            End Set
        End Property

        Public Property TagString As String
            Get
                Return mTag
            End Get
            Set(ByVal value As String)
                mTag = If(value, "")
            End Set
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return mItems.Count
            End Get
        End Property

        ''' <summary>An item by position, or by label.</summary>
        Public Function Item(ByVal index As Object) As AcadPopupMenuItem
            Return MenuLookup.Find(mItems, index, Function(it) it.Label, "menu item")
        End Function

        Private Function Insert(ByVal index As Integer, ByVal entry As AcadPopupMenuItem) As AcadPopupMenuItem
            mItems.Insert(MenuLookup.InsertPosition(index, mItems.Count), entry)
            Return entry
        End Function

        Public Function AddMenuItem(ByVal index As Integer, ByVal label As String, ByVal macro As String) As AcadPopupMenuItem
            Return Insert(index, New AcadPopupMenuItem(AcMenuItemType.acMenuItem, label, macro, Nothing))
        End Function

        Public Function AddSubMenu(ByVal index As Integer, ByVal label As String) As AcadPopupMenu
            Dim subMenu As New AcadPopupMenu(label)
            Insert(index, New AcadPopupMenuItem(AcMenuItemType.acMenuSubMenu, label, "", subMenu))
            Return subMenu
        End Function

        Public Function AddSeparator(ByVal index As Integer) As AcadPopupMenuItem
            Return Insert(index, New AcadPopupMenuItem(AcMenuItemType.acMenuSeparator, "", "", Nothing))
        End Function

        ''' <summary>Puts this menu on the bar at index (beyond the end appends). Does nothing if it is already there.</summary>
        Public Sub InsertInMenuBar(ByVal index As Integer)
            AcadApplication.Bar.Insert(index, Me)
        End Sub

        Public ReadOnly Property OnMenuBar As Boolean
            Get
                Return AcadApplication.Bar.Contains(Me)
            End Get
        End Property
    End Class

    Public Class AcadPopupMenuItem
        Private ReadOnly mType As AcMenuItemType
        Private ReadOnly mSubMenu As AcadPopupMenu
        Private mLabel As String
        Private mMacro As String
        Private mHelp As String = ""
        Private mTag As String = ""

        Friend Sub New(ByVal type As AcMenuItemType, ByVal label As String, ByVal macro As String, ByVal subMenu As AcadPopupMenu)
            mType = type
            mLabel = If(label, "")
            mMacro = If(macro, "")
            mSubMenu = subMenu
        End Sub

        Public Property Label As String
            Get
                Return mLabel
            End Get
            Set(ByVal value As String)
                mLabel = If(value, "")
            End Set
        End Property

        Public Property Macro As String
            Get
                Return mMacro
            End Get
            Set(ByVal value As String)
                mMacro = If(value, "")
            End Set
        End Property

        Public Property Enable As Boolean = True

        Public Property HelpString As String
            Get
                Return mHelp
            End Get
            Set(ByVal value As String)
                mHelp = If(value, "")
            End Set
        End Property

        Public Property TagString As String
            Get
                Return mTag
            End Get
            Set(ByVal value As String)
                mTag = If(value, "")
            End Set
        End Property

        Public ReadOnly Property Type As AcMenuItemType
            Get
                Return mType
            End Get
        End Property

        Public ReadOnly Property SubMenu As AcadPopupMenu
            Get
                Return mSubMenu
            End Get
        End Property
    End Class

    Public Class AcadMenuBar
        Private ReadOnly mMenus As New List(Of AcadPopupMenu)

        Public ReadOnly Property Count As Integer
            Get
                Return mMenus.Count
            End Get
        End Property

        Public Function Item(ByVal index As Integer) As AcadPopupMenu
            Return MenuLookup.Find(mMenus, index, Function(m) m.Name, "menu bar")
        End Function

        Friend Function Contains(ByVal menu As AcadPopupMenu) As Boolean
            Return mMenus.Contains(menu)
        End Function

        Friend Sub Insert(ByVal index As Integer, ByVal menu As AcadPopupMenu)
            Dim position As Integer = MenuLookup.InsertPosition(index, mMenus.Count)
            If Not mMenus.Contains(menu) Then mMenus.Insert(position, menu)
        End Sub

        ''' <summary>Host helper: writes every menu on the bar with its items, indented by depth.</summary>
        Public Sub Print()
            For Each menu As AcadPopupMenu In mMenus
                AcadHost.Output.WriteLine(menu.Name)
                PrintItems(menu, 1)
            Next
        End Sub

        Private Shared Sub PrintItems(ByVal menu As AcadPopupMenu, ByVal depth As Integer)
            Dim indent As New String(" "c, depth * 2)
            For i As Integer = 0 To menu.Count - 1
                Dim entry As AcadPopupMenuItem = menu.Item(i)
                Dim line As String
                Select Case entry.Type
                    Case AcMenuItemType.acMenuSeparator
                        line = indent & "----"
                    Case AcMenuItemType.acMenuSubMenu
                        line = indent & entry.Label
                    Case Else
                        line = indent & entry.Label & "  [" & entry.Macro & "]"
                End Select
                If Not entry.Enable Then line &= " (disabled)"
                AcadHost.Output.WriteLine(line)
                If entry.SubMenu IsNot Nothing Then PrintItems(entry.SubMenu, depth + 1)
            Next
        End Sub

        ''' <summary>Host helper: the first item on the bar, at any depth, whose label matches (trimmed, case-insensitive); else Nothing.</summary>
        Public Function FindItem(ByVal label As String) As AcadPopupMenuItem
            If label Is Nothing Then Return Nothing
            For Each menu As AcadPopupMenu In mMenus
                Dim found As AcadPopupMenuItem = FindIn(menu, label.Trim())
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        Private Shared Function FindIn(ByVal menu As AcadPopupMenu, ByVal label As String) As AcadPopupMenuItem
            For i As Integer = 0 To menu.Count - 1
                Dim entry As AcadPopupMenuItem = menu.Item(i)
                If entry.Type <> AcMenuItemType.acMenuSeparator AndAlso String.Equals(entry.Label.Trim(), label, StringComparison.OrdinalIgnoreCase) Then Return entry
                If entry.SubMenu IsNot Nothing Then
                    Dim found As AcadPopupMenuItem = FindIn(entry.SubMenu, label)
                    If found IsNot Nothing Then Return found
                End If
            Next
            Return Nothing
        End Function
    End Class

End Namespace
