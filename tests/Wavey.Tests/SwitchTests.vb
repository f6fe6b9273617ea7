''' <summary>
''' Runs Wavey.exe as a user would, on the Xvfb display, with xdotool for the keyboard and mouse.
''' </summary>
Public Class SwitchTests
    ''' <summary>
    ''' Starts a program without the shell. A wait of 0 returns at once with the process still
    ''' running; otherwise the program must end within wait milliseconds.
    ''' </summary>
    Private Shared Function Run(program As String, args As String, Optional wait As Integer = 30000) As Process
        Dim p = Process.Start(New ProcessStartInfo(program, args) With {.UseShellExecute = False})
        If wait > 0 Then Assert.True(p.WaitForExit(wait), program & " " & args & " did not end")
        Return p
    End Function

    ''' <summary>Starts Wavey and returns once its full-screen window is up.</summary>
    Private Shared Function StartWavey(switch As String) As Process
        ' Finds the path of the Wavey assembly on disk from its CodeBase URI.
        Dim exe = New Uri(GetType(Global.Wavey.Form1).Assembly.CodeBase).LocalPath
        Dim p = Run("mono", """" & exe & """ " & switch, 0)
        Dim sw = Stopwatch.StartNew
        ' An exit code of 0 from xdotool means a visible window named exactly Form1 exists.
        ' Polling is every 200 ms, stops early if Wavey has exited, and fails after 30 seconds.
        Do Until Run("xdotool", "search --onlyvisible --name ^Form1$").ExitCode = 0 OrElse p.HasExited
            Assert.True(sw.ElapsedMilliseconds < 30000, "no Form1 window")
            Threading.Thread.Sleep(200)
        Loop
        Return p
    End Function

    <Fact>
    Sub PreviewSwitchEndsAtOnce()
        Dim exe = New Uri(GetType(Global.Wavey.Form1).Assembly.CodeBase).LocalPath
        Assert.Equal(0, Run("mono", """" & exe & """ /p").ExitCode)
    End Sub

    <Theory>
    <InlineData("key a")>
    <InlineData("click 1")>
    <InlineData("mousemove_relative 40 0")>
    Sub ScreensaverEndsOnAKeyAClickOrAMove(action As String)
        ' The pointer starts at a known spot, so a relative move is a real move.
        Run("xdotool", "mousemove 900 500")
        Dim saver = StartWavey("/s")
        Try
            Run("xdotool", action)
            Assert.True(saver.WaitForExit(10000), "/s kept running after " & action)
        Finally
            ' Killed only if the action did not end it.
            If Not saver.HasExited Then saver.Kill()
        End Try
    End Sub

    <Fact>
    Sub SmallMovesAndSettingsModeDoNotEndIt()
        Run("xdotool", "mousemove 900 500")
        Dim saver = StartWavey("/s")
        Try
            Run("xdotool", "mousemove_relative 10 10")
            ' A 10 px move must not end /s within 2 seconds.
            Assert.False(saver.WaitForExit(2000), "/s ended on a 10 px move")
        Finally
            ' Wavey is expected to be still running here, so it is always killed.
            saver.Kill()
        End Try
        Dim config = StartWavey("/c")
        Try
            Run("xdotool", "key a")
            Run("xdotool", "click 1")
            Assert.False(config.WaitForExit(2000), "/c ended on a key or a click")
        Finally
            config.Kill()
        End Try
    End Sub
End Class
