' Runs a full-screen animated screen saver: a grid of points laid out as a flat mesh, torus or
' sphere is pushed around by simplex noise, and a chosen 3D primitive is drawn at each point
' through a Tools canvas lit by two coloured lights. Load reads the command line to choose between
' running the saver and showing the settings form, then SetDisplay builds the point grid from
' Form2's controls. Timer1 renders each frame and spins the grid. Timer2 and Timer4 pick new
' random targets for material colours, light colours and light positions, and Timer3 moves the
' live values one small step toward those targets per tick, so colours and lights drift instead of
' jumping. In saver mode, a key press, a click or a mouse jump of more than 25 pixels ends the
' process.
Imports SimplexNoise
Imports System.Numerics
Imports FastDraw

Public Class Form1
    ''' <summary>
    ''' Owns the working image buffer, the lights, the material list and every draw call. All
    ''' rendering and lighting state lives here rather than in this form.
    ''' </summary>
    Dim Canvas As Tools
    Dim rng As New Random
    Dim bmp As Bitmap
    ''' <summary>
    ''' Base position of each drawn shape. SetDisplay fills it once per layout, and when Gshape is
    ''' above 0, Timer1 rotates it in place after every frame.
    ''' </summary>
    Dim grid() As Vector3
    ''' <summary>
    ''' Animation clock that Timer1 advances by Form2.HScrollBar3 each tick. Through perlin.X it
    ''' scrolls the noise sideways; for example count 500 with sizer 20 gives an offset of 100.
    ''' </summary>
    Dim count As Integer = 1
    ''' <summary>
    ''' Shape size derived from the size trackbar, inverted so that a larger trackbar value gives a
    ''' smaller box. The trackbar value itself sets the grid spacing.
    ''' </summary>
    Dim boxwidth As Integer
    ''' <summary>
    ''' Target material ambient colour (0 to 1 per channel) that Timer3 moves
    ''' MaterialList(0).Ambient toward; the set below is the target for Diffuse.
    ''' </summary>
    Dim Mr, Mg, Mb As Single
    Dim Mr1, Mg1, Mb1 As Single
    Dim shiny As Single
    ''' <summary>
    ''' Target ambient, diffuse and specular colours for light 0, rerolled by Timer4 and approached
    ''' by Timer3 at 0.01 per tick.
    ''' </summary>
    Dim l1r, l1g, l1b As Single
    Dim l1r1, l1g1, l1b1 As Single
    Dim l2r, l2g, l2b As Single
    Dim l2r1, l2g1, l2b1 As Single
    Dim spec, l1spec, l2spec As Vector3
    ''' <summary>
    ''' Positions that the two lights drift toward at 10 units per tick in X and Y and 1 in Z.
    ''' Timer2 picks new ones.
    ''' </summary>
    Dim Lighttarg As New Vector3(600, 600, 5900), Lighttarg1 As New Vector3(1600, 300, 5200)
    ''' <summary>
    ''' Current tilt of the flat mesh in degrees; gt is the tilt it moves toward. Both start equal,
    ''' so the mesh does not move until Timer2 picks a new gt.
    ''' </summary>
    Dim gridtilt As Single
    Dim gt As Single
    ''' <summary>
    ''' Last mouse position seen, used to tell a deliberate move from jitter.
    ''' </summary>
    Dim mp As Point
    ''' <summary>
    ''' Layout index from Form2.ListBox2: 0 flat mesh, 1 torus, 2 sphere, 3 half of a sphere. shape
    ''' is the primitive drawn at each point, from ListBox1.
    ''' </summary>
    Dim Gshape As Integer
    Dim shape As Integer
    Dim Configmode As Boolean = False
    ''' <summary>
    ''' Public, so it can be set from outside this form. Here it only damps the noise offset below
    ''' 34 and tints the config-mode timing bar.
    ''' </summary>
    Public framespeed As Integer = 34

   
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Randomize()
        ' Next(15, 51) excludes 51, so the start tilt is 15 to 50 degrees, the same range Timer2
        ' uses for new targets.
        gridtilt = rng.Next(15, 51)
        gt = gridtilt
        mp = MousePosition
        'create the drawing environment
        'new version - now includes setting the resolution of the working image buffer independantly of the screen size (backed my memory bitmap)
        Canvas = New Tools(Screen.PrimaryScreen.Bounds, True)
        Dim extcmdargs() As String
        extcmdargs = Environment.GetCommandLineArgs
        ' The checks run in the order c, p, s, so an argument holding both c and s ends in saver
        ' mode. A p anywhere ends the process before any window shows. With no argument at all,
        ' the settings form opens.
        If extcmdargs.Length > 1 Then
            If InStr(extcmdargs(1), "c") > 0 Then
                Configmode = True
            End If
            If InStr(extcmdargs(1), "p") > 0 Then 'null length or /p - set to false which kills process
                End
            End If
            If InStr(extcmdargs(1), "s") > 0 Then
                Configmode = False
            End If
        Else
            Configmode = True
        End If
        Array.Clear(extcmdargs, 0, extcmdargs.Length)
        ' In saver mode the cursor is hidden and input ends the run. In config mode the exit
        ' handlers are detached so the user can interact with the preview and the settings form,
        ' which is kept on top.
        If Configmode = False Then
            SetDisplay()
            Form2.Visible = True 'opens and closes form2 to load
            Form2.Visible = False
            Cursor.Hide()
        Else
            RemoveHandler PictureBox1.Click, AddressOf PictureBox1_Click
            RemoveHandler PictureBox1.MouseMove, AddressOf PictureBox1_MouseMove
            RemoveHandler KeyPress, AddressOf Form1_KeyPress
            Label1.Visible = True
            SetDisplay()
            Me.TopMost = False
            Form2.Visible = True
            Form2.TopMost = True
        End If
        ' Two lights are created so that index 0 and 1 exist before their positions and colours
        ' are set. setlight must follow SetLightPosition because it reads those positions back.
        Canvas.UseLight = True
        Canvas.MakeLight()
        Canvas.MakeLight()
        Canvas.SetLightPosition(0, New Vector3(400, 300, 4650))
        Canvas.SetLightPosition(1, New Vector3(1700, 600, 5150))
        ' The random shininess given here is overwritten with 9 a few lines below, before any
        ' frame is drawn.
        Canvas.MakeMaterial(New Vector3(0.41, 0.41, 0.41), New Vector3(0.63, 0.63, 0.63), New Vector3(0.41, 0.41, 0.41), rng.Next(4, 20))
        setlight()
        ' These start values are replaced on the first Timer2 tick; until then Timer3 eases the
        ' material toward these.
        Mr = rng.NextDouble 'random seed on material 0 (which in this code only uses 1 material)
        Mg = rng.NextDouble
        Mb = rng.NextDouble
        Mr1 = rng.NextDouble
        Mg1 = rng.NextDouble
        Mb1 = rng.NextDouble
        Timer1.Enabled = True
        Timer1.Start()
        Timer2.Enabled = True
        Timer2.Start()
        Canvas.UseBackFaceCull = True
        Canvas.SetCamPosition(1000, 520, 3400)
        Canvas.MaterialList(0).Shininess = 9
        Canvas.SetCamera()
    End Sub
    ''' <summary>
    ''' Gives both lights random ambient, diffuse and specular colours with each channel 0 to 255,
    ''' keeping their current positions and the same three attenuation constants.
    ''' </summary>
    Sub setlight()
        Canvas.SetlightRGB(0, Canvas.GetLightPosition(0), New Vector3(rng.Next(256), rng.Next(256), rng.Next(256)), New Vector3(rng.Next(256), rng.Next(256), rng.Next(256)), New Vector3(rng.Next(256), rng.Next(256), rng.Next(256)), 0.0001, 0.0004, 0.0000036)
        Canvas.SetlightRGB(1, Canvas.GetLightPosition(1), New Vector3(rng.Next(256), rng.Next(256), rng.Next(256)), New Vector3(rng.Next(256), rng.Next(256), rng.Next(256)), New Vector3(rng.Next(256), rng.Next(256), rng.Next(256)), 0.0001, 0.0004, 0.0000036)

    End Sub

    ''' <summary>
    ''' Rebuilds grid for the selected layout and sizes the form and picture box to cover the whole
    ''' virtual desktop. It is called at start, on each tilt step of the flat mesh, and whenever
    ''' Timer2 switches layout, so anything it sets is reset each time.
    ''' </summary>
    Sub SetDisplay()
        PictureBox1.Location = New Point(0, 0)
        Dim r(), g(), b() As Integer
        Dim tilt As Integer
        ' Random tilt of 30 to 89 degrees, used only by the torus layout, so each rebuild of the
        ' torus gets a fresh angle.
        tilt = rng.Next(30, 90)
        Location = New Point(SystemInformation.VirtualScreen.Left, SystemInformation.VirtualScreen.Top)
        Size = SystemInformation.VirtualScreen.Size
        Gshape = Form2.ListBox2.SelectedIndex
        PictureBox1.Size = Size
        PictureBox1.BackgroundImageLayout = ImageLayout.Stretch
        Dim sizer As Integer = Form2.TrackBar1.Value
        ' Example: with a trackbar range of 10 to 60 and a value of 20, boxwidth is 60 - 20 + 10 +
        ' 5 = 55.
        boxwidth = Form2.TrackBar1.Maximum - sizer + Form2.TrackBar1.Minimum + 5 'used for other code elements
        Select Case Gshape
            Case 0
                ' Flat mesh with one point every sizer pixels. For example, with sizer 20 a
                ' 1920-pixel-wide image gives 96 columns. It is tilted about Y by gridtilt.
                Canvas.GetMesh(sizer, sizer, CInt(Canvas.ImageWidth / sizer), CInt(Canvas.ImageHeight / sizer), grid, r, g, b, New Vector3(0, Canvas.ConvDeg2Rad(gridtilt), 0))
            Case 1
                Canvas.GetTorus(sizer, sizer, CInt(6000 + Canvas.ImageWidth / sizer), 400 + boxwidth - sizer, grid, r, g, b, New Vector3(0, Canvas.ConvDeg2Rad(tilt), 0))
                For i As Integer = 0 To grid.Length - 1
                    ' X is replaced by a mirrored copy scaled by sizer*0.012 around 45% of the
                    ' width, while Y keeps its value and gains an offset plus a scaled copy. For
                    ' example Y 100, sizer 20 and height 1080 give 100 + 594 + 24 = 718.
                    grid(i).X = Canvas.ImageWidth * 0.45 - (grid(i).X * sizer * 0.012)
                    grid(i).Y += (Canvas.ImageHeight * 0.55 + (grid(i).Y * sizer * 0.012))
                    grid(i).Z += 200
                Next i
            Case 2
                Canvas.GetSphere(sizer, sizer, 600 - boxwidth, grid, r, g, b)
                For i As Integer = 0 To grid.Length - 1
                    grid(i).X += (Canvas.ImageWidth * 0.45 + (grid(i).X * sizer * 0.002))
                    grid(i).Y += (Canvas.ImageHeight * 0.5 + (grid(i).Y * sizer * 0.002))
                    grid(i).Z += 200
                Next i
            Case 3
                Canvas.GetSphere(sizer, sizer, 600 - boxwidth, grid, r, g, b)
                ' Only the first half of the points, index 0 to half of the last index, is moved.
                ' Timer1 draws only that half for this layout.
                For i As Integer = CInt((grid.Length - 1) * 0.5) To 0 Step -1
                    grid(i).X = Canvas.ImageWidth * 0.25 + (grid(i).X * sizer * 0.012)
                    grid(i).Y = Canvas.ImageHeight * 0.5 + (grid(i).Y * sizer * 0.00215)
                    grid(i).Z += 200
                Next i
        End Select
        Canvas.UseBackFaceCull = True
        Canvas.UsePerspective = Form2.CheckBox4.Checked

    End Sub

    Private Sub PictureBox1_MouseMove(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseMove
        ' Each small move updates mp, so slow steady movement never exits. Only a single jump of
        ' more than 25 pixels on either axis from the last reading ends the program.
        If Math.Abs(mp.X - MousePosition.X) > 25 Or Math.Abs(mp.Y - MousePosition.Y) > 25 Then
            ender()
        Else
            mp = MousePosition
        End If
    End Sub

    Private Sub Form1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles MyBase.KeyPress
        ender()
    End Sub

    ''' <summary>
    ''' Stops both timers, then End terminates the process at once, with no further form events.
    ''' </summary>
    Sub ender()
        Timer2.Stop()
        Timer1.Stop()
        End
    End Sub

   
    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click
        ender()
    End Sub

   
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Dim sw As New Stopwatch
        sw.Start()
        ' gridtilt moves 0.01 degrees per tick toward gt, and each step rebuilds the whole mesh
        ' through SetDisplay. It stops within 0.1 degrees of gt.
        If Gshape = 0 Then
            ' If gridtilt is already within 0.1 of gt, nothing is rebuilt and the mesh is left as
            ' it is.
            If Math.Abs(gridtilt - gt) > 0.1 Then
                If gridtilt < gt - 0.1 Then
                    gridtilt += 0.01
                ElseIf gridtilt > gt - 0.1 Then
                    gridtilt -= 0.01
                End If
                SetDisplay()
            End If
        End If
        Dim speed As Integer
        ' The Form2 controls are read into locals before the parallel loop, so the worker threads
        ' use plain values rather than the controls.
        shape = Form2.ListBox1.SelectedIndex
        speed = Form2.HScrollBar2.Value
        Dim sizer As Integer = Form2.TrackBar1.Value
        Dim profile As Boolean = Form2.CheckBox2.Checked
        Dim HSshift As Integer = Form2.HScrollBar4.Value
        ' Upper bound for the loop below. For the half-sphere layout it is halved to match the
        ' points SetDisplay repositioned.
        Dim gridsize As Integer = grid.Length - 1
        If Gshape = 3 Then gridsize = CInt(gridsize * 0.5)
        ' The noise is sampled at each point shifted by this vector. X grows with count, so the
        ' wave pattern slides across the grid over time, and the fixed -80 shifts every sample in
        ' Y.
        Dim perlin As Vector3 = New Vector3(count * (sizer * 0.01), -80, 0)
        If framespeed < 34 Then perlin *= 0.75  'a bit of massage for the slower speeds - reduces the amplitude of the waves movement going left and right
        ' Fourth noise argument, growing with the speed scrollbar. For example, a value of 50
        ' gives 0.005.
        Dim pchange As Single = speed * 0.0001
        'changed to parallel for 21 - 3fps , on the threadripper demo the para in does not make any difference to the frame rate.
        Parallel.For(0, gridsize, Sub(f)
                                      Dim p As Integer = 0
                                      ' With the profile box checked, the point index is added to
                                      ' the noise depth, so neighbouring points sample unrelated
                                      ' depths instead of a smooth field.
                                      If profile Then p = f
                                      Dim around As Vector3 = New Vector3(0, 0, 150)
                                      If Gshape > 0 Then
                                          ' Rotating layouts get a fixed horizontal shift of a
                                          ' quarter of the image width. Only the flat mesh is
                                          ' displaced sideways by noise, at three quarters of its
                                          ' Y amplitude, less 100.
                                          around.X = CSng(Canvas.ImageWidth * 0.25)
                                      Else
                                          around.X = CSng(-100 + SimplexNoise.Noise.CalcPixel3D((grid(f).X + perlin.X), (grid(f).Y + perlin.Y), (grid(f).Z + perlin.Z + p), pchange) * 0.75)

                                      End If


                                      ' Vertical displacement is the noise value less 150, and the
                                      ' same value also feeds the depth below.
                                      around.Y = -150 + SimplexNoise.Noise.CalcPixel3D((grid(f).X + perlin.X), (grid(f).Y + perlin.Y), (grid(f).Z + perlin.Z + p), pchange)
                                      ' Depth includes count Mod 360, so the rotations built from
                                      ' around.Z (in degrees) keep turning every tick while the
                                      ' shapes stay at the depth the lights are placed for.
                                      around.Z = around.Y + perlin.Y + count Mod 360 + 5000
                                          'going goldberg style and only updating the perlin noise every 2 onscreen frames gives an extra 10 millisec boost in the loop the result was not as pleasant though.
                                          Select Case shape
                                              Case 0 'cube shapes to play with.
                                                  ' Rotation angles grow with the point index times
                                                  ' HSshift, so the shapes along the grid are
                                                  ' progressively twisted relative to each other.
                                                  Canvas.DrawFilledShape(grid(f) + around, 6, CSng(2 + boxwidth / 6), 0, New Vector3(12, Canvas.ConvDeg2Rad(f * HSshift), Canvas.ConvDeg2Rad(f * 0.025 * HSshift)))
                                              Case 1
                                                  Canvas.DrawShape(grid(f) + around, 4, CSng(2 + boxwidth / 6), Canvas.GetMaterialAmbient(0), New Vector3(12, Canvas.ConvDeg2Rad(f * HSshift), Canvas.ConvDeg2Rad(f * 0.025 * HSshift)))
                                                  ' An outline is drawn in the material's ambient
                                                  ' colour, then the filled shape is drawn at the same
                                                  ' position, size and rotation.
                                                  Canvas.DrawFilledShape(grid(f) + around, 4, CSng(2 + boxwidth / 6), 0, New Vector3(12, Canvas.ConvDeg2Rad(f * HSshift), Canvas.ConvDeg2Rad(f * 0.025 * HSshift)))
                                              Case 2
                                                  ' Only the Z rotation changes here, following
                                                  ' around.Z, so the boxes roll as the noise and count
                                                  ' change.
                                                  Canvas.DrawBox(grid(f) + around, CInt(boxwidth * 0.6), 3, 3, 0, New Vector3(0, Canvas.ConvDeg2Rad(0), Canvas.ConvDeg2Rad(around.Z + HSshift)))
                                              Case 3
                                                  Canvas.DrawBox(grid(f) + around, CInt(boxwidth * 0.4), 3, CInt(boxwidth * 0.3), 0, New Vector3(0, Canvas.ConvDeg2Rad(around.Z + HSshift), 0))
                                              Case 4
                                                  Canvas.DrawBox(grid(f) + around, CInt(boxwidth * 0.5), CInt(boxwidth * 0.06), CInt(boxwidth * 0.3), 0, New Vector3(Canvas.ConvDeg2Rad(around.X - f), Canvas.ConvDeg2Rad(around.Y + HSshift), Canvas.ConvDeg2Rad(around.Z + f)))
                                              Case 5
                                                  Canvas.DrawCone(grid(f) + around, 24, CSng(boxwidth * 0.23), CInt(boxwidth * 0.28), 0, New Vector3(Canvas.ConvDeg2Rad(around.Y + HSshift), Canvas.ConvDeg2Rad(f * HSshift), 0))
                                              Case 6
                                                  ' Only even indices draw a sphere, halving the
                                                  ' number of spheres drawn.
                                                  If (f And 1) = 0 Then
                                                      Canvas.DrawSphere(grid(f) + around, 4, 4, 9, 0, New Vector3(Canvas.ConvDeg2Rad(around.X - f), Canvas.ConvDeg2Rad(around.Y + HSshift), Canvas.ConvDeg2Rad(around.Z + f)))
                                                  End If
                                              Case 7
                                                  Canvas.DrawTorus(grid(f) + around, CInt(boxwidth * 1.25), 2, 3, 4, 0, New Vector3(Canvas.ConvDeg2Rad(around.X - f), Canvas.ConvDeg2Rad(around.Y + HSshift), Canvas.ConvDeg2Rad(around.Z + f)))
                                              Case 8
                                                  If (f And 1) = 0 Then
                                                      Canvas.DrawSphere(grid(f) + around, CInt(4 + boxwidth * 0.08), CInt(4 + boxwidth * 0.08), CSng(boxwidth * 0.3), 0, New Vector3(Canvas.ConvDeg2Rad(around.X + f), Canvas.ConvDeg2Rad(around.Y + HSshift), Canvas.ConvDeg2Rad(around.Z + f)))
                                                  End If
                                              Case 9
                                                  Canvas.DrawTorus(grid(f) + around, CInt(boxwidth * 0.9), 2, 4, 5, 0, New Vector3(Canvas.ConvDeg2Rad(around.X - f), Canvas.ConvDeg2Rad(around.Y + HSshift), Canvas.ConvDeg2Rad(around.Z + f)))
                                              Case 10
                                                  If (f And 1) = 0 Then
                                                      Canvas.DrawSphere(grid(f) + around, CInt(2 + boxwidth * 0.2), CInt(2 + boxwidth * 0.2), CSng(boxwidth * 0.3), 0, New Vector3(Canvas.ConvDeg2Rad(around.X + f), Canvas.ConvDeg2Rad(around.Y + around.X), Canvas.ConvDeg2Rad(around.Z + f)))
                                                  End If
                                              Case 11
                                                  Canvas.DrawTorus(grid(f) + around, boxwidth * 4, 2, 4, 16, 0, New Vector3(Canvas.ConvDeg2Rad(around.X - f), Canvas.ConvDeg2Rad(around.Y + HSshift), Canvas.ConvDeg2Rad(around.Z + f)))
                                          End Select

                                  End Sub)

        If Configmode Then
            ' r is the render time so far mapped against 0 to 50 ms and capped at 1. The bar fill
            ' shades from green toward red as a frame gets slower, and its height is lerped from 0
            ' to 100 by r.
            Dim r As Single = Canvas.Normalise(0, 50, sw.ElapsedMilliseconds)
            If r > 1 Then r = 1
            Dim col As Integer = Canvas.RGB(Canvas.Lerp(0, 255, r), Canvas.Lerp(255, 0, r), Canvas.Lerp(0, framespeed * 2, r))
            'as the main loop now uses paralell for 30 logic is always 30fps but render frames are dependant on the power of the pc.
            'es So the target is 30, which is rendered in 45 msecs (render in paralell (well in a normal desktop with 12 cores or more)
            'If you use a similar method for your own project to balance frame rate try and keep 10 msecs as free time.
            Dim col1 As Integer = Canvas.Lerp(0, 100, r)
            Canvas.DrawFilledRectangle(New Vector2(Canvas.ImageWidth - 40, Canvas.ImageHeight - 100), 30, col1, col)
            ' Second outline whose height is framespeed percent of the 100-pixel bar, drawn inside
            ' the fixed white 100-pixel frame, so the fill can be compared with the target.
            Canvas.DrawRectangle(New Vector2(Canvas.ImageWidth - 40, Canvas.ImageHeight - 100), 30, Canvas.Lerp(0, 100, CSng(framespeed * 0.01)), Canvas.RGB(160, 160, 160))
            Canvas.DrawRectangle(New Vector2(Canvas.ImageWidth - 40, Canvas.ImageHeight - 100), 30, 100, Canvas.RGB(255, 255, 255))
        End If

        ' Copies the finished buffer into bmp, which becomes the picture box background and is
        ' repainted at once.
        Canvas.Makebmp(bmp)   'so its more like 9 frames a second.
        PictureBox1.BackgroundImage = bmp
        PictureBox1.Refresh()
        sw.Stop()
        sw.Reset()
        ' Applied after the frame is shown, so it acts on the image the next tick draws over, by
        ' the amount on HScrollBar5.
        Canvas.FadeImage(Form2.HScrollBar5.Value)

        ' Rotating layouts turn their stored points a little every frame, which builds up into
        ' continuous spin. Torus and sphere turn around a fixed pivot; the half sphere turns
        ' around its first point.
        If Gshape > 0 Then  'maybe a shape needs to spin.
            Dim tempf As Single = 0.175
            If Gshape = 2 Then tempf = 0.15
            If Gshape = 3 Then tempf = -0.2
            For j As Integer = 0 To grid.Length - 1
                If Gshape = 1 Then
                    Canvas.RotatePointYPR(grid(j), New Vector3(Canvas.ImageHeight * 0.5, Canvas.ImageHeight * 0.5, 250), New Vector3(0, 0, Canvas.ConvDeg2Rad(tempf)))
                ElseIf Gshape = 2 Then
                    Canvas.RotatePointYPR(grid(j), New Vector3(Canvas.ImageHeight * 0.5, Canvas.ImageHeight * 0.5, 250), New Vector3(0, Canvas.ConvDeg2Rad(tempf), 0.005))
                Else
                    Canvas.RotatePointYPR(grid(j), grid(0), New Vector3(0, Canvas.ConvDeg2Rad(tempf), -0.0034))
                End If
            Next
        End If

        ' Advanced last, after the frame is drawn, so each frame uses one consistent count.
        count += Form2.HScrollBar3.Value
    End Sub

    ''' <summary>
    ''' Chooses new targets only; nothing visible changes here except a layout switch. Timer3 does
    ''' the gradual approach.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        ' Next(1001) / 1000 gives 0 to 1 inclusive in steps of 0.001.
        Mr = rng.Next(1001) / 1000
        Mg = rng.Next(1001) / 1000
        Mb = rng.Next(1001) / 1000
        Mr1 = rng.Next(1001) / 1000
        Mg1 = rng.Next(1001) / 1000
        Mb1 = rng.Next(1001) / 1000
        spec = New Vector3(rng.Next(1001) / 1000, rng.Next(1001) / 1000, rng.Next(1001) / 1000)
        If Gshape = 0 Then
            ' Random.Next(min, max) throws when max < min, so below 1200 px (Width-1800 < -600)
            ' the range closes to -600.
            Lighttarg = New Vector3(rng.Next(-600, Math.Max(-600, PictureBox1.Width - 1800)), rng.Next(PictureBox1.Height), rng.Next(4200, 5600))
            Lighttarg1 = New Vector3(rng.Next(CInt(PictureBox1.Width * 0.8)), rng.Next(PictureBox1.Height), rng.Next(3600, 5200))
        Else
            Lighttarg = New Vector3(rng.Next(-600, Math.Max(-600, PictureBox1.Width - 1800)), rng.Next(PictureBox1.Height), rng.Next(4200, 6600))
            Lighttarg1 = New Vector3(rng.Next(CInt(PictureBox1.Width * 0.8)), rng.Next(PictureBox1.Height), rng.Next(3600, 6200))
        End If

        ' New tilt target for the flat mesh, which Timer1 then walks toward.
        If Gshape = 0 Then gt = rng.Next(15, 51)
        ' With automatic switching on, there is a 1 in 9 chance per tick of picking a random
        ' layout. Picking the current one does nothing, and a different one is selected on Form2
        ' before SetDisplay rebuilds grid from it.
        If Form2.CheckBox3.Checked And rng.Next(9) = 0 Then
            Dim newshape As Integer = rng.Next(Form2.ListBox2.Items.Count)
            If newshape <> Gshape Then
                Form2.ListBox2.SelectedIndex = newshape
                Form2.ListBox2.Refresh()
                SetDisplay()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Moves modifyVal one increment toward CompareVal and returns it unchanged when they are
    ''' equal. It can step past the target, then step back. For example, target 0.5 from 0.496 at
    ''' 0.0075 goes to 0.5035, then 0.496, and keeps alternating around it.
    ''' </summary>
    Function IncDec(ByVal CompareVal As Single, ByVal modifyVal As Single, ByVal increment As Single) As Single
        If CompareVal > modifyVal Then
            modifyVal += increment
        ElseIf CompareVal < modifyVal Then
            modifyVal -= increment
        End If
        Return modifyVal
    End Function
    Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick
        ' Every material and light value is moved one step toward its current target. Colours move
        ' 0.0075 or 0.01 per tick, light X and Y move 10 units, and light Z moves 1 unit per tick.
        Canvas.MaterialList(0).Ambient.X = IncDec(Mr, Canvas.MaterialList(0).Ambient.X, 0.0075)
        Canvas.MaterialList(0).Ambient.Y = IncDec(Mg, Canvas.MaterialList(0).Ambient.Y, 0.0075)
        Canvas.MaterialList(0).Ambient.Z = IncDec(Mb, Canvas.MaterialList(0).Ambient.Z, 0.0075)
        Canvas.MaterialList(0).Diffuse.X = IncDec(Mr1, Canvas.MaterialList(0).Diffuse.X, 0.0075)
        Canvas.MaterialList(0).Diffuse.Y = IncDec(Mg1, Canvas.MaterialList(0).Diffuse.Y, 0.0075)
        Canvas.MaterialList(0).Diffuse.Z = IncDec(Mb1, Canvas.MaterialList(0).Diffuse.Z, 0.0075)
        Canvas.MaterialList(0).Specular.X = IncDec(spec.X, Canvas.MaterialList(0).Specular.X, 0.0075)
        Canvas.MaterialList(0).Specular.Y = IncDec(spec.Y, Canvas.MaterialList(0).Specular.Y, 0.0075)
        Canvas.MaterialList(0).Specular.Z = IncDec(spec.Z, Canvas.MaterialList(0).Specular.Z, 0.0075)
        Canvas.lightList(0).Ambient.X = IncDec(l1r, Canvas.lightList(0).Ambient.X, 0.01)
        Canvas.lightList(0).Ambient.Y = IncDec(l1g, Canvas.lightList(0).Ambient.Y, 0.01)
        Canvas.lightList(0).Ambient.Z = IncDec(l1b, Canvas.lightList(0).Ambient.Z, 0.01)
        Canvas.lightList(0).Diffuse.X = IncDec(l1r1, Canvas.lightList(0).Diffuse.X, 0.01)
        Canvas.lightList(0).Diffuse.Y = IncDec(l1g1, Canvas.lightList(0).Diffuse.Y, 0.01)
        Canvas.lightList(0).Diffuse.Z = IncDec(l1b1, Canvas.lightList(0).Diffuse.Z, 0.01)
        Canvas.lightList(0).Specular.X = IncDec(l1spec.X, Canvas.lightList(0).Specular.X, 0.01)
        Canvas.lightList(0).Specular.Y = IncDec(l1spec.Y, Canvas.lightList(0).Specular.Y, 0.01)
        Canvas.lightList(0).Specular.Z = IncDec(l1spec.Z, Canvas.lightList(0).Specular.Z, 0.01)
        Canvas.lightList(1).Ambient.X = IncDec(l2r, Canvas.lightList(1).Ambient.X, 0.01)
        Canvas.lightList(1).Ambient.Y = IncDec(l2g, Canvas.lightList(1).Ambient.Y, 0.01)
        Canvas.lightList(1).Ambient.Z = IncDec(l2b, Canvas.lightList(1).Ambient.Z, 0.01)
        Canvas.lightList(1).Diffuse.X = IncDec(l2r1, Canvas.lightList(1).Diffuse.X, 0.01)
        Canvas.lightList(1).Diffuse.Y = IncDec(l2g1, Canvas.lightList(1).Diffuse.Y, 0.01)
        Canvas.lightList(1).Diffuse.Z = IncDec(l2b1, Canvas.lightList(1).Diffuse.Z, 0.01)
        Canvas.lightList(1).Specular.X = IncDec(l2spec.X, Canvas.lightList(1).Specular.X, 0.01)
        Canvas.lightList(1).Specular.Y = IncDec(l2spec.Y, Canvas.lightList(1).Specular.Y, 0.01)
        Canvas.lightList(1).Specular.Z = IncDec(l2spec.Z, Canvas.lightList(1).Specular.Z, 0.01)
        Canvas.lightList(0).Position.X = IncDec(Lighttarg.X, Canvas.lightList(0).Position.X, 10)
        Canvas.lightList(0).Position.Y = IncDec(Lighttarg.Y, Canvas.lightList(0).Position.Y, 10)
        Canvas.lightList(0).Position.Z = IncDec(Lighttarg.Z, Canvas.lightList(0).Position.Z, 1)
        Canvas.lightList(1).Position.X = IncDec(Lighttarg1.X, Canvas.lightList(1).Position.X, 10)
        Canvas.lightList(1).Position.Y = IncDec(Lighttarg1.Y, Canvas.lightList(1).Position.Y, 10)
        Canvas.lightList(1).Position.Z = IncDec(Lighttarg1.Z, Canvas.lightList(1).Position.Z, 1)
        ' The stepped value goes through CInt before being stored back as the shininess.
        Canvas.MaterialList(0).Shininess = CInt(IncDec(shiny, Canvas.MaterialList(0).Shininess, 0.01))
    End Sub

    ''' <summary>
    ''' Rerolls every light colour target and the shininess target. Each value is 0 to 1 in steps of
    ''' 0.001, and shininess uses steps of 0.01.
    ''' </summary>
    Private Sub Timer4_Tick(sender As Object, e As EventArgs) Handles Timer4.Tick
        l1r = rng.Next(1001) / 1000
        l1g = rng.Next(1001) / 1000
        l1b = rng.Next(1001) / 1000
        l1r1 = rng.Next(1001) / 1000
        l1g1 = rng.Next(1001) / 1000
        l1b1 = rng.Next(1001) / 1000
        l2r = rng.Next(1001) / 1000
        l2g = rng.Next(1001) / 1000
        l2b = rng.Next(1001) / 1000
        l2r1 = rng.Next(1001) / 1000
        l2g1 = rng.Next(1001) / 1000
        l2b1 = rng.Next(1001) / 1000
        shiny = rng.Next(101) / 100
        l1spec = New Vector3(rng.Next(1001) / 1000, rng.Next(1001) / 1000, rng.Next(1001) / 1000)
        l2spec = New Vector3(rng.Next(1001) / 1000, rng.Next(1001) / 1000, rng.Next(1001) / 1000)
    End Sub

End Class
