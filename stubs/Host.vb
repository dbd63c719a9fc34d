' The AutoCAD stand-in's host program: it loads the plug-in assemblies named on its command line,
' starts each IExtensionApplication, registers their commands and Lisp functions, and runs what is
' typed on standard input as AutoCAD's command line would. Commands AutoCAD itself would run (sent
' through acedCmd or SendStringToExecute) are not rebuilt: each is printed as one "Command:" line.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace AcadHost

    ''' <summary>Thrown at a prompt once typed input has run out twice in one command: the command ends.</summary>
    Public Class CommandEndedException
        Inherits System.Exception

        Public Sub New()
            MyBase.New("Input ended.")
        End Sub
    End Class

    Public NotInheritable Class Host

        <UnmanagedFunctionPointer(CallingConvention.Cdecl)>
        Private Delegate Function CommandCallback(ByVal resbuf As IntPtr) As Integer

        <DllImport("acad.exe", EntryPoint:="acadhost_register", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Sub RegisterCallback(ByVal callback As CommandCallback)
        End Sub

        Private Shared ReadOnly commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        Private Shared ReadOnly flagsOf As New Dictionary(Of MethodInfo, CommandFlags)
        Private Shared ReadOnly lispFunctions As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        Private Shared ReadOnly instances As New Dictionary(Of Type, Object)
        Private Shared ReadOnly loaded As New HashSet(Of Assembly)
        Private Shared ReadOnly typed As New LinkedList(Of String)
        Private Shared ReadOnly deferred As New List(Of String)
        Private Shared callback As CommandCallback
        Private Shared input As TextReader = New StringReader("")
        Private Shared running As Boolean
        Private Shared cancelsAtEnd As Integer
        Private Const SentMark As String = ChrW(1)

        Public Shared Function Main(ByVal args As String()) As Integer
            Dim plugins = args.Where(Function(a) a.EndsWith(".dll", StringComparison.OrdinalIgnoreCase))
            Start(plugins, args.FirstOrDefault(Function(a) Not a.EndsWith(".dll", StringComparison.OrdinalIgnoreCase)))
            Run(Console.In)
            Return 0
        End Function

        ''' <summary>Opens a new drawing (or the drawing file given) and loads the plug-ins not yet loaded.</summary>
        Public Shared Sub Start(ByVal plugins As IEnumerable(Of String), Optional ByVal drawingPath As String = Nothing)
            If callback Is Nothing Then
                callback = AddressOf RunHostCommand
                RegisterCallback(callback)
            End If
            NewDocument(drawingPath)
            For Each path As String In plugins
                Load(Assembly.LoadFrom(IO.Path.GetFullPath(path)))
            Next
        End Sub

        Public Shared Sub NewDocument(Optional ByVal drawingPath As String = Nothing)
            instances.Clear()
            typed.Clear()
            deferred.Clear()
            Autodesk.AutoCAD.Interop.AcadApplication.Reset()
            Application.DocumentManager.MdiActiveDocument = New Document("Drawing1.dwg", IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "acad"))
            If drawingPath IsNot Nothing Then DrawingFile.Read(drawingPath, Application.DocumentManager.MdiActiveDocument.Database)
        End Sub

        Private Shared Sub Load(ByVal assembly As Assembly)
            If Not loaded.Add(assembly) Then Return
            For Each type As Type In assembly.GetTypes()
                For Each method As MethodInfo In type.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
                    For Each attribute As CommandMethodAttribute In method.GetCustomAttributes(GetType(CommandMethodAttribute), False)
                        commands(attribute.GlobalName) = method
                        flagsOf(method) = attribute.Flags
                    Next
                    For Each attribute As LispFunctionAttribute In method.GetCustomAttributes(GetType(LispFunctionAttribute), False)
                        lispFunctions(attribute.GlobalName) = method
                    Next
                Next
            Next
            For Each type As Type In assembly.GetTypes().Where(Function(t) GetType(IExtensionApplication).IsAssignableFrom(t) AndAlso Not t.IsAbstract)
                Try
                    CType(Activator.CreateInstance(type), IExtensionApplication).Initialize()
                Catch ex As System.Exception
                    Report(ex)
                End Try
            Next
        End Sub

        Public Shared ReadOnly Property CommandNames As IEnumerable(Of String)
            Get
                Return commands.Keys
            End Get
        End Property

        ''' <summary>For tests: runs the typed lines and returns what the host printed.</summary>
        Public Shared Function Run(ByVal lines As String) As String
            Dim previous As TextWriter = Output.Writer
            Dim captured As New StringWriter()
            Output.Writer = captured
            Try
                Run(New StringReader(lines))
            Finally
                Output.Writer = previous
            End Try
            Return captured.ToString()
        End Function

        Public Shared Sub Run(ByVal reader As TextReader)
            input = reader
            Do
                Dim line As String = NextLine()
                If line Is Nothing Then Exit Do
                If Not Execute(line) Then Exit Do
            Loop
        End Sub

        Private Shared Function NextLine() As String
            If typed.Count > 0 Then
                Dim line As String = typed.First.Value
                typed.RemoveFirst()
                Return line
            End If
            Return input.ReadLine()
        End Function

        ''' <summary>Queues text as typed input: during a command, for after it ends.</summary>
        Public Shared Sub QueueTyped(ByVal text As String)
            If running Then deferred.Add(text) Else typed.AddLast(SentMark & text)
        End Sub

        ''' <summary>Runs one line typed at the command prompt. False when the host is to quit.</summary>
        Private Shared Function Execute(ByVal line As String) As Boolean
            If line.StartsWith(SentMark) Then
                ExecuteSent(line.Substring(1))
                Return True
            End If
            line = line.Trim()
            If line = "" Then Return True
            Output.StartLine()
            Output.WriteLine("Command: " & line)
            Dim name As String = line.Split(" "c)(0)
            Dim rest As String = line.Substring(name.Length).Trim()
            If line.StartsWith("(") Then
                CallLisp(line)
            ElseIf commands.ContainsKey(name) AndAlso rest = "" Then
                RunCommand(commands(name))
            Else
                Select Case name.ToUpperInvariant()
                    Case "QUIT", "EXIT" : Return False
                    Case "DRAWING" : DrawingFile.Write(Application.DocumentManager.MdiActiveDocument.Database)
                    Case "MENUBAR" : CType(Application.AcadApplication, Autodesk.AutoCAD.Interop.AcadApplication).MenuBar.Print()
                    Case "MENUPICK" : PickMenuItem(rest)
                    Case "SETVAR" : SetVariable(rest)
                    Case "CLICK"
                        If Not Application.StatusBar.Click(rest) Then Output.WriteLine("No status-bar pane or tray item """ & rest & """.")
                    Case "CLOSEBUBBLE"
                        If Application.StatusBar.CloseBubbles() = 0 Then Output.WriteLine("No bubble window is open.")
                    Case Else : Output.WriteLine("Unknown command """ & name.ToUpperInvariant() & """.  Press F1 for help.")
                End Select
            End If
            Return True
        End Function

        ''' <summary>Sent text: a plug-in command named first runs, its other tokens answering its
        ''' prompts; anything else is AutoCAD's own command and is printed.</summary>
        Private Shared Sub ExecuteSent(ByVal text As String)
            Dim tokens As List(Of String) = Regex.Split(text, "\r\n|[ \n\r]").ToList()
            If tokens.Count > 1 AndAlso tokens(tokens.Count - 1) = "" Then tokens.RemoveAt(tokens.Count - 1)
            Dim name As String = tokens(0).TrimStart("."c, "_"c)
            If commands.ContainsKey(name) Then
                For i As Integer = tokens.Count - 1 To 1 Step -1
                    typed.AddFirst(tokens(i))
                Next
                Output.StartLine()
                Output.WriteLine("Command: " & name)
                RunCommand(commands(name))
            Else
                Output.StartLine()
                Output.WriteLine("Command: " & String.Join(" ", tokens.Select(Function(t) If(t = "", """""", t))))
            End If
        End Sub

        Private Shared Function Target(ByVal method As MethodInfo) As Object
            If method.IsStatic Then Return Nothing
            If Not instances.ContainsKey(method.DeclaringType) Then instances(method.DeclaringType) = Activator.CreateInstance(method.DeclaringType, True)
            Return instances(method.DeclaringType)
        End Function

        ''' <summary>Runs a command. One that doesn't use the pickfirst set clears it first; one
        ''' without the Redraw flag clears it when it ends.</summary>
        Private Shared Sub RunCommand(ByVal method As MethodInfo)
            Dim editor As Autodesk.AutoCAD.EditorInput.Editor = Application.DocumentManager.MdiActiveDocument.Editor
            Dim flags As CommandFlags = flagsOf(method)
            If (flags And CommandFlags.UsePickSet) = 0 Then editor.ImpliedSelection = {}
            editor.UsesPickSet = (flags And CommandFlags.UsePickSet) <> 0
            running = True
            cancelsAtEnd = 0
            Try
                method.Invoke(Target(method), Nothing)
            Catch ex As TargetInvocationException
                Report(ex.InnerException)
            Finally
                editor.UsesPickSet = False
                If (flags And CommandFlags.Redraw) = 0 Then editor.ImpliedSelection = {}
                running = False
                For i As Integer = deferred.Count - 1 To 0 Step -1
                    typed.AddFirst(SentMark & deferred(i))
                Next
                deferred.Clear()
            End Try
        End Sub

        Private Shared Sub CallLisp(ByVal line As String)
            ' Only a flat call is read. The outer parentheses are trimmed and the rest is split
            ' into quoted strings and space-separated words, so nested expressions are not
            ' evaluated as AutoLISP would evaluate them. A bare symbol reaches the function as its
            ' own text rather than its value.
            Dim parts As List(Of String) = Regex.Matches(line.Trim("("c, ")"c, " "c), """[^""]*""|\S+").Cast(Of Match)().Select(Function(m) m.Value).ToList()
            Dim method As MethodInfo = Nothing
            If parts.Count = 0 OrElse Not lispFunctions.TryGetValue(parts(0), method) Then
                Output.WriteLine("; error: no function definition: " & If(parts.Count = 0, "nil", parts(0).ToUpperInvariant()))
                Return
            End If
            Dim args As ResultBuffer = Nothing
            If parts.Count > 1 Then
                args = New ResultBuffer()
                For Each part As String In parts.Skip(1)
                    Dim number As Double
                    If part.StartsWith("""") Then
                        args.Add(New TypedValue(5005, part.Trim(""""c)))
                    ElseIf Double.TryParse(part, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then
                        args.Add(If(part.Contains("."), New TypedValue(5001, number), New TypedValue(5003, CShort(number))))
                    Else
                        args.Add(New TypedValue(5005, part))
                    End If
                Next
            End If
            running = True
            cancelsAtEnd = 0
            Try
                Dim result As Object = method.Invoke(Target(method), If(method.GetParameters().Length = 1, New Object() {args}, Nothing))
                Output.StartLine()
                ' The result is printed through Convert.ToString, so a string comes out without
                ' the quotes AutoLISP shows around a returned string.
                Output.WriteLine(If(result Is Nothing, "nil", Convert.ToString(result, CultureInfo.InvariantCulture)))
            Catch ex As TargetInvocationException
                Report(ex.InnerException)
            Finally
                running = False
            End Try
        End Sub

        Private Shared Sub Report(ByVal ex As System.Exception)
            Output.StartLine()
            If TypeOf ex Is CommandEndedException Then
                Output.WriteLine("*Cancel*")
            Else
                Output.WriteLine("** Unhandled exception: " & ex.GetType().FullName & ": " & ex.Message)
            End If
        End Sub

        ''' <summary>Asks at a prompt: the next typed line, or Nothing for Esc ("*cancel*") and for
        ''' input that has run out. The message and the answer are echoed.</summary>
        Public Shared Function Ask(ByVal message As String) As String
            Output.Write(message)
            Dim answer As String = NextLine()
            If answer IsNot Nothing AndAlso answer.StartsWith(SentMark) Then
                typed.AddFirst(answer)
                answer = Nothing
            End If
            If answer Is Nothing Then
                cancelsAtEnd += 1
                Output.WriteLine("*Cancel*")
                If cancelsAtEnd > 1 Then Throw New CommandEndedException()
                Return Nothing
            End If
            If String.Equals(answer.Trim(), "*cancel*", StringComparison.OrdinalIgnoreCase) Then
                Output.WriteLine("*Cancel*")
                Return Nothing
            End If
            Output.WriteLine(answer)
            Return answer
        End Function

        Private Shared Sub PickMenuItem(ByVal label As String)
            Dim item As Autodesk.AutoCAD.Interop.AcadPopupMenuItem = CType(Application.AcadApplication, Autodesk.AutoCAD.Interop.AcadApplication).MenuBar.FindItem(label)
            If item Is Nothing Then
                Output.WriteLine("No menu item """ & label & """.")
            ElseIf Not item.Enable Then
                Output.WriteLine("Menu item """ & label & """ is disabled.")
            Else
                ' In AutoCAD, ^C in a macro cancels a running command. Here it is dropped, because
                ' a menu pick is only reached from the command prompt, where no command is
                ' running.
                typed.AddFirst(SentMark & item.Macro.Replace("^C", ""))
            End If
        End Sub

        ''' <summary>SETVAR name value, or SETVAR alone to be asked for both.</summary>
        Private Shared Sub SetVariable(ByVal rest As String)
            Dim name As String = rest.Split(" "c)(0)
            Dim value As String = rest.Substring(name.Length).Trim()
            If name = "" Then name = Ask("Enter variable name: ")
            If name Is Nothing Then Return
            Try
                Dim current As Object = Application.GetSystemVariable(name)
                If value = "" Then value = Ask("Enter new value for " & name.ToUpperInvariant() & " <" & Convert.ToString(current, CultureInfo.InvariantCulture) & ">: ")
                If value Is Nothing OrElse value = "" Then Return
                Application.SetSystemVariable(name, If(TypeOf current Is Point3d, CObj(Entity.ParsePoint(value)), value))
            Catch ex As System.Exception
                Output.WriteLine("** " & ex.Message)
            End Try
        End Sub

        ''' <summary>acedCmd's callback: prints the command held in the result buffer.</summary>
        Private Shared Function RunHostCommand(ByVal resbuf As IntPtr) As Integer
            Dim rb As ResultBuffer = ResultBuffer.FromHandle(resbuf)
            If rb Is Nothing Then Return -5001
            Output.StartLine()
            Output.WriteLine("Command: " & String.Join(" ", rb.AsArray().Select(AddressOf Token)))
            Return 5100
        End Function

        Private Shared Function Token(ByVal value As TypedValue) As String
            If TypeOf value.Value Is Point3d Then Return Entity.Pt(CType(value.Value, Point3d))
            If TypeOf value.Value Is ObjectId Then Return CType(value.Value, ObjectId).Handle.ToString()
            If TypeOf value.Value Is Double Then Return Entity.Num(CDbl(value.Value))
            Dim text As String = Convert.ToString(value.Value, CultureInfo.InvariantCulture)
            Return If(text = "", """""", text)
        End Function
    End Class

End Namespace
