<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Reads a canvas in drawing coordinates: DrawPixel puts y on row ImageHeight - y. The drawing
''' counters are Shared by every canvas, so the tests run one at a time.
''' </summary>
Module Pixels
    Function At(c As Tools, x As Integer, y As Integer) As Integer
        Return c.GetColour(x, c.ImageHeight - y)
    End Function

    ''' <summary>The pixels that are no longer BackColour.</summary>
    Function Drawn(c As Tools) As List(Of Point)
        Dim pts As New List(Of Point)
        For y = 1 To c.ImageHeight
            For x = 0 To c.ImageWidth - 1
                If At(c, x, y) <> c.BackColour Then pts.Add(New Point(x, y))
            Next
        Next
        Return pts
    End Function

    Function Centre(pts As List(Of Point)) As Vector2
        Return New Vector2(CSng(pts.Average(Function(p) p.X)), CSng(pts.Average(Function(p) p.Y)))
    End Function
End Module
