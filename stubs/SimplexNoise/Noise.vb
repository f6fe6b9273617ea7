''' <summary>
''' Stand-in for the SimplexNoise NuGet package, which is not served here. It holds only what Wavey
''' calls: CalcPixel3D, 3D simplex noise of (x, y, z) * scale mapped to a pixel value, 0 to 255.
''' </summary>
Public Class Noise
    ''' <summary>
    ''' 0 to 255 shuffled once with a fixed seed and written twice, so a sum of two entries and a
    ''' lattice coordinate never needs wrapping.
    ''' </summary>
    Private Shared ReadOnly Perm As Integer() = MakePermutation()
    ''' <summary>
    ''' The twelve gradients point from the centre of a cube to the middle of its edges.
    ''' </summary>
    Private Shared ReadOnly Grad As Integer(,) = {{1, 1, 0}, {-1, 1, 0}, {1, -1, 0}, {-1, -1, 0},
                                                  {1, 0, 1}, {-1, 0, 1}, {1, 0, -1}, {-1, 0, -1},
                                                  {0, 1, 1}, {0, -1, 1}, {0, 1, -1}, {0, -1, -1}}

    Public Shared Function CalcPixel3D(x As Single, y As Single, z As Single, scale As Single) As Single
        Dim n As Double = Simplex3D(x * scale, y * scale, z * scale)
        Return CSng(Math.Min(255, Math.Max(0, (n + 1) * 127.5)))
    End Function

    Private Shared Function MakePermutation() As Integer()
        Dim p(511) As Integer
        For i = 0 To 255 : p(i) = i : Next
        Dim rng As New Random(1)
        For i = 255 To 1 Step -1
            Dim j As Integer = rng.Next(i + 1)
            Dim t As Integer = p(i) : p(i) = p(j) : p(j) = t
        Next
        For i = 0 To 255 : p(i + 256) = p(i) : Next
        Return p
    End Function

    ''' <summary>
    ''' Skews space so that the cube holding the point splits into six tetrahedra, finds the one
    ''' holding the point from the order of its offsets, and sums the four corners' falloff
    ''' times gradient. The result lies in about -1 to 1 and is 0 on every lattice corner.
    ''' </summary>
    Private Shared Function Simplex3D(x As Double, y As Double, z As Double) As Double
        Const F3 As Double = 1 / 3, G3 As Double = 1 / 6
        Dim s As Double = (x + y + z) * F3
        Dim i As Integer = CInt(Math.Floor(x + s)), j As Integer = CInt(Math.Floor(y + s)), k As Integer = CInt(Math.Floor(z + s))
        Dim t As Double = (i + j + k) * G3
        Dim x0 As Double = x - (i - t), y0 As Double = y - (j - t), z0 As Double = z - (k - t)
        ' Second and third corners: step first along the largest offset, then the next largest.
        Dim i1, j1, k1, i2, j2, k2 As Integer
        If x0 >= y0 Then
            If y0 >= z0 Then
                i1 = 1 : i2 = 1 : j2 = 1
            ElseIf x0 >= z0 Then
                i1 = 1 : i2 = 1 : k2 = 1
            Else
                k1 = 1 : i2 = 1 : k2 = 1
            End If
        Else
            If y0 < z0 Then
                k1 = 1 : j2 = 1 : k2 = 1
            ElseIf x0 < z0 Then
                j1 = 1 : j2 = 1 : k2 = 1
            Else
                j1 = 1 : i2 = 1 : j2 = 1
            End If
        End If
        Dim n As Double = Corner(i, j, k, x0, y0, z0)
        n += Corner(i + i1, j + j1, k + k1, x0 - i1 + G3, y0 - j1 + G3, z0 - k1 + G3)
        n += Corner(i + i2, j + j2, k + k2, x0 - i2 + 2 * G3, y0 - j2 + 2 * G3, z0 - k2 + 2 * G3)
        n += Corner(i + 1, j + 1, k + 1, x0 - 1 + 3 * G3, y0 - 1 + 3 * G3, z0 - 1 + 3 * G3)
        ' Scales the sum of the corners to about -1 to 1.
        Return 32 * n
    End Function

    Private Shared Function Corner(i As Integer, j As Integer, k As Integer, dx As Double, dy As Double, dz As Double) As Double
        Dim t As Double = 0.6 - dx * dx - dy * dy - dz * dz
        If t < 0 Then Return 0
        Dim g As Integer = Perm((i And 255) + Perm((j And 255) + Perm(k And 255))) Mod 12
        t *= t
        Return t * t * (Grad(g, 0) * dx + Grad(g, 1) * dy + Grad(g, 2) * dz)
    End Function
End Class
