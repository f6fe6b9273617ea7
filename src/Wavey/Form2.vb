''' <summary>
''' The settings window. Form1 reads these controls through the default instance each tick, so most
''' settings show at once without any code here. Values are kept with SaveSetting under "Wavey".
''' </summary>
Public Class Form2
    Dim Loaded As Boolean = False

    ''' <summary>
    ''' Form1_Load shows and hides this form once in screensaver mode, so the saved values are in
    ''' place before its timers start. The designer values are the defaults.
    ''' </summary>
    Private Sub Form2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ListBox1.SelectedIndex = CInt(GetSetting("Wavey", "Settings", "Shape", "11"))
        ListBox2.SelectedIndex = CInt(GetSetting("Wavey", "Settings", "Grid", "0"))
        HScrollBar1.Value = CInt(GetSetting("Wavey", "Settings", "FrameTime", CStr(HScrollBar1.Value)))
        HScrollBar2.Value = CInt(GetSetting("Wavey", "Settings", "Speed", CStr(HScrollBar2.Value)))
        HScrollBar3.Value = CInt(GetSetting("Wavey", "Settings", "Step", CStr(HScrollBar3.Value)))
        HScrollBar4.Value = CInt(GetSetting("Wavey", "Settings", "Shift", CStr(HScrollBar4.Value)))
        HScrollBar5.Value = CInt(GetSetting("Wavey", "Settings", "Fade", CStr(HScrollBar5.Value)))
        TrackBar1.Value = CInt(GetSetting("Wavey", "Settings", "Density", CStr(TrackBar1.Value)))
        CheckBox2.Checked = CBool(GetSetting("Wavey", "Settings", "Profile", CStr(CheckBox2.Checked)))
        CheckBox3.Checked = CBool(GetSetting("Wavey", "Settings", "RandomGrid", CStr(CheckBox3.Checked)))
        CheckBox4.Checked = CBool(GetSetting("Wavey", "Settings", "Perspective", CStr(CheckBox4.Checked)))
        Loaded = True
        HScrollBar1_ValueChanged(HScrollBar1, EventArgs.Empty)
        Display_Changed(ListBox2, EventArgs.Empty)
    End Sub

    Private Sub Form2_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        SaveSetting("Wavey", "Settings", "Shape", CStr(ListBox1.SelectedIndex))
        SaveSetting("Wavey", "Settings", "Grid", CStr(ListBox2.SelectedIndex))
        SaveSetting("Wavey", "Settings", "FrameTime", CStr(HScrollBar1.Value))
        SaveSetting("Wavey", "Settings", "Speed", CStr(HScrollBar2.Value))
        SaveSetting("Wavey", "Settings", "Step", CStr(HScrollBar3.Value))
        SaveSetting("Wavey", "Settings", "Shift", CStr(HScrollBar4.Value))
        SaveSetting("Wavey", "Settings", "Fade", CStr(HScrollBar5.Value))
        SaveSetting("Wavey", "Settings", "Density", CStr(TrackBar1.Value))
        SaveSetting("Wavey", "Settings", "Profile", CStr(CheckBox2.Checked))
        SaveSetting("Wavey", "Settings", "RandomGrid", CStr(CheckBox3.Checked))
        SaveSetting("Wavey", "Settings", "Perspective", CStr(CheckBox4.Checked))
    End Sub

    ''' <summary>
    ''' Form1 takes no clicks or keys in settings mode, so closing this window ends the program.
    ''' </summary>
    Private Sub Form2_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Form1.Close()
    End Sub

    ''' <summary>
    ''' The handlers wait for Load: the designer's values would otherwise reach Form1 while this
    ''' form is still being built.
    ''' </summary>
    Private Sub HScrollBar1_ValueChanged(sender As Object, e As EventArgs) Handles HScrollBar1.ValueChanged
        If Not Loaded Then Return
        Form1.framespeed = HScrollBar1.Value
        Form1.Timer1.Interval = HScrollBar1.Value
    End Sub

    ''' <summary>
    ''' The grid, its density and perspective are read only by SetDisplay, so it runs again.
    ''' </summary>
    Private Sub Display_Changed(sender As Object, e As EventArgs) Handles ListBox2.SelectedIndexChanged, TrackBar1.ValueChanged, CheckBox4.CheckedChanged
        If Not Loaded Then Return
        Form1.SetDisplay()
    End Sub
End Class
