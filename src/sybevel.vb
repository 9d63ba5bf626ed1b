' Draws an animated radar display directly onto this control's surface. The Load handler sizes the
' drawing rectangle, ring spacing and bold font. Entering the control wires up and starts two
' timers. Each sweep tick repaints the disc, rings, spokes and a rotating gradient wedge, then
' draws a red dot and two text labels at stored positions. The target timer re-rolls those
' positions, and the sweep tick restarts it after each full turn.
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Partial Public Class sybevel

    Private SweepTimer As New System.Windows.Forms.Timer()
    Private TargetTimer As New System.Windows.Forms.Timer()
    Private rect As Rectangle
    Private rectobj As Rectangle
    ''' <summary>
    ''' Start angle of the highlighted wedge in degrees; Lighting adds 6 per tick.
    ''' </summary>
    Private fAngle As Single = 10.0F
    Private fSweep As Single = 10.0F
    ''' <summary>
    ''' These positions are used until the first target tick replaces them.
    ''' </summary>
    Private xrnd_char As Integer = 50
    Private yrnd_char As Integer = 40
    Private xrnd_num As Integer = 40
    Private yrnd_num As Integer = 50
    Private xrnd_obj As Integer = 30
    Private yrnd_obj As Integer = 30
    Private bTimeStart As Boolean = False
    Private RingGap As Integer
    Private fnt As Font
    Private Char_Ary As String() = {"ABCD", "1010", "EFGH", "0011", "IJKL", "1100", _
    "MNOP", "0101", "QRST", "1111", "UVWX", "1F0A", _
    "YZAB", "1AC1", "D0C1", "E1A0", "CADE", "0BCE", _
    "1DB0", "FFFF", "010A", "CC1A", "A1EC", "E10A", _
    "F1F1", "1D01"}
    Private Num_Ary As String() = {"1234", "5678", "9101", "1314", "1718", "1234", _
        "1242", "7232", "2324", "9231"}
    Private pn As System.Drawing.Pen

    Public Sub New()
        InitializeComponent()
        AddHandler Load, AddressOf TestAnimation_Load
    End Sub

    Private Sub TestAnimation_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Everything is drawn inside this rectangle, so a width of 200 gives a disc of diameter
        ' 200 at the top-left corner.
        rect = New Rectangle(0, 0, Me.Width, Me.Height)
        ' Three inner rings and the rim split the radius into four.
        RingGap = rect.Width \ 8
        fnt = New Font(Me.Font, FontStyle.Bold)
    End Sub

    Private Sub TestAnimation_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        SweepTimer.Interval = 90
        TargetTimer.Interval = 200
        ' Removing the handlers before adding them leaves one subscription per timer when Enter
        ' fires more than once.
        RemoveHandler SweepTimer.Tick, AddressOf SweepTimer_Tick
        RemoveHandler TargetTimer.Tick, AddressOf TargetTimer_Tick
        AddHandler SweepTimer.Tick, AddressOf SweepTimer_Tick
        AddHandler TargetTimer.Tick, AddressOf TargetTimer_Tick
        TimeStart = True
        AniControl(True)
    End Sub

    Private Sub TargetTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Randomize reseeds from the system timer before each pair of draws.
        Randomize()
        ' With rect at 0,0 and width 200, the centre is 100, so x falls in 30..129 and y in
        ' 25..124.
        xrnd_char = CInt(Int((((rect.Left + rect.Right) / 2) * Rnd()) + 30))
        yrnd_char = CInt(Int((((rect.Top + rect.Bottom) / 2) * Rnd()) + 25))
        Randomize()
        xrnd_num = CInt(Int((((rect.Left + rect.Right) / 2) * Rnd()) + 30))
        yrnd_num = CInt(Int((((rect.Top + rect.Bottom) / 2) * Rnd()) + 25))
        Randomize()
        ' The dot's position ignores the control size and falls in 20..119 on both axes.
        xrnd_obj = CInt(Int((100 * Rnd()) + 20))
        yrnd_obj = CInt(Int((100 * Rnd()) + 20))
        TargetTimer.Stop()
        TargetTimer.Dispose()
    End Sub

    ''' <summary>
    ''' The parameter has no declared type, so it is compared as an Object against True; any other
    ''' value stops and disposes both timers.
    ''' </summary>
    Public Sub AniControl(ByVal TimeStart)
        If TimeStart = True Then
            SweepTimer.Start()
            TargetTimer.Start()
        Else
            SweepTimer.Stop()
            SweepTimer.Dispose()
            TargetTimer.Stop()
            TargetTimer.Dispose()
        End If
    End Sub

    Private Property TimeStart() As Boolean
        Get
            Return bTimeStart
        End Get
        Set(ByVal value As Boolean)
            bTimeStart = value
        End Set
    End Property

    Private Sub SweepTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        SweepTimer.Start()
        ' The one pen drawn with by InsideCircle and DwLine is created fresh each tick and
        ' disposed at the end of the tick.
        pn = New System.Drawing.Pen(System.Drawing.Color.LightGreen, 1)     ' Draw Circle
        ' Once a full turn is reached, the target timer re-rolls the target positions. The angle
        ' restarts at 10, not 0, matching its initial value.
        If fAngle >= 360.0F Then
            Call TargetTimer.Start()
            fAngle = 10.0F
        End If
        ' The solid disc is drawn first so it paints over the previous frame; everything after it
        ' is layered on top.
        Call Radar_BgColor()
        Call InsideCircle()
        Call DwLine()
        Call Lighting()
        Call dspElp(xrnd_obj, yrnd_obj)
        Call dspCharacter(xrnd_char, yrnd_char)
        Call dspNumber(xrnd_num, yrnd_num)
        pn.Dispose()
    End Sub

    Private Sub dspElp(ByVal xrnd As Integer, ByVal yrnd As Integer)
        Dim ge As Graphics = Me.CreateGraphics()
        rectobj = New Rectangle(xrnd, yrnd, 8, 8)
        ge.FillEllipse(System.Drawing.Brushes.Red, rectobj)
        ge.Dispose()
    End Sub

    Private Sub dspNumber(ByVal xrnd As Integer, ByVal yrnd As Integer)
        Dim gn As Graphics = Me.CreateGraphics()
        ' Picked from the position, so the number only changes when the position is re-rolled.
        gn.DrawString(Num_Ary((xrnd + yrnd) Mod Num_Ary.Length), fnt, System.Drawing.Brushes.Yellow, xrnd, yrnd)
        gn.Dispose()
    End Sub

    Private Sub dspCharacter(ByVal xrnd As Integer, ByVal yrnd As Integer)
        Dim gx As Graphics = Me.CreateGraphics()
        Dim SolidBrush As New System.Drawing.SolidBrush(System.Drawing.Color.DarkRed)
        ' Same position-based pick as dspNumber: at 57,63 the index is 120 Mod 26 = 16.
        gx.DrawString(Char_Ary((xrnd + yrnd) Mod Char_Ary.Length), fnt, SolidBrush, xrnd, yrnd)
        SolidBrush.Dispose()
        gx.Dispose()
    End Sub

    Private Sub DwLine()
        Dim g As Graphics = Me.CreateGraphics()

        ' A pie with a 360° sweep draws the full circle plus one radius at its start angle, so
        ' these eight calls give spokes every 45°.
        g.DrawPie(pn, rect, 45, 360)
        g.DrawPie(pn, rect, 90, 360)
        g.DrawPie(pn, rect, 135, 360)
        g.DrawPie(pn, rect, 180, 360)
        g.DrawPie(pn, rect, 225, 360)
        g.DrawPie(pn, rect, 270, 360)
        g.DrawPie(pn, rect, 315, 360)
        g.DrawPie(pn, rect, 0, 360)
        g.DrawArc(pn, rect, 0, 360)

        g.Dispose()
    End Sub

    Private Sub InsideCircle()
        Dim gc As Graphics = Me.CreateGraphics()
        For i As Integer = 1 To 3
            ' With RingGap 25 and width 200, ring 1 is inset 25 with size 150 and ring 3 is inset
            ' 75 with size 50.
            gc.DrawEllipse(pn, rect.Left + i * RingGap, rect.Top + i * RingGap, rect.Width - 2 * i * RingGap, rect.Height - 2 * i * RingGap)
        Next
        gc.Dispose()
    End Sub

    Private Sub Lighting()
        Dim gp As GraphicsPath = New GraphicsPath()
        gp.AddPie(Me.rect, fAngle, 50)
        ' The gradient is bright green at the disc centre and fades to transparent toward the
        ' wedge's outer edge.
        Dim pgb As PathGradientBrush = New PathGradientBrush(gp)
        pgb.CenterPoint = New PointF((rect.Left + rect.Right) \ 2, (rect.Top + rect.Bottom) \ 2)
        pgb.CenterColor = Color.LightGreen
        pgb.SurroundColors = New Color() {Color.Transparent}
        Dim grad As Graphics = Me.CreateGraphics()
        grad.FillPie(pgb, Me.rect, fAngle, 50)
        grad.Dispose()
        pgb.Dispose()
        gp.Dispose()
        ' Starting at 10, it takes 59 ticks to reach 364 and trigger the reset, about 5.3 seconds
        ' at 90 ms per tick.
        fAngle += 6
    End Sub

    Private Sub Radar_BgColor()
        Dim bg As Graphics = Me.CreateGraphics()
        bg.FillPie(System.Drawing.Brushes.Green, Me.rect, 0, 360)
        bg.Dispose()
    End Sub

    Private Sub TestAnimation_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Dim ctrl As Control = CType(sender, Control)
        If ctrl.Size.Height <> ctrl.Size.Width Then
            ' Height is set to the width so the control stays square and the ellipses drawn in
            ' rect stay circular.
            ctrl.Size = New Size(ctrl.Size.Width, ctrl.Size.Width)
        End If
    End Sub
End Class
