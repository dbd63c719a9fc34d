''' <summary>Shared steps of the tests: a drawing from drawing-file lines, typed input, what the
''' drawing holds afterwards.</summary>
Public Module Drawings

    ''' <summary>A new drawing holding these drawing-file lines (handles from B on).</summary>
    Public Sub Drawing(ByVal ParamArray lines As String())
        Dim path As String = IO.Path.GetTempFileName()
        IO.File.WriteAllLines(path, lines)
        Host.NewDocument(path)
    End Sub

    ''' <summary>Types the lines (an empty one is Enter) and returns what the host printed.</summary>
    Public Function Run(ByVal ParamArray lines As String()) As String
        Return Host.Run(String.Join(vbLf, lines) & vbLf)
    End Function

    ''' <summary>The drawing as the host prints it, one object a line.</summary>
    Public Function Printed() As String
        Return Run("DRAWING")
    End Function

End Module
