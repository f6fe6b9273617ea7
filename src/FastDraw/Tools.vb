' Software renderer that draws 2D and 3D primitives into an in-memory pixel array and copies that
' array into a Bitmap on request. Each shape overload converts its input to Vector2, Vector3 or
' Vertex and hands it to a few core routines: DrawLine, DrawFilledTriangle and DrawTriangle. These
' end in DrawPixel, which writes one Integer colour per pixel, either blended or plain, and can
' depth-test against a parallel Zbuffer. When UsePerspective is on, 3D points pass through
' World2Screen, which uses matrices that SetCamera caches from the public camera fields. Mesh
' builders such as GetMesh, GetSphere, GetTube and GetCone return a vertex list plus three
' parallel index arrays with one entry per triangle, and the Draw methods translate and rasterise
' those triangles. The Use* flags are shared state that many 2D overloads save, switch off and
' restore around their work, and lighting reads lightList and MaterialList through
' MaterialCurrent.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Numerics
Imports System.Runtime.InteropServices.Marshal

''' <summary>
''' Each instance owns one fixed-size frame, sized once in the constructor: the pixel and depth
''' arrays, the output Bitmap, the cached camera matrices and the light and material lists.
''' </summary>
Public Class Tools
    Inherits Misc

    ''' <summary>
    ''' Pixel count, Width * Height. Every full-frame loop and copy uses it as its length; for
    ''' example, 640 x 480 gives 307200.
    ''' </summary>
    Private ArraySize As Integer
    ''' <summary>
    ''' Frame colours, one Integer per pixel in row-major order at index x + y * ImageWidth.
    ''' Makebitmap copies this array into BMP.
    ''' </summary>
    Private Bigarray As Integer()
    ''' <summary>
    ''' Per-pixel depth, cleared to 268435455 so that any smaller Z passes the Z &lt; Zbuffer test
    ''' in PixelNoAA and Pixel. It is allocated 10 entries longer than the image.
    ''' </summary>
    Private Zbuffer As Long()

    ''' <summary>
    ''' The single output Bitmap, created once. Makebitmap refills this same object and returns it
    ''' on every call.
    ''' </summary>
    Private BMP As Bitmap

    ''' <summary>
    ''' Cached by SetCamera from the camera fields. World2Screen reads only ViewProjectionMatrix.
    ''' </summary>
    Private CamRotationMatrix As Matrix4x4
    Private ViewMatrix As Matrix4x4
    Private ProjectionMatrix As Matrix4x4
    Private ViewProjectionMatrix As Matrix4x4

    ''' <summary>
    ''' The default camera sits 100 units along +Z. With zero angles, SetCamera aims it along +Z
    ''' from there.
    ''' </summary>
    Public CameraPos As Vector3 = New Vector3(0, 0, 100)
    ''' <summary>
    ''' Radians: 45 degrees is about 0.785. CreatePerspectiveFieldOfView requires a value strictly
    ''' between 0 and pi.
    ''' </summary>
    Public CameraFOV As Single = 45 * (Math.PI / 180)
    Public CameraPitch, CameraYaw, CameraRoll As Single
    ''' <summary>
    ''' Near and far planes for the projection. The near value must be positive and below the far
    ''' value, or CreatePerspectiveFieldOfView throws. World2Screen also reuses ClipDistNear in its
    ''' own clip tests.
    ''' </summary>
    Public ClipDistNear As Integer = 600
    Public ClipDistFar As Integer = 50000
    ''' <summary>
    ''' Written by SetCamera from the rotation matrix. It is public, but every SetCamera call
    ''' overwrites it.
    ''' </summary>
    Public CameraForward As Vector3

    Private CameraRight As Vector3
    Private CameraUp As Vector3
    Private CameraTarget As Vector3
    ''' <summary>
    ''' Fixed at construction, at least 4 each.
    ''' </summary>
    Public ReadOnly ImageWidth As Integer
    Public ReadOnly ImageHeight As Integer
    Public ReadOnly Property ImageCenterX As Integer
        Get
            Return _ImageCenterX
        End Get
    End Property

    Private _ImageCenterX As Integer
    Public ReadOnly Property ImageCenterY As Integer
        Get
            Return _ImageCenterY
        End Get
    End Property
    Private _ImageCenterY As Integer
    ''' <summary>
    ''' Global render switches read at draw time. Many 2D overloads save UseZBuffer and
    ''' UsePerspective, force them off for their own drawing, and then put the saved values back.
    ''' </summary>
    Public UseZBuffer As Boolean = True
    Public UseBackFaceCull As Boolean = False
    Public UseWireFrame As Boolean = False
    Public UsePerspective As Boolean = False
    ''' <summary>
    ''' When True, DrawPixel routes to Pixel, which blends with the existing colour using Alpha.
    ''' When False, PixelNoAA overwrites the pixel.
    ''' </summary>
    Public UseAlpha As Boolean = False
    Public UseLight As Boolean = False
    ''' <summary>
    ''' Used both as the top byte of colours built by RGB and as the blend weight in Pixel.
    ''' FadeImage(Integer) replaces it for the length of one pass.
    ''' </summary>
    Public Alpha As Integer = 255
    ''' <summary>
    ''' Below 2, the 2D DrawLine plots single pixels. At 2 or more, it draws two filled triangles
    ''' LineWidth wide.
    ''' </summary>
    Public LineWidth As Integer = 1
    ''' <summary>
    ''' Light and Material are classes, so the setters below can assign fields such as
    ''' lightList(i).Ambient.X directly on the stored object.
    ''' </summary>
    Public lightList As New List(Of Light)
    Public MaterialList As New List(Of Material)

    ''' <summary>
    ''' Index into MaterialList used by Lighting. While UseLight is on, a material must exist at
    ''' this index or the List indexer throws.
    ''' </summary>
    Public MaterialCurrent As Integer = 0
    ''' <summary>
    ''' The drawing paths in this class read only VLocation. VNormal and UV are carried along
    ''' whenever a Vertex is copied.
    ''' </summary>
    Public Structure Vertex
        Dim VLocation As Vector3
        Dim VNormal As Vector3
        Dim UV As Vector2
    End Structure

    ''' <summary>
    ''' Order matters here. ImageWidth and ImageHeight must be set before SetCamera, which uses
    ''' their ratio as the aspect. The arrays must be sized before ClearImage fills them. Only the
    ''' Rectangle's Width and Height are used; X and Y play no part.
    ''' </summary>
    Sub New(Size As Rectangle, Optional RGB32 As Boolean = True) 'Makes an Image of Size pixels
        ' Sizes below 4 are raised to 4. Size is passed ByVal as a structure, so the caller's
        ' Rectangle is unchanged.
        If Size.Width < 4 Then Size.Width = 4
        If Size.Height < 4 Then Size.Height = 4
        ImageWidth = Size.Width
        ImageHeight = Size.Height
        ' The Integer is taken from a Double quotient, and VB rounds halves to even: a width of 5
        ' gives 2 and a width of 7 gives 4.
        _ImageCenterX = Size.Width / 2
        _ImageCenterY = Size.Height / 2
        ArraySize = Size.Width * Size.Height
        BackColour = Color.Black.ToArgb
        ' Both arrays start as Nothing; Array.Resize allocates them here at the image size.
        Array.Resize(Bigarray, ArraySize)
        Array.Resize(Zbuffer, ArraySize + 10)
        Dim PF As PixelFormat = Nothing
        ' Format32bppRgb ignores the top byte when the bitmap is shown. Format32bppArgb honours
        ' that byte as alpha.
        If RGB32 = True Then
            PF = PixelFormat.Format32bppRgb
        Else
            PF = PixelFormat.Format32bppArgb
        End If
        BMP = New Bitmap(ImageWidth, ImageHeight, PF)
        SetCamera()
        ClearImage()
    End Sub

    ''' <summary>
    ''' Same steps as the Rectangle constructor, taking a Size instead.
    ''' </summary>
    Sub New(Size As Size, Optional RGB32 As Boolean = True)
        If Size.Width < 4 Then Size.Width = 4
        If Size.Height < 4 Then Size.Height = 4
        ImageWidth = Size.Width
        ImageHeight = Size.Height

        _ImageCenterX = Size.Width / 2
        _ImageCenterY = Size.Height / 2
        ArraySize = Size.Width * Size.Height
        BackColour = Color.Black.ToArgb
        Array.Resize(Bigarray, ArraySize)
        Array.Resize(Zbuffer, ArraySize + 10)
        Dim PF As PixelFormat = Nothing
        If RGB32 = True Then
            PF = PixelFormat.Format32bppRgb
        Else
            PF = PixelFormat.Format32bppArgb
        End If
        BMP = New Bitmap(ImageWidth, ImageHeight, PF)
        SetCamera()
        ClearImage()
    End Sub

    ''' <summary>
    ''' Same steps again for plain integers; a 1 x 1 request still yields a 4 x 4 image.
    ''' </summary>
    Sub New(Width As Integer, Height As Integer, Optional RGB32 As Boolean = True) 'Makes an Image of Size pixels
        If Width < 4 Then Width = 4
        If Height < 4 Then Height = 4
        ImageWidth = Width
        ImageHeight = Height
        _ImageCenterX = Width / 2
        _ImageCenterY = Height / 2
        ArraySize = Width * Height 'Set image Size value
        BackColour = Color.Black.ToArgb
        Array.Resize(Bigarray, ArraySize)
        Array.Resize(Zbuffer, ArraySize + 10)
        Dim PF As PixelFormat
        If RGB32 = True Then
            PF = PixelFormat.Format32bppRgb
        Else
            PF = PixelFormat.Format32bppArgb
        End If
        BMP = New Bitmap(ImageWidth, ImageHeight, PF)
        SetCamera()
        ClearImage()
    End Sub

    Sub About()
        MsgBox("FastDraw is a Graphics library supporting 2D and 3D graphics. (using a software based renderer) It will work alongside other APIs and supports multi-threaded code" & vbNewLine & vbNewLine & "Written In Visual Basic by Sam T.")
    End Sub

    ''' <summary>
    ''' Copies the current frame into BMP and hands it back through the ByRef argument. The caller
    ''' receives the shared BMP object, so a later call repaints the same Bitmap the caller already
    ''' holds.
    ''' </summary>
    Sub Makebmp(ByRef bmp As Bitmap)
        Dim rec As Rectangle = New Rectangle(0, 0, ImageWidth, ImageHeight)
        bmp = Makebitmap(rec)
    End Sub

    ''' <summary>
    ''' Locks the whole bitmap and copies ArraySize Integers straight to Scan0. This relies on rows
    ''' being packed end to end, which holds because a 32-bit pixel format always has a stride of
    ''' Width * 4 bytes.
    ''' </summary>
    Private Function Makebitmap(rec As Rectangle) As Bitmap
        Dim data As BitmapData = BMP.LockBits(rec, ImageLockMode.WriteOnly, BMP.PixelFormat)
        Dim ptr As IntPtr = data.Scan0
        Copy(Bigarray, 0, ptr, ArraySize)
        ' UnlockBits must follow LockBits before BMP is drawn or locked again.
        BMP.UnlockBits(data)
        Return BMP
    End Function

    ''' <summary>
    ''' Arry must hold at least ArraySize elements or Array.Copy throws. GetArraySize returns the
    ''' length to allocate.
    ''' </summary>
    Sub GetImageData(Arry As Integer())
        Array.Copy(Bigarray, Arry, ArraySize)
    End Sub

    ''' <summary>
    ''' Replaces the whole frame from Arry under the same length rule. The Zbuffer is left
    ''' untouched.
    ''' </summary>
    Sub SetImageData(Arry As Integer())
        Array.Copy(Arry, Bigarray, ArraySize)
    End Sub
    ''' <summary>
    ''' Narrows each Long depth to Integer. Cleared entries read back as 268435455.
    ''' </summary>
    Sub GetZbufferData(Arry As Integer())
        For i = 0 To ArraySize - 1
            Arry(i) = CInt(Zbuffer(i))
        Next
    End Sub

    ''' <summary>
    ''' Resets every pixel to BackColour and every depth to the far sentinel in parallel. Each
    ''' iteration writes only its own index.
    ''' </summary>
    Sub ClearImage() 'Clear the array- for multiple loops immediately.
        Parallel.For(0, ArraySize, Sub(f)
                                           Bigarray(f) = BackColour
                                           Zbuffer(f) = 268435455
                                       End Sub)
        ClearStats()
    End Sub

    Function GetArraySize() As Integer
        Return ArraySize
    End Function

    ''' <summary>
    ''' Fade is clamped to 0..255 and used as Alpha for one pass of Pixel toward BackColour. Each
    ''' channel becomes BackColour + (old - BackColour) * Fade / 256. With a black background and
    ''' red 200, Fade 128 leaves red 100, and Fade 0 replaces the pixel with the background. Depths
    ''' are reset as well.
    ''' </summary>
    Sub FadeImage(Fade As Integer) 'Fades an existing image over time!
        If Fade < 0 Then Fade = 0
        If Fade > 255 Then Fade = 255
        Dim oldFade As Integer = Alpha
        Alpha = Fade
        Parallel.For(0, ArraySize, Sub(f)
                                           Pixel(f, BackColour)
                                           Zbuffer(f) = 268435455
                                       End Sub)
        Array.Clear(Statvalues, 0, Statvalues.Length)
        ' Restores the caller's Alpha, which Pixel used as the blend weight during the pass.
        Alpha = oldFade
    End Sub

    ''' <summary>
    ''' Blends each pixel with the current Alpha. A positive Integer means the top bit is clear and
    ''' the value is non-zero; those pixels are pulled toward a colour with zero red, green and
    ''' blue. Pixels with the top bit set, including any written with Alpha 255, are pulled toward
    ''' BackColour instead.
    ''' </summary>
    Sub FadeImage() 'Fades an existing image over time!
        Parallel.For(0, ArraySize, Sub(cc)
                                           If Bigarray(cc) > 0 Then
                                               ' Alpha << 24 has zero red, green and blue, so only
                                               ' the old colour weighted by Alpha / 256 survives
                                               ' the blend.
                                               Dim xx = Alpha << 24
                                               Pixel(cc, xx)
                                           Else
                                               Pixel(cc, BackColour)
                                           End If
                                           Zbuffer(cc) = 268435455
                                       End Sub)
        Array.Clear(Statvalues, 0, Statvalues.Length)
    End Sub
    ''' <summary>
    ''' Adds a light whose colours are given directly as 0..1 factors. The default attenuation terms
    ''' make the divisor in PhongLight tiny, so a type 0 light is strongly amplified before
    ''' clamping.
    ''' </summary>
    Sub MakeLight(Type As Integer, TurnedOn As Boolean, Position As Vector3, Ambient As Vector3, diffuse As Vector3, specular As Vector3, Optional Cattenuate As Single = 0.000001, Optional Latten As Single = 0.000001, Optional Qatten As Single = 0.000001)
        Dim light As Light = New Tools.Light With {.Type = Type, .TurnedON = TurnedOn, .Position = Position, .Ambient = Ambient, .Diffuse = diffuse, .Specular = specular, .ConstantAttenuation = Cattenuate, .LinearAttenuation = Latten, .QuadraticAttenuation = Qatten}
        lightList.Add(light)
    End Sub
    ''' <summary>
    ''' Same as MakeLight but takes colours as 0..255 per channel and divides them by 255, so (255,
    ''' 128, 0) becomes about (1, 0.502, 0).
    ''' </summary>
    Sub MakeLightRGB(Type As Integer, TurnedOn As Boolean, Position As Vector3, AmbientRGB As Vector3, DiffuseRGB As Vector3, SpecularRGB As Vector3, Optional Cattenuate As Single = 0.000001, Optional Latten As Single = 0.000001, Optional Qatten As Single = 0.000001)
        Dim light As Light = New Tools.Light With {.Type = Type, .TurnedON = TurnedOn, .Position = Position, .Ambient = AmbientRGB / 255.0!, .Diffuse = DiffuseRGB / 255.0!, .Specular = SpecularRGB / 255.0!, .ConstantAttenuation = Cattenuate, .LinearAttenuation = Latten, .QuadraticAttenuation = Qatten}
        lightList.Add(light)
    End Sub

    ''' <summary>
    ''' Adds an enabled type 0 light at the image centre with Z 0 and mid-grey ambient, diffuse and
    ''' specular terms.
    ''' </summary>
    Sub MakeLight()
        Dim light As Light = New Tools.Light With {.Type = 0, .TurnedON = True, .Position = New Vector3(ImageWidth \ 2, ImageHeight \ 2, 0), .Ambient = New Vector3(0.5, 0.5, 0.5), .Diffuse = New Vector3(0.5, 0.5, 0.5), .Specular = New Vector3(0.5, 0.5, 0.5), .ConstantAttenuation = 0.000001, .LinearAttenuation = 0.000001, .QuadraticAttenuation = 0.000001}
        lightList.Add(light)
    End Sub

    ''' <summary>
    ''' The index setters check only the upper bound. An index at or past Count is ignored silently,
    ''' while a negative index reaches the List indexer, which throws ArgumentOutOfRangeException.
    ''' </summary>
    Sub SetLightOn(indx As Integer, LightON As Boolean)
        If indx < lightList.Count Then lightList(indx).TurnedON = LightON
    End Sub

    ''' <summary>
    ''' Type is folded into 0 or 1: -3 becomes 3 and then 1. PhongLight attenuates only type 0.
    ''' </summary>
    Sub SetLightType(indx As Integer, Type As Integer)
        If indx < lightList.Count Then
            Type = Math.Abs(Type)
            If Type > 1 Then Type = 1
            lightList(indx).Type = Type
        End If
    End Sub

    Sub SetLightPosition(indx As Integer, Position As Vector3)
        If indx < lightList.Count Then lightList(indx).Position = Position
    End Sub

    ''' <summary>
    ''' The Integer and Single overloads both build a Vector3; the compiler picks one by argument
    ''' type.
    ''' </summary>
    Sub SetLightPosition(indx As Integer, PositionX As Integer, Positiony As Integer, PositionZ As Integer)
        If indx < lightList.Count Then lightList(indx).Position = New Vector3(PositionX, Positiony, PositionZ)
    End Sub

    Sub SetLightPosition(indx As Integer, PositionX As Single, PositionY As Single, PositionZ As Single)
        If indx < lightList.Count Then lightList(indx).Position = New Vector3(PositionX, PositionY, PositionZ)
    End Sub
    ''' <summary>
    ''' Overwrites every field except Type and TurnedON, converting the three colours from 0..255 to
    ''' 0..1.
    ''' </summary>
    Sub SetlightRGB(Indx As Integer, Position As Vector3, AmbientRGB As Vector3, DiffuseRGB As Vector3, SpecularRGB As Vector3, Cattenuate As Single, Lattenuate As Single, Qattenuate As Single)
        If Indx < lightList.Count Then
            lightList(Indx).Position = Position
            lightList(Indx).Ambient = AmbientRGB / 255.0!
            lightList(Indx).Diffuse = DiffuseRGB / 255.0!
            lightList(Indx).Specular = SpecularRGB / 255.0!
            lightList(Indx).ConstantAttenuation = Cattenuate
            lightList(Indx).LinearAttenuation = Lattenuate
            lightList(Indx).QuadraticAttenuation = Qattenuate
        End If
    End Sub
    ''' <summary>
    ''' Same as SetlightRGB, but the colours are already 0..1 factors and are stored as given.
    ''' </summary>
    Sub Setlight(Indx As Integer, Position As Vector3, Ambient As Vector3, Diffuse As Vector3, Specular As Vector3, Cattenuate As Single, Lattenuate As Single, Qattenuate As Single)
        If Indx < lightList.Count Then
            lightList(Indx).Position = Position
            lightList(Indx).Ambient = Ambient
            lightList(Indx).Diffuse = Diffuse
            lightList(Indx).Specular = Specular
            lightList(Indx).ConstantAttenuation = Cattenuate
            lightList(Indx).LinearAttenuation = Lattenuate
            lightList(Indx).QuadraticAttenuation = Qattenuate
        End If
    End Sub
    ''' <summary>
    ''' Each packed Integer is split by RedFromInt, GreenFromInt and BlueFromInt. Each result is
    ''' divided by 255 and stored as a 0..1 factor.
    ''' </summary>
    Sub SetlightInt32(Indx As Integer, Position As Vector3, AmbientRgb As Integer, DiffuseRgb As Integer, SpecularRGB As Integer, Cattenuate As Single, Lattenuate As Single, Qattenuate As Single)
        If Indx < lightList.Count Then
            lightList(Indx).Position = Position
            Dim r As Single = RedFromInt(AmbientRgb)
            Dim g As Single = GreenFromInt(AmbientRgb)
            Dim b As Single = BlueFromInt(AmbientRgb)
            ' Assigning Ambient.X on the list element works because Light is a class and Ambient
            ' is a field, not a property.
            lightList(Indx).Ambient.X = r / 255.0!
            lightList(Indx).Ambient.Y = g / 255.0!
            lightList(Indx).Ambient.Z = b / 255.0!
            r = RedFromInt(DiffuseRgb)
            g = GreenFromInt(DiffuseRgb)
            b = BlueFromInt(DiffuseRgb)
            lightList(Indx).Diffuse.X = r / 255.0!
            lightList(Indx).Diffuse.Y = g / 255.0!
            lightList(Indx).Diffuse.Z = b / 255.0!
            r = RedFromInt(SpecularRGB)
            g = GreenFromInt(SpecularRGB)
            b = BlueFromInt(SpecularRGB)
            lightList(Indx).Specular.X = r / 255.0!
            lightList(Indx).Specular.Y = g / 255.0!
            lightList(Indx).Specular.Z = b / 255.0!
            lightList(Indx).ConstantAttenuation = Cattenuate
            lightList(Indx).LinearAttenuation = Lattenuate
            lightList(Indx).QuadraticAttenuation = Qattenuate
        End If
    End Sub

    ''' <summary>
    ''' These are the constant, linear and quadratic terms of the divisor that PhongLight applies to
    ''' type 0 lights.
    ''' </summary>
    Sub SetLightAttenuation(indx As Integer, ConstantAttenuation As Single, LinearAttenuation As Single, QuadraticAttenuation As Single)
        If indx < lightList.Count Then
            lightList(indx).ConstantAttenuation = ConstantAttenuation
            lightList(indx).LinearAttenuation = LinearAttenuation
            lightList(indx).QuadraticAttenuation = QuadraticAttenuation
        End If
    End Sub

    Sub SetLightAmbient(indx As Integer, Ambient As Vector3)
        If indx < lightList.Count Then lightList(indx).Ambient = Ambient
    End Sub

    Sub SetLightDiffuse(indx As Integer, Diffuse As Vector3)
        If indx < lightList.Count Then lightList(indx).Diffuse = Diffuse
    End Sub

    Sub SetLightSpecular(indx As Integer, Specular As Vector3)
        If indx < lightList.Count Then lightList(indx).Specular = Specular
    End Sub

    ''' <summary>
    ''' The / operator divides as floating point, so 255 maps to 1.0 and 128 to about 0.502 rather
    ''' than 0.
    ''' </summary>
    Sub SetLightAmbientRGB(indx As Integer, AmbientR As Integer, AmbientG As Integer, AmbientB As Integer)
        If indx < lightList.Count Then
            lightList(indx).Ambient.X = AmbientR / 255
            lightList(indx).Ambient.Y = AmbientG / 255
            lightList(indx).Ambient.Z = AmbientB / 255
        End If
    End Sub

    Sub SetLightDiffuseRGB(indx As Integer, DiffuseR As Integer, DiffuseG As Integer, DiffuseB As Integer)
        If indx < lightList.Count Then
            lightList(indx).Diffuse.X = DiffuseR / 255
            lightList(indx).Diffuse.Y = DiffuseG / 255
            lightList(indx).Diffuse.Z = DiffuseB / 255
        End If
    End Sub

    Sub SetLightSpecularRGB(indx As Integer, SpecularR As Integer, SpecularG As Integer, SpecularB As Integer)
        If indx < lightList.Count Then
            lightList(indx).Specular.X = SpecularR / 255
            lightList(indx).Specular.Y = SpecularG / 255
            lightList(indx).Specular.Z = SpecularB / 255
        End If
    End Sub

    ''' <summary>
    ''' Sets Ambient from a 0..255 vector by dividing it by 255.
    ''' </summary>
    Sub SetLightAmbientRGB(indx As Integer, Diffuse As Vector3)
        If indx < lightList.Count Then
            lightList(indx).Ambient = Diffuse / 255.0!
        End If
    End Sub

    Sub SetLightDiffuseRGB(indx As Integer, Diffuse As Vector3)
        If indx < lightList.Count Then lightList(indx).Diffuse = Diffuse / 255.0!
    End Sub

    Sub SetLightSpecularRGB(indx As Integer, Specular As Vector3)
        If indx < lightList.Count Then lightList(indx).Specular = Specular / 255.0!
    End Sub
    ''' <summary>
    ''' Same split-and-divide as SetlightInt32, applied to the ambient term only.
    ''' </summary>
    Sub SetLightAmbientInt32(indx As Integer, Ambient As Integer)
        If indx < lightList.Count Then
            Dim r As Single = RedFromInt(Ambient)
            Dim g As Single = GreenFromInt(Ambient)
            Dim b As Single = BlueFromInt(Ambient)
            lightList(indx).Ambient.X = r / 255.0!
            lightList(indx).Ambient.Y = g / 255.0!
            lightList(indx).Ambient.Z = b / 255.0!
        End If
    End Sub
    Sub SetLightDiffuseInt32(indx As Integer, Diffuse As Integer)
        If indx < lightList.Count Then
            Dim r As Single = RedFromInt(Diffuse)
            Dim g As Single = GreenFromInt(Diffuse)
            Dim b As Single = BlueFromInt(Diffuse)
            lightList(indx).Diffuse.X = r / 255.0!
            lightList(indx).Diffuse.Y = g / 255.0!
            lightList(indx).Diffuse.Z = b / 255.0!
        End If
    End Sub
    Sub SetLightSpecularInt32(indx As Integer, Specular As Integer)
        If indx < lightList.Count Then
            Dim r As Single = RedFromInt(Specular)
            Dim g As Single = GreenFromInt(Specular)
            Dim b As Single = BlueFromInt(Specular)
            lightList(indx).Specular.X = r / 255.0!
            lightList(indx).Specular.Y = g / 255.0!
            lightList(indx).Specular.Z = b / 255.0!
        End If
    End Sub
    ''' <summary>
    ''' TrimExcess only shrinks capacity; the returned count is unaffected.
    ''' </summary>
    Function GetLightCount() As Integer
        lightList.TrimExcess()
        Return lightList.Count
    End Function

    ''' <summary>
    ''' An out-of-range index returns Nothing. That converts to False here, to 0 in GetLightType and
    ''' to Vector3.Zero in GetLightPosition, so a miss cannot be told apart from a real zero.
    ''' </summary>
    Function GetLightOn(indx As Integer) As Boolean
        If indx < lightList.Count Then Return lightList(indx).TurnedON
        Return Nothing
    End Function

    Function GetLightType(indx As Integer) As Integer
        If indx < lightList.Count Then Return lightList(indx).Type
        Return Nothing
    End Function

    Function GetLightPosition(indx As Integer) As Vector3
        If indx < lightList.Count Then Return lightList(indx).Position
        Return Nothing
    End Function

    ''' <summary>
    ''' Packs the 0..1 factors into 0xRRGGBB with no alpha byte, rounding each channel with CInt
    ''' (halves go to even). A factor of 0.5 gives 127.5, which rounds to 128, so mid-grey reads
    ''' back as 8421504. An index past the end skips the If, and the function returns 0.
    ''' </summary>
    Function GetLightAmbient(indx As Integer) As Integer
        If indx < lightList.Count Then
            Dim a As Vector3 = lightList(indx).Ambient
            Return CInt(a.X * 255) << 16 Or CInt(a.Y * 255) << 8 Or CInt(a.Z * 255)
        End If
    End Function

    Function GetLightDiffuse(indx As Integer) As Integer
        If indx < lightList.Count Then
            Dim a As Vector3 = lightList(indx).Diffuse
            Return CInt(a.X * 255) << 16 Or CInt(a.Y * 255) << 8 Or CInt(a.Z * 255)
        End If
    End Function

    Function GetLightSpecular(indx As Integer) As Integer
        If indx < lightList.Count Then
            Dim a As Vector3 = lightList(indx).Specular
            Return CInt(a.X * 255) << 16 Or CInt(a.Y * 255) << 8 Or CInt(a.Z * 255)
        End If
    End Function

    ''' <summary>
    ''' Unlike GetLightAmbient, each channel is rounded up with Math.Ceiling, so 100.2 becomes 101
    ''' where CInt would give 100. The packed value then goes through ConvInt2Argb. An index past
    ''' the end returns Nothing.
    ''' </summary>
    Function GetLightAmbientRGB(indx As Integer) As Byte()
        If indx < lightList.Count Then
            Dim a As Vector3 = lightList(indx).Ambient
            Dim temp As Integer = CInt(Math.Ceiling(a.X * 255)) << 16 Or CInt(Math.Ceiling(a.Y * 255)) << 8 Or CInt(Math.Ceiling(a.Z * 255))
            Return ConvInt2Argb(temp)
        End If
    End Function

    Function GetLightDiffuseRGB(indx As Integer) As Byte()
        If indx < lightList.Count Then
            Dim a As Vector3 = lightList(indx).Diffuse
            Dim temp As Integer = CInt(Math.Ceiling(a.X * 255)) << 16 Or CInt(Math.Ceiling(a.Y * 255)) << 8 Or CInt(Math.Ceiling(a.Z * 255))
            Return ConvInt2Argb(temp)
        End If
    End Function

    Function GetLightSpecularRGB(indx As Integer) As Byte()
        If indx < lightList.Count Then
            Dim a As Vector3 = lightList(indx).Specular
            Dim temp As Integer = CInt(Math.Ceiling(a.X * 255)) << 16 Or CInt(Math.Ceiling(a.Y * 255)) << 8 Or CInt(Math.Ceiling(a.Z * 255))
            Return ConvInt2Argb(temp)
        End If
    End Function

    ''' <summary>
    ''' An index past the end returns 0.
    ''' </summary>
    Function GetLightConstAttenuation(indx As Integer) As Single
        If indx < lightList.Count Then
            Return lightList(indx).ConstantAttenuation
        End If
    End Function

    Function GetLightLinearAttenuation(indx As Integer) As Single
        If indx < lightList.Count Then
            Return lightList(indx).LinearAttenuation
        End If
    End Function

    Function GetLightQuadAttenuation(indx As Integer) As Single
        If indx < lightList.Count Then
            Return lightList(indx).QuadraticAttenuation
        End If
    End Function

    ''' <summary>
    ''' RemoveAt shifts later lights down by one, so any stored index above indx now names a
    ''' different light.
    ''' </summary>
    Sub DeleteLight(indx As Integer)
        If indx < lightList.Count Then lightList.RemoveAt(indx)
        lightList.TrimExcess()
    End Sub

    ''' <summary>
    ''' Same effect as Clear followed by trimming capacity.
    ''' </summary>
    Sub ClearAllLights()
        lightList.RemoveRange(0, lightList.Count)
        lightList.TrimExcess()
    End Sub

    ''' <summary>
    ''' Material colours are 0..1 factors that PhongLight multiplies component-wise with the light
    ''' colours. Shiny is the specular exponent.
    ''' </summary>
    Sub MakeMaterial(Ambient As Vector3, Diffuse As Vector3, Specular As Vector3, Shiny As Integer)
        Dim Material As Material = New Tools.Material With {.Ambient = Ambient, .Diffuse = Diffuse, .Specular = Specular, .Shininess = Shiny}
        MaterialList.Add(Material)
    End Sub

    Sub MakeMaterialRGB(AmbientRGB As Vector3, DiffuseRGB As Vector3, SpecularRGB As Vector3, Shiny As Integer)
        Dim Material As Material = New Tools.Material With {.Ambient = AmbientRGB / 255.0!, .Diffuse = DiffuseRGB / 255.0!, .Specular = SpecularRGB / 255.0!, .Shininess = Shiny}
        MaterialList.Add(Material)
    End Sub

    ''' <summary>
    ''' Default material: dim ambient 0.2, diffuse 0.5, specular 0.25 and exponent 25.
    ''' </summary>
    Sub MakeMaterial()
        Dim Material As Material = New Tools.Material With {.Ambient = New Vector3(0.2, 0.2, 0.2), .Diffuse = New Vector3(0.5, 0.5, 0.5), .Specular = New Vector3(0.25, 0.25, 0.25), .Shininess = 25}
        MaterialList.Add(Material)
    End Sub

    ''' <summary>
    ''' Unlike the other material setters, SetMaterial and SetMaterialRGB do not check Indx. An
    ''' index outside 0..Count-1 throws ArgumentOutOfRangeException.
    ''' </summary>
    Sub SetMaterial(Indx As Integer, Ambient As Vector3, Diffuse As Vector3, Specular As Vector3, Shiny As Integer)
        MaterialList(Indx).Ambient = Ambient
        MaterialList(Indx).Diffuse = Diffuse
        MaterialList(Indx).Specular = Specular
        MaterialList(Indx).Shininess = Shiny
    End Sub

    Sub SetMaterialRGB(Indx As Integer, AmbientRGB As Vector3, DiffuseRGB As Vector3, SpecularRGB As Vector3, Shiny As Integer)
        MaterialList(Indx).Ambient = AmbientRGB / 255.0!
        MaterialList(Indx).Diffuse = DiffuseRGB / 255.0!
        MaterialList(Indx).Specular = SpecularRGB / 255.0!
        MaterialList(Indx).Shininess = Shiny
    End Sub
    ''' <summary>
    ''' Same split-and-divide as SetlightInt32 applied to a material, and it also sets Shininess. An
    ''' index past the end is ignored.
    ''' </summary>
    Sub SetMaterialInt32(Indx As Integer, AmbientRgb As Integer, DiffuseRgb As Integer, SpecularRGB As Integer, shiny As Integer)
        If Indx < MaterialList.Count Then
            Dim r As Single = RedFromInt(AmbientRgb)
            Dim g As Single = GreenFromInt(AmbientRgb)
            Dim b As Single = BlueFromInt(AmbientRgb)
            MaterialList(Indx).Ambient.X = r / 255.0!
            MaterialList(Indx).Ambient.Y = g / 255.0!
            MaterialList(Indx).Ambient.Z = b / 255.0!

            r = RedFromInt(DiffuseRgb)
            g = GreenFromInt(DiffuseRgb)
            b = BlueFromInt(DiffuseRgb)
            MaterialList(Indx).Diffuse.X = r / 255.0!
            MaterialList(Indx).Diffuse.Y = g / 255.0!
            MaterialList(Indx).Diffuse.Z = b / 255.0!

            r = RedFromInt(SpecularRGB)
            g = GreenFromInt(SpecularRGB)
            b = BlueFromInt(SpecularRGB)
            MaterialList(Indx).Specular.X = r / 255.0!
            MaterialList(Indx).Specular.Y = g / 255.0!
            MaterialList(Indx).Specular.Z = b / 255.0!
            MaterialList(Indx).Shininess = shiny
        End If
    End Sub
    Sub SetMaterialAmbient(indx As Integer, Ambient As Vector3)
        If indx < MaterialList.Count Then MaterialList(indx).Ambient = Ambient
    End Sub

    Sub SetMaterialDiffuse(indx As Integer, Diffuse As Vector3)
        If indx < MaterialList.Count Then MaterialList(indx).Diffuse = Diffuse
    End Sub

    Sub SetMaterialSpecular(indx As Integer, Specular As Vector3)
        If indx < MaterialList.Count Then MaterialList(indx).Specular = Specular
    End Sub

    ''' <summary>
    ''' Integer channels are divided as floating point, so 51 gives 0.2.
    ''' </summary>
    Sub SetMaterialAmbientRGB(indx As Integer, AmbientR As Integer, AmbientG As Integer, AmbientB As Integer)
        If indx < MaterialList.Count Then
            MaterialList(indx).Ambient.X = AmbientR / 255
            MaterialList(indx).Ambient.Y = AmbientG / 255
            MaterialList(indx).Ambient.Z = AmbientB / 255
        End If
    End Sub

    Sub SetMaterialDiffuseRGB(indx As Integer, DiffuseR As Integer, DiffuseG As Integer, DiffuseB As Integer)
        If indx < MaterialList.Count Then
            MaterialList(indx).Diffuse.X = DiffuseR / 255
            MaterialList(indx).Diffuse.Y = DiffuseG / 255
            MaterialList(indx).Diffuse.Z = DiffuseB / 255
        End If
    End Sub

    Sub SetMaterialSpecularRGB(indx As Integer, SpecularR As Integer, SpecularG As Integer, SpecularB As Integer)
        If indx < MaterialList.Count Then
            MaterialList(indx).Specular.X = SpecularR / 255
            MaterialList(indx).Specular.Y = SpecularG / 255
            MaterialList(indx).Specular.Z = SpecularB / 255
        End If
    End Sub

    Sub SetMaterialAmbientRGB(indx As Integer, Diffuse As Vector3)
        If indx < MaterialList.Count Then MaterialList(indx).Ambient = Diffuse / 255.0!
    End Sub

    Sub SetMaterialDiffuseRGB(indx As Integer, Diffuse As Vector3)
        If indx < MaterialList.Count Then MaterialList(indx).Diffuse = Diffuse / 255.0!
    End Sub

    Sub SetMaterialSpecularRGB(indx As Integer, Specular As Vector3)
        If indx < MaterialList.Count Then MaterialList(indx).Specular = Specular / 255.0!
    End Sub
    Sub SetMaterialAmbientInt32(indx As Integer, Ambient As Integer)
        If indx < MaterialList.Count Then
            Dim r As Single = RedFromInt(Ambient)
            Dim g As Single = GreenFromInt(Ambient)
            Dim b As Single = BlueFromInt(Ambient)
            MaterialList(indx).Ambient.X = r / 255.0!
            MaterialList(indx).Ambient.Y = g / 255.0!
            MaterialList(indx).Ambient.Z = b / 255.0!
        End If
    End Sub
    Sub SetMaterialDiffuseInt32(indx As Integer, Diffuse As Integer)
        If indx < MaterialList.Count Then
            Dim r As Single = RedFromInt(Diffuse)
            Dim g As Single = GreenFromInt(Diffuse)
            Dim b As Single = BlueFromInt(Diffuse)
            MaterialList(indx).Diffuse.X = r / 255.0!
            MaterialList(indx).Diffuse.Y = g / 255.0!
            MaterialList(indx).Diffuse.Z = b / 255.0!
        End If
    End Sub
    Sub SetMaterialSpecularInt32(indx As Integer, Specular As Integer)
        If indx < MaterialList.Count Then
            Dim r As Single = RedFromInt(Specular)
            Dim g As Single = GreenFromInt(Specular)
            Dim b As Single = BlueFromInt(Specular)
            MaterialList(indx).Specular.X = r / 255.0!
            MaterialList(indx).Specular.Y = g / 255.0!
            MaterialList(indx).Specular.Z = b / 255.0!
        End If
    End Sub
    Sub SetMaterialShiny(indx As Integer, Shiny As Integer)
        If indx < MaterialList.Count Then MaterialList(indx).Shininess = Shiny
    End Sub

    Function GetMaterialsCount() As Integer
        MaterialList.TrimExcess()
        Return MaterialList.Count
    End Function
    ''' <summary>
    ''' Same packing and rounding as GetLightAmbient, read from the material. An index past the end
    ''' returns 0.
    ''' </summary>
    Function GetMaterialAmbient(indx As Integer) As Integer
        If indx < MaterialList.Count Then
            Dim a As Vector3 = MaterialList(indx).Ambient
            Return CInt(a.X * 255) << 16 Or CInt(a.Y * 255) << 8 Or CInt(a.Z * 255)
        End If
    End Function

    Function GetMaterialDiffuse(indx As Integer) As Integer
        If indx < MaterialList.Count Then
            Dim a As Vector3 = MaterialList(indx).Diffuse
            Return CInt(a.X * 255) << 16 Or CInt(a.Y * 255) << 8 Or CInt(a.Z * 255)
        End If
    End Function

    Function GetMaterialSpecular(indx As Integer) As Integer
        If indx < MaterialList.Count Then
            Dim a As Vector3 = MaterialList(indx).Specular
            Return CInt(a.X * 255) << 16 Or CInt(a.Y * 255) << 8 Or CInt(a.Z * 255)
        End If
    End Function
    ''' <summary>
    ''' Ceiling-rounded variant, as in GetLightAmbientRGB.
    ''' </summary>
    Function GetMaterialAmbientRGB(indx As Integer) As Byte()
        If indx < MaterialList.Count Then
            Dim a As Vector3 = MaterialList(indx).Ambient
            Dim Temp As Integer = CInt(Math.Ceiling(a.X * 255)) << 16 Or CInt(Math.Ceiling(a.Y * 255)) << 8 Or CInt(Math.Ceiling(a.Z * 255))
            Return ConvInt2Argb(Temp)
        End If
    End Function

    Function GetMaterialDiffuseRGB(indx As Integer) As Byte()
        If indx < MaterialList.Count Then
            Dim a As Vector3 = MaterialList(indx).Diffuse
            Dim Temp As Integer = CInt(Math.Ceiling(a.X * 255)) << 16 Or CInt(Math.Ceiling(a.Y * 255)) << 8 Or CInt(Math.Ceiling(a.Z * 255))
            Return ConvInt2Argb(Temp)
        End If
    End Function

    Function GetMaterialSpecularRGB(indx As Integer) As Byte()
        If indx < MaterialList.Count Then
            Dim a As Vector3 = MaterialList(indx).Specular
            Dim Temp As Integer = CInt(Math.Ceiling(a.X * 255)) << 16 Or CInt(Math.Ceiling(a.Y * 255)) << 8 Or CInt(Math.Ceiling(a.Z * 255))
            Return ConvInt2Argb(Temp)
        End If
    End Function

    ''' <summary>
    ''' Returns the Integer exponent widened to Single. An index past the end gives 0.
    ''' </summary>
    Function GetMaterialShiny(indx As Integer) As Single
        If indx < MaterialList.Count Then Return MaterialList(indx).Shininess
    End Function

    ''' <summary>
    ''' Removing a material shifts later ones down, so MaterialCurrent may afterwards point at a
    ''' different material or past the end.
    ''' </summary>
    Sub DeleteMaterial(indx As Integer)
        If indx < MaterialList.Count Then MaterialList.RemoveAt(indx)
        MaterialList.TrimExcess()
    End Sub

    Sub ClearAllMaterials()
        MaterialList.RemoveRange(0, MaterialList.Count)
        MaterialList.TrimExcess()
    End Sub

    Function GetCamPosition() As Vector3 'Gets the current camera position in the world
        Return CameraPos
    End Function

    ''' <summary>
    ''' Every position setter calls SetCamera, so the view matrix follows the new position at once.
    ''' </summary>
    Sub SetCamPosition(Position As Vector3)
        CameraPos = Position
        SetCamera()
    End Sub

    Sub SetCamX(Position As Integer)
        CameraPos.X = Position : SetCamera()
    End Sub

    Sub SetCamX(Position As Single)
        CameraPos.X = Position : SetCamera()
    End Sub

    Sub SetCamY(Position As Integer)
        CameraPos.Y = Position : SetCamera()
    End Sub

    Sub SetCamY(Position As Single)
        CameraPos.Y = Position : SetCamera()
    End Sub

    Sub SetCamZ(Position As Integer)
        CameraPos.Z = Position : SetCamera()
    End Sub

    Sub SetCamZ(Position As Single)
        CameraPos.Z = Position : SetCamera()
    End Sub

    Sub SetCamPosition(x As Integer, y As Integer, z As Integer) 'Sets the camera position in the world
        CameraPos = New Vector3(x, y, z)
        SetCamera()
    End Sub

    Sub SetCamPosition(x As Single, y As Single, z As Single) 'Sets the camera position in the world
        CameraPos = New Vector3(x, y, z)
        SetCamera()
    End Sub


    ''' <summary>
    ''' Builds a colour with the current Alpha as its top byte, clamping each channel to 0..255.
    ''' With Alpha 255, RGB(300, -5, 16) gives red 255, green 0 and blue 16. Shifting 255 into the
    ''' top byte makes the Integer negative, which FadeImage() tests for. Inside this class the name
    ''' hides the Visual Basic RGB function.
    ''' </summary>
    Function RGB(r As Integer, g As Integer, b As Integer) As Integer
        If r > 255 Then r = 255
        If r < 0 Then r = 0
        If g > 255 Then g = 255
        If g < 0 Then g = 0
        If b > 255 Then b = 255
        If b < 0 Then b = 0
        Return (Alpha << 24) + (r << 16) + (g << 8) + b
    End Function

    ''' <summary>
    ''' Plain average of the points: (0,0), (4,0) and (4,2) give (2.67, 0.67). An empty array
    ''' divides by zero and yields NaN components rather than throwing.
    ''' </summary>
    Function GetApproxCenter(ByRef Vect() As Vector2) As Vector2
        Dim Point As Vector2
        For i = 0 To Vect.Length - 1
            Point += Vect(i)
        Next
        Point /= Vect.Length
        Return Point
    End Function


    Function GetApproxCenter(ByRef Vect() As Vector3) As Vector3
        Dim Point As Vector3
        For i = 0 To Vect.Length - 1
            Point += Vect(i)
        Next
        Point /= Vect.Length
        Return Point
    End Function

    ''' <summary>
    ''' Averages only VLocation; the returned Vertex has zero VNormal and UV.
    ''' </summary>
    Function GetApproxCenter(ByRef Vect() As Vertex) As Vertex
        Dim Point As Vertex
        For i = 0 To Vect.Length - 1
            Point.VLocation += Vect(i).VLocation
        Next
        Point.VLocation /= Vect.Length
        Return Point
    End Function

    ''' <summary>
    ''' An index outside the image is replaced by 0, and pixel 0 is returned. Because indx is ByRef,
    ''' that 0 is also written back to the caller's variable.
    ''' </summary>
    Function GetColour(ByRef indx As Integer) As Integer
        If indx < 0 Or indx >= ArraySize Then indx = 0
        Return Bigarray(indx)
    End Function
    ''' <summary>
    ''' Reads row y as given, without the ImageHeight - y flip that DrawPixel applies. A point drawn
    ''' at (x, y) is therefore read back at (x, ImageHeight - y). An out-of-range location reads
    ''' pixel 0.
    ''' </summary>
    Function GetColour(ByRef x As Integer, ByRef y As Integer) As Integer
        Dim Location As Integer = x + (y * ImageWidth)
        If Location < 0 Or Location >= ArraySize Then Location = 0
        Return Bigarray(Location)
    End Function
    Function GetColour(ByRef xy As Vector2) As Integer
        Dim x As Integer = CInt(xy.X)
        Dim y As Integer = CInt(xy.Y)
        Dim Location As Integer = x + (y * ImageWidth)
        If Location < 0 Or Location >= ArraySize Then Location = 0
        Return Bigarray(Location)
    End Function
    Function GetColour(ByRef xyz As Vector3) As Integer
        Dim x As Integer = CInt(xyz.X)
        Dim y As Integer = CInt(xyz.Y)
        Dim Location As Integer = x + (y * ImageWidth)
        If Location < 0 Or Location >= ArraySize Then Location = 0
        Return Bigarray(Location)
    End Function
    ''' <summary>
    ''' Only the array bounds are checked: an index outside 0..ArraySize+9 throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Function GetZbuffer(x As Integer, y As Integer) As Double
        Return Zbuffer(x + (y * ImageWidth))
    End Function
    Function GetZbuffer(xy As Vector2) As Double
        Dim x As Integer = CInt(xy.X)
        Dim y As Integer = CInt(xy.Y)
        Return Zbuffer(x + (y * ImageWidth))
    End Function
    ''' <summary>
    ''' Depth is rounded to a whole number with CInt, the same precision PixelNoAA stores, so 3.5
    ''' becomes 4 and 2.5 becomes 2.
    ''' </summary>
    Sub SetZbuffer(x As Integer, y As Integer, Zvalue As Single)
        Zbuffer(x + (y * ImageWidth)) = CInt(Zvalue)
    End Sub
    Sub SetZbuffer(xy As Vector2, Zvalue As Single)
        Dim x As Integer = CInt(xy.X)
        Dim y As Integer = CInt(xy.Y)
        Zbuffer(x + (y * ImageWidth)) = CInt(Zvalue)
    End Sub
    ''' <summary>
    ''' Uses X and Y to pick the pixel and Z as the stored depth.
    ''' </summary>
    Sub SetZbuffer(xyz As Vector3)
        Dim x As Integer = CInt(xyz.X)
        Dim y As Integer = CInt(xyz.Y)
        Zbuffer(x + (y * ImageWidth)) = CInt(xyz.Z)
    End Sub

    Function GetARGB(ByRef xy As Vector2) As Byte()
        Dim x As Integer = CInt(xy.X)
        Dim y As Integer = CInt(xy.Y)
        Return GetARGB(x, y)
    End Function

    Function GetARGB(ByRef xyz As Vector3) As Byte()
        Dim x As Integer = CInt(xyz.X)
        Dim y As Integer = CInt(xyz.Y)
        Return GetARGB(x, y)
    End Function

    ''' <summary>
    ''' Takes a colour value, not a pixel index. BitConverter gives the bytes low-first on
    ''' little-endian machines, and the loop reverses them, so &amp;HFF102030 becomes A, R, G, B =
    ''' 255, 16, 32, 48. Dim Arr(4) makes five elements, and the fifth stays 0.
    ''' </summary>
    Function GetARGB(ByRef indx As Integer) As Byte()
        Dim Arr(4) As Byte
        Dim temp As Byte() = BitConverter.GetBytes(indx)
        For i = 0 To 3
            Arr(3 - i) = temp(i)
        Next
        Return Arr
    End Function

    ''' <summary>
    ''' Same byte order as the Integer overload, for the pixel at (x, y), with no flip and no range
    ''' check.
    ''' </summary>
    Function GetARGB(ByRef x As Integer, y As Integer) As Byte()
        Dim indx As Integer = Bigarray(x + (y * ImageWidth))
        Dim Arr(4) As Byte
        Dim temp As Byte() = BitConverter.GetBytes(indx)
        For i = 0 To 3
            Arr(3 - i) = temp(i)
        Next
        Return Arr
    End Function

    Function GetRed(ByRef xy As Vector2) As Byte
        Dim x As Integer = CInt(xy.X)
        Dim y As Integer = CInt(xy.Y)
        Return GetRed(x, y)
    End Function
    ''' <summary>
    ''' Byte 2 of the little-endian Integer is the red channel of 0xAARRGGBB. Green, blue and alpha
    ''' use bytes 1, 0 and 3.
    ''' </summary>
    Function GetRed(ByRef x As Integer, ByRef y As Integer) As Byte
        Dim indx As Integer = x + (y * ImageWidth)
        Dim temp As Byte() = BitConverter.GetBytes(Bigarray(indx))
        Return temp(2)
    End Function
    Function GetGreen(ByRef xy As Vector2) As Byte
        Dim x As Integer = CInt(xy.X)
        Dim y As Integer = CInt(xy.Y)
        Return GetGreen(x, y)
    End Function
    Function GetGreen(ByRef x As Integer, ByRef y As Integer) As Byte
        Dim indx As Integer = x + (y * ImageWidth)
        Dim temp As Byte() = BitConverter.GetBytes(Bigarray(indx))
        Return temp(1)
    End Function
    Function GetBlue(ByRef xy As Vector2) As Byte
        Dim x As Integer = CInt(xy.X)
        Dim y As Integer = CInt(xy.Y)
        Return GetBlue(x, y)
    End Function
    Function GetBlue(ByRef x As Integer, ByRef y As Integer) As Byte
        Dim indx As Integer = x + (y * ImageWidth)
        Dim temp As Byte() = BitConverter.GetBytes(Bigarray(indx))
        Return temp(0)
    End Function

    Function GetAlpha(ByRef xy As Vector2) As Byte
        Dim x As Integer = CInt(xy.X)
        Dim y As Integer = CInt(xy.Y)
        Return GetAlpha(x, y)
    End Function
    Function GetAlpha(ByRef x As Integer, ByRef y As Integer) As Byte
        Dim indx As Integer = x + (y * ImageWidth)
        Dim temp As Byte() = BitConverter.GetBytes(Bigarray(indx))
        Return temp(3)
    End Function

    ''' <summary>
    ''' Flips y so that 0 is the bottom row: in a 100-pixel-high image, y 10 lands on row 90. y is
    ''' ByRef, so the caller's variable is left holding the flipped value. Points left of 0, or at
    ''' or beyond ImageWidth - 1, are dropped, and then the combined index is range-checked.
    ''' </summary>
    Sub DrawPixel(ByRef x As Integer, ByRef y As Integer, Colour As Integer) 'Draw pixel to image
        y = ImageHeight - y : If x < 0 Then Exit Sub
        If x >= ImageWidth - 1 Then Exit Sub
        Dim Location As Integer = x + (y * ImageWidth)
        If Location < ArraySize AndAlso Location > -1 Then
            ' Pixel blends with the old colour using Alpha; PixelNoAA overwrites it.
            If UseAlpha Then  : Pixel(Location, Colour) : Else : PixelNoAA(Location, Colour) : End If
        End If
    End Sub

    ''' <summary>
    ''' Same as the Integer overload, but it works on local copies, so the caller's vector is
    ''' untouched. CInt rounds halves to even.
    ''' </summary>
    Sub DrawPixel(ByRef xy As Vector2, Colour As Integer)
        Dim x As Integer = CInt(xy.X)
        Dim y As Integer = CInt(xy.Y)
        y = ImageHeight - y : If x < 0 Then Exit Sub
        If x >= ImageWidth - 1 Then Exit Sub
        Dim Location As Integer = x + (y * ImageWidth)
        If Location < ArraySize AndAlso Location > -1 Then
            If UseAlpha Then  : Pixel(Location, Colour) : Else : PixelNoAA(Location, Colour) : End If
        End If
    End Sub


    ''' <summary>
    ''' xyz is ByRef, and its Y is flipped in place. X and Y are rounded to a pixel, and Z is passed
    ''' on as the depth for the Z-buffered writers.
    ''' </summary>
    Sub DrawPixel(ByRef xyz As Vector3, Colour As Integer)
        xyz.Y = ImageHeight - xyz.Y : If xyz.X < 0 Then Exit Sub
        If xyz.X >= ImageWidth - 1 Then Exit Sub
        Dim Location As Integer = CInt(xyz.X) + (CInt(xyz.Y) * ImageWidth)
        If Location < ArraySize AndAlso Location > -1 Then
            If UseAlpha Then  : Pixel(Location, xyz.Z, Colour) : Else : PixelNoAA(Location, xyz.Z, Colour) : End If
        End If
    End Sub


    ''' <summary>
    ''' Unconditional write used by 2D callers. Statvalues(1) counts pixels written.
    ''' </summary>
    Private Sub PixelNoAA(ByRef Location As Integer, ByRef Colour As Integer)
        Bigarray(Location) = Colour
        Statvalues(1) += 1
    End Sub


    ''' <summary>
    ''' With UseZBuffer on, it writes only if Z is nearer (smaller) than the stored depth, and it
    ''' stores Z rounded to a whole number. Equal depths keep the earlier pixel.
    ''' </summary>
    Private Sub PixelNoAA(ByRef Location As Integer, ByRef Z As Single, ByRef Colour As Integer)
        If UseZBuffer Then
            If Z < Zbuffer(Location) Then
                Bigarray(Location) = Colour
                Zbuffer(Location) = CInt(Z)
                Statvalues(1) += 1
            End If
        Else
            Bigarray(Location) = Colour
            Statvalues(1) += 1
        End If
    End Sub


    ''' <summary>
    ''' Blends red and blue in one multiply. Masking with &amp;HFF00FF leaves a zero green byte
    ''' between them, so each lane gets new + (old - new) * Alpha &gt;&gt; 8 without borrowing from
    ''' the other, and the final masks drop any spill. With Alpha 0 the new colour replaces the old;
    ''' with 255 almost all of the old colour remains. The stored top byte is always Alpha.
    ''' </summary>
    Private Sub Pixel(ByRef Location As Integer, ByRef Colour As Integer)
        Dim TempRB As Int32 = Colour And &HFF00FF
        Dim TempG As Int32 = Colour And &HFF00
        ' The red-blue difference is widened to Long before multiplying, because values near
        ' 0xFF00FF times 255 exceed the Integer range.
        TempRB += CInt((((Bigarray(Location) And &HFF00FF) - TempRB) * CLng(Alpha)) >> 8)
        TempG += (((Bigarray(Location) And &HFF00) - TempG) * Alpha) >> 8
        Bigarray(Location) = (Alpha << 24) + (TempRB And &HFF00FF) + (TempG And &HFF00)
        Statvalues(1) += 1
    End Sub

    ''' <summary>
    ''' Same blend as Pixel(Location, Colour). While UseZBuffer is on, it blends only when Z is
    ''' nearer than the stored depth.
    ''' </summary>
    Private Sub Pixel(ByRef Location As Integer, ByRef Z As Double, ByRef Colour As Integer)
        If UseZBuffer Then
            If Z < Zbuffer(Location) Then
                Dim TempRB As Int32 = Colour And &HFF00FF
                Dim TempG As Int32 = Colour And &HFF00
                TempRB += CInt((((Bigarray(Location) And &HFF00FF) - TempRB) * CLng(Alpha)) >> 8)
                TempG += (((Bigarray(Location) And &HFF00) - TempG) * Alpha) >> 8
                Bigarray(Location) = (Alpha << 24) + (TempRB And &HFF00FF) + (TempG And &HFF00)
                Statvalues(1) += 1
            End If
        Else
            Dim TempRB As Int32 = Colour And &HFF00FF
            Dim TempG As Int32 = Colour And &HFF00
            TempRB += CInt((((Bigarray(Location) And &HFF00FF) - TempRB) * CLng(Alpha)) >> 8)
            TempG += (((Bigarray(Location) And &HFF00) - TempG) * Alpha) >> 8
            Bigarray(Location) = (Alpha << 24) + (TempRB And &HFF00FF) + (TempG And &HFF00)
            Statvalues(1) += 1
        End If
    End Sub

#Region "  Spline Curve  "

    ''' <summary>
    ''' Draws the Catmull-Rom points from Spline as connected segments. With UsePerspective on, each
    ''' segment goes through the projection in the 3D DrawLine.
    ''' </summary>
    Sub DrawSpline(points() As Vector3, ByRef Segments As Integer, ByRef Colour As Integer)
        Dim Curvepts() As Vector3 = Spline(points, Segments)
        For i = 1 To Curvepts.Length - 1
            DrawLine(Curvepts(i - 1), Curvepts(i), Colour)
        Next
    End Sub


    ''' <summary>
    ''' Lifts the points to Z 1 only so Spline can be reused, then draws in 2D, so Z plays no part.
    ''' </summary>
    Sub DrawSpline(points() As Vector2, ByRef Segments As Integer, ByRef Colour As Integer)
        Dim temp(points.Length - 1) As Vector3
        For i = 0 To points.Length - 1
            temp(i) = New Vector3(points(i).X, points(i).Y, 1)
        Next
        Dim Curvepts() As Vector3 = Spline(temp, Segments)
        For i = 1 To Curvepts.Length - 1
            Dim a As New Vector2(Curvepts(i - 1).X, Curvepts(i - 1).Y)
            Dim b As New Vector2(Curvepts(i).X, Curvepts(i).Y)
            DrawLine(a, b, Colour)
        Next
    End Sub

    ''' <summary>
    ''' Converts to Vector2 and delegates; the Point and split-coordinate overloads below do the
    ''' same.
    ''' </summary>
    Sub DrawSpline(points() As PointF, ByRef Segments As Integer, ByRef Colour As Integer)
        Dim temp(points.Length - 1) As Vector2
        For i = 0 To points.Length - 1
            temp(i) = New Vector2(points(i).X, points(i).Y)
        Next
        DrawSpline(temp, Segments, Colour)
    End Sub
    Sub DrawSpline(points() As Point, ByRef Segments As Integer, ByRef Colour As Integer)
        Dim temp(points.Length - 1) As Vector2
        For i = 0 To points.Length - 1
            temp(i) = New Vector2(points(i).X, points(i).Y)
        Next
        DrawSpline(temp, Segments, Colour)
    End Sub
    ''' <summary>
    ''' y is indexed up to x's length, so y must be at least as long as x.
    ''' </summary>
    Sub DrawSpline(x As Integer(), y As Integer(), ByRef Segments As Integer, ByRef Colour As Integer)
        Dim points(x.Length - 1) As Vector2
        For i = 0 To x.Length - 1
            points(i) = New Vector2(x(i), y(i))
        Next
        DrawSpline(points, Segments, Colour)
    End Sub
    Sub DrawSpline(x As Single(), y As Single(), z As Single(), ByRef Segments As Integer, ByRef Colour As Integer)
        Dim points(x.Length - 1) As Vector3
        For i = 0 To x.Length - 1
            points(i) = New Vector3(x(i), y(i), z(i))
        Next
        DrawSpline(points, Segments, Colour)
    End Sub
    Sub DrawSpline(x As Integer(), y As Integer(), z As Integer(), ByRef Segments As Integer, ByRef Colour As Integer)
        Dim points(x.Length - 1) As Vector3
        For i = 0 To x.Length - 1
            points(i) = New Vector3(x(i), y(i), z(i))
        Next
        DrawSpline(points, Segments, Colour)
    End Sub
    Sub DrawSpline(x As Single(), y As Single(), ByRef Segments As Integer, ByRef Colour As Integer)
        Dim points(x.Length - 1) As Vector2
        For i = 0 To x.Length - 1
            points(i) = New Vector2(x(i), y(i))
        Next
        DrawSpline(points, Segments, Colour)
    End Sub
    ''' <summary>
    ''' Returns the spline points. With fewer than 4 inputs, the result is the input array itself,
    ''' not a copy.
    ''' </summary>
    Function GetSpline(ByRef points() As Vector3, ByRef Segments As Integer) As Vector3()
        GetSpline = Spline(points, Segments)
    End Function
    Function GetSpline(ByRef points() As Vector2, ByRef Segments As Integer) As Vector2()
        Dim _newpoints(points.Length - 1) As Vector3
        For i = 0 To points.Length - 1
            _newpoints(i) = New Vector3(points(i).X, points(i).Y, 1)
        Next
        Dim pnts() As Vector3 = Spline(_newpoints, Segments)
        Dim outpnts(pnts.Length - 1) As Vector2
        For i = 0 To pnts.Length - 1
            outpnts(i) = New Vector2(pnts(i).X, pnts(i).Y)
        Next
        GetSpline = outpnts
    End Function
    ''' <summary>
    ''' New Point(Single, Single) rounds each coordinate to the nearest integer, with halves going
    ''' to even.
    ''' </summary>
    Function GetSpline(ByRef points() As Point, ByRef Segments As Integer) As Point()
        Dim _newpoints(points.Length - 1) As Vector3
        For i = 0 To points.Length - 1
            _newpoints(i) = New Vector3(points(i).X, points(i).Y, 1)
        Next
        Dim pnts() As Vector3 = Spline(_newpoints, Segments)
        Dim outpnts(pnts.Length - 1) As Point
        For i = 0 To pnts.Length - 1
            outpnts(i) = New Point(pnts(i).X, pnts(i).Y)
        Next
        GetSpline = outpnts
    End Function
    Function GetSpline(ByRef points() As PointF, ByRef Segments As Integer) As PointF()
        Dim _newpoints(points.Length - 1) As Vector3
        For i = 0 To points.Length - 1
            _newpoints(i) = New Vector3(points(i).X, points(i).Y, 1)
        Next
        Dim pnts() As Vector3 = Spline(_newpoints, Segments)
        Dim outpnts(pnts.Length - 1) As PointF
        For i = 0 To pnts.Length - 1
            outpnts(i) = New PointF(pnts(i).X, pnts(i).Y)
        Next
        GetSpline = outpnts
    End Function
    Function GetSpline(ByRef x() As Integer, ByRef y() As Integer, ByRef Segments As Integer) As Point()
        Dim _newpoints(x.Length - 1) As Vector3
        For i = 0 To x.Length - 1
            _newpoints(i) = New Vector3(x(i), y(i), 1)
        Next
        Dim pnts() As Vector3 = Spline(_newpoints, Segments)
        Dim outpnts(pnts.Length - 1) As Point
        For i = 0 To pnts.Length - 1
            outpnts(i) = New Point(pnts(i).X, pnts(i).Y)
        Next
        GetSpline = outpnts
    End Function
    Function GetSpline(ByRef x() As Single, ByRef y() As Single, ByRef Segments As Integer) As PointF()
        Dim _newpoints(x.Length - 1) As Vector3
        For i = 0 To x.Length - 1
            _newpoints(i) = New Vector3(x(i), y(i), 1)
        Next
        Dim pnts() As Vector3 = Spline(_newpoints, Segments)
        Dim outpnts(pnts.Length - 1) As PointF
        For i = 0 To pnts.Length - 1
            outpnts(i) = New PointF(pnts(i).X, pnts(i).Y)
        Next
        GetSpline = outpnts
    End Function
    ''' <summary>
    ''' Z is carried through the spline but dropped from the result. Because Catmull-Rom works per
    ''' component, Z has no effect on the returned X and Y.
    ''' </summary>
    Function GetSpline(ByRef x() As Integer, ByRef y() As Integer, ByRef z() As Integer, ByRef Segments As Integer) As Point()
        Dim _newpoints(x.Length - 1) As Vector3
        For i = 0 To x.Length - 1
            _newpoints(i) = New Vector3(x(i), y(i), z(i))
        Next
        Dim pnts() As Vector3 = Spline(_newpoints, Segments)
        Dim outpnts(pnts.Length - 1) As Point
        For i = 0 To pnts.Length - 1
            outpnts(i) = New Point(pnts(i).X, pnts(i).Y)
        Next
        GetSpline = outpnts
    End Function
    Function GetSpline(ByRef x() As Single, ByRef y() As Single, ByRef z() As Single, ByRef Segments As Integer) As PointF()
        Dim _newpoints(x.Length - 1) As Vector3
        For i = 0 To x.Length - 1
            _newpoints(i) = New Vector3(x(i), y(i), z(i))
        Next
        Dim pnts() As Vector3 = Spline(_newpoints, Segments)
        Dim outpnts(pnts.Length - 1) As PointF
        For i = 0 To pnts.Length - 1
            outpnts(i) = New PointF(pnts(i).X, pnts(i).Y)
        Next
        GetSpline = outpnts
    End Function


    ''' <summary>
    ''' Uniform Catmull-Rom through the points. Each span from points(i) to points(i+1) contributes
    ''' Segments samples at t = 0, 1/Segments and so on, up to but not including 1. So n points give
    ''' (n - 1) * Segments samples, and 4 points with Segments 10 give 30. Segments of 0 or less
    ''' gives an empty array.
    ''' </summary>
    Private Function Spline(ByRef points() As Vector3, ByRef Segments As Integer) As Vector3()
        Dim Pnts As New List(Of Vector3)
        Dim TotalPts As Integer = points.Length
        ' With too few points for the four-point window, the input is returned unchanged.
        If TotalPts < 4 Then Return points
        ' Calculate extra points at the beginning and end
        Dim p0 As Vector3 = 2 * points(0) - points(1)
        ' Phantom end points reflect their neighbours: 2*P0 - P1 at the start and 2*Pn - Pn-1 at
        ' the end, so each end span has a control point on both sides. With (0,0) and (10,0) at
        ' the start, p0 is (-10,0).
        Dim pn1 As Vector3 = 2 * points(TotalPts - 1) - points(TotalPts - 2)
        ' Add extra points for calculation purposes
        Dim extendedData As New List(Of Vector3)()
        ' extendedData(i + 1) is points(i), so window i covers the span from points(i) to
        ' points(i+1).
        extendedData.Add(p0)
        extendedData.AddRange(points)
        extendedData.Add(pn1)
        ' Calculate the curve
        For i As Integer = 0 To TotalPts - 2
            ' These are the four consecutive points of the current window; the curve runs between
            ' p1i and p2i.
            Dim p0i As Vector3 = extendedData(i)
            Dim p1i As Vector3 = extendedData(i + 1)
            Dim p2i As Vector3 = extendedData(i + 2)
            Dim p3i As Vector3 = extendedData(i + 3)
            ' Calculate curve points
            For s As Integer = 0 To Segments - 1
                ' At Step 0 the formula reduces to 0.5 * 2 * p1i, so every span starts exactly on
                ' its input point.
                Dim [Step] As Single = CSng(s / Segments)
                ' Catmull-Rom basis in power form: 0.5 * (2P1 + (P2 - P0)t + (2P0 - 5P1 + 4P2 -
                ' P3)t^2 + (3P1 - 3P2 + P3 - P0)t^3). Setting t to 1 would give exactly P2.
                Dim curvePoint As Vector3 = 0.5F * ((2 * p1i) + (p2i - p0i) * [Step] + (2 * p0i - 5 * p1i + 4 * p2i - p3i) * [Step] * [Step] + (3 * p1i - 3 * p2i + p3i - p0i) * [Step] * [Step] * [Step])
                Pnts.Add(curvePoint)
            Next
        Next
        Return Pnts.ToArray
    End Function

    ''' <summary>
    ''' Cubic Bezier by de Casteljau: two quadratics over overlapping control triples, then a lerp
    ''' between them. In one dimension with points 0, 0, 1, 1 at t 0.5, the quadratics give 0.25 and
    ''' 0.75, and the result is 0.5.
    ''' </summary>
    Private Function Bezpoint(Spnt As Vector2, Cpnt1 As Vector2, Cpnt2 As Vector2, Epnt As Vector2, t As Single) As Vector2
        Dim q0 As Vector2 = Quadrat(Spnt, Cpnt1, Cpnt2, t)
        Dim q1 As Vector2 = Quadrat(Cpnt1, Cpnt2, Epnt, t)
        Return Vector2.Lerp(q0, q1, t)
    End Function
    Private Function Bezpoint(Spnt As Vector3, Cpnt1 As Vector3, Cpnt2 As Vector3, Epnt As Vector3, t As Single) As Vector3
        Dim q0 As Vector3 = Quadrat(Spnt, Cpnt1, Cpnt2, t)
        Dim q1 As Vector3 = Quadrat(Cpnt1, Cpnt2, Epnt, t)
        Return Vector3.Lerp(q0, q1, t)
    End Function
    ''' <summary>
    ''' Quadratic Bezier as a lerp of two lerps. A t outside 0..1 extrapolates beyond the end
    ''' points.
    ''' </summary>
    Private Function Quadrat(sp As Vector2, cp1 As Vector2, ep As Vector2, t As Single) As Vector2
        Dim q0 As Vector2 = Vector2.Lerp(sp, cp1, t)
        Dim q1 As Vector2 = Vector2.Lerp(cp1, ep, t)
        Return Vector2.Lerp(q0, q1, t)
    End Function
    Private Function Quadrat(sp As Vector3, cp1 As Vector3, ep As Vector3, t As Single) As Vector3
        Dim q0 As Vector3 = Vector3.Lerp(sp, cp1, t)
        Dim q1 As Vector3 = Vector3.Lerp(cp1, ep, t)
        Return Vector3.Lerp(q0, q1, t)
    End Function
#End Region

#Region "  Bezier Curve  "
    Sub DrawBezier(Segments As Integer, StartPx As Integer, StartPy As Integer,
                   Control1x As Integer, Control1y As Integer, Control2x As Integer, Control2y As Integer, EndPx As Integer, EndPy As Integer, Colour As Integer)
        Dim StartP As New Vector2(StartPx, StartPy)
        Dim Control1 As New Vector2(Control1x, Control1y)
        Dim Control2 As New Vector2(Control2x, Control2y)
        Dim EndP As New Vector2(EndPx, EndPy)
        DrawBezier(Segments, StartP, Control1, Control2, EndP, Colour)
    End Sub

    ''' <summary>
    ''' Samples the cubic at t = 1/Segments through 1 and joins consecutive samples with lines. The
    ''' curve therefore has Segments pieces and ends exactly on EndP. Segments 0 draws nothing but
    ''' still increments Statvalues(9).
    ''' </summary>
    Sub DrawBezier(Segments As Integer, StartP As Vector3, Control1 As Vector3, Control2 As Vector3, EndP As Vector3, Colour As Integer)
        Dim t As Single
        Dim Points(Segments) As Vector3 : Points(0) = StartP
        For step1 = 1 To Segments
            t = CSng(step1 / Segments)
            Points(step1) = Bezpoint(StartP, Control1, Control2, EndP, t)
            DrawLine(Points(step1 - 1), Points(step1), Colour)
        Next
        Statvalues(9) += 1
    End Sub

    Sub DrawBezier(Segments As Integer, StartP As Vector2, Control1 As Vector2, Control2 As Vector2, EndP As Vector2, Colour As Integer)
        Dim t As Single
        Dim CurvePoints(Segments) As Vector2 : CurvePoints(0) = StartP
        For step1 = 1 To Segments
            t = CSng(step1 / Segments)
            CurvePoints(step1) = Bezpoint(StartP, Control1, Control2, EndP, t)
            DrawLine(CurvePoints(step1 - 1), CurvePoints(step1), Colour)
        Next
        Statvalues(9) += 1
    End Sub
    ''' <summary>
    ''' CurvePts must already hold at least Segments + 1 elements. It is filled from index 0
    ''' (StartP) to Segments (EndP) without resizing.
    ''' </summary>
    Sub GetBezier(Segments As Integer, StartP As Vector3, Control1 As Vector3, Control2 As Vector3, EndP As Vector3, ByRef CurvePts As Vector3())
        CurvePts(0) = StartP
        For step1 = 1 To Segments
            Dim t As Single = CSng(step1 / Segments)
            CurvePts(step1) = Bezpoint(StartP, Control1, Control2, EndP, t)
        Next
    End Sub
    Sub GetBezier(Segments As Integer, StartP As Vector2, Control1 As Vector2, Control2 As Vector2, EndP As Vector2, ByRef CurvePts As Vector2())
        CurvePts(0) = StartP
        For step1 = 1 To Segments
            Dim t As Single = CSng(step1 / Segments)
            CurvePts(step1) = Bezpoint(StartP, Control1, Control2, EndP, t)
        Next
    End Sub
#End Region


#Region "   Curve   "

    ''' <summary>
    ''' Quadratic version of GetBezier, with the same sizing rule for CurvePts.
    ''' </summary>
    Sub GetCurve(Segments As Integer, StartP As Vector2, Control As Vector2, EndP As Vector2, ByRef CurvePts As Vector2())
        CurvePts(0) = StartP
        For step1 = 1 To Segments
            Dim t As Single = CSng(step1 / Segments)
            CurvePts(step1) = Quadrat(StartP, Control, EndP, t)
        Next
    End Sub
    Sub GetCurve(Segments As Integer, StartP As Vector3, Control As Vector3, EndP As Vector3, ByRef CurvePts As Vector3())
        CurvePts(0) = StartP
        For step1 = 1 To Segments
            Dim t As Single = CSng(step1 / Segments)
            CurvePts(step1) = Quadrat(StartP, Control, EndP, t)
        Next
    End Sub


    Sub DrawCurve(Segments As Integer, StartPx As Integer, StartPy As Integer, Controlx As Integer, Controly As Integer, EndPx As Integer, EndPy As Integer, Colour As Integer)
        Dim StartP As New Vector2(StartPx, StartPy)
        Dim Control1 As New Vector2(Controlx, Controly)
        Dim EndP As New Vector2(EndPx, EndPy)
        DrawCurve(Segments, StartP, Control1, EndP, Colour)
    End Sub

    ''' <summary>
    ''' Draws the quadratic through Control in Segments straight pieces. Statvalues(8) counts
    ''' curves.
    ''' </summary>
    Sub DrawCurve(Segments As Integer, StartP As Vector2, Control As Vector2, EndP As Vector2, Colour As Integer)
        Dim t As Single
        Dim CurvePoints(Segments) As Vector2 : CurvePoints(0) = StartP
        For step1 = 1 To Segments
            t = CSng(step1 / Segments)
            CurvePoints(step1) = Quadrat(StartP, Control, EndP, t)
            DrawLine(CurvePoints(step1 - 1), CurvePoints(step1), Colour)
        Next
        Statvalues(8) += 1
    End Sub

    Sub DrawCurve(Segments As Integer, StartP As Vector3, Control As Vector3, EndP As Vector3, Colour As Integer)
        Dim t As Single
        Dim points(Segments) As Vector3 : points(0) = StartP
        For step1 = 1 To Segments
            t = CSng(step1 / Segments)
            points(step1) = Quadrat(StartP, Control, EndP, t)
            DrawLine(points(step1 - 1), points(step1), Colour)
        Next
        Statvalues(8) += 1
    End Sub

#End Region



#Region "   Ellipse   "

    Sub DrawEllipse(Centerx As Integer, Centery As Integer, Wide As Integer, High As Integer, col As Integer, Optional Tilt As Vector3 = Nothing, Optional Qlty As Integer = 32)
        Dim point As New Vector2(Centerx, Centery)
        DrawEllipse(point, Wide, High, col, Tilt, Qlty)
    End Sub


    Sub DrawEllipse(Centerx As Single, Centery As Single, Wide As Integer, High As Integer, col As Integer, Optional Tilt As Vector3 = Nothing, Optional Qlty As Integer = 32)
        Dim point As New Vector2(Centerx, Centery)
        DrawEllipse(point, Wide, High, col, Tilt, Qlty)
    End Sub


    Sub DrawEllipse(Center As Point, Wide As Integer, High As Integer, col As Integer, Optional Tilt As Vector3 = Nothing, Optional Qlty As Integer = 32)
        Dim point As New Vector2(Center.X, Center.Y)
        DrawEllipse(point, Wide, High, col, Tilt, Qlty)
    End Sub


    Sub DrawEllipse(Center As PointF, Wide As Integer, High As Integer, col As Integer, Optional Tilt As Vector3 = Nothing, Optional Qlty As Integer = 32)
        Dim point As New Vector2(Center.X, Center.Y)
        DrawEllipse(point, Wide, High, col, Tilt, Qlty)
    End Sub
    'this uses a filled triangle to display an ellipse
    Sub DrawEllipse(Center As Vector2, Wide As Integer, ByRef High As Integer, ByRef col As Integer, Optional ByRef Tilt As Vector3 = Nothing, Optional ByRef Qlty As Integer = 32)
        ' Wide and High act as radii, so the outline spans 2 * Wide by 2 * High. Qlty points are
        ' placed at equal angles; the default 32 puts them 11.25 degrees apart. Each point goes to
        ' RotatePointYPR with Center and Tilt before the outline is joined. Qlty must be at least
        ' 1, because Pnts(0) is read after the loop.
        Dim Pnts As New List(Of Vector2)
        Dim theta As Double = 2 * Math.PI / Qlty
        For i As Integer = 0 To Qlty - 1
            Dim angle As Double = i * theta
            Dim rx As Double = Center.X + Wide * Math.Cos(angle)
            Dim ry As Double = Center.Y + High * Math.Sin(angle)
            Dim temppnt As New Vector2(CSng(rx), CSng(ry))
            RotatePointYPR(temppnt, Center, Tilt)
            Pnts.Add(temppnt)
        Next
        For i = 1 To Pnts.Count - 1
            DrawLine(Pnts(i - 1), Pnts(i), col)
        Next
        ' Closing segment from the last point back to the first.
        DrawLine(Pnts(0), Pnts(Pnts.Count - 1), col)
        Statvalues(6) += 1
    End Sub


    Sub DrawFilledEllipse(Centerx As Integer, Centery As Integer, ByRef Wide As Integer, ByRef High As Integer, ByRef col As Integer, Optional ByRef Tilt As Vector3 = Nothing, Optional ByRef Qlty As Integer = 32)
        Dim point As New Vector2(Centerx, Centery)
        DrawFilledEllipse(point, Wide, High, col, Tilt, Qlty)
    End Sub


    Sub DrawFilledEllipse(Centerx As Single, Centery As Single, ByRef Wide As Integer, ByRef High As Integer, ByRef col As Integer, Optional ByRef Tilt As Vector3 = Nothing, Optional ByRef Qlty As Integer = 32)
        Dim point As New Vector2(Centerx, Centery)
        DrawFilledEllipse(point, Wide, High, col, Tilt, Qlty)
    End Sub


    Sub DrawFilledEllipse(Center As PointF, Wide As Integer, ByRef High As Integer, ByRef col As Integer, Optional ByRef Tilt As Vector3 = Nothing, Optional ByRef Qlty As Integer = 32)
        Dim point As New Vector2(Center.X, Center.Y)
        DrawFilledEllipse(point, Wide, High, col, Tilt, Qlty)
    End Sub


    Sub DrawFilledEllipse(Center As Point, Wide As Integer, ByRef High As Integer, ByRef col As Integer, Optional ByRef Tilt As Vector3 = Nothing, Optional ByRef Qlty As Integer = 32)
        Dim point As New Vector2(Center.X, Center.Y)
        DrawFilledEllipse(point, Wide, High, col, Tilt, Qlty)
    End Sub

    ''' <summary>
    ''' Fills with a fan of Qlty triangles, each running from two neighbouring rim points to Center.
    ''' With UseWireFrame on, the same fan is outlined instead.
    ''' </summary>
    Sub DrawFilledEllipse(Center As Vector2, Wide As Integer, ByRef High As Integer, ByRef col As Integer, Optional ByRef Tilt As Vector3 = Nothing, Optional ByRef Qlty As Integer = 32)
        Dim Pnts As New List(Of Vector2)
        Dim theta As Double = 2 * Math.PI / Qlty
        For i As Integer = 0 To Qlty - 1
            Dim angle As Double = i * theta
            Dim rx As Double = Center.X + Wide * Math.Cos(angle)
            Dim ry As Double = Center.Y + High * Math.Sin(angle)
            Dim point As New Vector2(CSng(rx), CSng(ry))
            RotatePointYPR(point, Center, Tilt)
            Pnts.Add(point)
        Next
        Dim i1 As Integer = Pnts.Count - 1
        If UseWireFrame = False Then
            For i = 1 To i1
                DrawFilledTriangle(Pnts(i - 1), Pnts(i), Center, col)
            Next
            ' Closes the fan between the last rim point and the first.
            DrawFilledTriangle(Pnts(i1), Pnts(0), Center, col)
        Else
            For i = 1 To i1
                DrawTriangle(Pnts(i - 1), Pnts(i), Center, col)
            Next
            DrawTriangle(Pnts(i1), Pnts(0), Center, col)
        End If
        Statvalues(6) += 1
    End Sub

#End Region

#Region "   Circles   "

    ''' <summary>
    ''' StepSize is clamped to 1..18 degrees and, being ByRef, written back to the caller. Starting
    ''' straight above the centre, the point turns by StepSize degrees per step, taking 360 /
    ''' StepSize steps when StepSize divides 360. The default 4 gives 90 chords.
    ''' </summary>
    Sub DrawCircle(xyz As Vector3, radius As Single, ByRef Colour As Integer, Optional ByRef StepSize As Integer = 4)
        If StepSize < 1 Then StepSize = 1
        If StepSize > 18 Then StepSize = 18
        Dim lastpoint As Vector3 : Dim Point2 As New Vector3(xyz.X, xyz.Y + radius, xyz.Z)
        Dim END1 = 360 - StepSize
        For angle = 0 To END1 Step StepSize
            lastpoint = Point2
            RotatePointYPR(Point2, xyz, New Vector3(0, 0, ConvDeg2Rad(StepSize)))
            DrawLine(lastpoint, Point2, Colour)
        Next
        Statvalues(5) += 1
    End Sub


    Sub DrawCircle(x As Integer, y As Integer, radius As Single, ByRef Colour As Integer, Optional ByRef StepSize As Integer = 4)
        Dim point As New Vector2(x, y)
        DrawCircle(point, radius, Colour, StepSize)
    End Sub


    Sub DrawCircle(xy As Point, radius As Single, ByRef Colour As Integer, Optional ByRef StepSize As Integer = 4)
        Dim point As New Vector2(xy.X, xy.Y)
        DrawCircle(point, radius, Colour, StepSize)
    End Sub


    Sub DrawCircle(xy As PointF, radius As Single, ByRef Colour As Integer, Optional ByRef StepSize As Integer = 4)
        Dim point As New Vector2(xy.X, xy.Y)
        DrawCircle(point, radius, Colour, StepSize)
    End Sub


    ''' <summary>
    ''' Forces 2D drawing by saving and disabling UsePerspective and UseZBuffer, then restoring them
    ''' at the end. StepSize is reduced Mod 18 rather than clamped, then raised to 1 if that leaves
    ''' 0, so 18 becomes 1 and 20 becomes 2. The ByRef argument keeps the change.
    ''' </summary>
    Sub DrawCircle(xy As Vector2, radius As Single, ByRef Colour As Integer, Optional ByRef StepSize As Integer = 4)
        Dim p = UsePerspective : Dim z = UseZBuffer
        UsePerspective = False : UseZBuffer = False
        StepSize = StepSize Mod 18
        If StepSize < 1 Then StepSize = 1
        Dim lastpoint As Vector2 : Dim Point2 As New Vector2(xy.X, xy.Y + radius)
        Dim END1 As Double = 360 - StepSize
        For angle As Double = 0 To END1 Step StepSize
            lastpoint = Point2
            RotatePointYPR(Point2, xy, New Vector3(0, 0, ConvDeg2Rad(StepSize)))
            DrawLine(lastpoint, Point2, Colour)
        Next
        UsePerspective = p : UseZBuffer = z
        Statvalues(5) += 1
    End Sub


#End Region

#Region "   Filled Circle  "

    Sub DrawFilledCircle(xpos As Integer, ypos As Integer, radius As Single, ByRef Colour As Integer)
        Dim point As New Vector2(xpos, ypos)
        DrawFilledCircle(point, radius, Colour)
    End Sub


    Sub DrawFilledCircle(xy As Point, radius As Single, ByRef Colour As Integer)
        Dim point As New Vector2(xy.X, xy.Y)
        DrawFilledCircle(point, radius, Colour)
    End Sub


    Sub DrawFilledCircle(xy As PointF, radius As Single, ByRef Colour As Integer)
        Dim point As New Vector2(xy.X, xy.Y)
        DrawFilledCircle(point, radius, Colour)
    End Sub
    'uses rectangle collision with a circle clip to draw
    Sub DrawFilledCircle(xy As Vector2, radius As Single, ByRef Colour As Integer)
        ' Draws a 60-sided filled polygon flat, with perspective and depth off, and then restores
        ' both flags.
        Dim z = UseZBuffer : Dim p = UsePerspective
        UsePerspective = False : UseZBuffer = False
        DrawFilledShape(New Vector3(xy.X, xy.Y, 0), 60, radius, Colour, Nothing)
        Statvalues(5) += 1 : UseZBuffer = z : UsePerspective = p
    End Sub


    ''' <summary>
    ''' 3D form: keeps the current UseZBuffer and UsePerspective and passes Tilt on.
    ''' </summary>
    Sub DrawFilledCircle(xyz As Vector3, radius As Single, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing)
        DrawFilledShape(xyz, 60, radius, Colour, Tilt)
        Statvalues(5) += 1
    End Sub

#End Region

#Region "   Pie  "

    Sub DrawPie(xy As Point, radius As Single, Slice As Single, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing)
        Dim pnt As New Vector2(xy.X, xy.Y)
        DrawPie(pnt, radius, Slice, Colour, Tilt)
    End Sub


    Sub DrawPie(xy As PointF, radius As Single, Slice As Single, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing)
        Dim pnt As New Vector2(xy.X, xy.Y)
        DrawPie(pnt, radius, Slice, Colour, Tilt)
    End Sub

    ''' <summary>
    ''' Outline of a pie slice: a radius from the top point to the centre, an arc, and a radius
    ''' back. Slice is made positive and reduced Mod 359. The arc step is Slice / 45 + 1 degrees, so
    ''' Slice 90 gives a step of 3, and the loop visits angles 0, 3 and so on up to 90, which is 31
    ''' steps.
    ''' </summary>
    Sub DrawPie(xy As Vector2, radius As Single, Slice As Single, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing)
        If Slice < 0 Then Slice = Math.Abs(Slice)
        Slice = Slice Mod 359
        Dim lastpoint As Vector2 : Dim Point2 As New Vector2(xy.X, xy.Y + radius)
        ' Tilt moves only the starting rim point; the later points are rotated on from it.
        If Tilt <> Nothing Then RotatePointYPR(Point2, xy, Tilt)
        Dim p = UsePerspective
        Dim z = UseZBuffer
        UseZBuffer = False : UsePerspective = False
        Dim temp As Single = (Slice / 45) + 1
        Dim END1 = CDbl(Slice)
        DrawLine(Point2, xy, Colour)
        For angle As Double = 0 To END1 Step temp
            lastpoint = Point2
            RotatePointYPR(Point2, xy, New Vector3(0, 0, ConvDeg2Rad(temp)))
            DrawLine(lastpoint, Point2, Colour)
        Next
        DrawLine(Point2, xy, Colour)
        UseZBuffer = z : UsePerspective = p
        Statvalues(6) += 1
    End Sub


    Sub DrawFilledPie(x As Integer, y As Integer, Radius As Single, Slice As Single, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing)
        Dim Location As New Vector2 With {.X = x, .Y = y}
        DrawFilledPie(Location, Radius, Slice, Colour, Tilt)
    End Sub


    Sub DrawFilledPie(x As Single, y As Single, Radius As Single, Slice As Single, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing)
        Dim Location As New Vector2 With {.X = x, .Y = y}
        DrawFilledPie(Location, Radius, Slice, Colour, Tilt)
    End Sub


    Sub DrawFilledPie(Location As Point, Radius As Single, Slice As Single, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing)
        Dim xy As New Vector2 With {.X = Location.X, .Y = Location.Y}
        DrawFilledPie(xy, Radius, Slice, Colour, Tilt)
    End Sub


    Sub DrawFilledPie(Location As PointF, Radius As Single, Slice As Single, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing)
        Dim xy As New Vector2 With {.X = Location.X, .Y = Location.Y}
        DrawFilledPie(xy, Radius, Slice, Colour, Tilt)
    End Sub

    'Draws a Pie with an origin point of [Center]
    Sub DrawFilledPie(Location As Vector2, Radius As Single, Slice As Single, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing)
        ' 2D form: disables perspective and depth, delegates with Z 0, and restores both flags
        ' afterwards.
        Dim p = UsePerspective
        Dim z = UseZBuffer
        UseZBuffer = False : UsePerspective = False
        Dim v3 As New Vector3 With {.X = Location.X, .Y = Location.Y, .Z = 0}
        DrawFilledPie(v3, Radius, Slice, Colour, Tilt)
        UsePerspective = p : UseZBuffer = z
    End Sub


    ''' <summary>
    ''' Filled slice as a fan of triangles, each made of the previous rim point, the centre and the
    ''' next rim point. Slice is reduced Mod 360 here but Mod 359 in the Vector3 overload.
    ''' UseZBuffer is turned off for the whole fan and restored afterwards.
    ''' </summary>
    Sub DrawFilledPie(Location As Vertex, Radius As Single, Slice As Single, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing) 'Draws a Pie with an origin point of [Center]
        If Slice < 0 Then Slice = Math.Abs(Slice)
        Slice = Slice Mod 360
        Dim z = UseZBuffer
        UseZBuffer = False
        Dim lastpoint As Vector3
        Dim Point2 As New Vector3(Location.VLocation.X, Location.VLocation.Y + Radius, Location.VLocation.Z)
        Dim Triangle(2) As Vertex
        Dim temp As Single = (Slice / 45) + 1
        Dim theta As Single = ConvDeg2Rad(temp)
        Dim END1 = CDbl(Slice)
        ' Each pass turns the rim point by theta about the Z axis through the centre, then Tilt
        ' turns the finished triangle about the centre. With UseWireFrame on, the triangle is
        ' outlined instead of filled.
        For angle As Double = 0 To END1 Step temp
            lastpoint = Point2 : RotatePointAxis(Point2, Location.VLocation, New Vector3(0, 0, 1), theta)
            Triangle(1) = Location
            Triangle(0).VLocation = lastpoint
            Triangle(2).VLocation = Point2
            ' Reads as (Tilt = Nothing) = False, that is, Tilt is not the zero vector.
            If Tilt = Nothing = False Then RotateTriangle(Triangle, Location.VLocation, Tilt)
            If UseWireFrame = True Then DrawTriangle(Triangle, Colour) Else DrawFilledTriangle(Triangle, Colour)
        Next
        UseZBuffer = z
        Statvalues(7) += 1
    End Sub


    ''' <summary>
    ''' Vector3 twin of the Vertex overload, with the same fan, step and flag handling.
    ''' </summary>
    Sub DrawFilledPie(Location As Vector3, Radius As Single, Slice As Single, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing) 'Draws a Pie with an origin point of [Center]
        If Slice < 0 Then Slice = Math.Abs(Slice)
        Slice = Slice Mod 359
        Dim z = UseZBuffer
        UseZBuffer = False
        Dim lastpoint As Vector3
        Dim Point2 As New Vector3(Location.X, Location.Y + Radius, Location.Z)
        Dim Triangle(2) As Vector3
        Dim temp As Single = (Slice / 45) + 1
        Dim theta As Single = ConvDeg2Rad(temp)
        Dim END1 = CDbl(Slice)

        For angle As Double = 0 To END1 Step temp
            lastpoint = Point2 : RotatePointAxis(Point2, Location, New Vector3(0, 0, 1), theta)
            Triangle(1) = Location
            Triangle(0) = lastpoint
            Triangle(2) = Point2
            If Tilt = Nothing = False Then RotateTriangle(Triangle, Location, Tilt)
            If UseWireFrame = True Then DrawTriangle(Triangle, Colour) Else DrawFilledTriangle(Triangle, Colour)
        Next
        UseZBuffer = z
        Statvalues(7) += 1
    End Sub

#End Region

#Region "   Triangles   "


#End Region

#Region "   Filled Rectangle   "


    ''' <summary>
    ''' Tilt.Z chooses the path. Exactly 0 or 180 fills pixel by pixel with both loop ends
    ''' inclusive, so Wdth 10 by Hgt 5 covers 11 by 6 pixels. Exactly 90 or 270 swaps the two sizes.
    ''' Any other angle draws a 1 x 1 cell mesh rotated by the whole Tilt, about Rp or about its
    ''' centre. Tilt.X and Tilt.Y matter only on that last path.
    ''' </summary>
    Sub DrawFilledRectangle(XY As Vector2, ByRef Wdth As Integer, ByRef Hgt As Integer, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing, Optional ByRef Rp As Vector3 = Nothing)
        Dim StartP As Vector2 = XY
        Dim EndP As Vector2 = XY
        Select Case Tilt.Z
            Case 0, 180
                EndP.X += Wdth
                ' For loops with Integer counters round the Single bounds to the nearest integer,
                ' with halves going to even.
                For py As Integer = XY.Y To XY.Y + Hgt
                    For pX As Integer = StartP.X To EndP.X
                        Dim pnt As New Vector2(pX, py)
                        DrawPixel(pnt, Colour)
                    Next
                Next
            Case 90, 270
                EndP.X += Hgt
                For py = XY.Y To XY.Y + Wdth
                    For pX As Integer = StartP.X To EndP.X
                        Dim pnt As New Vector2(pX, py)
                        DrawPixel(pnt, Colour)
                    Next
                Next
            Case Else
                ' Depth is switched off for the rotated mesh, so it always overwrites.
                Dim z As Boolean = UseZBuffer : UseZBuffer = False
                DrawMesh(XY, Wdth, Hgt, Colour, 1, 1, Tilt, Rp)
                UseZBuffer = z
        End Select
        Statvalues(4) += 1
    End Sub


    ''' <summary>
    ''' Goes straight to DrawMesh for every Tilt, unlike the Vector2 overload.
    ''' </summary>
    Sub DrawFilledRectangle(X As Integer, Y As Integer, ByRef Wdth As Integer, ByRef Hgt As Integer, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing, Optional ByRef Rp As Vector3 = Nothing)
        Dim xy As New Vector2(X, Y)
        DrawMesh(xy, Wdth, Hgt, Colour, 1, 1, Tilt, Rp)
    End Sub



    Sub DrawFilledRectangle(XY As Point, ByRef Wdth As Integer, ByRef Hgt As Integer, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing, Optional ByRef Rp As Vector3 = Nothing)
        Dim New_XY As New Vector2(XY.X, XY.Y)
        DrawFilledRectangle(New_XY, Wdth, Hgt, Colour, Tilt, Rp)
    End Sub


    Sub DrawFilledRectangle(XY As PointF, ByRef Wdth As Integer, ByRef Hgt As Integer, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing, Optional ByRef Rp As Vector3 = Nothing)
        Dim New_XY As New Vector2(XY.X, XY.Y)
        DrawFilledRectangle(New_XY, Wdth, Hgt, Colour, Tilt, Rp)
    End Sub


#End Region

#Region "   Rectangle   "
    Sub DrawRectangle(XY As Point, ByRef Wdth As Integer, ByRef Hgt As Integer, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing, Optional ByRef Rp As Vector3 = Nothing)
        Dim New_XY As New Vector2(XY.X, XY.Y)
        DrawRectangle(New_XY, Wdth, Hgt, Colour, Tilt, Rp)
    End Sub


    Sub DrawRectangle(XY As PointF, ByRef Wdth As Integer, ByRef Hgt As Integer, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing, Optional ByRef Rp As Vector3 = Nothing)
        Dim New_XY As New Vector2(XY.X, XY.Y)
        DrawRectangle(New_XY, Wdth, Hgt, Colour, Tilt, Rp)
    End Sub


    Sub DrawRectangle(X As Integer, ByRef Y As Integer, ByRef Wdth As Integer, ByRef Hgt As Integer, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing, Optional ByRef Rp As Vector3 = Nothing)
        Dim New_XY As New Vector2(X, Y)
        DrawRectangle(New_XY, Wdth, Hgt, Colour, Tilt, Rp)
    End Sub


    ''' <summary>
    ''' Builds the outline from four corners; X and Y are rounded with CInt before the size is
    ''' added. A zero Tilt leaves the corners axis-aligned. Otherwise they turn about their own
    ''' centre, or about Rp when Rp is non-zero, using only Rp.X and Rp.Y.
    ''' </summary>
    Sub DrawRectangle(XY As Vector2, ByRef Wdth As Integer, ByRef Hgt As Integer, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing, Optional ByRef Rp As Vector3 = Nothing)
        Dim cnr(3) As Vector2
        cnr(0) = XY
        cnr(1) = New Vector2(CInt(XY.X) + Wdth, XY.Y)
        cnr(2) = New Vector2(CInt(XY.X) + Wdth, CInt(XY.Y) + Hgt)
        cnr(3) = New Vector2(XY.X, CInt(XY.Y) + Hgt)
        If Tilt = Nothing = False Then
            If Rp = Nothing Then RotateAroundCenter(cnr, Tilt) Else RotatePoints(cnr, New Vector2(Rp.X, Rp.Y), Tilt)
        End If
        DrawLine(cnr(0), cnr(1), Colour)
        DrawLine(cnr(1), cnr(2), Colour)
        DrawLine(cnr(2), cnr(3), Colour)
        DrawLine(cnr(3), cnr(0), Colour)
        Statvalues(4) += 1
    End Sub

#End Region

#Region "   Line   "

    Sub DrawLine(StartP As PointF, EndP As PointF, ByRef Colour As Integer)
        Dim sP As Vector2
        sP.X = StartP.X
        sP.Y = StartP.Y
        Dim eP As Vector2
        eP.X = EndP.X
        eP.Y = EndP.Y
        DrawLine(sP, eP, Colour)
    End Sub
    Sub DrawLine(StartP As Point, EndP As Point, ByRef Colour As Integer)
        Dim sP As Vector2
        sP.X = StartP.X
        sP.Y = StartP.Y
        Dim eP As Vector2
        eP.X = EndP.X
        eP.Y = EndP.Y
        DrawLine(sP, eP, Colour)
    End Sub
    ''' <summary>
    ''' 2D line with perspective forced off. A thin line samples points by linear interpolation,
    ''' where Lenth is the distance plus one. From (0,0) to (3,4) the distance is 5 and Lenth is 6,
    ''' so 7 points are plotted at t = 0, 1/6 and so on up to 1.
    ''' </summary>
    Sub DrawLine(StartP As Vector2, EndP As Vector2, ByRef Colour As Integer)
        Dim p = UsePerspective : UsePerspective = False
        Dim Lenth As Single = Vector2.Distance(StartP, EndP) : Lenth += 1
        If LineWidth < 2 Then
            Dim tempxy As Vector2
            ' The Integer counter's upper bound is the Single Lenth rounded to the nearest
            ' integer.
            For i As Integer = 0 To Lenth
                tempxy = Vector2.Lerp(StartP, EndP, i / Lenth)
                DrawPixel(tempxy, Colour)
            Next
        Else
            ' A thick line is two triangles forming a LineWidth-wide rectangle. The rectangle is
            ' built along +Y from the origin, rotated by -LineAngle about the origin, then moved
            ' to StartP. Depth is off for the fill.
            Dim z = UseZBuffer : UseZBuffer = False
            Dim tempLW As Single = LineWidth * 0.5F
            Dim Offset As New Vector3(StartP.X, StartP.Y, 0)
            Dim LineAngle As Single = LineAngle_XY(StartP, EndP)
            Dim TL(2) As Vector3
            Dim TR(2) As Vector3
            ' With w as half of LineWidth, TL and TR each take one half of the rectangle from
            ' (-w,0) to (w,Lenth), split along a diagonal.
            TL(0).X = -tempLW : TL(0).Y = 0
            TL(1).X = -tempLW : TL(1).Y = Lenth
            TL(2).X = tempLW : TL(2).Y = 0

            TR(0).X = tempLW : TR(0).Y = Lenth
            TR(1).X = tempLW : TR(1).Y = 0
            TR(2).X = -tempLW : TR(2).Y = Lenth

            RotatePoints(TL, Vector3.Zero, New Vector3(0, 0, -LineAngle))
            RotatePoints(TR, Vector3.Zero, New Vector3(0, 0, -LineAngle))
            For i = 0 To 2
                TL(i) += Offset
                TR(i) += Offset
            Next
            DrawFilledTriangle(TL, Colour)
            DrawFilledTriangle(TR, Colour)
            UseZBuffer = z
        End If
        ' Statvalues(2) counts lines; the caller's UsePerspective is restored.
        Statvalues(2) += 1 : UsePerspective = p
    End Sub
    ''' <summary>
    ''' 3D line. With UsePerspective on, both ends go through World2Screen sharing one clip flag, so
    ''' the whole line is dropped if either end is clipped; nothing is trimmed to the view. The
    ''' samples then carry an interpolated Z to the depth-tested DrawPixel.
    ''' </summary>
    Sub DrawLine(StartP As Vector3, EndP As Vector3, ByRef Colour As Integer)
        Dim clip As Boolean = False
        If UsePerspective = True Then
            StartP = World2Screen(StartP, clip) : EndP = World2Screen(EndP, clip)
            If clip Then Exit Sub
        End If
        Dim Lenth As Single = Vector3.Distance(StartP, EndP) : Lenth += 1
        Dim tempxyz As Vector3
        For i As Integer = 0 To Lenth
            tempxyz = Vector3.Lerp(StartP, EndP, i / Lenth)
            DrawPixel(tempxyz, Colour)
        Next
        Statvalues(2) += 1
    End Sub

    Sub DrawLine(StartX As Integer, StartY As Integer, EndX As Integer, EndY As Integer, ByRef Colour As Integer)
        Dim StartP As New Vector2(StartX, StartY)
        Dim EndP As New Vector2(EndX, EndY)
        DrawLine(StartP, EndP, Colour)
    End Sub

    Sub DrawLine(Startx As Integer, starty As Integer, startz As Integer, Endx As Integer, Endy As Integer, Endz As Integer, ByRef Colour As Integer)
        Dim StartP As New Vector3(Startx, starty, startz)
        Dim EndP As New Vector3(Endx, Endy, Endz)
        DrawLine(StartP, EndP, Colour)
    End Sub
#End Region


#Region "   Triangle   "


    ''' <summary>
    ''' With UseBackFaceCull on, temp is the normal with its Z replaced by CameraPos.Z. The face is
    ''' culled when dot(temp, normal) = nx^2 + ny^2 + CameraPos.Z * nz is negative. With the camera
    ''' at Z 100, normal (0,0,-1) gives -100 and is culled, while (0,0,1) gives 100 and is kept.
    ''' </summary>
    Function CanCull(ByRef vec() As Vector3, ByRef normal As Vector3) As Boolean
        CanCull = False   'if back face culling is on, find the normal and the dot product.
        If UseBackFaceCull Then
            Dim temp As Vector3 = normal
            'all of the average Z values are too slow!
            temp.Z = CameraPos.Z
            Dim DotP As Single = Vector3.Dot(temp, normal)
            If DotP < 0 Then CanCull = True
        End If
    End Function

    ''' <summary>
    ''' The Vertex form negates the second operand, which reverses the sign of the test. For the
    ''' same normal and camera, a face that one overload culls, the other keeps.
    ''' </summary>
    Function CanCull(ByRef vec() As Vertex, ByRef normal As Vector3) As Boolean
        CanCull = False 'if back face culling is on, find the normal and the dot product.
        If UseBackFaceCull Then
            Dim temp As Vector3 = normal
            'all of the average Z values are too slow!
            temp.Z = CameraPos.Z
            Dim DotP As Single = Vector3.Dot(temp, -normal)
            If DotP < 0 Then CanCull = True
        End If
    End Function

    ''' <summary>
    ''' 2D filled triangle: wraps the points as Vertex values with Z 0 and runs the 3D path with
    ''' depth and perspective off, restoring both afterwards. Vertz(3) has four elements, but only
    ''' the first three are read.
    ''' </summary>
    Sub DrawFilledTriangle(ByRef Point1 As Vector2, ByRef Point2 As Vector2, ByRef Point3 As Vector2, ByRef Colour As Integer)
        Dim z = UseZBuffer : Dim p = UsePerspective
        UseZBuffer = False : UsePerspective = False
        Dim Vertz(3) As Vertex
        Vertz(0).VLocation = New Vector3(Point1.X, Point1.Y, 0)
        Vertz(1).VLocation = New Vector3(Point2.X, Point2.Y, 0)
        Vertz(2).VLocation = New Vector3(Point3.X, Point3.Y, 0)
        DrawFilledTriangle(Vertz, Colour)
        UseZBuffer = z : UsePerspective = p
    End Sub


    Sub DrawFilledTriangle(ByRef Point1 As Vector3, ByRef Point2 As Vector3, ByRef Point3 As Vector3, ByRef Colour As Integer)
        Dim Vertz(3) As Vertex
        Vertz(0).VLocation = Point1
        Vertz(1).VLocation = Point2
        Vertz(2).VLocation = Point3
        DrawFilledTriangle(Vertz, Colour)
    End Sub


    ''' <summary>
    ''' Sorts Tpoints by Y in place, which reorders the caller's array. It then splits the triangle
    ''' at the middle vertex into a flat-bottom half and a flat-top half.
    ''' </summary>
    Sub DrawFilledTriangle(ByRef Tpoints() As Vector2, ByRef Colour As Integer)
        Tpoints = SortTriangle(Tpoints)

        Dim bottomPoint As Vector2 = Tpoints(2)
        Dim middlePoint As Vector2 = Tpoints(1)
        Dim topPoint As Vector2 = Tpoints(0)

        If middlePoint.Y = bottomPoint.Y Then
            Flatbottom(topPoint, middlePoint, bottomPoint, Colour)
        ElseIf topPoint.Y = middlePoint.Y Then
            Flattop(topPoint, middlePoint, bottomPoint, Colour)
        Else
            Dim divpoint As New Vector2
            ' divpoint is the point on the long edge P0-P2 at the middle vertex's height: f = (y1
            ' - y0) / (y2 - y0), and the point is P0 + f * (P2 - P0).
            divpoint.Y = (Tpoints(1).Y - Tpoints(0).Y) / (Tpoints(2).Y - Tpoints(0).Y)
            divpoint = Tpoints(0) + divpoint.Y * (Tpoints(2) - Tpoints(0))
            divpoint.Y = Tpoints(1).Y
            Flatbottom(Tpoints(0), Tpoints(1), divpoint, Colour)
            Flattop(Tpoints(1), divpoint, Tpoints(2), Colour)
        End If
    End Sub


    ''' <summary>
    ''' Passes the positions through the Vector3 path and copies them back. After the call the
    ''' caller's vertices hold projected, Y-sorted positions, so a caller that redraws a triangle
    ''' must reset them first.
    ''' </summary>
    Sub DrawFilledTriangle(ByRef tpoints() As Vertex, ByRef Colour As Integer)
        Dim vc(3) As Vector3
        vc(0) = tpoints(0).VLocation
        vc(1) = tpoints(1).VLocation
        vc(2) = tpoints(2).VLocation
        DrawFilledTriangle(vc, Colour)
        tpoints(0).VLocation = vc(0)
        tpoints(1).VLocation = vc(1)
        tpoints(2).VLocation = vc(2)
    End Sub

    ''' <summary>
    ''' Main fill. Lighting is computed before projection, from Tpoints(0) and the world-space
    ''' normal, and replaces Colour through the ByRef parameter. With UsePerspective on, all three
    ''' points are projected, and the triangle is dropped if any of them is clipped.
    ''' </summary>
    Sub DrawFilledTriangle(ByRef Tpoints() As Vector3, ByRef Colour As Integer)
        If UseLight Then Colour = Lighting(Tpoints(0), MakeNormal(Tpoints))
        Dim clip As Boolean = False : Dim Backcull As Boolean = False
        If UsePerspective = True Then
            Tpoints(0) = World2Screen(Tpoints(0), clip)
            Tpoints(1) = World2Screen(Tpoints(1), clip)
            ' Tpoints is written in place, so afterwards the caller's array holds screen
            ' coordinates.
            Tpoints(2) = World2Screen(Tpoints(2), clip) : If clip Then Exit Sub
        End If
        ' Culling runs after projection, so MakeNormal receives the screen-space points.
        If UseBackFaceCull Then Backcull = CanCull(Tpoints, MakeNormal(Tpoints)) : If Backcull Then Exit Sub
        ' Rows are rounded to whole numbers after sorting, so the two halves meet on an exact
        ' integer row.
        Tpoints = SortTriangle(Tpoints)
        Tpoints(0).Y = CInt(Tpoints(0).Y)
        Tpoints(1).Y = CInt(Tpoints(1).Y)
        Tpoints(2).Y = CInt(Tpoints(2).Y)
        ' Skips triangles lying entirely above row 0, or at or below the last row.
        If Tpoints(2).Y < 0 OrElse Tpoints(0).Y >= ImageHeight Then Exit Sub
        Dim divpoint As New Vector3
        ' Select Case True runs the first Case whose test is True: flat bottom, flat top, or a
        ' general triangle split in two.
        Select Case True
            Case Tpoints(1).Y = Tpoints(2).Y
                Flatbottom(Tpoints(0), Tpoints(1), Tpoints(2), Colour)
            Case Tpoints(0).Y = Tpoints(1).Y
                Flattop(Tpoints(0), Tpoints(1), Tpoints(2), Colour)
            Case Else
                ' Example: P0 (0,0,0), P1 (10,5,0) and P2 (0,10,20) give f 0.5 and divpoint
                ' (0,5,10). The top half then spans rows 0 to 4 and the bottom half rows 5 to 10.
                divpoint.Y = (Tpoints(1).Y - Tpoints(0).Y) / (Tpoints(2).Y - Tpoints(0).Y)
                divpoint = Tpoints(0) + divpoint.Y * (Tpoints(2) - Tpoints(0))
                divpoint.Y = Tpoints(1).Y
                Flatbottom(Tpoints(0), Tpoints(1), divpoint, Colour)
                Flattop(Tpoints(1), divpoint, Tpoints(2), Colour)
        End Select
        Statvalues(3) += 1
    End Sub

    ''' <summary>
    ''' The apex vec0 lies above two points that share vec2's row. Rows run from vec0.Y to vec2.Y -
    ''' 0.5, so with integer rows the shared bottom row is left to Flattop and drawn once. A
    ''' triangle whose three Ys are equal gives no rows. At row y1, t = (y1 - vec2.Y) / (vec0.Y -
    ''' vec2.Y) is 1 at the apex and 0 at the base, which gives the two edge points l1 and l2.
    ''' </summary>
    Private Sub Flatbottom(ByRef vec0 As Vector3, ByRef vec1 As Vector3, ByRef vec2 As Vector3, ByRef Colour As Integer)
        For y1 As Single = vec0.Y To vec2.Y - 0.5F
            Dim l1 As Vector3 = Vector3.Lerp(vec1, vec0, (y1 - vec2.Y) / (vec0.Y - vec1.Y))
            Dim l2 As Vector3 = Vector3.Lerp(vec2, vec0, (y1 - vec2.Y) / (vec0.Y - vec2.Y))
            ' The span is drawn left to right; equal X values give no span.
            If l2.X > l1.X Then
                DrawX(l1, l2, Colour)
            ElseIf l2.X < l1.X Then
                DrawX(l2, l1, Colour)
            End If
        Next
    End Sub
    ''' <summary>
    ''' 2D twin that draws every row from vec0.Y to vec2.Y inclusive.
    ''' </summary>
    Private Sub Flatbottom(ByRef vec0 As Vector2, ByRef vec1 As Vector2, ByRef vec2 As Vector2, ByRef Colour As Integer)
        Dim l1 As Vector2
        Dim l2 As Vector2
        For y1 = vec0.Y To vec2.Y
            l1 = Vector2.Lerp(vec1, vec0, (y1 - vec2.Y) / (vec0.Y - vec1.Y))
            l2 = Vector2.Lerp(vec2, vec0, (y1 - vec2.Y) / (vec0.Y - vec2.Y))
            If l2.X > l1.X Then DrawX(l1, l2, Colour) Else If l2.X < l1.X Then DrawX(l2, l1, Colour)
        Next
    End Sub

    ''' <summary>
    ''' vec0 and vec1 share the top row, and vec2 is the lowest point. Rows run from vec0.Y through
    ''' vec2.Y + 0.5, so vec2's row is included. At each row, the edges vec1-vec2 and vec0-vec2 give
    ''' l1 and l2.
    ''' </summary>
    Private Sub Flattop(ByRef vec0 As Vector3, ByRef vec1 As Vector3, ByRef vec2 As Vector3, ByRef Colour As Integer)
        For y1 As Single = vec0.Y To vec2.Y + 0.5F
            Dim l1 As Vector3 = Vector3.Lerp(vec1, vec2, (y1 - vec2.Y) / (vec1.Y - vec2.Y))
            Dim l2 As Vector3 = Vector3.Lerp(vec0, vec2, (y1 - vec2.Y) / (vec0.Y - vec2.Y))
            If l2.X > l1.X Then DrawX(l1, l2, Colour) Else If l2.X < l1.X Then DrawX(l2, l1, Colour)
        Next
    End Sub

    ''' <summary>
    ''' 2D twin. When l2.X equals l1.X it still calls DrawX, whose loop then runs from x + 1 down to
    ''' x and draws nothing.
    ''' </summary>
    Private Sub Flattop(ByRef vec0 As Vector2, ByRef vec1 As Vector2, ByRef vec2 As Vector2, ByRef Colour As Integer)
        Dim l1 As Vector2
        Dim l2 As Vector2
        For y1 = vec0.Y To vec2.Y
            l1 = Vector2.Lerp(vec1, vec2, (y1 - vec2.Y) / (vec1.Y - vec2.Y)) 'left side line
            l2 = Vector2.Lerp(vec0, vec2, (y1 - vec2.Y) / (vec0.Y - vec2.Y)) 'right side line
            If l2.X > l1.X Then DrawX(l1, l2, Colour) Else DrawX(l2, l1, Colour)
        Next
    End Sub

    ''' <summary>
    ''' Fills from just right of l1 to l2 on l2's row; both bounds are rounded with CInt.
    ''' </summary>
    Private Sub DrawX(ByRef l1 As Vector2, ByRef l2 As Vector2, ByRef Colour As Integer)
        For x1 = CInt(l1.X + 1) To CInt(l2.X)
            Dim lp As New Vector2(x1, l2.Y)
            DrawPixel(lp, Colour)
        Next
    End Sub


    ''' <summary>
    ''' Depth-interpolating span. m is the change in Z per pixel, Zstart is Z at the first whole
    ''' pixel ceil(l1.X), and pixels run to floor(l2.X). From (2.3, y, 10) to (5.3, y, 16), m is 2
    ''' and Zstart is 11.4, so pixels 3, 4 and 5 get Z 11.4, 13.4 and 15.4. Callers only pass l1.X
    ''' &lt; l2.X, so the division never has a zero denominator.
    ''' </summary>
    Private Sub DrawX(ByRef l1 As Vector3, ByRef l2 As Vector3, ByRef Colour As Integer)
        Dim m As Single = (l1.Z - l2.Z) / (l1.X - l2.X)
        Dim Zstart As Single = CSng(l1.Z + (Math.Ceiling(l1.X) - l1.X) * m)
        For x1 = CInt(Math.Ceiling(l1.X)) To CInt(Math.Floor(l2.X))
            Dim lp As New Vector3(x1, l2.Y, Zstart)
            DrawPixel(lp, Colour)
            Zstart += m
        Next
    End Sub

    ''' <summary>
    ''' Three compare-and-swaps order the points by ascending Y in place and return the same array.
    ''' Y values 5, 1, 3 become 3, 1, 5 after the first swap and 1, 3, 5 after the last.
    ''' </summary>
    Private Function SortTriangle(ByRef points() As Vector2) As Vector2()
        Dim SV As Vector2
        If points(2).Y < points(0).Y Then SV = points(0) : points(0) = points(2) : points(2) = SV
        If points(2).Y < points(1).Y Then SV = points(1) : points(1) = points(2) : points(2) = SV
        If points(1).Y < points(0).Y Then SV = points(1) : points(1) = points(0) : points(0) = SV
        Return points
    End Function
    Private Function SortTriangle(ByRef points() As Vector3) As Vector3()
        Dim SV As Vector3
        If points(2).Y < points(0).Y Then SV = points(0) : points(0) = points(2) : points(2) = SV
        If points(2).Y < points(1).Y Then SV = points(1) : points(1) = points(2) : points(2) = SV
        If points(1).Y < points(0).Y Then SV = points(1) : points(1) = points(0) : points(0) = SV
        Return points
    End Function


    ''' <summary>
    ''' Outline drawn through the 2D DrawLine, which ignores UsePerspective; only the first three
    ''' points are used.
    ''' </summary>
    Sub DrawTriangle(ByRef Points() As Vector2, ByRef Colour As Integer)
        Dim p0 As New Vector2(Points(0).X, Points(0).Y)
        Dim p1 As New Vector2(Points(1).X, Points(1).Y)
        Dim p2 As New Vector2(Points(2).X, Points(2).Y)
        DrawLine(p0, p1, Colour)
        DrawLine(p0, p2, Colour)
        DrawLine(p1, p2, Colour)
    End Sub


    ''' <summary>
    ''' Same copy-through and copy-back as the Vertex DrawFilledTriangle, so the caller's vertices
    ''' end up projected.
    ''' </summary>
    Sub DrawTriangle(ByRef tpoints() As Vertex, ByRef Colour As Integer)
        Dim vc(3) As Vector3
        vc(0) = tpoints(0).VLocation
        vc(1) = tpoints(1).VLocation
        vc(2) = tpoints(2).VLocation
        DrawTriangle(vc, Colour)
        tpoints(0).VLocation = vc(0)
        tpoints(1).VLocation = vc(1)
        tpoints(2).VLocation = vc(2)
    End Sub


    Sub DrawTriangle(ByRef Point1 As Vector2, ByRef Point2 As Vector2, ByRef Point3 As Vector2, ByRef Colour As Integer)
        Dim vc(3) As Vector2
        vc(0) = Point1
        vc(1) = Point2
        vc(2) = Point3
        DrawTriangle(vc, Colour)
    End Sub


    Sub DrawTriangle(ByRef Point1 As Point, ByRef Point2 As Point, ByRef Point3 As Point, ByRef Colour As Integer)
        Dim vc(3) As Vector2
        vc(0).X = Point1.X : vc(0).Y = Point1.Y
        vc(1).X = Point2.X : vc(1).Y = Point2.Y
        vc(2).X = Point3.X : vc(2).Y = Point3.Y
        DrawTriangle(vc, Colour)
    End Sub


    Sub DrawTriangle(ByRef Point1 As PointF, ByRef Point2 As PointF, ByRef Point3 As PointF, ByRef Colour As Integer)
        Dim vc(3) As Vector2
        vc(0).X = Point1.X : vc(0).Y = Point1.Y
        vc(1).X = Point2.X : vc(1).Y = Point2.Y
        vc(2).X = Point3.X : vc(2).Y = Point3.Y
        DrawTriangle(vc, Colour)
    End Sub


    Sub DrawTriangle(ByRef Point1 As Vector3, ByRef Point2 As Vector3, ByRef Point3 As Vector3, ByRef Colour As Integer)
        Dim vc(3) As Vertex
        vc(0).VLocation = Point1
        vc(1).VLocation = Point2
        vc(2).VLocation = Point3
        DrawTriangle(vc, Colour)
    End Sub


    ''' <summary>
    ''' Outline counterpart of the Vector3 fill. It applies the same lighting, projection, clipping
    ''' and culling, then DrawL draws three depth-tested edges in screen space.
    ''' </summary>
    Sub DrawTriangle(ByRef tpoints() As Vector3, ByRef Colour As Integer)
        If UseLight Then Colour = Lighting(tpoints(0), MakeNormal(tpoints))
        Dim clip As Boolean = False : Dim Backcull As Boolean = False
        If UsePerspective = True Then
            tpoints(0) = World2Screen(tpoints(0), clip) : tpoints(1) = World2Screen(tpoints(1), clip)
            tpoints(2) = World2Screen(tpoints(2), clip) : If clip Then Exit Sub
        End If
        If UseBackFaceCull Then Backcull = CanCull(tpoints, MakeNormal(tpoints)) : If Backcull Then Exit Sub
        DrawL(tpoints(0), tpoints(1), Colour)
        DrawL(tpoints(1), tpoints(2), Colour)
        DrawL(tpoints(2), tpoints(0), Colour)
        Statvalues(3) += 1
    End Sub

    ''' <summary>
    ''' Like the 3D DrawLine, but without projection, for points already in screen space.
    ''' </summary>
    Private Sub DrawL(ByRef Startp As Vector3, ByRef EndP As Vector3, ByRef Colour As Integer)
        Dim Lenth As Single = Vector3.Distance(Startp, EndP) + 1 : Dim tempxyz As Vector3
        For i As Integer = 0 To Lenth
            tempxyz = Vector3.Lerp(Startp, EndP, i / Lenth)
            DrawPixel(tempxyz, Colour)
        Next
        Statvalues(2) += 1
    End Sub


#End Region

#Region "   Shape   "

    ''' <summary>
    ''' Regular polygon points around the origin, starting from (0, Radius); each point is rotated
    ''' before it is stored. shape is ByRef, so a value below 3 is raised to 3 in the caller's
    ''' variable too. Whether the Single loop reaches 360 depends on rounding. With 4 sides the step
    ''' is 90 and the loop visits 0, 90, 180, 270 and 360, giving 5 points, the fifth repeating the
    ''' first.
    ''' </summary>
    Sub GetShape(ByRef shape As Integer, ByRef Radius As Single, ByRef pnts() As Vertex)
        If shape < 3 Then shape = 3
        Dim temps As New List(Of Vertex)
        Dim increment As Single = 360 / shape
        Dim theta As Single = ConvDeg2Rad(increment)
        Dim temppnt As Vertex = Nothing : temppnt.VLocation = New Vector3(0, 0 + Radius, 0)
        For angle As Double = 0 To 360 Step increment
            RotatePointYPR(temppnt, Vector3.Zero, New Vector3(0, 0, theta))
            temps.Add(temppnt)
        Next
        pnts = temps.ToArray
    End Sub


    Sub GetShape(ByRef shape As Integer, ByRef Radius As Single, ByRef pnts() As Vector3)
        If shape < 3 Then shape = 3
        Dim temps As New List(Of Vector3)
        Dim increment As Single = 360 / shape
        Dim theta As Single = ConvDeg2Rad(increment)
        Dim temppnt As Vertex = Nothing : temppnt.VLocation = New Vector3(0, 0 + Radius, 0)
        For angle As Double = 0 To 360 Step increment
            RotatePointYPR(temppnt, Vector3.Zero, New Vector3(0, 0, theta))
            temps.Add(temppnt.VLocation)
        Next
        pnts = temps.ToArray
    End Sub


    ''' <summary>
    ''' Vector2 form; it works through a Vertex and copies X and Y out at each step.
    ''' </summary>
    Sub GetShape(ByRef shape As Integer, ByRef Radius As Single, ByRef pnts() As Vector2)
        If shape < 3 Then shape = 3
        Dim temps As New List(Of Vector2)
        Dim increment As Single = 360 / shape
        Dim theta As Single = ConvDeg2Rad(increment)
        Dim tempXY As New Vector2(0, 0 + Radius)
        Dim temppnt As Vertex = Nothing : temppnt.VLocation = New Vector3(tempXY.X, tempXY.Y, 0)
        For angle As Single = 0 To 360 Step increment
            RotatePointYPR(temppnt, Vector3.Zero, New Vector3(0, 0, theta))
            tempXY.X = temppnt.VLocation.X : tempXY.Y = temppnt.VLocation.Y
            temps.Add(tempXY)
        Next
        pnts = temps.ToArray
    End Sub


    ''' <summary>
    ''' The 2D wrappers without a Z switch UseZBuffer off around the call; the overloads that take a
    ''' Z leave it as it is.
    ''' </summary>
    Sub DrawShape(ByRef x As Single, ByRef y As Single, ByRef Sides As Integer, Radius As Single, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing)
        Dim newLocation As New Vertex
        newLocation.VLocation = New Vector3(x, y, 0)
        Dim z = UseZBuffer : UseZBuffer = False
        DrawShape(newLocation, Sides, Radius, Colour, Tilt)
        UseZBuffer = z
    End Sub


    Sub DrawShape(ByRef x As Single, ByRef y As Single, ByRef Z As Double, ByRef Sides As Integer, Radius As Single, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing)
        Dim newLocation As New Vertex
        newLocation.VLocation = New Vector3(x, y, CSng(Z))
        DrawShape(newLocation, Sides, Radius, Colour, Tilt)
    End Sub


    Sub DrawShape(ByRef x As Integer, ByRef y As Integer, ByRef Sides As Integer, Radius As Single, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing)
        Dim newLocation As New Vertex
        newLocation.VLocation = New Vector3(x, y, 0)
        Dim z = UseZBuffer : UseZBuffer = False
        DrawShape(newLocation, Sides, Radius, Colour, Tilt)
        UseZBuffer = z
    End Sub


    Sub DrawShape(ByRef x As Integer, ByRef y As Integer, ByRef z As Integer, ByRef Sides As Integer, Radius As Single, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing)
        Dim newLocation As New Vertex
        newLocation.VLocation = New Vector3(x, y, z)
        DrawShape(newLocation, Sides, Radius, Colour, Tilt)
    End Sub


    Sub DrawShape(ByRef xy As Point, ByRef Sides As Integer, Radius As Single, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing)
        Dim z = UseZBuffer : UseZBuffer = False
        Dim newLocation As New Vertex
        newLocation.VLocation = New Vector3(xy.X, xy.Y, 0)
        DrawShape(newLocation, Sides, Radius, Colour, Tilt)
        UseZBuffer = z
    End Sub


    Sub DrawShape(ByRef xy As PointF, ByRef Sides As Integer, Radius As Single, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing)
        Dim z = UseZBuffer : UseZBuffer = False : Dim newLocation As New Vertex
        newLocation.VLocation = New Vector3(xy.X, xy.Y, 0)
        DrawShape(newLocation, Sides, Radius, Colour, Tilt) : UseZBuffer = z
    End Sub


    ''' <summary>
    ''' Outline of a regular polygon. The 360.01 step and the 360 + Temp bound give Sides + 1 points
    ''' in the usual cases. Sides 6 steps by 60.00167 and stops before 420.0117, so there are 7
    ''' points and 6 edges, and the last point lands back near the first.
    ''' </summary>
    Sub DrawShape(ByRef xy As Vector2, ByRef Sides As Integer, Radius As Single, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing)
        Dim z = UseZBuffer : UseZBuffer = False
        If Sides < 3 Then Sides = 3
        Dim Pnts As New List(Of Vector2)
        Dim Temp As Single = CSng(360.01 / Sides)
        Dim theta As Single = ConvDeg2Rad(Temp)
        Dim StartP As New Vector2(xy.X, xy.Y + Radius)
        Dim END1 = 360 + Temp
        For angle As Single = 0 To END1 Step Temp
            RotatePointYPR(StartP, xy, New Vector3(0, 0, theta))
            Pnts.Add(StartP)
        Next
        ' Pnts(i) is a List element. When a List element is passed to a ByRef parameter, VB copies
        ' the value out and assigns it back afterwards, so an in-place rotation still reaches the
        ' list. The first point is passed with Tilt unconditionally; the others only when Tilt is
        ' non-zero.
        RotatePointYPR(Pnts(0), xy, Tilt)
        For i = 1 To Pnts.Count - 1
            If Tilt = Nothing = False Then RotatePointYPR(Pnts(i), xy, Tilt)
            DrawLine(Pnts(i - 1), Pnts(i), Colour)
        Next
        Statvalues(10) += 1 : UseZBuffer = z
    End Sub

    Sub DrawShape(ByRef Location As Vector3, ByRef Sides As Integer, Radius As Single, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing)
        Dim l As New Vertex : l.VLocation = Location
        DrawShape(l, Sides, Radius, Colour, Tilt)
    End Sub

    ''' <summary>
    ''' Vertex form with the same point count as the Vector2 form; the loop bound 360 + temp is
    ''' written inline.
    ''' </summary>
    Sub DrawShape(ByRef Location As Vertex, ByRef Sides As Integer, Radius As Single, ByRef Colour As Integer, Optional ByRef Tilt As Vector3 = Nothing)
        If Sides < 3 Then Sides = 3
        Dim Pnts As New List(Of Vertex)
        Dim temp As Single = CSng(360.01 / Sides)
        Dim theta As Single = ConvDeg2Rad(temp)
        Dim StartP As Vertex = Nothing : StartP.VLocation = New Vector3(Location.VLocation.X, Location.VLocation.Y + Radius, Location.VLocation.Z)
        For angle As Double = 0 To 360 + temp Step temp
            RotatePointYPR(StartP, Location.VLocation, New Vector3(0, 0, theta))
            Pnts.Add(StartP)
        Next
        RotatePointYPR(Pnts(0), Location.VLocation, Tilt)
        For i = 1 To Pnts.Count - 1
            If Tilt = Nothing = False Then RotatePointYPR(Pnts(i), Location.VLocation, Tilt)
            DrawLine(Pnts(i - 1).VLocation, Pnts(i).VLocation, Colour)
        Next
        Statvalues(10) += 1
    End Sub

#End Region

#Region "   FilledShape   "
    ''' <summary>
    ''' Vector3 form: fills a Vertex array through the other overload and copies the positions out,
    ''' resizing Vertexlst to match.
    ''' </summary>
    Sub GetFilledShape(Sides As Integer, Radius As Single, ByRef Vertexlst() As Vector3, ByRef p1() As Integer, ByRef p2() As Integer, ByRef p3() As Integer)
        If Sides < 3 Then Sides = 3
        Dim Pnts() As Vertex : GetFilledShape(Sides, Radius, Pnts, p1, p2, p3)
        Array.Resize(Vertexlst, Pnts.Length)
        For i = 0 To Pnts.Length - 1
            Vertexlst(i) = Pnts(i).VLocation
        Next
    End Sub


    ''' <summary>
    ''' Non-indexed triangle fan. Each of the Sides triangles gets its own three vertices (rim,
    ''' centre, next rim), and the index arrays simply count up. Sides 3 gives 9 vertices and the
    ''' triangles (0,1,2), (3,4,5) and (6,7,8). The centre vertex is the origin.
    ''' </summary>
    Sub GetFilledShape(Sides As Integer, Radius As Single, ByRef VertexList() As Vertex, ByRef P1() As Integer, ByRef P2() As Integer, ByRef P3() As Integer)
        If Sides < 3 Then Sides = 3
        ReDim VertexList(Sides * 3 - 1), P1(Sides - 1), P2(Sides - 1), P3(Sides - 1)
        Dim rimpoint As New Vector3(0, Radius, 0)
        Dim startp As Vector3
        Dim Triangle(2) As Vector3
        Dim temp As Single = CSng(360.01 / Sides)
        Dim theta As Single = ConvDeg2Rad(-temp)
        Dim cnt As Integer = 0
        ' point advances by 3 per triangle and cnt by 1, so P1(cnt) always equals 3 * cnt.
        For point As Integer = 0 To Sides * 3 - 3 Step 3    ' skip by 3, 1 triangle at a time.
            startp = rimpoint : RotatePointAxis(rimpoint, Vector3.Zero, New Vector3(0, 0, 1), theta)
            Triangle(0) = startp : Triangle(1) = Vector3.Zero : Triangle(2) = rimpoint
            VertexList(point).VLocation = Triangle(0) : P1(cnt) = point
            VertexList(point + 1).VLocation = Triangle(1) : P2(cnt) = point + 1
            VertexList(point + 2).VLocation = Triangle(2) : P3(cnt) = point + 2
            cnt += 1
        Next
    End Sub


    ''' <summary>
    ''' 2D wrappers without a Z turn UseZBuffer off for the call and restore it afterwards.
    ''' </summary>
    Sub DrawFilledShape(x As Single, y As Single, Sides As Integer, Radius As Single, Colour As Integer, Optional tilt As Vector3 = Nothing)
        Dim newLocation As New Vertex
        newLocation.VLocation = New Vector3(x, y, 0)
        Dim z = UseZBuffer : UseZBuffer = False
        DrawFilledShape(newLocation, Sides, Radius, Colour, tilt)
        UseZBuffer = z
    End Sub


    Sub DrawFilledShape(x As Single, y As Single, Z As Double, Sides As Integer, Radius As Single, Colour As Integer, Optional tilt As Vector3 = Nothing)
        Dim newLocation As New Vertex
        newLocation.VLocation = New Vector3(x, y, CSng(Z))
        DrawFilledShape(newLocation, Sides, Radius, Colour, tilt)
    End Sub


    Sub DrawFilledShape(x As Integer, y As Integer, Sides As Integer, Radius As Single, Colour As Integer, Optional tilt As Vector3 = Nothing)
        Dim newLocation As New Vertex
        newLocation.VLocation = New Vector3(x, y, 0)
        Dim z = UseZBuffer : UseZBuffer = False
        DrawFilledShape(newLocation, Sides, Radius, Colour, tilt)
        UseZBuffer = z
    End Sub


    Sub DrawFilledShape(x As Integer, y As Integer, z As Integer, Sides As Integer, Radius As Single, Colour As Integer, Optional tilt As Vector3 = Nothing)
        Dim newLocation As New Vertex
        newLocation.VLocation = New Vector3(x, y, z)
        DrawFilledShape(newLocation, Sides, Radius, Colour, tilt)
    End Sub


    Sub DrawFilledShape(xy As PointF, Sides As Integer, Radius As Single, Colour As Integer, Optional tilt As Vector3 = Nothing)
        Dim newLocation As New Vertex
        newLocation.VLocation = New Vector3(xy.X, xy.Y, 0)
        Dim z = UseZBuffer : UseZBuffer = False
        DrawFilledShape(newLocation, Sides, Radius, Colour, tilt)
        UseZBuffer = z
    End Sub


    Sub DrawFilledShape(xy As Point, Sides As Integer, Radius As Single, Colour As Integer, Optional tilt As Vector3 = Nothing)
        Dim newLocation As New Vertex
        newLocation.VLocation = New Vector3(xy.X, xy.Y, 0)
        Dim z = UseZBuffer : UseZBuffer = False
        DrawFilledShape(newLocation, Sides, Radius, Colour, tilt)
        UseZBuffer = z
    End Sub


    ''' <summary>
    ''' The Vector2 form switches off perspective as well as depth.
    ''' </summary>
    Sub DrawFilledShape(xy As Vector2, Sides As Integer, Radius As Single, Colour As Integer, Optional tilt As Vector3 = Nothing)
        Dim z = UseZBuffer
        Dim p = UsePerspective
        UsePerspective = False : UseZBuffer = False
        Dim newLocation As New Vertex
        newLocation.VLocation = New Vector3(xy.X, xy.Y, 0)
        DrawFilledShape(newLocation, Sides, Radius, Colour, tilt)
        UseZBuffer = z : UsePerspective = p
    End Sub


    Sub DrawFilledShape(location As Vector3, Sides As Integer, Radius As Single, Colour As Integer, Optional tilt As Vector3 = Nothing)
        Dim newLocation As New Vertex
        newLocation.VLocation = New Vector3(location.X, location.Y, location.Z)
        DrawFilledShape(newLocation, Sides, Radius, Colour, tilt)
    End Sub


    ''' <summary>
    ''' 360.01 keeps the triangle count at Sides. Sides 6 gives a step of 60.00167, so the loop from
    ''' 0 to 360 runs 6 times; exactly 60 would run 7 times and draw the first triangle twice.
    ''' rimpoint moves round the rim, starting straight above Location. The negative angle turns
    ''' it the opposite way to DrawShape. Each triangle is (previous rim point, Location, new
    ''' rim point).
    ''' </summary>
    Sub DrawFilledShape(Location As Vertex, Sides As Integer, Radius As Single, Colour As Integer, Optional Tilt As Vector3 = Nothing)
        If Sides < 3 Then Sides = 3
        Dim rimpoint As New Vector3(Location.VLocation.X, Location.VLocation.Y + Radius, Location.VLocation.Z)
        Dim lastpoint As Vector3
        Dim tempv(2) As Vertex
        Dim temp As Single = CSng(360.01 / Sides)
        Dim theta As Single = ConvDeg2Rad(-temp)
        For angle As Double = 0 To 360 Step temp
            lastpoint = rimpoint : RotatePointAxis(rimpoint, Location.VLocation, New Vector3(0, 0, 1), theta)
            tempv(1) = Location
            tempv(0).VLocation = lastpoint
            tempv(2).VLocation = rimpoint
            ' Tilt turns the finished triangle about Location.
            If Tilt = Nothing = False Then RotateTriangle(tempv, Location.VLocation, Tilt)
            ' tempv is rebuilt on every pass, so the copy-back from DrawFilledTriangle does not
            ' affect the next triangle.
            If UseWireFrame = True Then DrawTriangle(tempv, Colour) Else DrawFilledTriangle(tempv, Colour)
        Next
        Statvalues(10) += 1
    End Sub


#End Region

#Region "   Box   "


    Sub DrawBox(x As Single, y As Single, Z As Double, FaceWidth As Integer, FaceHeight As Integer, FaceDepth As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing)
        Dim l1 As New Vertex : l1.VLocation = New Vector3(x, y, Z)
        DrawBox(l1, FaceWidth, FaceHeight, FaceDepth, Colour, Tilt)
    End Sub

    Sub DrawBox(x As Single, y As Single, FaceWidth As Integer, FaceHeight As Integer, FaceDepth As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing)
        Dim l1 As New Vertex : l1.VLocation = New Vector3(x, y, 0)
        DrawBox(l1, FaceWidth, FaceHeight, FaceDepth, Colour, Tilt)
    End Sub

    Sub DrawBox(x As Integer, y As Integer, z As Integer, FaceWidth As Integer, FaceHeight As Integer, FaceDepth As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing)
        Dim l1 As New Vertex : l1.VLocation = New Vector3(x, y, z)
        DrawBox(l1, FaceWidth, FaceHeight, FaceDepth, Colour, Tilt)
    End Sub

    Sub DrawBox(x As Integer, y As Integer, FaceWidth As Integer, FaceHeight As Integer, FaceDepth As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing)
        Dim l1 As New Vertex : l1.VLocation = New Vector3(x, y, 0)
        DrawBox(l1, FaceWidth, FaceHeight, FaceDepth, Colour, Tilt)
    End Sub

    Sub DrawBox(Location As PointF, FaceWidth As Integer, FaceHeight As Integer, FaceDepth As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing)
        Dim l1 As New Vertex : l1.VLocation = New Vector3(Location.X, Location.Y, 0)
        DrawBox(l1, FaceWidth, FaceHeight, FaceDepth, Colour, Tilt)
    End Sub

    Sub DrawBox(Location As Point, FaceWidth As Integer, FaceHeight As Integer, FaceDepth As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing)
        Dim l1 As New Vertex : l1.VLocation = New Vector3(Location.X, Location.Y, 0)
        DrawBox(l1, FaceWidth, FaceHeight, FaceDepth, Colour, Tilt)
    End Sub


    Sub DrawBox(Location As Vector2, FaceWidth As Integer, FaceHeight As Integer, FaceDepth As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing)
        Dim l1 As New Vertex : l1.VLocation = New Vector3(Location.X, Location.Y, 0)
        DrawBox(l1, FaceWidth, FaceHeight, FaceDepth, Colour, Tilt)
    End Sub


    Sub DrawBox(Location As Vector3, FaceWidth As Integer, FaceHeight As Integer, FaceDepth As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing)
        Dim l1 As New Vertex : l1.VLocation = Location
        DrawBox(l1, FaceWidth, FaceHeight, FaceDepth, Colour, Tilt)
    End Sub


    ''' <summary>
    ''' GetBox returns a box already centred on the origin, so center, the midpoint of vertices 1
    ''' and 6, is the origin. Each triangle is therefore rotated about the box's own centre and then
    ''' moved to Location. Twelve triangles make the six faces.
    ''' </summary>
    Sub DrawBox(Location As Vertex, FaceWidth As Integer, FaceHeight As Integer, FaceDepth As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a 3d cube
        Dim vertexList(7) As Vector3
        Dim p1(11) As Integer
        Dim p2(11) As Integer
        Dim p3(11) As Integer
        GetBox(FaceWidth, FaceHeight, FaceDepth, vertexList, p1, p2, p3)
        Dim vc(2) As Vertex
        Dim center As Vector3 = (vertexList(1) + vertexList(6)) * 0.5!
        For n = 0 To 11 'Draw triangles that make up the box
            vc(0).VLocation = vertexList(p1(n))
            vc(1).VLocation = vertexList(p2(n))
            vc(2).VLocation = vertexList(p3(n))
            ' Tilt <> Nothing compares Tilt with the zero vector.
            If Tilt <> Nothing Then
                RotatePointYPR(vc(0), center, Tilt)
                RotatePointYPR(vc(1), center, Tilt)
                RotatePointYPR(vc(2), center, Tilt)
            End If
            vc(0).VLocation += Location.VLocation
            vc(1).VLocation += Location.VLocation
            vc(2).VLocation += Location.VLocation
            If UseWireFrame = True Then : DrawTriangle(vc, Colour) : Else : DrawFilledTriangle(vc, Colour) : End If
        Next
        Statvalues(11) += 1
    End Sub

    ''' <summary>
    ''' The caller must pass VertexList with at least 8 elements and index arrays with at least 12;
    ''' nothing is resized. Corners are built from the origin to (FaceWidth, FaceHeight, FaceDepth)
    ''' and then shifted back by half of that. A 10 x 10 x 10 box therefore spans -5 to 5 on every
    ''' axis.
    ''' </summary>
    Sub GetBox(FaceWidth As Integer, FaceHeight As Integer, FaceDepth As Integer, ByRef VertexList() As Vector3, ByRef Point1Indexes() As Integer, ByRef Point2Indexes() As Integer, ByRef Point3Indexes() As Integer)
        VertexList(0) = New Vector3(0, 0, 0)
        VertexList(1) = New Vector3(0, 0, FaceDepth)
        VertexList(2) = New Vector3(0, FaceHeight, FaceDepth)
        VertexList(3) = New Vector3(0, FaceHeight, 0)
        VertexList(4) = New Vector3(FaceWidth, 0, FaceDepth)
        VertexList(5) = New Vector3(FaceWidth, 0, 0)
        VertexList(6) = New Vector3(FaceWidth, FaceHeight, 0)
        VertexList(7) = New Vector3(FaceWidth, FaceHeight, FaceDepth)
        Dim center As Vector3 = (VertexList(0) + VertexList(7)) / 2.0!
        For i = 0 To 7  '' Center Box on the location provided
            VertexList(i) -= center
        Next
        'triangle directions chosen to make them visible. Needed for Back face culling if on.
        'Define the Front face of the Box
        Point1Indexes(0) = 0 : Point2Indexes(0) = 5 : Point3Indexes(0) = 3
        Point1Indexes(1) = 6 : Point2Indexes(1) = 3 : Point3Indexes(1) = 5
        'Define the left face of the Box
        Point1Indexes(2) = 1 : Point2Indexes(2) = 0 : Point3Indexes(2) = 2
        Point1Indexes(3) = 2 : Point2Indexes(3) = 0 : Point3Indexes(3) = 3
        'define the back face of the Box
        Point1Indexes(4) = 5 : Point2Indexes(4) = 4 : Point3Indexes(4) = 7
        Point1Indexes(5) = 7 : Point2Indexes(5) = 6 : Point3Indexes(5) = 5
        'define the right face
        Point1Indexes(6) = 6 : Point2Indexes(6) = 7 : Point3Indexes(6) = 3
        Point1Indexes(7) = 7 : Point2Indexes(7) = 2 : Point3Indexes(7) = 3
        'define the bottom face
        Point1Indexes(8) = 0 : Point2Indexes(8) = 4 : Point3Indexes(8) = 5
        Point1Indexes(9) = 4 : Point2Indexes(9) = 0 : Point3Indexes(9) = 1
        'define the top face of the Box
        Point1Indexes(10) = 1 : Point2Indexes(10) = 2 : Point3Indexes(10) = 4
        Point1Indexes(11) = 2 : Point2Indexes(11) = 7 : Point3Indexes(11) = 4
    End Sub

#End Region

#Region "   Sphere   "


    ''' <summary>
    ''' Vector3 form: the Vertex overload builds and sizes the vertex array, and the positions are
    ''' then copied out.
    ''' </summary>
    Sub GetSphere(Sides As Integer, Segments As Integer, Radius As Single, ByRef Vertexlist() As Vector3, ByRef p1() As Integer, ByRef p2() As Integer, ByRef p3() As Integer)
        ReDim p1(0), p2(0), p3(0)
        Dim vl() As Vertex
        'This function gets the vertexlist and the index list.
        GetSphere(Sides, Segments, Radius, vl, p1, p2, p3)
        Array.Resize(Vertexlist, vl.Length)
        For i = 0 To vl.Length - 1 : Vertexlist(i) = vl(i).VLocation : Next
    End Sub


    ''' <summary>
    ''' GetMesh supplies the index lists for a (Sides + 1) x (Segments + 1) grid. The loop then
    ''' overwrites every grid position, so the 8 x 8 cell size never reaches the result. Both
    ''' GetMesh and the loop use index xx + yy * (Sides + 1), so vertices and indexes match. Sides 4
    ''' and Segments 3 give 20 vertices and 24 triangles.
    ''' </summary>
    Sub GetSphere(Sides As Integer, Segments As Integer, Radius As Single, ByRef vl() As Vertex, ByRef p1() As Integer, ByRef p2() As Integer, ByRef p3() As Integer)
        If Sides < 3 Then Sides = 3
        If Segments < 3 Then Segments = 3
        GetMesh(Sides, Segments, 8, 8, vl, p1, p2, p3)

        Dim point As Integer = 0
        Const PI As Single = CSng(Math.PI)
        Dim PI2 As Single = PI * 2
        For yy As Integer = 0 To Segments
            ' The vertical coordinate is Radius * cos v, running from +Radius at row 0 to -Radius
            ' at the last row.
            Dim v As Single = PI * yy / Segments
            ' Row yy sits at angle v = pi * yy / Segments from the top. Y is Radius * cos v and
            ' the ring radius is Radius * sin v, so rows 0 and Segments collapse to the poles.
            Dim sinV As Single = CSng(Math.Sin(v))
            Dim cosV As Single = CSng(Math.Cos(v))
            ' xx runs to Sides inclusive. U = 0 and U = 2 pi give the same point, which closes the
            ' seam with duplicate vertices.
            For xx As Integer = 0 To Sides
                Dim U As Single = PI2 * CSng(xx / Sides)
                vl(point).VLocation.X = sinV * CSng(Math.Cos(U))
                vl(point).VLocation.Y = cosV
                vl(point).VLocation.Z = sinV * CSng(Math.Sin(U))
                ' Unit-sphere point scaled to Radius.
                vl(point).VLocation *= Radius
                point += 1
            Next
        Next
    End Sub


    Sub DrawSphere(x As Single, y As Single, Z As Double, Sides As Integer, Segments As Integer, Radius As Single, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a sphere
        Dim Location As New Vertex : Location.VLocation = New Vector3(x, y, CSng(Z))
        DrawSphere(Location, Sides, Segments, Radius, Colour, Tilt)
    End Sub


    Sub DrawSphere(x As Single, y As Single, Sides As Integer, Segments As Integer, Radius As Single, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a sphere
        Dim Location As New Vertex : Location.VLocation = New Vector3(x, y, 0)
        DrawSphere(Location, Sides, Segments, Radius, Colour, Tilt)
    End Sub


    Sub DrawSphere(x As Integer, y As Integer, z As Integer, Sides As Integer, Segments As Integer, Radius As Single, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a sphere
        Dim Location As New Vertex : Location.VLocation = New Vector3(x, y, z)
        DrawSphere(Location, Sides, Segments, Radius, Colour, Tilt)
    End Sub


    Sub DrawSphere(x As Integer, y As Integer, Sides As Integer, Segments As Integer, Radius As Single, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a sphere
        Dim Location As New Vertex : Location.VLocation = New Vector3(x, y, 0)
        DrawSphere(Location, Sides, Segments, Radius, Colour, Tilt)
    End Sub


    Sub DrawSphere(Location As PointF, Sides As Integer, Segments As Integer, Radius As Single, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a sphere
        Dim Location1 As New Vertex : Location1.VLocation = New Vector3(Location.X, Location.Y, 0)
        DrawSphere(Location1, Sides, Segments, Radius, Colour, Tilt)
    End Sub


    Sub DrawSphere(Location As Point, Sides As Integer, Segments As Integer, Radius As Single, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a sphere
        Dim Location1 As New Vertex : Location1.VLocation = New Vector3(Location.X, Location.Y, 0)
        DrawSphere(Location1, Sides, Segments, Radius, Colour, Tilt)
    End Sub


    Sub DrawSphere(Location As Vector2, Sides As Integer, Segments As Integer, Radius As Single, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a sphere
        Dim Location1 As New Vertex : Location1.VLocation = New Vector3(Location.X, Location.Y, 0)
        DrawSphere(Location1, Sides, Segments, Radius, Colour, Tilt)
    End Sub


    Sub DrawSphere(Location As Vector3, Sides As Integer, Segments As Integer, Radius As Single, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a sphere
        Dim Location1 As New Vertex : Location1.VLocation = Location
        DrawSphere(Location1, Sides, Segments, Radius, Colour, Tilt)
    End Sub


    ''' <summary>
    ''' Tilt rotates every vertex about the origin before translation to Location, so the sphere
    ''' turns about its own centre. Each triangle is copied into vc before drawing, so projection
    ''' leaves the vertex list untouched.
    ''' </summary>
    Sub DrawSphere(Location As Vertex, Sides As Integer, Segments As Integer, Radius As Single, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a sphere
        Dim VertexList() As Vertex : Dim p1(), p2(), p3() As Integer
        Dim vc(2) As Vector3 : GetSphere(Sides, Segments, Radius, VertexList, p1, p2, p3)
        If Tilt <> Nothing Then
            For i = 0 To VertexList.Length - 1
                RotatePointYPR(VertexList(i), Vector3.Zero, Tilt)
            Next
        End If
        For index As Integer = 0 To p1.Length - 1
            vc(0) = VertexList(p1(index)).VLocation + Location.VLocation
            vc(1) = VertexList(p2(index)).VLocation + Location.VLocation
            vc(2) = VertexList(p3(index)).VLocation + Location.VLocation
            If UseWireFrame = False Then DrawFilledTriangle(vc, Colour) Else DrawTriangle(vc, Colour)
        Next
        Statvalues(16) += 1
    End Sub

#End Region

#Region "   Torus   "

    Sub GetTorus(Sides As Integer, Segments As Integer, SegLength As Integer, radius As Single, ByRef VertexList() As Vector3, ByRef Point1Indexes() As Integer, ByRef Point2Indexes() As Integer, ByRef Point3Indexes() As Integer, Optional Tilt As Vector3 = Nothing)
        ReDim Point1Indexes(0), Point2Indexes(0), Point3Indexes(0)
        'This function gets the vertexlist and the index list
        Dim vl() As Vertex : GetTorus(Sides, Segments, SegLength, radius, vl, Point1Indexes, Point2Indexes, Point3Indexes, Tilt)
        Array.Resize(VertexList, vl.Length)
        For i = 0 To vl.Length - 1 : VertexList(i) = vl(i).VLocation : Next
    End Sub


    ''' <summary>
    ''' Takes its indexes from the GetMesh grid, then replaces each position with a point from a
    ''' ring of radius radius. cnt walks the ring; when it reaches Sides, it restarts, and every
    ''' ring point is passed to RotatePointYPR about MoveCenter before the next row is taken. A
    ''' non-zero Tilt then turns the whole vertex list about its centre.
    ''' </summary>
    Sub GetTorus(Sides As Integer, Segments As Integer, SegLength As Single, radius As Single, ByRef VertexList() As Vertex, ByRef Point1Indexes() As Integer, ByRef Point2Indexes() As Integer, ByRef Point3Indexes() As Integer, Optional Tilt As Vector3 = Nothing)
        If Sides < 3 Then Sides = 3
        If Segments < 3 Then Segments = 3
        ' SL is the length of one segment: SegLength 100 with Segments 4 gives 25.
        Dim SL As Single = SegLength / Segments   'Get length and radius for the triangles
        GetMesh(Sides, Segments, 8, 8, VertexList, Point1Indexes, Point2Indexes, Point3Indexes) 'Get the calculations from the Mesh code.
        Dim tempVertexes As New List(Of Vertex)(64)
        Dim temp As Single = ConvDeg2Rad(CSng(360.0001 / Sides))
        Dim tempV As Vertex : tempV.VLocation = New Vector3(0, 0 + radius, 0)
        Dim cnt As Integer = 0
        For angle As Double = temp To 360 - temp Step temp
            RotatePointYPR(tempV, Vector3.Zero, New Vector3(0, 0, temp))
            tempVertexes.Add(tempV)
            cnt += 1
        Next
        ' MoveCenter sits radius + SL along X and is the pivot for each ring step.
        cnt = 0 : temp = ConvDeg2Rad(CSng(360 / SegLength * SL)) : Dim sglen As Single = radius + SL ' Create the Tube's Torus shape
        Dim MoveCenter As Vector3 = New Vector3(sglen, 0, 0)
        For strt = 0 To VertexList.Length - 1
            VertexList(strt) = tempVertexes(cnt)
            If cnt = Sides Then
                cnt = 0
                For i = 0 To tempVertexes.Count - 1
                    ' tempVertexes(i) is a List element, so the same ByRef copy-back rule as in
                    ' DrawShape applies.
                    RotatePointYPR(tempVertexes(i), MoveCenter, New Vector3(temp, 0, 0))
                Next
            Else
                cnt += 1
            End If
        Next
        If Tilt = Nothing = False Then RotateAroundCenter(VertexList, Tilt)
    End Sub


    Sub DrawTorus(x As Single, y As Single, Z As Double, SegLength As Integer, Height As Integer, sides As Integer, segments As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a Torus
        Dim Location As New Vertex : Location.VLocation = New Vector3(x, y, CSng(Z))
        DrawTorus(Location, SegLength, Height, sides, segments, Colour, Tilt)
    End Sub


    Sub DrawTorus(x As Single, y As Single, SegLength As Integer, Height As Integer, sides As Integer, segments As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a Torus
        Dim Location As New Vertex : Location.VLocation = New Vector3(x, y, 0)
        DrawTorus(Location, SegLength, Height, sides, segments, Colour, Tilt)
    End Sub


    Sub DrawTorus(x As Integer, y As Integer, z As Integer, SegLength As Integer, Height As Integer, sides As Integer, segments As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a Torus
        Dim Location As New Vertex : Location.VLocation = New Vector3(x, y, z)
        DrawTorus(Location, SegLength, Height, sides, segments, Colour, Tilt)
    End Sub


    Sub DrawTorus(x As Integer, y As Integer, SegLength As Integer, Height As Integer, sides As Integer, segments As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a Torus
        Dim Location As New Vertex : Location.VLocation = New Vector3(x, y, 0)
        DrawTorus(Location, SegLength, Height, sides, segments, Colour, Tilt)
    End Sub

    Sub DrawTorus(Location As PointF, SegLength As Integer, Height As Integer, sides As Integer, segments As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing)
        Dim Location1 As New Vertex : Location1.VLocation = New Vector3(Location.X, Location.Y, 0)
        DrawTorus(Location1, SegLength, Height, sides, segments, Colour, Tilt)
    End Sub

    Sub DrawTorus(Location As Point, SegLength As Integer, Height As Integer, sides As Integer, segments As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a Torus
        Dim Location1 As New Vertex : Location1.VLocation = New Vector3(Location.X, Location.Y, 0)
        DrawTorus(Location1, SegLength, Height, sides, segments, Colour, Tilt)
    End Sub


    Sub DrawTorus(Location As Vector2, SegLength As Integer, Height As Integer, sides As Integer, segments As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a Torus
        Dim Location1 As New Vertex : Location1.VLocation = New Vector3(Location.X, Location.Y, 0)
        DrawTorus(Location1, SegLength, Height, sides, segments, Colour, Tilt)
    End Sub


    Sub DrawTorus(Location As Vector3, SegLength As Integer, Height As Integer, sides As Integer, segments As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a Torus
        Dim Location1 As New Vertex : Location1.VLocation = Location
        DrawTorus(Location1, SegLength, Height, sides, segments, Colour, Tilt)
    End Sub


    ''' <summary>
    ''' Height is passed to GetTorus as its radius and SegLength as its length. Each triangle is
    ''' copied and translated by Location before drawing.
    ''' </summary>
    Sub DrawTorus(Location As Vertex, SegLength As Integer, Height As Integer, sides As Integer, segments As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a Torus
        Dim vIndex() As Vertex : Dim p1(), p2(), p3() As Integer : GetTorus(sides, segments, SegLength, Height, vIndex, p1, p2, p3, Tilt)
        Dim vc(2) As Vertex
        For n = 0 To p1.Length - 1
            vc(0).VLocation = vIndex(p1(n)).VLocation + Location.VLocation
            vc(1).VLocation = vIndex(p2(n)).VLocation + Location.VLocation
            vc(2).VLocation = vIndex(p3(n)).VLocation + Location.VLocation
            If UseWireFrame = False Then DrawFilledTriangle(vc, Colour) Else DrawTriangle(vc, Colour)
        Next
        Statvalues(15) += 1
    End Sub

#End Region

#Region "   Tube   "


    Sub GetTube(Sides As Integer, Segments As Integer, Length As Integer, radius As Integer, ByRef VertexList() As Vector3, ByRef Point1Indexes() As Integer, ByRef Point2Indexes() As Integer, ByRef Point3Indexes() As Integer, Optional Tilt As Vector3 = Nothing, Optional ClosedEnd As Boolean = False)
        Dim v() As Vertex
        GetTube(Sides, Segments, Length, radius, v, Point1Indexes, Point2Indexes, Point3Indexes, Tilt)
        Array.Resize(VertexList, v.Length)
        For i = 0 To v.Length - 1
            VertexList(i) = v(i).VLocation
        Next
    End Sub


    ''' <summary>
    ''' Index lists come from GetMesh for a (Sides + 1) x (Segments + 1) grid. Its cell sizes are
    ''' discarded because every position is overwritten. The ring is built by rotating a point at
    ''' height radius about the origin, and then rows of Sides + 1 ring points are laid down at
    ''' rising Z.
    ''' </summary>
    Sub GetTube(Sides As Integer, Segments As Integer, Length As Integer, radius As Single, ByRef VertexList() As Vertex, ByRef Point1Indexes() As Integer, ByRef Point2Indexes() As Integer, ByRef Point3Indexes() As Integer, Optional Tilt As Vector3 = Nothing, Optional ClosedEnd As Boolean = False)
        If Sides < 3 Then Sides = 3
        If Segments < 1 Then Segments = 1
        GetMesh(Sides, Segments, Length \ Sides, CInt(radius) \ Segments, VertexList, Point1Indexes, Point2Indexes, Point3Indexes)
        Dim tempVertexes As New List(Of Vertex)
        Dim Center As Vector3 = Vector3.Zero
        Dim temp As Single = ConvDeg2Rad(CSng(360.01 / Sides))
        Dim topEnd As Vertex : topEnd.VLocation = New Vector3(Center.X, Center.Y + radius, Center.Z)
        For angle As Double = 0 To 360 Step temp
            RotatePointYPR(topEnd, Center, New Vector3(0, 0, temp))
            tempVertexes.Add(topEnd)
        Next
        ' inc is Length \ Segments + 1. Length 100 with Segments 4 gives 26, so the rows sit at Z
        ' 0, 26, 52, 78 and 104.
        Dim cnt As Integer = 0 : Dim inc As Single = Length \ Segments + 1 : Dim zpos As Single = 0
        For vIndx = 0 To VertexList.Length - 1
            VertexList(vIndx) = tempVertexes(cnt)
            VertexList(vIndx).VLocation.Z = zpos
            cnt += 1
            ' A row ends after Sides + 1 vertices, matching GetMesh's column count, so ring index
            ' and grid column line up.
            If cnt > Sides Then cnt = 0 : zpos += inc
        Next
        If Tilt <> Nothing Then
            RotateAroundCenter(VertexList, Tilt)
        End If
    End Sub


    Sub DrawTube(x As Single, y As Single, Z As Double, Length As Integer, Height As Integer, Sides As Integer, Segments As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a Cylinder
        Dim Location As New Vertex : Location.VLocation = New Vector3(x, y, CSng(Z))
        DrawTube(Location, Length, Height, Sides, Segments, Colour, Tilt)
    End Sub

    Sub DrawTube(x As Single, y As Single, Length As Integer, Height As Integer, Sides As Integer, Segments As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a Cylinder
        Dim Location As New Vertex : Location.VLocation = New Vector3(x, y, 0)
        DrawTube(Location, Length, Height, Sides, Segments, Colour, Tilt)
    End Sub

    Sub DrawTube(x As Integer, y As Integer, z As Integer, Length As Integer, Height As Integer, Sides As Integer, Segments As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a Cylinder
        Dim Location As New Vertex : Location.VLocation = New Vector3(x, y, z)
        DrawTube(Location, Length, Height, Sides, Segments, Colour, Tilt)
    End Sub

    Sub DrawTube(x As Integer, y As Integer, Length As Integer, Height As Integer, Sides As Integer, Segments As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a Cylinder
        Dim Location As New Vertex : Location.VLocation = New Vector3(x, y, 0)
        DrawTube(Location, Length, Height, Sides, Segments, Colour, Tilt)
    End Sub

    Sub DrawTube(Location As PointF, Length As Integer, Height As Integer, Sides As Integer, Segments As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing)
        Dim Location1 As New Vertex : Location1.VLocation = New Vector3(Location.X, Location.Y, 0)
        DrawTube(Location1, Length, Height, Sides, Segments, Colour, Tilt)
    End Sub

    Sub DrawTube(Location As Point, Length As Integer, Height As Integer, Sides As Integer, Segments As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a Cylinder
        Dim Location1 As New Vertex : Location1.VLocation = New Vector3(Location.X, Location.Y, 0)
        DrawTube(Location1, Length, Height, Sides, Segments, Colour, Tilt)
    End Sub

    Sub DrawTube(Location As Vector2, Length As Integer, Height As Integer, Sides As Integer, Segments As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a Cylinder
        Dim Location1 As New Vertex : Location1.VLocation = New Vector3(Location.X, Location.Y, 0)
        DrawTube(Location1, Length, Height, Sides, Segments, Colour, Tilt)
    End Sub


    Sub DrawTube(Location As Vector3, Length As Integer, Height As Integer, Sides As Integer, Segments As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a Cylinder
        Dim Location1 As New Vertex : Location1.VLocation = Location
        DrawTube(Location1, Length, Height, Sides, Segments, Colour, Tilt)
    End Sub


    ''' <summary>
    ''' Height is the tube radius. Segments is raised to 1 here before GetTube, which also checks
    ''' it.
    ''' </summary>
    Sub DrawTube(Location As Vertex, Length As Integer, Height As Integer, Sides As Integer, Segments As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a Cylinder
        If Segments < 1 Then Segments = 1
        Dim vIndex() As Vertex : Dim p1(), p2(), p3() As Integer : GetTube(Sides, Segments, Length, Height, vIndex, p1, p2, p3, Tilt)
        Dim vc(2) As Vertex

        For n = 0 To p1.Length - 1
            vc(0).VLocation = vIndex(p1(n)).VLocation + Location.VLocation
            vc(1).VLocation = vIndex(p2(n)).VLocation + Location.VLocation
            vc(2).VLocation = vIndex(p3(n)).VLocation + Location.VLocation
            If UseWireFrame = False Then DrawFilledTriangle(vc, Colour) Else DrawTriangle(vc, Colour)
        Next
        Statvalues(14) += 1
    End Sub

#End Region

#Region "   SplineTube   "
    ''' <summary>
    ''' Replaces CntrlPoints with its spline samples, builds a tube with one row per sample, and
    ''' adds sample d2 to every vertex of row d2. The rows keep the Z spacing GetTube gave them on
    ''' top of the sample positions. GetTube is given the sample count minus 1 as its segment count.
    ''' </summary>
    Sub GetSplineTube(CntrlPoints() As Vector3, Sides As Integer, Segments As Integer, radius As Single, ByRef Points() As Vector3, ByRef P1I() As Integer, ByRef P2I() As Integer, ByRef P3I() As Integer)
        CntrlPoints = GetSpline(CntrlPoints, Segments)
        GetTube(Sides, CntrlPoints.Length - 1, 10, CInt(radius), Points, P1I, P2I, P3I)
        Dim d0 As Integer = 0 : Dim d2 As Integer = 0
        Dim cenP As Integer = Points.Length - 1
        For i = 0 To cenP
            Points(i) += CntrlPoints(d2)
            ' d0 counts Sides + 1 vertices per row before d2 moves to the next sample.
            If d0 = Sides Then d0 = 0 : d2 += 1 Else d0 += 1
            If d2 > cenP Then Exit For
        Next
    End Sub

    ''' <summary>
    ''' Segments below 1 becomes 1. Triangles are drawn from copies, so projection does not alter
    ''' Points.
    ''' </summary>
    Sub DrawSplineTube(CntrlPnts() As Vector3, Sides As Integer, Segments As Integer, radius As Single, Colour As Integer)
        If Segments < 1 Then Segments = 1
        Dim Points() As Vector3 : Dim p1(), p2(), p3() As Integer
        GetSplineTube(CntrlPnts, Sides, Segments, radius, Points, p1, p2, p3)
        Dim vc(2) As Vector3
        'Drawing the slpine
        For n = 0 To p1.Length - 1
            vc(0) = Points(p1(n))
            vc(1) = Points(p2(n))
            vc(2) = Points(p3(n))
            If UseWireFrame = False Then DrawFilledTriangle(vc, Colour) Else DrawTriangle(vc, Colour)
        Next
        Statvalues(14) += 1
    End Sub

#End Region

#Region "   Bezier Tube   "
    ''' <summary>
    ''' np receives Segments + 1 Bezier samples, which equals GetTube's row count for Segments, so
    ''' row r is moved to sample r.
    ''' </summary>
    Sub GetBezierTube(StartP As Vector3, EndP As Vector3, CP1 As Vector3, CP2 As Vector3, Sides As Integer, Segments As Integer, radius As Single, ByRef Points() As Vector3, ByRef P1I() As Integer, ByRef P2I() As Integer, ByRef P3I() As Integer)
        Dim np() As Vector3 : ReDim np(Segments) : GetBezier(Segments, StartP, CP1, CP2, EndP, np)
        GetTube(Sides, Segments, 10, CInt(radius), Points, P1I, P2I, P3I)
        Dim cnt As Integer = 0 : Dim cnt2 As Integer = 0
        For i = 0 To Points.Length - 1
            Points(i) += np(cnt2)
            If cnt = Sides Then
                cnt = 0 : cnt2 += 1
            Else
                cnt += 1
            End If
        Next
    End Sub

    Sub DrawBezierTube(StartP As Vector3, EnP As Vector3, CP1 As Vector3, CP2 As Vector3, Sides As Integer, Segments As Integer, radius As Single, Colour As Integer)
        If Segments < 1 Then Segments = 1
        Dim Points() As Vector3 : Dim p1(), p2(), p3() As Integer : GetBezierTube(StartP, EnP, CP1, CP2, Sides, Segments, radius, Points, p1, p2, p3)
        Dim vc(2) As Vector3
        For n = 0 To p1.Length - 1
            vc(0) = Points(p1(n))
            vc(1) = Points(p2(n))
            vc(2) = Points(p3(n))
            If UseWireFrame = False Then DrawFilledTriangle(vc, Colour) Else DrawTriangle(vc, Colour)
        Next
        Statvalues(14) += 1
    End Sub

#End Region

#Region "   Curved Tube  "
    ''' <summary>
    ''' Quadratic-curve version with the same pairing of rows to samples.
    ''' </summary>
    Sub GetCurvedTube(StartP As Vector3, EndP As Vector3, CP1 As Vector3, Sides As Integer, Segments As Integer, radius As Single, ByRef Points() As Vector3, ByRef P1I() As Integer, ByRef P2I() As Integer, ByRef P3I() As Integer)
        Dim np() As Vector3 : ReDim np(Segments) : GetCurve(Segments, StartP, CP1, EndP, np)
        GetTube(Sides, Segments, 10, CInt(radius), Points, P1I, P2I, P3I)
        Dim cnt As Integer = 0 : Dim cnt2 As Integer = 0
        For i = 0 To Points.Length - 1
            Points(i) += np(cnt2)
            If cnt = Sides Then
                cnt = 0 : cnt2 += 1
            Else
                cnt += 1
            End If
        Next
    End Sub


    Sub DrawCurvedTube(StartP As Vector3, EnP As Vector3, CP1 As Vector3, Sides As Integer, Segments As Integer, radius As Single, Colour As Integer)
        If Segments < 1 Then Segments = 1
        Dim Points() As Vector3 : Dim p1(), p2(), p3() As Integer : GetCurvedTube(StartP, EnP, CP1, Sides, Segments, radius, Points, p1, p2, p3)
        Dim vc(2) As Vector3
        For n = 0 To p1.Length - 1
            vc(0) = Points(p1(n))
            vc(1) = Points(p2(n))
            vc(2) = Points(p3(n))
            If UseWireFrame = False Then DrawFilledTriangle(vc, Colour) Else DrawTriangle(vc, Colour)
        Next
        Statvalues(14) += 1
    End Sub

#End Region

#Region "   Path Tube  "

    ''' <summary>
    ''' One row per control point: GetTube gets ControlPoints.Length - 1 segments, and row d2 is
    ''' moved to control point d2.
    ''' </summary>
    Sub GetPathTube(CntrolPoints() As Vector3, Sides As Integer, radius As Single, ByRef Points() As Vector3, ByRef P1I() As Integer, ByRef P2I() As Integer, ByRef P3I() As Integer)
        GetTube(Sides, CntrolPoints.Length - 1, 10, CInt(radius), Points, P1I, P2I, P3I)
        Dim d0 As Integer = 0 : Dim d2 As Integer = 0
        For i = 0 To Points.Length - 1
            Points(i) += CntrolPoints(d2)
            If d0 = Sides Then
                d0 = 0 : d2 += 1
            Else
                d0 += 1
            End If
        Next
    End Sub


    Sub DrawPathTube(ControlPoints() As Vector3, Sides As Integer, radius As Single, Colour As Integer)
        Dim Points() As Vector3 : Dim p1(), p2(), p3() As Integer
        GetPathTube(ControlPoints, Sides, radius, Points, p1, p2, p3)
        Dim vc(2) As Vector3
        For n = 0 To p1.Length - 1
            vc(0) = Points(p1(n))
            vc(1) = Points(p2(n))
            vc(2) = Points(p3(n))
            If UseWireFrame = False Then DrawFilledTriangle(vc, Colour) Else DrawTriangle(vc, Colour)
        Next
        Statvalues(14) += 1
    End Sub

#End Region
#Region "   Cone   "

    Sub DrawCone(x As Single, y As Single, Z As Double, BaseShape As Integer, Radius As Single, Height As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a pyramid
        Dim Location As New Vertex : Location.VLocation = New Vector3(x, y, CSng(Z))
        DrawCone(Location, BaseShape, Radius, Height, Colour, Tilt)
    End Sub

    Sub DrawCone(x As Single, y As Single, BaseShape As Integer, Radius As Single, Height As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a pyramid
        Dim Location As New Vertex : Location.VLocation = New Vector3(x, y, 0)
        DrawCone(Location, BaseShape, Radius, Height, Colour, Tilt)
    End Sub

    Sub DrawCone(x As Integer, y As Integer, z As Integer, BaseShape As Integer, Radius As Single, Height As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a pyramid
        Dim Location As New Vertex : Location.VLocation = New Vector3(x, y, z)
        DrawCone(Location, BaseShape, Radius, Height, Colour, Tilt)
    End Sub

    Sub DrawCone(x As Integer, y As Integer, BaseShape As Integer, Radius As Single, Height As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a pyramid
        Dim Location As New Vertex : Location.VLocation = New Vector3(x, y, 0)
        DrawCone(Location, BaseShape, Radius, Height, Colour, Tilt)
    End Sub


    Sub DrawCone(Location As PointF, BaseShape As Integer, Radius As Single, Height As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing)
        Dim Location1 As New Vertex : Location1.VLocation = New Vector3(Location.X, Location.Y, 0)
        DrawCone(Location1, BaseShape, Radius, Height, Colour, Tilt)
    End Sub

    Sub DrawCone(Location As Point, BaseShape As Integer, Radius As Single, Height As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a pyramid
        Dim Location1 As New Vertex : Location1.VLocation = New Vector3(Location.X, Location.Y, 0)
        DrawCone(Location1, BaseShape, Radius, Height, Colour, Tilt)
    End Sub

    Sub DrawCone(Location As Vector2, BaseShape As Integer, Radius As Single, Height As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a pyramid
        Dim Location1 As New Vertex : Location1.VLocation = New Vector3(Location.X, Location.Y, 0)
        DrawCone(Location1, BaseShape, Radius, Height, Colour, Tilt)
    End Sub

    Sub DrawCone(Location As Vector3, BaseShape As Integer, Radius As Single, Height As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a pyramid
        Dim Location1 As New Vertex : Location1.VLocation = Location
        DrawCone(Location1, BaseShape, Radius, Height, Colour, Tilt)
    End Sub

    ''' <summary>
    ''' GetCone fills 2 * BaseShape triangles into index arrays of length 2 * (BaseShape + 3), which
    ''' leaves six zero entries at the end. The loop bound p1.Length - 7 stops at the last filled
    ''' triangle. BaseShape 4 gives arrays of length 14 and n from 0 to 7.
    ''' </summary>
    Sub DrawCone(Location As Vertex, BaseShape As Integer, Radius As Single, Height As Integer, Colour As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a pyramid
        Dim VertexList() As Vertex : Dim p1(), p2(), p3() As Integer
        GetCone(BaseShape, Radius, Height, VertexList, p1, p2, p3)
        Dim vc(2) As Vertex
        For n = 0 To p1.Length - 7   'Minus 7 to make the code easier to manage and renders properly
            vc(0) = VertexList(p1(n))
            vc(1) = VertexList(p2(n))
            vc(2) = VertexList(p3(n))
            If Tilt <> Nothing Then
                ' The tilt pivot is halfway between vertex 0, the hub of the base fan, and the
                ' last vertex, the apex.
                Dim center As Vector3 = (VertexList(0).VLocation + VertexList(VertexList.Length - 1).VLocation) * 0.5!
                RotateTriangle(vc, center, Tilt)
            End If
            vc(0).VLocation += Location.VLocation
            vc(1).VLocation += Location.VLocation
            vc(2).VLocation += Location.VLocation
            If UseWireFrame = False Then DrawFilledTriangle(vc, Colour) Else DrawTriangle(vc, Colour)
        Next
        Statvalues(13) += 1
    End Sub

    ''' <summary>
    ''' Copies positions into VertexList without resizing it, so the caller must pass at least the
    ''' larger of BaseShape and 3, plus 3 elements.
    ''' </summary>
    Sub GetCone(BaseShape As Integer, Radius As Single, Height As Integer, ByRef VertexList() As Vector3, ByRef Point1Indexes() As Integer, ByRef Point2Indexes() As Integer, ByRef Point3Indexes() As Integer, Optional Tilt As Vector3 = Nothing)
        Dim VL() As Vertex : Dim P1() As Integer : Dim P2() As Integer : Dim P3() As Integer
        GetCone(BaseShape, Radius, Height, VL, P1, P2, P3, Tilt)
        For i = 0 To VL.Length - 1 : VertexList(i) = VL(i).VLocation : Next
        Point1Indexes = P1
        Point2Indexes = P2
        Point3Indexes = P3
    End Sub

    ''' <summary>
    ''' Vertex 0 is (Radius, 0, 0). At each angle the loop passes the origin, that point and the Y
    ''' axis to RotatePointAxis and keeps the result as the next rim vertex; angle 0 leaves it at
    ''' the origin. A further origin vertex closes the rim, and the apex sits Height above vertex 0,
    ''' giving BaseShape + 3 vertices in all.
    ''' </summary>
    Sub GetCone(BaseShape As Integer, Radius As Single, Height As Integer, ByRef VertexList() As Vertex, ByRef Point1Indexes() As Integer, ByRef Point2Indexes() As Integer, ByRef Point3Indexes() As Integer, Optional Tilt As Vector3 = Nothing) 'Draws a pyramid
        If BaseShape < 3 Then BaseShape = 3
        ' A negative radius becomes a tiny positive one; zero is kept as it is.
        If Radius < 0 Then Radius = 0.00001
        Dim Increment As Single = CSng(360 / BaseShape)
        Dim tempvertexes As New List(Of Vertex) : Dim TempV As Vertex = Nothing
        TempV.VLocation = New Vector3(Radius, 0, 0) : tempvertexes.Add(TempV)
        Dim P3 As Vector3 = Nothing
        For angle As Single = 0 To 360 - Increment Step Increment
            Dim P1 As Vector3 = Vector3.Zero : P3 = tempvertexes(0).VLocation
            Dim P2 As New Vector3(0, 1, 0)
            RotatePointAxis(P1, P3, P2, ConvDeg2Rad(angle)) : TempV.VLocation = P1
            tempvertexes.Add(TempV)
        Next
        TempV.VLocation = Vector3.Zero : tempvertexes.Add(TempV)
        P3 = tempvertexes(0).VLocation : P3.Y += Height : TempV.VLocation = P3 : tempvertexes.Add(TempV)
        ' Subtracting midpoint moves vertex 0 to (0, -Height \ 3, 0), using integer division.
        ' Height 30 puts the base at Y -10 and the apex at Y 20.
        Dim midpoint As New Vector3(Radius, Height \ 3, 0) 'Offset the shape to center the model on the location point
        Array.Resize(Point1Indexes, tempvertexes.Count * 2)
        Array.Resize(Point2Indexes, tempvertexes.Count * 2)
        Array.Resize(Point3Indexes, tempvertexes.Count * 2)
        Dim cnt As Integer = 0
        ' For each rim edge (tp - 1, tp), one base triangle fans from vertex 0 and one side
        ' triangle fans from the apex, wound in opposite orders. tp runs from 2 to BaseShape + 1,
        ' and index BaseShape + 1 is the closing origin vertex, which completes the rim.
        For tp = 2 To tempvertexes.Count - 2
            Point1Indexes(cnt) = 0
            Point2Indexes(cnt) = (tp - 1)
            Point3Indexes(cnt) = tp
            cnt += 1 'Back Face = 2 triangles
            Point1Indexes(cnt) = (tempvertexes.Count - 1)
            Point2Indexes(cnt) = tp
            Point3Indexes(cnt) = (tp - 1)
            cnt += 1
        Next
        VertexList = tempvertexes.ToArray()
        For i = 0 To VertexList.Length - 1            'Offset the shape
            VertexList(i).VLocation -= midpoint
        Next
        If Tilt <> Nothing Then
            Dim center As Vector3 = (VertexList(0).VLocation + VertexList(VertexList.Length - 1).VLocation) * 0.5!
            RotatePoints(VertexList, center, Tilt)
        End If
    End Sub

#End Region
#Region "   Mesh   "
    Sub DrawMesh(x As Single, y As Single, Z As Double, width As Integer, Height As Integer, Colour As Integer, Optional CellsX As Integer = 2, Optional CellsY As Integer = 2, Optional Tilt As Vector3 = Nothing, Optional Rp As Vector3 = Nothing)
        Dim Location As New Vertex : Location.VLocation = New Vector3(x, y, CSng(Z))
        DrawMesh(Location, width, Height, Colour, CellsX, CellsY, Tilt, Rp)
    End Sub

    Sub DrawMesh(x As Single, y As Single, width As Integer, Height As Integer, Colour As Integer, Optional CellsX As Integer = 2, Optional CellsY As Integer = 2, Optional Tilt As Vector3 = Nothing, Optional Rp As Vector3 = Nothing)
        Dim Location As New Vertex : Location.VLocation = New Vector3(x, y, 0)
        DrawMesh(Location, width, Height, Colour, CellsX, CellsY, Tilt, Rp)
    End Sub

    Sub DrawMesh(x As Integer, y As Integer, z As Integer, width As Integer, Height As Integer, Colour As Integer, Optional CellsX As Integer = 2, Optional CellsY As Integer = 2, Optional Tilt As Vector3 = Nothing, Optional Rp As Vector3 = Nothing)
        Dim Location As New Vertex : Location.VLocation = New Vector3(x, y, z)
        DrawMesh(Location, width, Height, Colour, CellsX, CellsY, Tilt, Rp)
    End Sub

    Sub DrawMesh(x As Integer, y As Integer, width As Integer, Height As Integer, Colour As Integer, Optional CellsX As Integer = 2, Optional CellsY As Integer = 2, Optional Tilt As Vector3 = Nothing, Optional Rp As Vector3 = Nothing)
        Dim Location As New Vertex : Location.VLocation = New Vector3(x, y, 0)
        DrawMesh(Location, width, Height, Colour, CellsX, CellsY, Tilt, Rp)
    End Sub

    Sub DrawMesh(Location As PointF, width As Integer, Height As Integer, Colour As Integer, Optional CellsX As Integer = 2, Optional CellsY As Integer = 2, Optional Tilt As Vector3 = Nothing, Optional Rp As Vector3 = Nothing)
        Dim Location1 As New Vertex : Location1.VLocation = New Vector3(Location.X, Location.Y, 0)
        DrawMesh(Location1, width, Height, Colour, CellsX, CellsY, Tilt, Rp)
    End Sub

    Sub DrawMesh(Location As Point, width As Integer, Height As Integer, Colour As Integer, Optional CellsX As Integer = 2, Optional CellsY As Integer = 2, Optional Tilt As Vector3 = Nothing, Optional Rp As Vector3 = Nothing)
        Dim Location1 As New Vertex : Location1.VLocation = New Vector3(Location.X, Location.Y, 0)
        DrawMesh(Location1, width, Height, Colour, CellsX, CellsY, Tilt, Rp)
    End Sub

    Sub DrawMesh(Location As Vector2, width As Integer, Height As Integer, Colour As Integer, Optional CellsX As Integer = 2, Optional CellsY As Integer = 2, Optional Tilt As Vector3 = Nothing, Optional Rp As Vector3 = Nothing)
        Dim Location1 As New Vertex : Location1.VLocation = New Vector3(Location.X, Location.Y, 0)
        DrawMesh(Location1, width, Height, Colour, CellsX, CellsY, Tilt, Rp)
    End Sub


    Sub DrawMesh(Location As Vector3, width As Integer, Height As Integer, Colour As Integer, Optional CellsX As Integer = 2, Optional CellsY As Integer = 2, Optional Tilt As Vector3 = Nothing, Optional Rp As Vector3 = Nothing)
        Dim Location1 As New Vertex : Location1.VLocation = Location
        DrawMesh(Location1, width, Height, Colour, CellsX, CellsY, Tilt, Rp)
    End Sub

    ''' <summary>
    ''' width and Height are totals split into whole cells by integer division: width 100 over 3
    ''' cells gives 33, so the mesh spans 99. The grid is moved to Location before any rotation, so
    ''' a non-zero Rp is a pivot in the same coordinates as Location. A zero Rp turns the grid about
    ''' its own centre.
    ''' </summary>
    Sub DrawMesh(Location As Vertex, width As Integer, Height As Integer, Colour As Integer, Optional CellsX As Integer = 2, Optional CellsY As Integer = 2, Optional Tilt As Vector3 = Nothing, Optional Rp As Vector3 = Nothing)
        If CellsX < 1 Then CellsX = 1
        If CellsY < 1 Then CellsY = 1
        width \= CellsX : Height \= CellsY : Dim temp1() As Vertex : Dim p1(), p2(), p3() As Integer
        Dim vc(2) As Vertex : GetMesh(CellsX, CellsY, width, Height, temp1, p1, p2, p3)
        For n = 0 To temp1.Length - 1
            temp1(n).VLocation += Location.VLocation
        Next
        If Tilt <> Vector3.Zero Then
            If Rp = Vector3.Zero Then RotateAroundCenter(temp1, Tilt) Else RotatePoints(temp1, Rp, Tilt)
        End If
        For n = 0 To p1.Length - 1
            vc(0) = temp1(p1(n))
            vc(1) = temp1(p2(n))
            vc(2) = temp1(p3(n))
            If UseWireFrame = False Then DrawFilledTriangle(vc, Colour) Else DrawTriangle(vc, Colour)
        Next
        Statvalues(12) += 1
    End Sub

    ''' <summary>
    ''' Vertex wrapper around the Vector3 overload that copies each position into VLocation.
    ''' </summary>
    Sub GetMesh(CellsX As Integer, CellsY As Integer, CellWidth As Integer, CellHeight As Integer, ByRef VertexList() As Vertex, ByRef Point1Indexes() As Integer, ByRef Point2Indexes() As Integer, ByRef Point3Indexes() As Integer, Optional Tilt As Vector3 = Nothing, Optional Extra As Integer = 0)
        Dim v() As Vector3
        GetMesh(CellsX, CellsY, CellWidth, CellHeight, v, Point1Indexes, Point2Indexes, Point3Indexes, Tilt)
        Array.Resize(VertexList, v.Length)
        For i = 0 To v.Length - 1
            VertexList(i).VLocation = v(i)
        Next
    End Sub

    ''' <summary>
    ''' CellsX and CellsY count cells; adding 1 turns them into vertex columns and rows. Vertices
    ''' are laid out row-major from the origin at CellWidth and CellHeight spacing with Z 0. Each
    ''' cell becomes two triangles, (T, T + CellsX, T + 1) and (T + CellsX, T + CellsX + 1, T + 1),
    ''' where CellsX is now the column count. Two cells across and one down give 6 vertices and 4
    ''' triangles, the first cell being (0, 3, 1) and (3, 4, 1).
    ''' </summary>
    Sub GetMesh(CellsX As Integer, CellsY As Integer, CellWidth As Integer, CellHeight As Integer, ByRef PointsList() As Vector3, ByRef Point1Indexes() As Integer, ByRef Point2Indexes() As Integer, ByRef Point3Indexes() As Integer, Optional Tilt As Vector3 = Nothing)
        CellsX += 1 : CellsY += 1
        ReDim PointsList(CellsX * CellsY - 1)
        'Triangles: There are 2 Triangles per Square on the grid. = Pnts.Length * 2
        Dim Bound As Integer = ((CellsX - 1) * (CellsY - 1) * 2) - 1 'the number of traingle indices in the array
        ReDim Point1Indexes(Bound), Point2Indexes(Bound), Point3Indexes(Bound)

        Dim Cnt As Integer = 0
        For yy As Integer = 0 To CellsY - 1
            For xx As Integer = 0 To CellsX - 1
                PointsList(Cnt) = New Vector3(xx * CellWidth, yy * CellHeight, 0) : Cnt += 1
            Next
        Next
        Cnt = 0
        For yy As Integer = 0 To CellsY - 2
            For xx As Integer = 0 To CellsX - 2
                Dim Target As Integer = xx + (yy * CellsX)
                Point1Indexes(Cnt) = Target
                Point2Indexes(Cnt) = Target + CellsX
                Point3Indexes(Cnt) = Target + 1
                Cnt += 1
                Point2Indexes(Cnt) = Target + CellsX + 1
                Point1Indexes(Cnt) = Target + CellsX
                Point3Indexes(Cnt) = Target + 1
                Cnt += 1
            Next
        Next
        'Rotate the points as required
        If Tilt = Nothing = False Then RotateAroundCenter(PointsList, Tilt)
    End Sub
#End Region

#Region "   Light and Colour   "

    ''' <summary>
    ''' Both overloads use MaterialList(MaterialCurrent). With no material at that index the call
    ''' throws, so UseLight needs at least one material first.
    ''' </summary>
    Function Lighting(ByRef Vert As Vertex, ByRef norm As Vector3) As Integer
        Return PhongLight(Vert.VLocation, norm, MaterialList(MaterialCurrent))
    End Function

    Function Lighting(ByRef Vec As Vector3, ByRef norm As Vector3) As Integer
        Return PhongLight(Vec, norm, MaterialList(MaterialCurrent))
    End Function

    ''' <summary>
    ''' Sums the contributions of every enabled light, clamps each channel to 0..1, and packs the
    ''' result with RGB using the current Alpha. With no enabled light the result is black. Type 0
    ''' lights are divided by constant + linear * d + quadratic * d^2; any other type is not
    ''' attenuated.
    ''' </summary>
    Function PhongLight(trianglePos As Vector3, normal As Vector3, material As Material) As Integer
        Dim Colour As Vector3
        For Each Light As Light In lightList
            If Light.TurnedON = True Then  ' Calculate the color for each light
                Dim ambient As Vector3 = material.Ambient
                Dim diffuse As Vector3 = material.Diffuse
                Dim specular As Vector3 = material.Specular
                Dim shininess As Single = material.Shininess
                If Light.Type = 0 Then
                    ' Calculate the direction from the triangle to the light source
                    Dim lightDir As Vector3 = Vector3.Normalize(Light.Position - trianglePos)
                    ' Calculate the diffuse component
                    Dim diffuseFactor As Single = Vector3.Dot(normal, lightDir)
                    ' Faces turned away from the light get no diffuse term.
                    diffuseFactor = Math.Max(diffuseFactor, 0.0F)
                    ' Calculate the specular component
                    Dim reflectDir As Vector3 = Vector3.Reflect(-lightDir, normal)
                    ' The specular term uses the angle between the light's mirrored direction and
                    ' the direction to the camera. Math.Pow with shininess 0 returns 1 even for a
                    ' zero factor, which gives full specular on every face.
                    Dim viewDir As Vector3 = Vector3.Normalize(CameraPos - trianglePos)
                    Dim specularFactor As Single = Vector3.Dot(reflectDir, viewDir)
                    specularFactor = Math.Max(specularFactor, 0.0F)
                    specularFactor = CSng(Math.Pow(specularFactor, shininess))
                    ' Calculate attenuation factor based on distance
                    Dim distance As Single = Vector3.Distance(Light.Position, trianglePos)
                    ' With the default 0.000001 terms and a light 100 units away, the divisor is
                    ' about 0.0101. Attenuation is then about 99, so the colour usually clamps to
                    ' full.
                    Dim attenuation As Single = 1.0F / (Light.ConstantAttenuation + Light.LinearAttenuation * distance + Light.QuadraticAttenuation * distance * distance)
                    ' Combine lighting components and apply attenuation
                    Dim ambientComponent As Vector3 = ambient * Light.Ambient
                    Dim diffuseComponent As Vector3 = diffuse * Light.Diffuse * diffuseFactor
                    Dim specularComponent As Vector3 = specular * Light.Specular * specularFactor
                    ' Attenuation scales the ambient part too, so a distant type 0 light also dims
                    ' its ambient share.
                    Colour += attenuation * (ambientComponent + diffuseComponent + specularComponent)
                Else
                    ' Calculate the direction from the triangle to the light source
                    Dim lightDir As Vector3 = Vector3.Normalize(Light.Position - trianglePos)
                    ' Calculate the diffuse component
                    Dim diffuseFactor As Single = Vector3.Dot(normal, lightDir)
                    diffuseFactor = Math.Max(diffuseFactor, 0.0F)
                    ' Calculate the specular component
                    Dim reflectDir As Vector3 = Vector3.Reflect(-lightDir, normal)
                    Dim viewDir As Vector3 = Vector3.Normalize(CameraPos - trianglePos)
                    Dim specularFactor As Single = Vector3.Dot(reflectDir, viewDir)
                    specularFactor = Math.Max(specularFactor, 0.0F)
                    specularFactor = CSng(Math.Pow(specularFactor, shininess))
                    ' Combine lighting components
                    Dim ambientComponent As Vector3 = ambient * Light.Ambient
                    Dim diffuseComponent As Vector3 = diffuse * Light.Diffuse * diffuseFactor
                    Dim specularComponent As Vector3 = specular * Light.Specular * specularFactor
                    Colour += ambientComponent + diffuseComponent + specularComponent
                End If
            End If
        Next
        ' Blend the colors from all light sources
        Colour = Vector3.Clamp(Colour, Vector3.Zero, Vector3.One)
        ' Each channel is scaled to 0..255 with CInt rounding.
        Return RGB(CInt(Colour.X * 255), CInt(Colour.Y * 255), CInt(Colour.Z * 255))
    End Function

    ''' <summary>
    ''' Same per-light sum as the unattenuated branch of PhongLight, applied to every enabled light
    ''' regardless of Type.
    ''' </summary>
    Function PhongDirectionallight(trianglePos As Vector3, normal As Vector3, material As Material) As Integer
        Dim ColorOut As Vector3
        For Each Light As Light In lightList
            If Light.TurnedON = True Then  ' Calculate the color for each light
                Dim ambient As Vector3 = material.Ambient
                Dim diffuse As Vector3 = material.Diffuse
                Dim specular As Vector3 = material.Specular
                Dim shininess As Single = material.Shininess
                ' Calculate the direction from the triangle to the light source
                Dim lightDir As Vector3 = Vector3.Normalize(Light.Position - trianglePos)
                ' Calculate the diffuse component
                Dim diffuseFactor As Single = Vector3.Dot(normal, lightDir)
                diffuseFactor = Math.Max(diffuseFactor, 0.0F)
                ' Calculate the specular component
                Dim reflectDir As Vector3 = Vector3.Reflect(-lightDir, normal)
                Dim viewDir As Vector3 = Vector3.Normalize(CameraPos - trianglePos)
                Dim specularFactor As Single = Vector3.Dot(reflectDir, viewDir)
                specularFactor = Math.Max(specularFactor, 0.0F)
                specularFactor = CSng(Math.Pow(specularFactor, shininess))
                ' Combine lighting components
                Dim ambientComponent As Vector3 = ambient * Light.Ambient
                Dim diffuseComponent As Vector3 = diffuse * Light.Diffuse * diffuseFactor
                Dim specularComponent As Vector3 = specular * Light.Specular * specularFactor
                ColorOut += ambientComponent + diffuseComponent + specularComponent
            End If
        Next
        ' Blend the colors from all light sources
        ColorOut = Vector3.Clamp(ColorOut, Vector3.Zero, Vector3.One)
        Return RGB(CInt(ColorOut.X * 255), CInt(ColorOut.Y * 255), CInt(ColorOut.Z * 255))
    End Function

#End Region

#Region "   World Camera   "


    ''' <summary>
    ''' Angles are in radians and go straight into the rotation matrices.
    ''' </summary>
    Sub SetCamPitch(ByRef Pitch As Single)
        CameraPitch = Pitch
        SetCamera()
    End Sub


    Sub SetCamYaw(ByRef Yaw As Single)
        CameraYaw = Yaw
        SetCamera()
    End Sub


    Sub SetCamRoll(ByRef Roll As Single)
        CameraRoll = Roll
        SetCamera()
    End Sub


    ''' <summary>
    ''' FOV is in radians and must stay strictly between 0 and pi, or the projection throws.
    ''' </summary>
    Sub SetCamFov(ByRef FOV As Single)
        CameraFOV = FOV
        SetCamera()
    End Sub


    ''' <summary>
    ''' Must be called after any change to CameraPos, CameraPitch, CameraYaw, CameraRoll,
    ''' CameraFOV, ClipDistNear or ClipDistFar. These are public fields, and assigning them directly
    ''' leaves the cached matrices stale. The Set* methods call this themselves.
    ''' </summary>
    Sub SetCamera() 'Sets the camera FOV and aspect ratio for the scene.
        ' In System.Numerics row-vector order, Rz * Rx * Ry applies roll about the forward axis
        ' first, then pitch, then yaw.
        CamRotationMatrix = Matrix4x4.CreateRotationZ(CameraRoll) * Matrix4x4.CreateRotationX(CameraPitch) * Matrix4x4.CreateRotationY(CameraYaw)
        ' Forward and Right are the camera's local +Z and +X turned by the rotation.
        CameraForward = Vector3.Transform(Vector3.UnitZ, CamRotationMatrix)
        CameraRight = Vector3.Transform(Vector3.UnitX, CamRotationMatrix)
        ' With zero roll, pitch and yaw, Right is (1,0,0) and Forward is (0,0,1), so this cross
        ' product is (0,-1,0).
        CameraUp = Vector3.Cross(CameraRight, CameraForward)
        ' The target is one unit ahead, since CreateLookAt needs only the direction.
        CameraTarget = CameraPos + CameraForward
        ViewMatrix = Matrix4x4.CreateLookAt(CameraPos, CameraTarget, CameraUp)
        ' The aspect is the Double ratio ImageWidth / ImageHeight; 800 x 600 gives 1.333.
        ProjectionMatrix = Matrix4x4.CreatePerspectiveFieldOfView(CameraFOV, (ImageWidth / ImageHeight), ClipDistNear, ClipDistFar)
        ' In row-vector order, a point is transformed by the view first and then by the
        ' projection.
        ViewProjectionMatrix = Matrix4x4.Multiply(ViewMatrix, ProjectionMatrix)
    End Sub

    ''' <summary>
    ''' Projects in place; the returned array is the same one that was passed in.
    ''' </summary>
    Function World2Screen(ByRef WorldPoints() As Vertex, ByRef clip As Boolean) As Vertex()
        For i As Integer = 0 To WorldPoints.Length - 1
            WorldPoints(i).VLocation = World2Screen(WorldPoints(i).VLocation, clip)
        Next
        Return WorldPoints
    End Function

    Function World2Screen(ByRef WorldPoint As Vertex, ByRef clip As Boolean) As Vertex
        WorldPoint.VLocation = World2Screen(WorldPoint.VLocation, clip)
        Return WorldPoint
    End Function

    ''' <summary>
    ''' clip is only ever set to True, so it accumulates across points: one clipped point marks the
    ''' whole batch.
    ''' </summary>
    Function World2Screen(ByRef WorldPoints() As Vector3, ByRef clip As Boolean) As Vector3()
        For i As Integer = 0 To WorldPoints.Length - 1
            WorldPoints(i) = World2Screen(WorldPoints(i), clip)
        Next
        Return WorldPoints
    End Function

    ''' <summary>
    ''' Returns screen X and Y with Y pointing down, plus the clip-space Z before the divide, which
    ''' callers use as depth. NDC (0, 0) lands at (400, 300) on an 800 x 600 image. The caller must
    ''' set clip to False beforehand, because this method never clears it.
    ''' </summary>
    Function World2Screen(ByRef Worldpoint As Vector3, ByRef clip As Boolean) As Vector3
        Dim projectedPosition As Vector4 = Vector4.Transform(New Vector4(Worldpoint, 1.0F), ViewProjectionMatrix)
        ' Clipping
        If projectedPosition.Z < -projectedPosition.W + ClipDistNear OrElse projectedPosition.Z > projectedPosition.W Then
            ' A clipped point returns Vector3.Zero, so callers must check clip rather than the
            ' returned value.
            clip = True : Return Nothing
        End If
        ' Perspective divide get screen deviders
        Dim finp As New Vector3(projectedPosition.X / projectedPosition.W, projectedPosition.Y / projectedPosition.W, projectedPosition.Z / projectedPosition.W)
        If finp.Z > ClipDistNear Then clip = True
        ' Convert to screen coordinates
        Return New Vector3((finp.X + 1.0F) * 0.5F * ImageWidth, (1.0F - finp.Y) * 0.5F * ImageHeight, projectedPosition.Z)
    End Function

#End Region

    ''' <summary>
    ''' Plain data holder. PhongLight applies distance attenuation when Type is 0 and none for any
    ''' other value.
    ''' </summary>
    Public Class Light
        Public Type As Integer
        Public TurnedON As Boolean
        Public Position As Vector3
        Public Ambient As Vector3 ' Ambient color of the light
        Public Diffuse As Vector3 ' Diffuse color of the light
        Public Specular As Vector3 ' Specular color of the light
        Public ConstantAttenuation As Single ' Constant attenuation factor for the light
        Public LinearAttenuation As Single ' Linear attenuation factor for the light
        Public QuadraticAttenuation As Single ' Quadratic attenuation factor for the light
    End Class


    ''' <summary>
    ''' Colour factors of 0..1 per channel; Shininess is the specular exponent.
    ''' </summary>
    Public Class Material
        Public Ambient As Vector3
        Public Diffuse As Vector3
        Public Specular As Vector3
        Public Shininess As Integer
    End Class

End Class
