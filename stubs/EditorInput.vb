' Part of the AutoCAD stand-in: Autodesk.AutoCAD.EditorInput, the command line: messages and prompts
' answered from the host's typed input, with AutoCAD's rules for defaults, limits, keywords and
' allowed objects.
Imports System.Globalization
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.EditorInput

    Public Enum PromptStatus
        None = 5000
        Modeless = 5027
        Other = 5028
        OK = 5100
        Keyword = -5005
        Cancel = -5002
        [Error] = -5001
    End Enum

    Public Class Keyword
        Public Property GlobalName As String
        Public Property LocalName As String
        Public Property DisplayName As String
    End Class

    Public Class KeywordCollection
        Inherits Collections.ObjectModel.Collection(Of Keyword)

        Public Property [Default] As String

        Public Overloads Sub Add(ByVal globalName As String)
            Add(globalName, globalName, globalName)
        End Sub

        Public Overloads Sub Add(ByVal globalName As String, ByVal localName As String)
            Add(globalName, localName, localName)
        End Sub

        Public Overloads Sub Add(ByVal globalName As String, ByVal localName As String, ByVal displayName As String)
            MyBase.Add(New Keyword With {.GlobalName = globalName, .LocalName = localName, .DisplayName = displayName})
        End Sub

        ''' <summary>As AutoCAD matches: case-insensitive, an exact name or any unique leading part.</summary>
        Friend Function Match(ByVal text As String) As Keyword
            text = text.Trim()
            If text = "" Then Return Nothing
            Dim exact As Keyword = Items.FirstOrDefault(Function(k) String.Equals(k.LocalName, text, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(k.GlobalName, text, StringComparison.OrdinalIgnoreCase))
            If exact IsNot Nothing Then Return exact
            Dim starts As List(Of Keyword) = Items.Where(Function(k) k.LocalName IsNot Nothing AndAlso k.LocalName.StartsWith(text, StringComparison.OrdinalIgnoreCase)).ToList()
            Return If(starts.Count = 1, starts(0), Nothing)
        End Function

        Friend Function Display() As String
            Return String.Join("/", Items.Select(Function(k) k.DisplayName))
        End Function
    End Class

    Public MustInherit Class PromptOptions
        Public Property Message As String
        Public Property AppendKeywordsToMessage As Boolean = True
        Public ReadOnly Property Keywords As New KeywordCollection()

        Protected Sub New(ByVal message As String)
            Me.Message = message
        End Sub

        ''' <summary>The message as shown, with the keywords and the default as AutoCAD appends them.</summary>
        Friend Overridable Function Shown(ByVal defaultText As String) As String
            Dim text As String = If(Message, "")
            Dim tail As String = ""
            If AppendKeywordsToMessage AndAlso Keywords.Count > 0 Then tail &= " [" & Keywords.Display() & "]"
            If defaultText IsNot Nothing Then tail &= " <" & defaultText & ">"
            If tail = "" Then Return text
            Return text.TrimEnd(":"c, " "c) & tail & ": "
        End Function
    End Class

    Public Class PromptPointOptions
        Inherits PromptOptions
        Public Property AllowNone As Boolean
        Public Property UseBasePoint As Boolean
        Public Property BasePoint As Point3d
        Public Property UseDashedLine As Boolean

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptStringOptions
        Inherits PromptOptions
        Public Property AllowSpaces As Boolean
        Public Property UseDefaultValue As Boolean
        Private defaultText As String

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Property DefaultValue As String
            Get
                Return defaultText
            End Get
            Set(ByVal value As String)
                defaultText = value
                UseDefaultValue = True
            End Set
        End Property
    End Class

    Public Class PromptCornerOptions
        Inherits PromptPointOptions

        Public Sub New(ByVal message As String, ByVal basePoint As Point3d)
            MyBase.New(message)
            Me.BasePoint = basePoint
            UseBasePoint = True
        End Sub
    End Class

    Public Class PromptKeywordOptions
        Inherits PromptOptions
        Public Property AllowNone As Boolean

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptNumericalOptions
        Inherits PromptOptions
        Public Property AllowNone As Boolean
        Public Property AllowZero As Boolean = True
        Public Property AllowNegative As Boolean = True
        Public Property UseDefaultValue As Boolean

        Protected Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptDoubleOptions
        Inherits PromptNumericalOptions
        Private defaultNumber As Double

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        ''' <summary>Setting it makes Enter return it, as AutoCAD does.</summary>
        Public Property DefaultValue As Double
            Get
                Return defaultNumber
            End Get
            Set(ByVal value As Double)
                defaultNumber = value
                UseDefaultValue = True
            End Set
        End Property
    End Class

    Public Class PromptDistanceOptions
        Inherits PromptDoubleOptions
        Public Property UseBasePoint As Boolean
        Public Property BasePoint As Point3d
        Public Property UseDashedLine As Boolean

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptIntegerOptions
        Inherits PromptNumericalOptions
        Private defaultNumber As Integer
        Public Property LowerLimit As Integer = Integer.MinValue
        Public Property UpperLimit As Integer = Integer.MaxValue

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Property DefaultValue As Integer
            Get
                Return defaultNumber
            End Get
            Set(ByVal value As Integer)
                defaultNumber = value
                UseDefaultValue = True
            End Set
        End Property
    End Class

    Public Class PromptEntityOptions
        Inherits PromptOptions
        Public Property AllowNone As Boolean
        ''' <summary>
        ''' This stub never reads AllowObjectOnLockedLayer, so a pick on a locked layer is accepted
        ''' whatever it holds; in AutoCAD, GetEntity refuses such objects unless this is set to
        ''' True.
        ''' </summary>
        Public Property AllowObjectOnLockedLayer As Boolean
        Friend RejectMessage As String
        Friend ReadOnly AllowedClasses As New List(Of KeyValuePair(Of Type, Boolean))

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub SetRejectMessage(ByVal message As String)
            RejectMessage = message
        End Sub

        ''' <summary>
        ''' This stub accepts a class without a prior call to SetRejectMessage; AutoCAD throws if
        ''' AddAllowedClass is called before a reject message has been set.
        ''' </summary>
        Public Sub AddAllowedClass(ByVal type As Type, ByVal exactMatch As Boolean)
            AllowedClasses.Add(New KeyValuePair(Of Type, Boolean)(type, exactMatch))
        End Sub

        Friend Function Allows(ByVal ent As Entity) As Boolean
            Return AllowedClasses.Count = 0 OrElse AllowedClasses.Any(Function(c) If(c.Value, ent.GetType() Is c.Key, c.Key.IsInstanceOfType(ent)))
        End Function
    End Class

    Public Class PromptNestedEntityOptions
        Inherits PromptOptions
        Public Property AllowNone As Boolean

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>A pick that may reach inside a block reference, to one of its attributes.</summary>
    Public Class PromptNestedEntityResult
        Inherits PromptEntityResult
        ''' <summary>
        ''' This is always the identity matrix in this stub, whereas AutoCAD gives the transform of
        ''' the block references that contain the picked entity.
        ''' </summary>
        Public ReadOnly Property Transform As Matrix3d = Matrix3d.Identity

        Friend Sub New(ByVal status As PromptStatus, ByVal text As String, ByVal id As ObjectId, ByVal picked As Point3d)
            MyBase.New(status, text, id, picked)
        End Sub

        ''' <summary>
        ''' Only an attribute reference yields a container here, namely its owner; in AutoCAD a pick
        ''' nested inside block references returns the chain of those references, whatever kind of
        ''' entity was hit.
        ''' </summary>
        Public Function GetContainers() As ObjectId()
            If ObjectId.IsNull OrElse Not TypeOf ObjectId.Target Is AttributeReference Then Return {}
            Return {ObjectId.Target.OwnerId}
        End Function
    End Class

    Public Class SelectionTextInputEventArgs
        Inherits EventArgs
        Public ReadOnly Property Input As String

        Friend Sub New(ByVal input As String)
            Me.Input = input
        End Sub
    End Class

    Public Delegate Sub SelectionTextInputEventHandler(ByVal sender As Object, ByVal e As SelectionTextInputEventArgs)

    Public Class PromptSelectionOptions
        Public Property MessageForAdding As String
        Public Property SingleOnly As Boolean
        Public Property AllowDuplicates As Boolean
        Public Property RejectObjectsOnLockedLayers As Boolean
        Public ReadOnly Property Keywords As New KeywordCollection()
        Public Event KeywordInput As SelectionTextInputEventHandler

        Friend Sub RaiseKeywordInput(ByVal input As String)
            RaiseEvent KeywordInput(Me, New SelectionTextInputEventArgs(input))
        End Sub
    End Class

    Public Class SelectionFilter
        Friend ReadOnly Values As TypedValue()

        Public Sub New(ByVal values As TypedValue())
            Me.Values = values
        End Sub
    End Class

    Public Class SelectedObject
        Public ReadOnly Property ObjectId As ObjectId

        Friend Sub New(ByVal id As ObjectId)
            ObjectId = id
        End Sub
    End Class

    Public Class SelectionSet
        Implements IEnumerable
        Private ReadOnly ids As ObjectId()

        Friend Sub New(ByVal ids As IEnumerable(Of ObjectId))
            Me.ids = ids.ToArray()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return ids.Length
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As SelectedObject
            Get
                Return New SelectedObject(ids(index))
            End Get
        End Property

        Public Function GetObjectIds() As ObjectId()
            Return CType(ids.Clone(), ObjectId())
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return ids.Select(Function(id) New SelectedObject(id)).GetEnumerator()
        End Function
    End Class

    Public Class PromptResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property StringResult As String

        Friend Sub New(ByVal status As PromptStatus, ByVal text As String)
            Me.Status = status
            StringResult = text
        End Sub
    End Class

    Public Class PromptPointResult
        Inherits PromptResult
        Public ReadOnly Property Value As Point3d

        Friend Sub New(ByVal status As PromptStatus, ByVal text As String, ByVal value As Point3d)
            MyBase.New(status, text)
            Me.Value = value
        End Sub
    End Class

    Public Class PromptDoubleResult
        Inherits PromptResult
        Public ReadOnly Property Value As Double

        Friend Sub New(ByVal status As PromptStatus, ByVal text As String, ByVal value As Double)
            MyBase.New(status, text)
            Me.Value = value
        End Sub
    End Class

    Public Class PromptIntegerResult
        Inherits PromptResult
        Public ReadOnly Property Value As Integer

        Friend Sub New(ByVal status As PromptStatus, ByVal text As String, ByVal value As Integer)
            MyBase.New(status, text)
            Me.Value = value
        End Sub
    End Class

    Public Class PromptEntityResult
        Inherits PromptResult
        Public ReadOnly Property ObjectId As ObjectId
        Public ReadOnly Property PickedPoint As Point3d

        Friend Sub New(ByVal status As PromptStatus, ByVal text As String, ByVal id As ObjectId, ByVal picked As Point3d)
            MyBase.New(status, text)
            ObjectId = id
            PickedPoint = picked
        End Sub
    End Class

    Public Class PromptSelectionResult
        Inherits PromptResult
        Public ReadOnly Property Value As SelectionSet

        Friend Sub New(ByVal status As PromptStatus, ByVal value As SelectionSet)
            MyBase.New(status, Nothing)
            Me.Value = value
        End Sub
    End Class

    Public Class Editor
        Private ReadOnly ownDocument As Document
        Private previousSelection As ObjectId() = {}

        Friend Sub New(ByVal document As Document)
            ownDocument = document
        End Sub

        ''' <summary>Written as it is; with arguments, formatted with String.Format.</summary>
        Public Sub WriteMessage(ByVal message As String, ParamArray parameter As Object())
            AcadHost.Output.Write(If(parameter.Length = 0, message, String.Format(message, parameter)))
        End Sub

        ''' <summary>UCS to world, of model space or paper space as TILEMODE says.</summary>
        Public Property CurrentUserCoordinateSystem As Matrix3d
            Get
                Return If(ownDocument.Database.TileMode, ownDocument.Database.ModelUcs, ownDocument.Database.PaperUcs)
            End Get
            Set(ByVal value As Matrix3d)
                If ownDocument.Database.TileMode Then ownDocument.Database.ModelUcs = value Else ownDocument.Database.PaperUcs = value
            End Set
        End Property

        ''' <summary>In a layout this is the overall viewport; in model space, none.</summary>
        Public ReadOnly Property CurrentViewportObjectId As ObjectId
            Get
                Return If(ownDocument.Database.TileMode, ObjectId.Null, ownDocument.Database.PaperSpaceVportId)
            End Get
        End Property

        Private Shared Function Number(ByVal text As String, ByRef value As Double) As Boolean
            Return Double.TryParse(text.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, value)
        End Function

        ''' <summary>"x,y[,z]", or Nothing.</summary>
        Friend Shared Function ParsePoint(ByVal text As String) As Point3d?
            Dim parts As String() = text.Split(","c)
            If parts.Length < 2 OrElse parts.Length > 3 Then Return Nothing
            Dim x, y, z As Double
            If Not Number(parts(0), x) OrElse Not Number(parts(1), y) OrElse (parts.Length = 3 AndAlso Not Number(parts(2), z)) Then Return Nothing
            Return New Point3d(x, y, z)
        End Function

        ''' <summary>Asks until the answer is taken. The reader returns True with the result to end the
        ''' prompt, or False after printing why the answer was refused.</summary>
        Private Function Prompt(Of T As PromptResult)(ByVal message As String, ByVal keywords As KeywordCollection, ByVal cancelled As T, ByVal read As Func(Of String, T)) As T
            Do
                Dim answer As String = AcadHost.Host.Ask(message)
                If answer Is Nothing Then Return cancelled
                If keywords IsNot Nothing AndAlso answer.Trim() <> "" Then
                    Dim k As Keyword = keywords.Match(answer)
                    If k IsNot Nothing Then Return CType(Activator.CreateInstance(GetType(T), Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, KeywordArgs(GetType(T), k.GlobalName), Nothing), T)
                End If
                Dim result As T = read(answer)
                If result IsNot Nothing Then Return result
            Loop
        End Function

        Private Shared Function KeywordArgs(ByVal type As Type, ByVal name As String) As Object()
            If type Is GetType(PromptPointResult) Then Return {PromptStatus.Keyword, name, Point3d.Origin}
            If type Is GetType(PromptDoubleResult) Then Return {PromptStatus.Keyword, name, 0.0}
            If type Is GetType(PromptIntegerResult) Then Return {PromptStatus.Keyword, name, 0}
            If type Is GetType(PromptEntityResult) Then Return {PromptStatus.Keyword, name, ObjectId.Null, Point3d.Origin}
            Return {PromptStatus.Keyword, name}
        End Function

        Public ReadOnly Property Document As Document
            Get
                Return ownDocument
            End Get
        End Property

        ''' <summary>Temporary graphics: the vector is printed with its two points and colour.</summary>
        Public Sub DrawVector(ByVal from As Point3d, ByVal [to] As Point3d, ByVal color As Integer, ByVal drawHighlighted As Boolean)
            ' Nothing is drawn in this stub: the vector is printed as a line of text and
            ' drawHighlighted is ignored, where AutoCAD draws temporary graphics on screen.
            AcadHost.Output.StartLine()
            AcadHost.Output.WriteLine("** Vector: " & Entity.Pt(from) & " to " & Entity.Pt([to]) & " colour " & color)
        End Sub

        ''' <summary>A keyword, or Enter for the default keyword.</summary>
        Public Function GetKeywords(ByVal options As PromptKeywordOptions) As PromptResult
            Return Prompt(options.Shown(If(options.AppendKeywordsToMessage, options.Keywords.Default, Nothing)), Nothing, New PromptResult(PromptStatus.Cancel, Nothing),
                Function(answer)
                    If answer.Trim() = "" Then
                        If options.Keywords.Default IsNot Nothing Then Return New PromptResult(PromptStatus.OK, options.Keywords.Default)
                        If options.AllowNone Then Return New PromptResult(PromptStatus.None, "")
                    End If
                    Dim k As Keyword = options.Keywords.Match(answer)
                    If k IsNot Nothing Then Return New PromptResult(PromptStatus.OK, k.GlobalName)
                    AcadHost.Output.WriteLine("Invalid option keyword.")
                    Return Nothing
                End Function)
        End Function

        Public Function GetPoint(ByVal message As String) As PromptPointResult
            Return GetPoint(New PromptPointOptions(message))
        End Function

        Public Function GetPoint(ByVal options As PromptPointOptions) As PromptPointResult
            Return Prompt(options.Shown(Nothing), options.Keywords, New PromptPointResult(PromptStatus.Cancel, Nothing, Point3d.Origin),
                Function(answer)
                    If answer.Trim() = "" Then
                        If options.AllowNone Then Return New PromptPointResult(PromptStatus.None, Nothing, Point3d.Origin)
                        AcadHost.Output.WriteLine("Point or option keyword required.")
                        Return Nothing
                    End If
                    Dim p As Point3d? = ParsePoint(answer)
                    If p Is Nothing Then
                        AcadHost.Output.WriteLine("Invalid point.")
                        Return Nothing
                    End If
                    Return New PromptPointResult(PromptStatus.OK, Nothing, p.Value)
                End Function)
        End Function

        ''' <summary>A number, or a second point whose distance from the base point is taken.</summary>
        Public Function GetDistance(ByVal options As PromptDistanceOptions) As PromptDoubleResult
            Return GetNumber(options, options.DefaultValue, True, Function(answer)
                                                                     Dim p As Point3d? = ParsePoint(answer)
                                                                     If p Is Nothing Then Return Nothing
                                                                     Dim first As Point3d = options.BasePoint
                                                                     If Not options.UseBasePoint Then
                                                                         Dim second As String = AcadHost.Host.Ask("Specify second point: ")
                                                                         If second Is Nothing OrElse ParsePoint(second) Is Nothing Then Return Nothing
                                                                         first = p.Value
                                                                         p = ParsePoint(second)
                                                                     End If
                                                                     Return first.DistanceTo(p.Value)
                                                                 End Function)
        End Function

        Public Function GetDistance(ByVal message As String) As PromptDoubleResult
            Return GetDistance(New PromptDistanceOptions(message))
        End Function

        Public Function GetDouble(ByVal options As PromptDoubleOptions) As PromptDoubleResult
            Return GetNumber(options, options.DefaultValue, True, Nothing)
        End Function

        Public Function GetDouble(ByVal message As String) As PromptDoubleResult
            Return GetDouble(New PromptDoubleOptions(message))
        End Function

        Private Function GetNumber(ByVal options As PromptNumericalOptions, ByVal defaultValue As Double, ByVal real As Boolean, ByVal fromPoint As Func(Of String, Double?)) As PromptDoubleResult
            Dim defaultText As String = If(options.UseDefaultValue, defaultValue.ToString(CultureInfo.InvariantCulture), Nothing)
            Return Prompt(options.Shown(defaultText), options.Keywords, New PromptDoubleResult(PromptStatus.Cancel, Nothing, 0),
                Function(answer)
                    If answer.Trim() = "" Then
                        If options.UseDefaultValue Then Return New PromptDoubleResult(PromptStatus.OK, Nothing, defaultValue)
                        If options.AllowNone Then Return New PromptDoubleResult(PromptStatus.None, Nothing, 0)
                        AcadHost.Output.WriteLine("Requires numeric " & If(real, "distance or two points.", "value."))
                        Return Nothing
                    End If
                    Dim value As Double
                    Dim taken As Double? = Nothing
                    If Number(answer, value) Then
                        taken = value
                    ElseIf fromPoint IsNot Nothing Then
                        taken = fromPoint(answer)
                    End If
                    If taken Is Nothing OrElse (Not real AndAlso taken.Value <> Math.Truncate(taken.Value)) Then
                        AcadHost.Output.WriteLine(If(real, "Requires numeric distance or two points.", "Requires an integer value."))
                        Return Nothing
                    End If
                    If taken.Value = 0 AndAlso Not options.AllowZero Then
                        AcadHost.Output.WriteLine("Value must be nonzero.")
                        Return Nothing
                    End If
                    If taken.Value < 0 AndAlso Not options.AllowNegative Then
                        AcadHost.Output.WriteLine("Value must be positive.")
                        Return Nothing
                    End If
                    Return New PromptDoubleResult(PromptStatus.OK, Nothing, taken.Value)
                End Function)
        End Function

        Public Function GetInteger(ByVal options As PromptIntegerOptions) As PromptIntegerResult
            Do
                Dim r As PromptDoubleResult = GetNumber(options, options.DefaultValue, False, Nothing)
                If r.Status <> PromptStatus.OK Then Return New PromptIntegerResult(r.Status, r.StringResult, 0)
                If r.Value >= options.LowerLimit AndAlso r.Value <= options.UpperLimit Then Return New PromptIntegerResult(PromptStatus.OK, Nothing, CInt(r.Value))
                AcadHost.Output.WriteLine(If(r.Value < options.LowerLimit, "Value must be " & options.LowerLimit & " or greater.", "Value must be " & options.UpperLimit & " or less."))
            Loop
        End Function

        Public Function GetInteger(ByVal message As String) As PromptIntegerResult
            Return GetInteger(New PromptIntegerOptions(message))
        End Function

        Public Function GetString(ByVal message As String) As PromptResult
            Dim answer As String = AcadHost.Host.Ask(message)
            If answer Is Nothing Then Return New PromptResult(PromptStatus.Cancel, "")
            Return New PromptResult(PromptStatus.OK, answer)
        End Function

        ''' <summary>Text; without AllowSpaces a space ends it, as AutoCAD takes it. Enter gives the default.</summary>
        Public Function GetString(ByVal options As PromptStringOptions) As PromptResult
            Return Prompt(options.Shown(If(options.UseDefaultValue, options.DefaultValue, Nothing)), options.Keywords, New PromptResult(PromptStatus.Cancel, ""),
                Function(answer)
                    If answer = "" AndAlso options.UseDefaultValue Then Return New PromptResult(PromptStatus.OK, options.DefaultValue)
                    Return New PromptResult(PromptStatus.OK, If(options.AllowSpaces, answer, answer.Split(" "c)(0)))
                End Function)
        End Function

        ''' <summary>The other corner of a rectangle from the base point.</summary>
        Public Function GetCorner(ByVal options As PromptCornerOptions) As PromptPointResult
            Return GetPoint(options)
        End Function

        ''' <summary>An entity's handle, with an optional pick point after "@" ("2A@5,0").</summary>
        Public Function GetEntity(ByVal options As PromptEntityOptions) As PromptEntityResult
            Return PickEntity(options, False)
        End Function

        ''' <summary>A pick on an attribute takes its block reference, unless the pick is nested.</summary>
        Private Function PickEntity(ByVal options As PromptEntityOptions, ByVal nested As Boolean) As PromptEntityResult
            Return Prompt(options.Shown(Nothing), options.Keywords, New PromptEntityResult(PromptStatus.Cancel, Nothing, ObjectId.Null, Point3d.Origin),
                Function(answer)
                    If answer.Trim() = "" Then
                        If options.AllowNone Then Return New PromptEntityResult(PromptStatus.None, Nothing, ObjectId.Null, Point3d.Origin)
                        Return New PromptEntityResult(PromptStatus.Error, Nothing, ObjectId.Null, Point3d.Origin)
                    End If
                    Dim parts As String() = answer.Trim().Split("@"c)
                    Dim ent As Entity = ownDocument.Database.FindEntity(parts(0))
                    If Not nested AndAlso TypeOf ent Is AttributeReference Then ent = CType(ent.OwnerId.Target, Entity)
                    Dim picked As Point3d? = If(parts.Length > 1, ParsePoint(parts(1)), If(ent Is Nothing, Nothing, ent.PickPoint()))
                    If ent Is Nothing OrElse picked Is Nothing Then
                        AcadHost.Output.WriteLine("Nothing selected.")
                        Return Nothing
                    End If
                    If Not options.Allows(ent) Then
                        AcadHost.Output.WriteLine(If(options.RejectMessage, "Invalid object."))
                        Return Nothing
                    End If
                    Return New PromptEntityResult(PromptStatus.OK, Nothing, ent.ObjectId, picked.Value)
                End Function)
        End Function

        Public Function GetNestedEntity(ByVal options As PromptNestedEntityOptions) As PromptNestedEntityResult
            Dim entityOptions As New PromptEntityOptions(options.Message) With {.AllowNone = options.AllowNone, .AppendKeywordsToMessage = options.AppendKeywordsToMessage}
            Dim r As PromptEntityResult = PickEntity(entityOptions, True)
            Return New PromptNestedEntityResult(r.Status, r.StringResult, r.ObjectId, r.PickedPoint)
        End Function

        Public Function GetEntity(ByVal message As String) As PromptEntityResult
            Return GetEntity(New PromptEntityOptions(message))
        End Function

        ''' <summary>ALL, P (the previous set) or handles; only what the filter and options allow is kept.
        ''' A keyword raises KeywordInput and the prompt goes on.</summary>
        Public Function GetSelection(ByVal options As PromptSelectionOptions, ByVal filter As SelectionFilter) As PromptSelectionResult
            If UsesPickSet AndAlso ImpliedSelection.Any(Function(id) Not id.IsErased) Then
                Dim picked As List(Of ObjectId) = ImpliedSelection.Where(Function(id) Not id.IsErased AndAlso Allowed(CType(id.Target, Entity), options, filter)).ToList()
                ImpliedSelection = {}
                If picked.Count > 0 Then Return New PromptSelectionResult(PromptStatus.OK, New SelectionSet(picked))
            End If
            Dim message As String = If(options.MessageForAdding, "Select objects: ")
            If options.Keywords.Count > 0 Then message = message.TrimEnd(":"c, " "c) & " [" & options.Keywords.Display() & "]: "
            Do
                Dim answer As String = AcadHost.Host.Ask(message)
                If answer Is Nothing Then Return New PromptSelectionResult(PromptStatus.Cancel, Nothing)
                Dim k As Keyword = options.Keywords.Match(answer)
                If k IsNot Nothing Then
                    options.RaiseKeywordInput(k.GlobalName)
                    Continue Do
                End If
                Dim found As New List(Of ObjectId)
                For Each word As String In answer.Split(New Char() {" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                    If word.Equals("ALL", StringComparison.OrdinalIgnoreCase) Then
                        found.AddRange(ownDocument.Database.ModelSpace().Entities.Where(Function(e) Not e.IsErased).Select(Function(e) e.ObjectId))
                    ElseIf word.Equals("P", StringComparison.OrdinalIgnoreCase) Then
                        found.AddRange(previousSelection.Where(Function(id) Not id.IsErased))
                    Else
                        Dim ent As Entity = ownDocument.Database.FindEntity(word)
                        If ent IsNot Nothing Then found.Add(ent.ObjectId)
                    End If
                Next
                Dim kept As List(Of ObjectId) = found.Where(Function(id) Allowed(CType(id.Target, Entity), options, filter)).ToList()
                If Not options.AllowDuplicates Then kept = kept.Distinct().ToList()
                If options.SingleOnly AndAlso kept.Count > 1 Then kept = kept.Take(1).ToList()
                AcadHost.Output.WriteLine(kept.Count & " found")
                If kept.Count = 0 Then Return New PromptSelectionResult(PromptStatus.Error, Nothing)
                previousSelection = kept.ToArray()
                Return New PromptSelectionResult(PromptStatus.OK, New SelectionSet(kept))
            Loop
        End Function

        ''' <summary>The pickfirst set: objects selected before a command. The host clears it when a
        ''' command that doesn't use it starts, and after a command without the Redraw flag.</summary>
        Friend Property ImpliedSelection As ObjectId() = {}
        ''' <summary>Set by the host while a command with the UsePickSet flag runs.</summary>
        Friend Property UsesPickSet As Boolean

        Public Function SelectImplied() As PromptSelectionResult
            Dim kept As ObjectId() = ImpliedSelection.Where(Function(id) Not id.IsErased).ToArray()
            Return New PromptSelectionResult(If(kept.Length = 0, PromptStatus.Error, PromptStatus.OK), If(kept.Length = 0, Nothing, New SelectionSet(kept)))
        End Function

        Public Sub SetImpliedSelection(ByVal selectedObjects As ObjectId())
            ImpliedSelection = selectedObjects.ToArray()
        End Sub

        ''' <summary>Every entity of the drawing that the filter allows; Error when none.</summary>
        Public Function SelectAll(ByVal filter As SelectionFilter) As PromptSelectionResult
            ' This stub searches model space only; AutoCAD's SelectAll, like ssget "X", also
            ' returns entities that lie in paper space layouts.
            Dim kept As List(Of ObjectId) = ownDocument.Database.ModelSpace().Entities.Where(Function(e) Not e.IsErased AndAlso (filter Is Nothing OrElse AcadHost.Filter.Matches(e, filter.Values))).Select(Function(e) e.ObjectId).ToList()
            Return New PromptSelectionResult(If(kept.Count = 0, PromptStatus.Error, PromptStatus.OK), If(kept.Count = 0, Nothing, New SelectionSet(kept)))
        End Function

        Public Function SelectAll() As PromptSelectionResult
            Return SelectAll(Nothing)
        End Function

        Public Sub Regen()
            ' Only a message is printed in this stub; AutoCAD regenerates the drawing display.
            AcadHost.Output.StartLine()
            AcadHost.Output.WriteLine("Regenerating model.")
        End Sub

        Public Function GetSelection(ByVal options As PromptSelectionOptions) As PromptSelectionResult
            Return GetSelection(options, Nothing)
        End Function

        Public Function GetSelection() As PromptSelectionResult
            Return GetSelection(New PromptSelectionOptions(), Nothing)
        End Function

        Private Function Allowed(ByVal ent As Entity, ByVal options As PromptSelectionOptions, ByVal filter As SelectionFilter) As Boolean
            If options.RejectObjectsOnLockedLayers AndAlso ownDocument.Database.LayerOf(ent).IsLocked Then Return False
            Return filter Is Nothing OrElse AcadHost.Filter.Matches(ent, filter.Values)
        End Function

        ''' <summary>Object snap of a point; "nea" (nearest) takes the closest point on the closest curve
        ''' within the aperture. Other modes, or nothing near, leave the point as it is.</summary>
        Public Function Snap(ByVal snapMode As String, ByVal input As Point3d) As Point3d
            If snapMode Is Nothing OrElse Not snapMode.TrimStart("_"c).StartsWith("nea", StringComparison.OrdinalIgnoreCase) Then Return input
            Dim aperture As Double = CDbl(Application.GetSystemVariable("VIEWSIZE")) / 50
            Dim best As Point3d = input
            Dim bestDistance As Double = aperture
            For Each c As Curve In ownDocument.Database.ModelSpace().Entities.OfType(Of Curve)().Where(Function(e) Not e.IsErased)
                Dim p As Point3d = c.GetClosestPointTo(input, False)
                If p.DistanceTo(input) <= bestDistance Then
                    best = p
                    bestDistance = p.DistanceTo(input)
                End If
            Next
            Return best
        End Function
    End Class

End Namespace
