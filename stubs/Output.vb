' Part of the AutoCAD stand-in: where the host writes what AutoCAD would show on its command line.
Namespace AcadHost
    Public NotInheritable Class Output
        Public Shared Writer As System.IO.TextWriter = Console.Out
        Private Shared atLineStart As Boolean = True

        Public Shared Sub Write(ByVal text As String)
            If String.IsNullOrEmpty(text) Then Return
            Writer.Write(text)
            atLineStart = text.EndsWith(vbLf)
        End Sub

        Public Shared Sub WriteLine(ByVal text As String)
            Write(text & vbLf)
        End Sub

        ''' <summary>Ends the line that is open, so that what follows starts a line of its own.</summary>
        Public Shared Sub StartLine()
            If Not atLineStart Then WriteLine("")
        End Sub
    End Class
End Namespace
