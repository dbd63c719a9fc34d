' Part of the AutoCAD stand-in: Autodesk.AutoCAD.Colors, colours by layer, by block, by AutoCAD Color
' Index (ACI) or true colour, and the ACI palette.
Namespace Autodesk.AutoCAD.Colors

    ''' <summary>
    ''' AutoCAD's ColorMethod also has LayerOff and LayerFrozen, which this stub leaves out.
    ''' </summary>
    Public Enum ColorMethod
        ByBlock = 193
        ByLayer = 192
        ByColor = 194
        ByAci = 195
        ByPen = 196
        Foreground = 197
        None = 200
    End Enum

    Public NotInheritable Class Color
        Public ReadOnly Property ColorMethod As ColorMethod
        ''' <summary>The ACI index (256 by layer, 0 by block), or the nearest one for a true colour.</summary>
        Public ReadOnly Property ColorIndex As Short
        Private ReadOnly rgb As Integer

        Private Sub New(ByVal method As ColorMethod, ByVal index As Short, ByVal rgb As Integer)
            ColorMethod = method
            ColorIndex = index
            Me.rgb = rgb
        End Sub

        Public Shared Function FromColorIndex(ByVal method As ColorMethod, ByVal index As Short) As Color
            Select Case method
                Case ColorMethod.ByLayer : Return New Color(method, 256, EntityColor.LookUpRgb(7))
                Case ColorMethod.ByBlock : Return New Color(method, 0, EntityColor.LookUpRgb(7))
                Case ColorMethod.ByAci
                    If index = 256 Then Return FromColorIndex(ColorMethod.ByLayer, 256)
                    If index = 0 Then Return FromColorIndex(ColorMethod.ByBlock, 0)
                    If index < 1 OrElse index > 255 Then Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput)
                    Return New Color(method, index, EntityColor.LookUpRgb(index))
            End Select
            Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput)
        End Function

        Public Shared Function FromRgb(ByVal red As Byte, ByVal green As Byte, ByVal blue As Byte) As Color
            Return New Color(ColorMethod.ByColor, EntityColor.LookUpAci(red, green, blue), (CInt(red) << 16) Or (CInt(green) << 8) Or blue)
        End Function

        Public ReadOnly Property IsByLayer As Boolean
            Get
                Return ColorMethod = ColorMethod.ByLayer
            End Get
        End Property

        Public ReadOnly Property IsByBlock As Boolean
            Get
                Return ColorMethod = ColorMethod.ByBlock
            End Get
        End Property

        Public ReadOnly Property IsByAci As Boolean
            Get
                Return ColorMethod = ColorMethod.ByAci
            End Get
        End Property

        Public ReadOnly Property IsByColor As Boolean
            Get
                Return ColorMethod = ColorMethod.ByColor
            End Get
        End Property

        Public ReadOnly Property IsByPen As Boolean
            Get
                Return ColorMethod = ColorMethod.ByPen
            End Get
        End Property

        Public ReadOnly Property ColorValue As System.Drawing.Color
            Get
                Return System.Drawing.Color.FromArgb(255, (rgb >> 16) And 255, (rgb >> 8) And 255, rgb And 255)
            End Get
        End Property

        ''' <summary>"BYLAYER", "BYBLOCK", the ACI index, or "r,g,b" for a true colour.</summary>
        Public Overrides Function ToString() As String
            Select Case ColorMethod
                Case ColorMethod.ByLayer : Return "BYLAYER"
                Case ColorMethod.ByBlock : Return "BYBLOCK"
                Case ColorMethod.ByAci : Return ColorIndex.ToString()
            End Select
            Return ColorValue.R & "," & ColorValue.G & "," & ColorValue.B
        End Function
    End Class

    ''' <summary>The ACI palette: 1-9 the named colours, 10-249 24 hues in five shades, full and
    ''' half saturated, 250-255 greys.</summary>
    Public Structure EntityColor
        Private Shared ReadOnly palette As Integer() = BuildPalette()
        Public ReadOnly ColorMethod As ColorMethod
        Public ReadOnly ColorIndex As Short

        Public Sub New(ByVal method As ColorMethod, ByVal index As Short)
            ColorMethod = method
            ColorIndex = index
        End Sub

        Private Shared Function BuildPalette() As Integer()
            Dim p(255) As Integer
            Dim named As Integer() = {0, &HFF0000, &HFFFF00, &HFF00, &HFFFF, &HFF, &HFF00FF, &HFFFFFF, &H808080, &HC0C0C0}
            Array.Copy(named, p, named.Length)
            Dim shades As Double() = {255, 204, 153, 127, 76}
            For i As Integer = 10 To 249
                Dim hue As Double = ((i - 10) \ 10) * 15.0
                Dim shade As Integer = (i - 10) Mod 10
                Dim value As Double = shades(shade \ 2)
                Dim channels As Double() = {Channel(hue, 0), Channel(hue, 120), Channel(hue, 240)}
                Dim c As Integer() = channels.Select(Function(f) CInt(Math.Floor(value * If(shade Mod 2 = 0, f, (1 + f) / 2)))).ToArray()
                p(i) = (c(0) << 16) Or (c(1) << 8) Or c(2)
            Next
            Dim greys As Integer() = {51, 91, 132, 173, 214, 255}
            For i As Integer = 0 To 5
                p(250 + i) = greys(i) * &H10101
            Next
            Return p
        End Function

        ''' <summary>A fully saturated hue's channel (red at 0, green at 120, blue at 240 degrees).</summary>
        Private Shared Function Channel(ByVal hue As Double, ByVal centre As Double) As Double
            Dim d As Double = Math.Abs(((hue - centre + 540) Mod 360) - 180)
            Return Math.Max(0, Math.Min(1, 2 - d / 60))
        End Function

        ''' <summary>The RGB of an ACI index, packed as &amp;HRRGGBB.</summary>
        Public Shared Function LookUpRgb(ByVal colorIndex As Byte) As Integer
            Return palette(colorIndex)
        End Function

        ''' <summary>The ACI index (1-255) nearest to the colour.</summary>
        Public Shared Function LookUpAci(ByVal red As Byte, ByVal green As Byte, ByVal blue As Byte) As Byte
            Dim best As Integer = 1
            Dim bestDistance As Integer = Integer.MaxValue
            For i As Integer = 1 To 255
                Dim dr As Integer = ((palette(i) >> 16) And 255) - red
                Dim dg As Integer = ((palette(i) >> 8) And 255) - green
                Dim db As Integer = (palette(i) And 255) - blue
                Dim distance As Integer = dr * dr + dg * dg + db * db
                If distance < bestDistance Then
                    best = i
                    bestDistance = distance
                End If
            Next
            Return CByte(best)
        End Function
    End Structure

End Namespace
