''' <summary>
''' Reads binary STL meshes into a buffer of corner positions plus three parallel index lists, where
''' entry i of Index1, Index2 and Index3 names the corners of triangle i. LoadSTL appends each file
''' after what is already buffered, with the indices offset to match, and GetBuffer hands out new
''' arrays built from the lists. GetSTL clears before and after reading, so its arrays hold that one
''' file alone. ReadSTL skips the 80-byte header, warning when "solid" starts it, then reads the
''' triangle count and caps it by the 50-byte records left. It stores each record's corners in the
''' order second, first, third and discards the facet normal.
''' </summary>
Public Class InOut

        Dim Index1 As New List(Of Integer)
        Dim Index2 As New List(Of Integer)
        Dim Index3 As New List(Of Integer)
        Dim Vertexes As New List(Of Tools.Vertex)

        Public Sub GetSTL(ByVal filename As String, ByRef verts() As Tools.Vertex, ByRef PI1() As Integer, ByRef PI2() As Integer, ByRef PI3() As Integer)
            ClearBuffer()
            ReadSTL(filename)
            verts = Vertexes.ToArray
            PI1 = Index1.ToArray
            PI2 = Index2.ToArray
            PI3 = Index3.ToArray
            ClearBuffer()
        End Sub

        Public Sub LoadSTL(ByVal filename As String)
            ReadSTL(filename)
        End Sub

        Public Sub GetBuffer(ByRef verts() As Tools.Vertex, ByRef PI1() As Integer, ByRef PI2() As Integer, ByRef PI3() As Integer)
            verts = Vertexes.ToArray
            PI1 = Index1.ToArray
            PI2 = Index2.ToArray
            PI3 = Index3.ToArray
        End Sub

        Public Sub ClearBuffer()
            Vertexes.Clear()
            Vertexes.TrimExcess()
            Index1.Clear()
            Index1.TrimExcess()
            Index2.Clear()
            Index2.TrimExcess()
            Index3.Clear()
            Index3.TrimExcess()
        End Sub

        Public Sub ReadOBJ()
            MsgBox("Under Construction")
        End Sub
        Public Sub WriteOBJ()
            MsgBox("Under Construction")
        End Sub

        Private Sub ReadSTL(ByVal fn As String)
            Dim readLength As Integer = 80
            Dim buffer(readLength) As Byte
            Dim TriCount As Integer
            Dim fx As IO.Stream = IO.File.Open(fn, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            fx.Read(buffer, 0, readLength)
            Dim fString As String = Nothing
            For n = 0 To readLength - 1
                fString = fString & Chr(buffer(n))
            Next
            If InStr(fString, "solid") > 0 And InStr(fString, "solid") < 4 Then
                MsgBox("This could be an ASCII format stl file" & vbCrLf &
                   "It may not load correctly.")
            End If
            readLength = 4
            fx.Read(buffer, 0, readLength)
            TriCount = BitConverter.ToInt32(buffer, 0)
            readLength = (4 * 12) + 2
            Dim maxTris As Long = (fx.Length - fx.Position) \ readLength
            If TriCount > maxTris Then TriCount = CInt(maxTris)
            Dim vertz As Tools.Vertex = Nothing
            For n = 0 To TriCount - 1
                fx.Read(buffer, 0, readLength)
                vertz.VLocation.X = BitConverter.ToSingle(buffer, 24)
                vertz.VLocation.Y = BitConverter.ToSingle(buffer, 28)
                vertz.VLocation.Z = BitConverter.ToSingle(buffer, 32)
                Vertexes.Add(vertz)
                vertz.VLocation.X = BitConverter.ToSingle(buffer, 12)
                vertz.VLocation.Y = BitConverter.ToSingle(buffer, 16)
                vertz.VLocation.Z = BitConverter.ToSingle(buffer, 20)
                Vertexes.Add(vertz)
                vertz.VLocation.X = BitConverter.ToSingle(buffer, 36)
                vertz.VLocation.Y = BitConverter.ToSingle(buffer, 40)
                vertz.VLocation.Z = BitConverter.ToSingle(buffer, 44)
                Vertexes.Add(vertz)
            Next
            fx.Close()
            For n = Vertexes.Count - TriCount * 3 To Vertexes.Count - 3 Step 3
                Index1.Add(n)
                Index2.Add(n + 1)
                Index3.Add(n + 2)
            Next
        End Sub

        Public Sub WriteSTL()
            MsgBox("Under Construction")
        End Sub

        Public Sub GetPoints()
            MsgBox("Under Construction")
        End Sub
        Public Sub GetTriangles()
            MsgBox("Under Construction")
        End Sub
        Public Sub GetNormals()
            MsgBox("Under Construction")

        End Sub
        Public Sub GetVertNormals()
            MsgBox("Under Construction")
        End Sub
        Public Sub GetUV()
            MsgBox("Under Construction")

        End Sub

    End Class
