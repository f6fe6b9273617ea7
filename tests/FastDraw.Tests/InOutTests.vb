Public Class InOutTests
    ''' <summary>
    ''' A binary STL: an 80-byte header that does not start with "solid", a triangle count, then
    ''' per triangle a normal, three corners and two spare bytes.
    ''' </summary>
    Private Shared Function WriteStl(count As Integer, ParamArray corners As Vector3()) As String
        Dim path = IO.Path.GetTempFileName
        Using w As New IO.BinaryWriter(IO.File.Create(path))
            w.Write(Text.Encoding.ASCII.GetBytes("binary test part".PadRight(80)))
            w.Write(count)
            For t = 0 To corners.Length \ 3 - 1
                w.Write(New Byte(11) {})
                For k = 0 To 2
                    w.Write(corners(3 * t + k).X) : w.Write(corners(3 * t + k).Y) : w.Write(corners(3 * t + k).Z)
                Next
                w.Write(CShort(0))
            Next
        End Using
        Return path
    End Function

    Private Shared ReadOnly Corners As Vector3() = {New Vector3(1, 2, 3), New Vector3(4, 5, 6), New Vector3(7, 8, 9),
                                                    New Vector3(10, 11, 12), New Vector3(13, 14, 15), New Vector3(16, 17, 18)}

    <Fact>
    Sub GetStlReadsTheTriangles()
        Dim file = WriteStl(2, Corners)
        Dim stl As New InOut, v() As Tools.Vertex, p1(), p2(), p3() As Integer
        stl.GetSTL(file, v, p1, p2, p3)
        ' Each triangle's second corner is stored first, then its first and third.
        Assert.Equal({Corners(1), Corners(0), Corners(2), Corners(4), Corners(3), Corners(5)}, v.Select(Function(x) x.VLocation))
        Assert.Equal({{0, 1, 2}, {3, 4, 5}}, {{p1(0), p2(0), p3(0)}, {p1(1), p2(1), p3(1)}})
        ' GetSTL leaves nothing behind in the buffer.
        stl.GetBuffer(v, p1, p2, p3)
        Assert.Empty(v)
        ' A file another reader holds open still loads.
        Using IO.File.OpenRead(file)
            stl.GetSTL(file, v, p1, p2, p3)
        End Using
        Assert.Equal(6, v.Length)
        IO.File.Delete(file)
    End Sub

    <Fact>
    Sub LoadStlAddsToTheBufferUntilCleared()
        ' The header claims 5 triangles, but only whole records are read.
        Dim file = WriteStl(5, Corners)
        Dim stl As New InOut, v() As Tools.Vertex, p1(), p2(), p3() As Integer
        stl.LoadSTL(file)
        stl.LoadSTL(file)
        stl.GetBuffer(v, p1, p2, p3)
        Assert.Equal(12, v.Length)
        Assert.Equal({0, 3, 6, 9}, p1)
        Assert.Equal({2, 5, 8, 11}, p3)
        stl.ClearBuffer()
        stl.GetBuffer(v, p1, p2, p3)
        Assert.Empty(v)
        Assert.Empty(p1)
        IO.File.Delete(file)
    End Sub
End Class
