' Collects maths and colour helpers for the drawing code: per-shape counters, triangle normals,
' dot and cross products, angle conversion, range mapping and interpolation, ARGB byte splitting,
' scaling about a centroid and rotation about a centre. The counters live in a Shared array, so
' every Misc instance reads and clears the same values. Each 2D rotation lifts its point to Z = 0,
' rotates it in 3D with a quaternion, then keeps only X and Y. The RotateTriangle,
' RotateAroundCenter and RotatePoints overloads all pass each point through RotatePointYPR, which
' rebuilds the quaternion from the angles on every call.
Imports System.Drawing
Imports System.Numerics
Imports System.Drawing.Drawing2D
Public Class Misc

        ''' <summary>
        ''' Seventeen slots, 0 to 16; Stats and Statstext only read slots 1 to 16, which line up
        ''' with the labels built in Statstext.
        ''' </summary>
        Public Shared Statvalues(16) As Integer
        ''' <summary>
        ''' Packed ARGB integer from Color.ToArgb, the same layout that ConvInt2Argb and the FromInt
        ''' helpers take apart.
        ''' </summary>
        Public BackColour As Integer = Color.Black.ToArgb

        ''' <summary>
        ''' Any index outside 1 to 16 falls back to slot 1, so Stats(0) and Stats(99) both return
        ''' the count labelled " Pixels ".
        ''' </summary>
        Public Function Stats(Optional value As Integer = 1) As Integer
            If value < 1 Or value > Statvalues.Length - 1 Then value = 1
            Return Statvalues(value)
        End Function

        ''' <summary>
        ''' Because Statvalues is Shared, calling this on any instance resets the counts seen by all
        ''' instances.
        ''' </summary>
        Public Sub ClearStats()
            Array.Clear(Statvalues, 0, Statvalues.Length)
        End Sub

        ''' <summary>
        ''' Builds the label table on each call; slot n is paired with label n, for example slot 3
        ''' holding 1500 gives " Triangles 1,500" under a culture that groups digits with commas.
        ''' </summary>
        Public Function Statstext(Optional value As Integer = 0) As String
            Dim TxtArray(Statvalues.Length - 1) As String
            Dim combinedtxt As String = Nothing
            TxtArray(1) = " Pixels "
            TxtArray(2) = " Lines "
            TxtArray(3) = " Triangles "
            TxtArray(4) = " Rectangles "
            TxtArray(5) = " Cirlces "
            TxtArray(6) = " Ellipses "
            TxtArray(7) = " Pie Slices "
            TxtArray(8) = " Curves "
            TxtArray(9) = " Beziers "
            TxtArray(10) = " Shapes "
            TxtArray(11) = " Boxs "
            TxtArray(12) = " Meshes "
            TxtArray(13) = " Cones "
            TxtArray(14) = " Tubes "
            TxtArray(15) = " Tori "
            TxtArray(16) = " Spheres "
            ' An out-of-range index becomes 0, which returns the full list rather than one entry.
            If value < 0 Or value > Statvalues.Length - 1 Then value = 0
            If value = 0 Then
                For n = 1 To Statvalues.Length - 1
                    ' Each entry ends with vbCrLf, so the full list ends with a trailing line
                    ' break; the single-entry form has none.
                    combinedtxt = combinedtxt & TxtArray(n) & Statvalues(n).ToString("n0") & vbCrLf
                Next
            Else
                combinedtxt = TxtArray(value) & Statvalues(value).ToString("n0")
            End If
            Return combinedtxt
        End Function

        ''' <summary>
        ''' Takes the cross product of the two edges leaving corner 0, so the result follows the
        ''' winding: (0,0,0), (1,0,0), (0,1,0) gives (0,0,1), and swapping two corners gives
        ''' (0,0,-1). Only elements 0 to 2 are read.
        ''' </summary>
        Public Function MakeNormal(ByRef vec As Tools.Vertex()) As Vector3
            Dim Normal As Vector3 = Vector3.Cross(Vector3.Subtract(vec(1).VLocation, vec(0).VLocation), Vector3.Subtract(vec(2).VLocation, vec(0).VLocation))
            ' Collinear or repeated corners give a zero cross product; normalising it would divide
            ' 0 by 0 and give NaN, so the zero vector is returned unchanged.
            If Normal <> Vector3.Zero Then
                Normal = Vector3.Normalize(Normal)
            End If
            Return Normal
        End Function

        ''' <summary>
        ''' Same edge and cross-product order as the Vertex overload, so the same three corners give
        ''' the same normal.
        ''' </summary>
        Public Function MakeNormal(ByRef vec0 As Vector3, ByRef vec1 As Vector3, ByRef vec2 As Vector3) As Vector3
            Dim Normal As Vector3 = Vector3.Cross(vec1 - vec0, vec2 - vec0)
            If Normal <> Vector3.Zero Then
                Normal = Vector3.Normalize(Normal)
            End If
            Return Normal
        End Function

        Public Function MakeNormal(ByRef vec As Vector3()) As Vector3
            Dim Normal As Vector3 = Vector3.Cross(Vector3.Subtract(vec(1), vec(0)), Vector3.Subtract(vec(2), vec(0)))
            If Normal <> Vector3.Zero Then
                Normal = Vector3.Normalize(Normal)
            End If
            Return Normal
        End Function

        ''' <summary>
        ''' Multiplying by -1 reverses the direction, the same result as reversing the triangle's
        ''' winding before MakeNormal.
        ''' </summary>
        Public Function FlipNormal(ByVal normal As Vector3) As Vector3
            Return normal * -1
        End Function

        ''' <summary>
        ''' Returns x1*x2 + y1*y2 computed in Single, for example (3,4) with (2,1) gives 10;
        ''' integers above 16,777,216 are not held exactly once converted.
        ''' </summary>
        Public Function DotProduct(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer) As Single
            Dim xy1 As New Vector2(x1, y1)
            Dim xy2 As New Vector2(x2, y2)
            Return Vector2.Dot(xy1, xy2)
        End Function

        Public Function DotProduct(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single) As Single
            Dim xy1 As New Vector2(x1, y1)
            Dim xy2 As New Vector2(x2, y2)
            Return Vector2.Dot(xy1, xy2)
        End Function
        Public Function DotProduct(ByVal xy1 As Point, ByVal xy2 As Point) As Single
            Dim xy11 As New Vector2(xy1.X, xy1.Y)
            Dim xy22 As New Vector2(xy2.X, xy2.Y)
            Return Vector2.Dot(xy11, xy22)
        End Function
        ''' <summary>
        ''' Mixed overload: a PointF first and a Point second; the reverse order has no overload
        ''' here.
        ''' </summary>
        Public Function DotProduct(ByVal xy1 As PointF, ByVal xy2 As Point) As Single
            Dim xy11 As New Vector2(xy1.X, xy1.Y)
            Dim xy22 As New Vector2(xy2.X, xy2.Y)
            Return Vector2.Dot(xy11, xy22)
        End Function

        ''' <summary>
        ''' Components are (y1*z2 - z1*y2, z1*x2 - x1*z2, x1*y2 - y1*x2), so (1,0,0) with (0,1,0)
        ''' gives (0,0,1), and swapping the inputs negates the result.
        ''' </summary>
        Public Function Crossproduct(ByVal x1 As Integer, ByVal y1 As Integer, ByVal z1 As Integer,
                                            ByVal x2 As Integer, ByVal y2 As Integer, ByVal z2 As Integer) As Vector3
            Dim xyz1 As New Vector3(x1, y1, z1)
            Dim xyz2 As New Vector3(x2, y2, z2)
            Return Vector3.Cross(xyz1, xyz2)
        End Function

        Public Function Crossproduct(ByVal x1 As Single, ByVal y1 As Single, ByVal z1 As Single,
                                            ByVal x2 As Single, ByVal y2 As Single, ByVal z2 As Single) As Vector3
            Dim xyz1 As New Vector3(x1, y1, z1)
            Dim xyz2 As New Vector3(x2, y2, z2)
            Return Vector3.Cross(xyz1, xyz2)
        End Function

        ''' <summary>
        ''' Multiplies by pi/180, rounded to Single, so 180 gives about 3.14159.
        ''' </summary>
        Public Function ConvDeg2Rad(ByVal DRvalue As Single) As Single
            Return DRvalue * CSng(Math.PI / 180)
        End Function

        Public Function ConvDeg2Rad(ByVal DRvalue As Double) As Double
            Return DRvalue * (Math.PI / 180)
        End Function
        ''' <summary>
        ''' Both components are scaled by the same factor.
        ''' </summary>
        Public Function ConvDeg2Rad(ByVal DRvalue As Vector2) As Vector2
            Dim tmp As Single = CSng(Math.PI / 180)
            Return DRvalue * tmp
        End Function
        Public Function ConvDeg2Rad(ByVal DRvalue As Vector3) As Vector3
            Dim tmp As Single = CSng(Math.PI / 180)
            Return DRvalue * tmp
        End Function

        ''' <summary>
        ''' Multiplies by 180/pi, about 57.2958, so pi gives 180.
        ''' </summary>
        Public Function ConvRad2Deg(ByVal RDvalue As Single) As Single
            Return RDvalue * CSng(180 / Math.PI)
        End Function

        Public Function ConvRad2Deg(ByVal RDvalue As Double) As Double
            Return RDvalue * (180 / Math.PI)
        End Function
        ''' <summary>
        ''' The components are changed on the ByVal copy, so the caller's vector is left as it was.
        ''' </summary>
        Public Function ConvRad2Deg(ByVal RDvalue As Vector2) As Vector2
            Dim tmp As Single = CSng(180 / Math.PI)
            RDvalue.X = RDvalue.X * tmp
            RDvalue.Y = RDvalue.Y * tmp
            Return RDvalue
        End Function
        Public Function ConvRad2Deg(ByVal RDvalue As Vector3) As Vector3
            Dim tmp As Single = CSng(180 / Math.PI)
            RDvalue.X = RDvalue.X * tmp
            RDvalue.Y = RDvalue.Y * tmp
            RDvalue.Z = RDvalue.Z * tmp
            Return RDvalue
        End Function

        ''' <summary>
        ''' Maps Valu linearly from the input range to the output range: Inmin 0, Inmax 10, Outmin
        ''' 100, Outmax 200, Valu 5 gives 100 + 5*100/10 = 150. Values outside the input range are
        ''' extrapolated, not clamped. Equal Inmin and Inmax divide by zero, which in floating point
        ''' yields infinity or NaN rather than an exception.
        ''' </summary>
        Public Function Shift2Range(ByVal Inmin As Double, ByVal Inmax As Double,
                                      ByVal Outmin As Double, ByVal Outmax As Double,
                                      ByVal Valu As Double) As Double

            Return Outmin + (Valu - Inmin) * (Outmax - Outmin) / (Inmax - Inmin)
        End Function

        Public Function Shift2Range(ByVal Inmin As Single, ByVal Inmax As Single,
                                            ByVal Outmin As Single, ByVal Outmax As Single,
                                            ByVal Valu As Single) As Single

            Return Outmin + (Valu - Inmin) * (Outmax - Outmin) / (Inmax - Inmin)
        End Function

        ''' <summary>
        ''' Inverse of Lerp: the fraction of the way Amount lies from Min to Max, for example Min 2,
        ''' Max 6, Amount 5 gives 0.75; there is no clamping, and equal Min and Max divide by zero.
        ''' </summary>
        Public Function Normalise(ByVal Min As Single, ByVal Max As Single,
                                              ByVal Amount As Single) As Single
            Return ((Amount - Min) / (Max - Min))
        End Function

        Public Function Normalise(ByVal Min As Double, ByVal Max As Double,
                                              ByVal Amount As Double) As Double
            Return ((Amount - Min) / (Max - Min))
        End Function

        ''' <summary>
        ''' Amount 0 gives Min and 1 gives Max, for example 10 to 20 at 0.25 gives 12.5; Amount
        ''' outside 0 to 1 extrapolates.
        ''' </summary>
        Public Function Lerp(ByVal Min As Single, ByVal Max As Single, ByVal Amount As Single) As Single
            Return ((Max - Min) * Amount) + Min
        End Function

        Public Function Lerp(ByVal Min As Double, ByVal Max As Double, ByVal Amount As Single) As Double
            Return ((Max - Min) * Amount) + Min
        End Function

        ''' <summary>
        ''' The difference is an Integer, the product a Single, and CInt rounds halves to even, so
        ''' Lerp(0, 5, 0.5) gives 2.5, which becomes 2.
        ''' </summary>
        Public Function Lerp(ByVal Min As Integer, ByVal Max As Integer, ByVal Amount As Single) As Integer
            Return CInt(((Max - Min) * Amount) + Min)
        End Function

        ''' <summary>
        ''' Long times Single is evaluated as Single, so results beyond 16,777,216 lose their low
        ''' digits before CLng converts back.
        ''' </summary>
        Public Function Lerp(ByVal Min As Long, ByVal Max As Long, ByVal Amount As Single) As Long
            Return CLng(((Max - Min) * Amount) + Min)
        End Function

        ''' <summary>
        ''' Each point becomes the vector part of a quaternion with W = 1. The interpolated
        ''' quaternion's vector part is returned and its W is dropped. Where the two quaternions'
        ''' dot product is negative, Quaternion.Slerp would negate one of them, so the points are
        ''' lerped instead (for example -5 to 5 at 0.5 gives 0, not -5). The other overloads do
        ''' the same.
        ''' </summary>
        Public Function Slerp(ByVal PointA As Vector3, ByVal PointB As Vector3, ByVal Amount As Single) As Vector3
            Dim tmpu As Quaternion
            Dim tmpv As New Quaternion(PointA, 1)
            Dim tmpw As New Quaternion(PointB, 1)
            ' The quaternion dot product here equals PointA·PointB + 1, so the lerp branch runs
            ' only when the points' dot product is below -1.
            If Quaternion.Dot(tmpv, tmpw) < 0 Then Return Vector3.Lerp(PointA, PointB, Amount)
            tmpu = Quaternion.Slerp(tmpv, tmpw, Amount)
            ' The function name serves as the return variable and starts as Vector3.Zero, so
            ' setting X, Y and Z forms the result.
            Slerp.X = tmpu.X
            Slerp.Y = tmpu.Y
            Slerp.Z = tmpu.Z
        End Function

        ''' <summary>
        ''' The 2D points sit in the XY plane with Z = 0, and only X and Y of the slerped quaternion
        ''' are kept.
        ''' </summary>
        Public Function Slerp(ByVal PointA As Vector2, ByVal PointB As Vector2, ByVal Amount As Single) As Vector2
            Dim v1 As New Vector3(PointA.X, PointA.Y, 0)
            Dim v2 As New Vector3(PointB.X, PointB.Y, 0)
            Dim tmpu As Quaternion
            Dim tmpv As New Quaternion(v1, 1)
            Dim tmpw As New Quaternion(v2, 1)
            If Quaternion.Dot(tmpv, tmpw) < 0 Then Return Vector2.Lerp(PointA, PointB, Amount)
            tmpu = Quaternion.Slerp(tmpv, tmpw, Amount)
            Slerp.X = tmpu.X
            Slerp.Y = tmpu.Y
        End Function

        ''' <summary>
        ''' The scalar sits on the X axis, so the dot test reduces to PointA*PointB + 1 &lt; 0.
        ''' </summary>
        Public Function Slerp(ByVal PointA As Single, ByVal PointB As Single, ByVal Amount As Single) As Single
            Dim tmpu As Quaternion
            Dim v1 As New Vector3(PointA, 0, 0)
            Dim v2 As New Vector3(PointB, 0, 0)
            Dim tmpv As New Quaternion(v1, 1)
            Dim tmpw As New Quaternion(v2, 1)
            If Quaternion.Dot(tmpv, tmpw) < 0 Then Return Lerp(PointA, PointB, Amount)
            tmpu = Quaternion.Slerp(tmpv, tmpw, Amount)
            Return tmpu.X
        End Function
        Public Function Slerp(ByVal PointA As Integer, ByVal PointB As Integer, ByVal Amount As Single) As Integer
            Dim v1 As New Vector3(PointA, 0, 0)
            Dim v2 As New Vector3(PointB, 0, 0)
            Dim tmpu As Quaternion
            Dim tmpv As New Quaternion(v1, 1)
            Dim tmpw As New Quaternion(v2, 1)
            If Quaternion.Dot(tmpv, tmpw) < 0 Then Return Lerp(PointA, PointB, Amount)
            tmpu = Quaternion.Slerp(tmpv, tmpw, Amount)
            ' CInt rounds halves to even, for example 2.5 to 2.
            Slerp = CInt(tmpu.X)
        End Function

        ''' <summary>
        ''' BitConverter.GetBytes gives the machine's byte order, low byte first on little-endian
        ''' hardware; reversing it yields A, R, G, B in b(0) to b(3), so &amp;HFF102030 gives
        ''' {&amp;HFF, &amp;H10, &amp;H20, &amp;H30, 0}. The array has five elements, and b(4) stays
        ''' 0.
        ''' </summary>
        Public Function ConvInt2Argb(ByVal Value As Integer) As Byte()
            Dim b(4) As Byte
            Dim a() As Byte = BitConverter.GetBytes(Value)
            For n = 0 To 3
                b(3 - n) = a(n)
            Next
            Return b
        End Function

        ''' <summary>
        ''' Same byte reversal as ConvInt2Argb; b(1) is bits 16 to 23 of the packed ARGB value,
        ''' &amp;H10 for &amp;HFF102030.
        ''' </summary>
        Public Function RedFromInt(ByVal Value As Integer) As Byte
            Dim b(4) As Byte
            Dim a() As Byte = BitConverter.GetBytes(Value)
            For n = 0 To 3
                b(3 - n) = a(n)
            Next
            Return b(1)
        End Function
        ''' <summary>
        ''' b(2) is bits 8 to 15, &amp;H20 for &amp;HFF102030.
        ''' </summary>
        Public Function GreenFromInt(ByVal Value As Integer) As Byte
            Dim b(4) As Byte
            Dim a() As Byte = BitConverter.GetBytes(Value)
            For n = 0 To 3
                b(3 - n) = a(n)
            Next
            Return b(2)
        End Function
        ''' <summary>
        ''' b(3) is the lowest byte, bits 0 to 7, &amp;H30 for &amp;HFF102030.
        ''' </summary>
        Public Function BlueFromInt(ByVal Value As Integer) As Byte
            Dim b(4) As Byte
            Dim a() As Byte = BitConverter.GetBytes(Value)
            For n = 0 To 3
                b(3 - n) = a(n)
            Next
            Return b(3)
        End Function
        ''' <summary>
        ''' b(0) is the highest byte, bits 24 to 31, &amp;HFF for &amp;HFF102030.
        ''' </summary>
        Public Function AlphaFromInt(ByVal Value As Integer) As Byte
            Dim b(4) As Byte
            Dim a() As Byte = BitConverter.GetBytes(Value)
            For n = 0 To 3
                b(3 - n) = a(n)
            Next
            Return b(0)
        End Function

        ''' <summary>
        ''' Scales every point about the centroid, the average of all points: (0,0,0) and (2,0,0)
        ''' have centroid (1,0,0), and Scaler 2 moves them to (-1,0,0) and (3,0,0). Scaler 1 leaves
        ''' them unchanged, and 0 collapses them onto the centroid. Only VLocation changes; an empty
        ''' array leaves nothing to move.
        ''' </summary>
        Public Sub ScalePoints(ByRef Vect() As Tools.Vertex, ByVal Scaler As Single)
            Dim centr As Vector3 = Nothing
            For n = 0 To Vect.Length - 1
                centr += Vect(n).VLocation
            Next
            centr /= Vect.Length
            For n = 0 To Vect.Length - 1
                Vect(n).VLocation = (Vect(n).VLocation - centr) * Scaler + centr
            Next
        End Sub

        ''' <summary>
        ''' Same centroid scaling for plain vectors, written back into the caller's array.
        ''' </summary>
        Public Sub ScalePoints(ByRef Vect() As Vector3, ByVal Scaler As Single)
            Dim centr As Vector3 = Nothing
            For n = 0 To Vect.Length - 1
                centr += Vect(n)
            Next
            centr /= Vect.Length
            For n = 0 To Vect.Length - 1
                Vect(n) = (Vect(n) - centr) * Scaler + centr
            Next
        End Sub

        ''' <summary>
        ''' Returns the direction from StartP to EndP in radians, measured from +Y toward +X, in the
        ''' range (0, 2pi]: direction (1,0) gives pi/2, (0,-1) gives pi, (-1,0) gives 3pi/2, and
        ''' (0,1) gives 2pi rather than 0. Equal points make Atan2 return 0, so they give pi/2.
        ''' </summary>
        Public Function LineAngle_XY(ByVal StartP As Vector2, ByVal EndP As Vector2) As Single
            Dim radAngle As Double = Math.Atan2(EndP.Y - StartP.Y, EndP.X - StartP.X)
            If radAngle < 0 Then radAngle += 2 * Math.PI ' adjust to counterclockwise
            radAngle -= 0.5 * Math.PI ' and rotate 90 degrees
            If radAngle < 0 Then radAngle += 2 * Math.PI
            ' Reverses the sense of the angle, so it grows from +Y toward +X.
            radAngle = Math.Abs(2 * Math.PI - radAngle)
            Return CSng(radAngle)
        End Function

        ''' <summary>
        ''' Reuses one pair of 2D points, changing one coordinate at each step: the (x,y) projection
        ''' fills X, then Y is swapped for Z so the (x,z) projection fills Z, then X is swapped for
        ''' Y so the (y,z) projection fills Y. Reordering these steps would pair the wrong
        ''' coordinates.
        ''' </summary>
        Public Function LineAngles(ByVal StartP As Vector3, ByVal EndP As Vector3) As Vector3
            Dim LineAngle As Vector3 = Nothing
            Dim StartP2 As Vector2 = Nothing
            StartP2.X = StartP.X
            StartP2.Y = StartP.Y
            Dim EndP2 As Vector2 = Nothing
            EndP2.X = EndP.X
            EndP2.Y = EndP.Y
            LineAngle.X = LineAngle_XY(StartP2, EndP2)
            StartP2.Y = StartP.Z
            EndP2.Y = EndP.Z
            LineAngle.Z = LineAngle_XY(StartP2, EndP2)
            StartP2.X = StartP.Y
            EndP2.X = EndP.Y
            LineAngle.Y = LineAngle_XY(StartP2, EndP2)
            Return LineAngle
        End Function

        ''' <summary>
        ''' Integer overload that converts to Vector2 and returns the same angle, widened to Double.
        ''' </summary>
        Public Function LineAngle_XY(ByVal Sx As Integer, ByVal Sy As Integer, ByVal Ex As Integer, ByVal Ey As Integer) As Double
            Dim StartP As Vector2 = Nothing
            StartP.X = Sx
            StartP.Y = Sy
            Dim EndP As Vector2 = Nothing
            EndP.X = Ex
            EndP.Y = Ey
            Return LineAngle_XY(StartP, EndP)
        End Function

        ''' <summary>
        ''' Same computation as LineAngle_XY, with the caller supplying X in .X and Z in .Y.
        ''' </summary>
        Public Function LineAngle_XZ(ByVal StartP As Vector2, ByVal EndP As Vector2) As Double
            Return LineAngle_XY(StartP, EndP)
        End Function

        Public Function LineAngle_XZ(ByVal Sx As Integer, ByVal Sz As Integer, ByVal Ex As Integer, ByVal Ez As Integer) As Double
            Dim StartP As Vector2 = Nothing
            StartP.X = Sx
            StartP.Y = Sz
            Dim EndP As Vector2 = Nothing
            EndP.X = Ex
            EndP.Y = Ez
            Return LineAngle_XY(StartP, EndP)
        End Function
        ''' <summary>
        ''' Same computation, with the caller supplying Y in .X and Z in .Y.
        ''' </summary>
        Public Function LineAngle_YZ(ByVal StartP As Vector2, ByVal EndP As Vector2) As Double
            Return LineAngle_XY(StartP, EndP)
        End Function
        Public Function LineAngle_YZ(ByVal Sy As Integer, ByVal Sz As Integer, ByVal Ey As Integer, ByVal Ez As Integer) As Double
            Dim StartP As Vector2 = Nothing
            StartP.X = Sy
            StartP.Y = Sz
            Dim EndP As Vector2 = Nothing
            EndP.X = Ey
            EndP.Y = Ez
            Return LineAngle_XY(StartP, EndP)
        End Function

        ''' <summary>
        ''' Rotates elements 0 to 2 only, so the array needs at least three points. Angles are in
        ''' radians, with X as yaw about the Y axis, Y as pitch about the X axis and Z as roll about
        ''' the Z axis. For 2D points only roll turns them within the plane; yaw or pitch tilts them
        ''' out of it, and dropping Z then shortens their distance from the centre.
        ''' </summary>
        Public Sub RotateTriangle(ByRef Points() As Vector2,
                                         ByVal RotationCenter As Vector2,
                                         ByRef angles As Vector3)

            RotatePointYPR(Points(0), RotationCenter, angles)
            RotatePointYPR(Points(1), RotationCenter, angles)
            RotatePointYPR(Points(2), RotationCenter, angles)

        End Sub

        Public Sub RotateTriangle(ByRef Points() As Vector3,
                                         ByVal RotationCenter As Vector3,
                                         ByRef angles As Vector3)

            RotatePointYPR(Points(0), RotationCenter, angles)
            RotatePointYPR(Points(1), RotationCenter, angles)
            RotatePointYPR(Points(2), RotationCenter, angles)

        End Sub

        Public Sub RotateTriangle(ByRef Points() As Tools.Vertex,
                                         ByVal RotationCenter As Vector3,
                                         ByRef angles As Vector3)

            RotatePointYPR(Points(0), RotationCenter, angles)
            RotatePointYPR(Points(1), RotationCenter, angles)
            RotatePointYPR(Points(2), RotationCenter, angles)

        End Sub

        ''' <summary>
        ''' The centre is the integer mean, truncated by \, so (0,0), (1,0), (1,1) sum to (2,1) and
        ''' give a centre of (0,0). An empty array throws DivideByZeroException at the integer
        ''' division.
        ''' </summary>
        Public Sub RotateAroundCenter(ByRef Points() As Point, ByRef angles As Vector3)
            Dim midpoint As Point = Nothing
            For n = 0 To Points.Length - 1
                midpoint.X += Points(n).X
                midpoint.Y += Points(n).Y
            Next
            midpoint.X \= Points.Length
            midpoint.Y \= Points.Length
            For n = 0 To Points.Length - 1
                RotatePointYPR(Points(n), midpoint, angles)
            Next
        End Sub
        ''' <summary>
        ''' Floating-point mean, so the centre keeps its fraction; an empty array gives a NaN
        ''' centre, but no point is moved.
        ''' </summary>
        Public Sub RotateAroundCenter(ByRef Points() As PointF, ByRef angles As Vector3)
            Dim midpoint As PointF = Nothing
            For n = 0 To Points.Length - 1
                midpoint.X += Points(n).X
                midpoint.Y += Points(n).Y
            Next
            midpoint.X /= Points.Length
            midpoint.Y /= Points.Length
            For n = 0 To Points.Length - 1
                RotatePointYPR(Points(n), midpoint, angles)
            Next
        End Sub
        Public Sub RotateAroundCenter(ByRef Points() As Vector2, ByRef angles As Vector3)
            Dim midpoint As Vector2 = Nothing
            For n = 0 To Points.Length - 1
                midpoint += Points(n)
            Next
            midpoint /= Points.Length
            For n = 0 To Points.Length - 1
                RotatePointYPR(Points(n), midpoint, angles)
            Next
        End Sub
        Public Sub RotateAroundCenter(ByRef Points() As Vector3, ByRef angles As Vector3)
            Dim midpoint As Vector3 = Nothing
            For n = 0 To Points.Length - 1
                midpoint += Points(n)
            Next
            midpoint /= Points.Length
            For n = 0 To Points.Length - 1
                RotatePointYPR(Points(n), midpoint, angles)
            Next
        End Sub
        Public Sub RotateAroundCenter(ByRef Points() As Tools.Vertex, ByRef angles As Vector3)
            Dim midpoint As Vector3 = Nothing
            For n = 0 To Points.Length - 1
                midpoint += Points(n).VLocation
            Next
            midpoint /= Points.Length
            For n = 0 To Points.Length - 1
                RotatePointYPR(Points(n), midpoint, angles)
            Next
        End Sub

        ''' <summary>
        ''' Every point turns about the same fixed centre, independently of the others.
        ''' </summary>
        Public Sub RotatePoints(ByRef Points() As Tools.Vertex, ByVal RotationCenter As Vector3, ByRef angles As Vector3)
            For n = 0 To Points.Length - 1
                RotatePointYPR(Points(n), RotationCenter, angles)
            Next
        End Sub
        Public Sub RotatePoints(ByRef Points() As Vector3, ByVal RotationCenter As Vector3, ByRef angles As Vector3)
            For n = 0 To Points.Length - 1
                RotatePointYPR(Points(n), RotationCenter, angles)
            Next
        End Sub
        Public Sub RotatePoints(ByRef Points() As Vector2, ByVal RotationCenter As Vector2, ByRef angles As Vector3)
            For n = 0 To Points.Length - 1
                RotatePointYPR(Points(n), RotationCenter, angles)
            Next
        End Sub

        Public Sub RotatePoints(ByRef Points() As Point, ByVal RotationCenter As Point, ByRef angles As Vector3)
            For n = 0 To Points.Length - 1
                RotatePointYPR(Points(n), RotationCenter, angles)
            Next
        End Sub
        Public Sub RotatePoints(ByRef Points() As PointF, ByVal RotationCenter As PointF, ByRef angles As Vector3)
            For n = 0 To Points.Length - 1
                RotatePointYPR(Points(n), RotationCenter, angles)
            Next
        End Sub

        ''' <summary>
        ''' Rotates the offset from the centre and then adds the centre back, and CInt rounds halves
        ''' to even, so repeated small rotations of integer points can drift.
        ''' </summary>
        Public Sub RotatePointYPR(ByRef point As Point, ByVal RotationCenter As Point, ByRef angles As Vector3)

            Dim rotation As Quaternion = Quaternion.CreateFromYawPitchRoll(angles.X, angles.Y, angles.Z)
            Dim pnt3 As New Vector3(point.X, point.Y, 0)
            Dim center3 As New Vector3(RotationCenter.X, RotationCenter.Y, 0)
            pnt3 -= center3
            pnt3 = Vector3.Transform(pnt3, rotation)
            pnt3 += center3
            point.X = CInt(pnt3.X)
            point.Y = CInt(pnt3.Y)

        End Sub
        Public Sub RotatePointYPR(ByRef point As PointF, ByVal RotationCenter As PointF, ByRef angles As Vector3)

            Dim rotation As Quaternion = Quaternion.CreateFromYawPitchRoll(angles.X, angles.Y, angles.Z)

            Dim pnt3 As New Vector3(point.X, point.Y, 0)
            Dim center3 As New Vector3(RotationCenter.X, RotationCenter.Y, 0)
            pnt3 -= center3
            pnt3 = Vector3.Transform(pnt3, rotation)
            pnt3 += center3
            point.X = pnt3.X
            point.Y = pnt3.Y
        End Sub
        Public Sub RotatePointYPR(ByRef point As Vector2, ByVal RotationCenter As Vector2, ByRef angles As Vector3)

            Dim rotation As Quaternion = Quaternion.CreateFromYawPitchRoll(angles.X, angles.Y, angles.Z)

            Dim pnt3 As New Vector3(point.X, point.Y, 0)
            Dim center3 As New Vector3(RotationCenter.X, RotationCenter.Y, 0)
            pnt3 -= center3
            pnt3 = Vector3.Transform(pnt3, rotation)
            pnt3 += center3
            point.X = pnt3.X
            point.Y = pnt3.Y

        End Sub

        ''' <summary>
        ''' Translating to the origin, rotating, then translating back turns the point about
        ''' RotationCenter: centre (1,0,0), point (2,0,0), and a roll (angles.Z) of pi/2 gives
        ''' (1,1,0).
        ''' </summary>
        Public Sub RotatePointYPR(ByRef point As Vector3, ByVal RotationCenter As Vector3, ByRef angles As Vector3)

            Dim rotation As Quaternion = Quaternion.CreateFromYawPitchRoll(angles.X, angles.Y, angles.Z)
            point -= RotationCenter
            point = Vector3.Transform(point, rotation)
            point += RotationCenter

        End Sub

        ''' <summary>
        ''' Only VLocation changes; any other fields of the vertex are left as they were.
        ''' </summary>
        Public Sub RotatePointYPR(ByRef point As Tools.Vertex, ByVal RotationCenter As Vector3, ByRef angles As Vector3)

            Dim rotation As Quaternion = Quaternion.CreateFromYawPitchRoll(angles.X, angles.Y, angles.Z)
            point.VLocation -= RotationCenter
            point.VLocation = Vector3.Transform(point.VLocation, rotation)
            point.VLocation += RotationCenter

        End Sub

        ''' <summary>
        ''' Axis needs length 1, because CreateFromAxisAngle scales it by sin(angle/2) without
        ''' normalising; a longer axis gives a non-unit quaternion, which also stretches the point.
        ''' The angle is in radians.
        ''' </summary>
        Public Sub RotatePointAxis(ByRef Point As Vector3, ByVal RotationCenter As Vector3, ByRef Axis As Vector3, ByVal angle As Single)
            Dim rotation As Quaternion = Quaternion.CreateFromAxisAngle(Axis, angle)
            Point -= RotationCenter
            Point = Vector3.Transform(Point, rotation)
            Point += RotationCenter
        End Sub

        ''' <summary>
        ''' Axis (0,0,1) turns the point within the XY plane; other axes tilt it out of the plane,
        ''' and the Z part is then dropped.
        ''' </summary>
        Public Sub RotatePointAxis(ByRef Point As Vector2, ByVal RotationCenter As Vector2, ByRef Axis As Vector3, ByVal angle As Single)
            Dim pnt3 As New Vector3(Point.X, Point.Y, 0)
            Dim center3 As New Vector3(RotationCenter.X, RotationCenter.Y, 0)
            Dim rotation As Quaternion = Quaternion.CreateFromAxisAngle(Axis, angle)
            pnt3 -= center3
            pnt3 = Vector3.Transform(pnt3, rotation)
            pnt3 += center3
            Point.X = pnt3.X
            Point.Y = pnt3.Y
        End Sub

        ''' <summary>
        ''' CInt rounds halves to even when the rotated point is written back to integer
        ''' coordinates.
        ''' </summary>
        Public Sub RotatePointAxis(ByRef Point As Point, ByVal RotationCenter As Point, ByRef Axis As Vector3, ByVal angle As Single)
            Dim pnt3 As New Vector3(Point.X, Point.Y, 0)
            Dim center3 As New Vector3(RotationCenter.X, RotationCenter.Y, 0)
            Dim rotation As Quaternion = Quaternion.CreateFromAxisAngle(Axis, angle)
            pnt3 -= center3
            pnt3 = Vector3.Transform(pnt3, rotation)
            pnt3 += center3
            Point.X = CInt(pnt3.X)
            Point.Y = CInt(pnt3.Y)
        End Sub

        Public Sub RotatePointAxis(ByRef Point As PointF, ByVal RotationCenter As PointF, ByRef Axis As Vector3, ByVal angle As Single)
            Dim pnt3 As New Vector3(Point.X, Point.Y, 0)
            Dim center3 As New Vector3(RotationCenter.X, RotationCenter.Y, 0)
            Dim rotation As Quaternion = Quaternion.CreateFromAxisAngle(Axis, angle)
            pnt3 -= center3
            pnt3 = Vector3.Transform(pnt3, rotation)
            pnt3 += center3
            Point.X = pnt3.X
            Point.Y = pnt3.Y
        End Sub

    End Class
