<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Wavey's forms run in this process on the Xvfb display. Form1_Load reads the first command-line
''' argument as the switch; under the runner that is "Wavey.Tests.dll", which holds an "s" (the
''' screensaver) and no "p" (which would End the runner).
''' </summary>
Public Class WaveyTests
    Private Shared ReadOnly Property Forms As Global.Wavey.My.MyProject.MyForms
        Get
            Return Global.Wavey.My.MyProject.Forms
        End Get
    End Property

    ''' <summary>
    ''' Shows the default Form1 and afterwards disposes both default instances. They belong to this
    ''' thread, and no full-screen window may be left to catch the input SwitchTests sends.
    ''' </summary>
    Private Shared Sub WithForm1(test As Action(Of Global.Wavey.Form1))
        Assert.DoesNotContain("p", Environment.GetCommandLineArgs()(1))
        Try
            Forms.Form1.Show()
            test(Forms.Form1)
        Finally
            Forms.Form2 = Nothing
            Forms.Form1 = Nothing
            Application.DoEvents()
        End Try
    End Sub

    ''' <summary>The pixels, on every third row and column, whose brightest channel reaches least.</summary>
    Private Shared Function BrightPixels(bmp As Bitmap, least As Integer) As Integer
        Dim n As Integer = 0
        For y = 0 To bmp.Height - 1 Step 3
            For x = 0 To bmp.Width - 1 Step 3
                Dim p = bmp.GetPixel(x, y)
                If Math.Max(p.R, Math.Max(p.G, p.B)) >= least Then n += 1
            Next
        Next
        Return n
    End Function

    <Fact>
    Sub TimerTickDrawsTheWave()
        WithForm1(Sub(f)
                      f.PictureBox1.BackgroundImage = Nothing
                      Dim sw = Stopwatch.StartNew
                      Do While f.PictureBox1.BackgroundImage Is Nothing AndAlso sw.ElapsedMilliseconds < 30000
                          Application.DoEvents()
                      Loop
                      Dim lit = BrightPixels(CType(f.PictureBox1.BackgroundImage, Bitmap), 1)
                      Assert.True(lit > 50, "lit pixels: " & lit)
                  End Sub)
    End Sub

    ''' <summary>
    ''' count grows by the wave step every tick; the shapes must stay where the lights reach them.
    ''' </summary>
    <Fact>
    Sub WaveStaysLitAsTheTicksAddUp()
        WithForm1(Sub(f)
                      ' The coarsest grid draws fewest shapes, so the ticks come fastest.
                      Forms.Form2.TrackBar1.Value = Forms.Form2.TrackBar1.Maximum
                      Forms.Form2.HScrollBar3.Value = Forms.Form2.HScrollBar3.Maximum
                      Dim count = Field("count")
                      Dim sw = Stopwatch.StartNew
                      Do While CInt(count.GetValue(f)) < 4000 AndAlso sw.ElapsedMilliseconds < 120000
                          Application.DoEvents()
                      Loop
                      Dim lit = BrightPixels(CType(f.PictureBox1.BackgroundImage, Bitmap), 64)
                      Assert.True(lit > 50, "bright pixels at count " & CInt(count.GetValue(f)) & ": " & lit)
                  End Sub)
    End Sub

    Private Shared Function Field(name As String) As Reflection.FieldInfo
        Return GetType(Global.Wavey.Form1).GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
    End Function

    Private Shared Sub Tick(f As Global.Wavey.Form1, timer As String)
        GetType(Global.Wavey.Form1).GetMethod(timer & "_Tick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {Nothing, EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Timer2 gives the flat mesh a new tilt; Timer1 eases toward it and then leaves the mesh be.
    ''' </summary>
    <Fact>
    Sub FlatMeshSettlesOnANewTilt()
        WithForm1(Sub(f)
                      Forms.Form2.TrackBar1.Value = Forms.Form2.TrackBar1.Maximum
                      Forms.Form2.ListBox2.SelectedIndex = 0
                      Field("gt").SetValue(f, CSng(Field("gridtilt").GetValue(f)) + 0.15!)
                      For i = 1 To 10 : Tick(f, "Timer1") : Next
                      Dim settled = Field("grid").GetValue(f)
                      Tick(f, "Timer1") : Tick(f, "Timer1")
                      Assert.Same(settled, Field("grid").GetValue(f))
                  End Sub)
    End Sub

    <Fact>
    Sub LightTargetsFitANarrowScreen()
        WithForm1(Sub(f)
                      f.PictureBox1.Width = 1000
                      Tick(f, "Timer2")
                      Assert.Equal(-600, CType(Field("Lighttarg").GetValue(f), Vector3).X)
                  End Sub)
    End Sub

    <Fact>
    Sub EachGridChoiceBuildsItsOwnGrid()
        WithForm1(Sub(f)
                      Dim grid = Field("grid")
                      Dim grids As New List(Of Vector3())
                      For i = 0 To Forms.Form2.ListBox2.Items.Count - 1
                          Forms.Form2.ListBox2.SelectedIndex = i
                          grids.Add(CType(grid.GetValue(f), Vector3()).ToArray)
                      Next
                      Assert.Equal(4, grids.Count)
                      For i = 0 To 3
                          Assert.NotEmpty(grids(i))
                          For j = 0 To i - 1
                              Assert.False(grids(i).SequenceEqual(grids(j)), "grids " & j & " and " & i & " are the same")
                          Next
                      Next
                  End Sub)
    End Sub

    <Fact>
    Sub ClosingTheSettingsSavesThemForTheNextStart()
        WithForm1(Sub(first)
                      Dim settings = Forms.Form2
                      settings.ListBox1.SelectedIndex = 4
                      settings.ListBox2.SelectedIndex = 2
                      settings.HScrollBar1.Value = 60
                      settings.HScrollBar5.Value = 200
                      settings.TrackBar1.Value = 12
                      settings.CheckBox4.Checked = True
                      Try
                          settings.Close()
                          Assert.True(first.IsDisposed, "closing the settings window closes Form1")
                          Forms.Form1.Show()
                          Assert.NotSame(settings, Forms.Form2)
                          Assert.Equal(4, Forms.Form2.ListBox1.SelectedIndex)
                          Assert.Equal(2, Forms.Form2.ListBox2.SelectedIndex)
                          Assert.Equal(200, Forms.Form2.HScrollBar5.Value)
                          Assert.Equal(12, Forms.Form2.TrackBar1.Value)
                          Assert.True(Forms.Form2.CheckBox4.Checked)
                          Assert.Equal(60, Forms.Form1.framespeed)
                          Assert.Equal(60, Forms.Form1.Timer1.Interval)
                      Finally
                          DeleteSetting("Wavey")
                      End Try
                  End Sub)
    End Sub
End Class
