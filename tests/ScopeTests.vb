Public Class ScopeTests
    Private Const Hidden As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic

    ' Shows a Form holding one sybevel, focuses the control so that Enter starts the sweep.
    Private Shared Function ShowScope() As sybevel
        Dim frm As New Form()
        Dim scope As New sybevel()
        frm.Controls.Add(scope)
        frm.Show()
        scope.Focus()
        Pump(400)
        Return scope
    End Function

    Private Shared Sub Close(ByVal scope As sybevel)
        scope.FindForm().Dispose()
    End Sub

    Private Shared Sub Pump(ByVal ms As Integer)
        Dim stopAt As Date = Date.Now.AddMilliseconds(ms)
        Do While Date.Now < stopAt
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    Private Shared Function Field(ByVal scope As sybevel, ByVal name As String) As Object
        Return GetType(sybevel).GetField(name, Hidden).GetValue(scope)
    End Function

    Private Shared Sub Tick(ByVal scope As sybevel)
        GetType(sybevel).GetMethod("SweepTimer_Tick", Hidden).Invoke(scope, New Object() {scope, EventArgs.Empty})
    End Sub

    Private Shared Function Shot(ByVal scope As sybevel) As Bitmap
        Dim bmp As New Bitmap(scope.Width, scope.Height)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.CopyFromScreen(scope.PointToScreen(Point.Empty), Point.Empty, bmp.Size)
        End Using
        Return bmp
    End Function

    Private Shared Function Count(ByVal bmp As Bitmap, ByVal box As Rectangle, ByVal test As Func(Of Color, Boolean)) As Integer
        Dim n As Integer = 0
        box.Intersect(New Rectangle(Point.Empty, bmp.Size))
        For x As Integer = box.Left To box.Right - 1
            For y As Integer = box.Top To box.Bottom - 1
                If test(bmp.GetPixel(x, y)) Then n += 1
            Next
        Next
        Return n
    End Function

    ' Light runs met walking from the centre towards the rim (left out), 3 px beside the axis.
    Private Shared Function Rings(ByVal bmp As Bitmap, ByVal dx As Integer, ByVal dy As Integer) As Integer
        Dim c As Integer = bmp.Width \ 2, n As Integer = 0, lit As Boolean = False
        For r As Integer = 0 To c - 4
            Dim light As Boolean = bmp.GetPixel(c + dx * r - dy * 3, c + dy * r + dx * 3).G > 180
            If light AndAlso Not lit Then n += 1
            lit = light
        Next
        Return n
    End Function

    <Fact>
    Public Sub DrawsDiscAndRings()
        Dim scope = ShowScope()
        Using bmp = Shot(scope)
            Dim all As New Rectangle(Point.Empty, bmp.Size)
            Assert.True(Count(bmp, all, Function(c) c.ToArgb() = Color.Green.ToArgb()) > bmp.Width * bmp.Height \ 3)
            ' Three inner rings; the beam covers at most one of the four directions.
            Assert.True(Math.Max(Math.Max(Rings(bmp, 1, 0), Rings(bmp, -1, 0)), Math.Max(Rings(bmp, 0, 1), Rings(bmp, 0, -1))) >= 3)
            Assert.NotEqual(Color.Green.ToArgb(), bmp.GetPixel(2, 2).ToArgb())
        End Using
        Close(scope)
    End Sub

    ' The six positions the targets are drawn at.
    Private Shared Function Targets(ByVal scope As sybevel) As String
        Return String.Join(",", New String() {"xrnd_char", "yrnd_char", "xrnd_num", "yrnd_num", "xrnd_obj", "yrnd_obj"}.Select(Function(n) CStr(Field(scope, n))))
    End Function

    <Fact>
    Public Sub SweepsAndWrapsAndRerollsTargetsOncePerTurn()
        Dim scope = ShowScope()
        Dim seen As New HashSet(Of String)
        For i As Integer = 1 To 20
            Pump(50)
            Dim x As Integer = Field(scope, "xrnd_char"), y As Integer = Field(scope, "yrnd_char")
            Assert.InRange(x, 30, 30 + scope.Width \ 2)
            Assert.InRange(y, 25, 25 + scope.Height \ 2)
            Assert.InRange(CInt(Field(scope, "xrnd_obj")), 20, 119)
            Assert.InRange(CInt(Field(scope, "yrnd_obj")), 20, 119)
            seen.Add(Targets(scope))
        Next
        ' Rolled once when the sweep starts, then kept for the rest of the turn.
        Assert.Equal(1, seen.Count)
        scope.AniControl(False)
        Dim angle As FieldInfo = GetType(sybevel).GetField("fAngle", Hidden)
        angle.SetValue(scope, 352.0F)
        Tick(scope)
        Assert.Equal(358.0F, angle.GetValue(scope))
        Tick(scope)
        Dim before As String = Targets(scope)
        Tick(scope)
        ' 364 wraps to 10, which is drawn, then advances by six.
        Assert.Equal(16.0F, angle.GetValue(scope))
        Pump(300)
        Assert.NotEqual(before, Targets(scope))
        Close(scope)
    End Sub

    <Fact>
    Public Sub AniControlStopsAndRestartsSweep()
        Dim scope = ShowScope()
        scope.AniControl(False)
        Dim stopped As Single = Field(scope, "fAngle")
        Pump(300)
        Assert.Equal(stopped, Field(scope, "fAngle"))
        scope.AniControl(True)
        Pump(300)
        Assert.NotEqual(stopped, Field(scope, "fAngle"))
        ' Entered again after focus has left, the sweep still takes one step a tick.
        Dim frm As Form = scope.FindForm(), other As New Button()
        frm.Controls.Add(other)
        frm.ActiveControl = other
        Pump(100)
        frm.ActiveControl = scope
        Pump(100)
        scope.AniControl(False)
        Dim angle As FieldInfo = GetType(sybevel).GetField("fAngle", Hidden)
        angle.SetValue(scope, 100.0F)
        GetType(Timer).GetMethod("OnTick", Hidden).Invoke(Field(scope, "SweepTimer"), New Object() {EventArgs.Empty})
        Assert.Equal(106.0F, angle.GetValue(scope))
        Close(scope)
    End Sub

    <Fact>
    Public Sub DisposingFormWhileSweepingStopsTimers()
        Dim scope = ShowScope()
        scope.FindForm().Dispose()
        Pump(300)
        Assert.True(scope.IsDisposed)
    End Sub

    <Fact>
    Public Sub ResizeKeepsSquareWidthWins()
        Dim scope = ShowScope()
        scope.Size = New Size(197, 171)
        Assert.Equal(New Size(197, 197), scope.Size)
        Close(scope)
    End Sub

    <Fact>
    Public Sub DrawsBlipAndLabels()
        Dim scope = ShowScope()
        scope.AniControl(False)
        ' One more frame at the current positions.
        Tick(scope)
        Dim blip As Rectangle = Field(scope, "rectobj")
        Dim label As New Rectangle(Field(scope, "xrnd_char"), Field(scope, "yrnd_char"), 40, 16)
        Dim number As New Rectangle(Field(scope, "xrnd_num"), Field(scope, "yrnd_num"), 40, 16)
        Using bmp = Shot(scope)
            Assert.True(Count(bmp, blip, Function(c) c.ToArgb() = Color.Red.ToArgb()) > 0)
            Assert.True(Count(bmp, label, Function(c) c.R > 100 AndAlso c.R < 180 AndAlso c.G < 50 AndAlso c.B < 50) > 0)
            Assert.True(Count(bmp, number, Function(c) c.R > 200 AndAlso c.G > 200 AndAlso c.B < 100) > 0)
        End Using
        Close(scope)
    End Sub
End Class
