''' <summary>
''' Stand-in for Managed DirectX's Direct3D.ColorOperator, a Windows-only library that no registry serves.
''' Holds only the members Form1 calls; each works on every channel, alpha included, as 0-255 values,
''' rounds to the nearest whole and clamps to 0-255.
''' </summary>
Public NotInheritable Class ColorOperator

    ''' <summary>
    ''' a + (b - a) * s on each channel.
    ''' </summary>
    Public Shared Function Lerp(ByVal a As Color, ByVal b As Color, ByVal s As Single) As Color
        Return Combine(a, b, Function(x, y) x + (y - x) * s)
    End Function

    ''' <summary>
    ''' Each channel times s.
    ''' </summary>
    Public Shared Function Scale(ByVal c As Color, ByVal s As Single) As Color
        Return Combine(c, c, Function(x, y) x * s)
    End Function

    ''' <summary>
    ''' Each channel the product of the two, taken as fractions of 255.
    ''' </summary>
    Public Shared Function Modulate(ByVal a As Color, ByVal b As Color) As Color
        Return Combine(a, b, Function(x, y) x * y / 255)
    End Function

    ' Channels go in as Double, so Byte * Byte can't overflow.
    Private Shared Function Combine(ByVal a As Color, ByVal b As Color, ByVal f As Func(Of Double, Double, Double)) As Color
        Return Color.FromArgb(Channel(f(a.A, b.A)), Channel(f(a.R, b.R)), Channel(f(a.G, b.G)), Channel(f(a.B, b.B)))
    End Function

    Private Shared Function Channel(ByVal v As Double) As Integer
        Return CInt(Math.Min(255, Math.Max(0, v)))
    End Function

End Class
