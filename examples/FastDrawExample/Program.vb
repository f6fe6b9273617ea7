''' <summary>
''' Draws a few 2D shapes and a lit sphere, and the triangles of a binary STL file when one is
''' given, then saves the picture as a PNG.
''' Usage: FastDrawExample.exe picture.png [model.stl]
''' </summary>
Module Program
    Sub Main(args As String())
        If args.Length = 0 Then
            Console.WriteLine("usage: FastDrawExample.exe picture.png [model.stl]")
            Return
        End If
        Dim canvas As New Tools(400, 300)

        ' 2D: y counts up from the bottom of the picture.
        canvas.DrawLine(20, 180, 380, 180, canvas.RGB(255, 255, 255))
        canvas.DrawFilledCircle(70, 240, 35, canvas.RGB(255, 200, 0))
        canvas.DrawRectangle(140, 210, 90, 60, canvas.RGB(0, 200, 255))
        canvas.DrawFilledTriangle(New Vector2(260, 205), New Vector2(360, 205), New Vector2(310, 275), canvas.RGB(0, 220, 100))

        ' 3D: with UseLight each triangle takes its colour from the material and the light.
        canvas.UseLight = True
        canvas.MakeMaterial()
        canvas.MakeLight(1, True, New Vector3(0, 0, 400), New Vector3(0.4, 0.4, 0.4), New Vector3(1, 0.8, 0.5), New Vector3(1, 1, 1))
        canvas.DrawSphere(New Vector3(100, 90, 0), 24, 16, 60, 0)

        If args.Length > 1 Then
            Dim verts() As Tools.Vertex, p1(), p2(), p3() As Integer
            Dim stl As New InOut
            stl.GetSTL(args(1), verts, p1, p2, p3)
            ' Fit the model into a 140 px circle round (290, 90).
            Dim centre As Vector3 = canvas.GetApproxCenter(verts).VLocation
            canvas.ScalePoints(verts, 70 / verts.Max(Function(v) Vector3.Distance(v.VLocation, centre)))
            For t = 0 To p1.Length - 1
                Dim tri = {verts(p1(t)).VLocation, verts(p2(t)).VLocation, verts(p3(t)).VLocation}
                For k = 0 To 2 : tri(k) += New Vector3(290, 90, 0) - centre : Next
                canvas.DrawFilledTriangle(tri, 0)
            Next
        End If

        Dim picture As Bitmap = Nothing
        canvas.Makebmp(picture)
        picture.Save(args(0), Imaging.ImageFormat.Png)
    End Sub
End Module
