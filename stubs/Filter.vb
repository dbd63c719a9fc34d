' Part of the AutoCAD stand-in: selection filters, as AutoCAD reads them: DXF group codes with
' wildcard patterns (comma-separated alternatives, # @ . * ? ~ [...]) and the -4 operators
' <AND AND> <OR OR> <XOR XOR> <NOT NOT>.
Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.DatabaseServices

Namespace AcadHost

    Public NotInheritable Class Filter

        Public Shared Function Matches(ByVal ent As Entity, ByVal values As TypedValue()) As Boolean
            Dim position As Integer = 0
            Return Group(ent, values, position, "AND", Nothing)
        End Function

        ''' <summary>Reads terms up to the closing operator and combines them.</summary>
        Private Shared Function Group(ByVal ent As Entity, ByVal values As TypedValue(), ByRef position As Integer, ByVal op As String, ByVal closing As String) As Boolean
            Dim results As New List(Of Boolean)
            Do While position < values.Length
                Dim v As TypedValue = values(position)
                position += 1
                ' This stub throws InvalidInput for relational -4 operators such as ">" or "!=",
                ' and treats the "<" forms as an opening group, though AutoCAD accepts them as
                ' comparisons.
                If v.TypeCode = -4 Then
                    Dim text As String = CStr(v.Value).Trim().ToUpperInvariant()
                    If text.StartsWith("<") Then
                        results.Add(Group(ent, values, position, text.Substring(1), text.Substring(1) & ">"))
                        Continue Do
                    End If
                    If text = closing Then Exit Do
                    Throw New Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidInput)
                End If
                results.Add(Term(ent, v))
            Loop
            Select Case op
                Case "AND" : Return results.All(Function(r) r)
                Case "OR" : Return results.Any(Function(r) r)
                ' XOR and NOT take any number of terms here, with XOR true when exactly one term
                ' is true; AutoCAD requires exactly two operands for XOR and one for NOT.
                Case "XOR" : Return results.Where(Function(r) r).Count() = 1
                Case "NOT" : Return Not results.All(Function(r) r)
            End Select
            Throw New Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidInput)
        End Function

        Private Shared Function Term(ByVal ent As Entity, ByVal v As TypedValue) As Boolean
            Dim actual As Object = ent.DxfValue(v.TypeCode)
            If actual Is Nothing OrElse v.Value Is Nothing Then Return False
            If TypeOf v.Value Is String Then Return Wildcard(CStr(v.Value), Convert.ToString(actual, Globalization.CultureInfo.InvariantCulture))
            Return Convert.ToDouble(actual) = Convert.ToDouble(v.Value)
        End Function

        ''' <summary>AutoCAD's wildcards, case-insensitive.</summary>
        Friend Shared Function Wildcard(ByVal pattern As String, ByVal text As String) As Boolean
            For Each alternative As String In pattern.Split(","c)
                Dim negate As Boolean = alternative.StartsWith("~")
                Dim body As String = If(negate, alternative.Substring(1), alternative)
                Dim rx As String = "^" & Regex.Replace(body, "[#@.*?\[\]~`]|[^#@.*?\[\]~`]+",
                    Function(m)
                        Select Case m.Value
                            Case "#" : Return "[0-9]"
                            Case "@" : Return "[A-Za-z]"
                            Case "." : Return "[^A-Za-z0-9]"
                            Case "*" : Return ".*"
                            Case "?" : Return "."
                            Case "[", "]" : Return m.Value
                            Case "~" : Return "^"
                            Case Else : Return Regex.Escape(m.Value)
                        End Select
                    End Function) & "$"
                If Regex.IsMatch(text, rx, RegexOptions.IgnoreCase) <> negate Then Return True
            Next
            Return False
        End Function
    End Class

End Namespace
