Imports System.Drawing
Imports System.Reflection
Imports XYChartNet
Imports XYChartNet.XYChartNETCtl
Imports Xunit

''' <summary>
''' The scales of a drawn chart: two profiles of known data, the curve's pixels where the scales put
''' them, auto and manual limits, log and date-time tick labels, the limits the control mends, and
''' the layout of Y stacks.
''' Scale results are read from the control's typXScale/typYScale, tick labels through its own
''' FormatTickValue.
''' </summary>
<Collection("Chart")>
Public Class ChartScaleTests

    ' Profile 0 is y = 0.8x + 10 and profile 1 is y = 90 - 0.5x, at x = 0, 10, ..., 100.
    Private Shared Function Drawn(ByVal setup As Action(Of XYChartNETCtl), Optional ByVal ys As Func(Of Double, Double) = Nothing) As ChartForm
        Dim f As New ChartForm()
        Dim c As XYChartNETCtl = f.Chart
        Dim data(10, 3) As Double
        c.NumProfiles = 2
        c.Legend.Visible = False
        For p As Integer = 0 To 1
            c.Profile(p).LineColor = If(p = 0, Color.Red, Color.Blue)
            c.Profile(p).MarkerOption = LineOptions.loNone
        Next
        For r As Integer = 0 To 10
            data(r, 0) = r * 10 : data(r, 2) = r * 10
            data(r, 1) = If(ys Is Nothing, 0.8 * r * 10 + 10, ys(r * 10))
            data(r, 3) = 90 - 0.5 * r * 10
        Next
        setup(c)
        c.Trend.Enable = True
        c.Trend.AddData(11, data)
        c.Refresh()
        f.Pump()
        Return f
    End Function

    Private Shared Sub Manual(ByVal s As C_Scale, ByVal min As Double, ByVal max As Double)
        s.ScaleMode = ScaleModes.smManual
        s.ScaleManualMin = min
        s.ScaleManualMax = max
    End Sub

    ' The control's typXScale(i) or typYScale(i), and a field of such a structure.
    Private Shared Function Scale(ByVal c As XYChartNETCtl, ByVal field As String, ByVal i As Integer) As Object
        Return CType(GetType(XYChartNETCtl).GetField(field, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(c), Array).GetValue(i)
    End Function

    Private Shared Function Fld(ByVal o As Object, ByVal name As String) As Object
        Return o.GetType().GetField(name).GetValue(o)
    End Function

    Private Shared Function Results(ByVal c As XYChartNETCtl, ByVal field As String, ByVal i As Integer) As Object
        Return Fld(Scale(c, field, i), "Results")
    End Function

    Private Shared Function R(ByVal res As Object, ByVal name As String) As Double
        Return CDbl(Fld(res, name))
    End Function

    ' The labels of the major ticks, through the control's FormatTickValue.
    Private Shared Function Labels(ByVal c As XYChartNETCtl, ByVal field As String, ByVal i As Integer) As String()
        Dim s As Object = Scale(c, field, i), res As Object = Fld(s, "Results")
        Dim bLog As Boolean = CBool(Fld(Fld(s, "Properties"), "bLog"))
        Dim fmt As MethodInfo = GetType(XYChartNETCtl).GetMethod("FormatTickValue", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return Enumerable.Range(0, CInt(R(res, "xNumMajorTicks"))).Select(Function(k) CStr(fmt.Invoke(c, New Object() {
            If(bLog, 10 ^ (R(res, "dLogMin") + k * R(res, "dLogScale")), R(res, "dMin") + k * R(res, "dScale")), s}))).ToArray()
    End Function

    ' The pixel a value has on a linear scale: first tick plus steps times pixels a step (Y runs up).
    Private Shared Function Pixel(ByVal res As Object, ByVal v As Double, ByVal vertical As Boolean) As Double
        Return R(res, "dMinPosPixels") + If(vertical, -1, 1) * (v - R(res, "dMin")) / R(res, "dScale") * R(res, "dScalePixels")
    End Function

    Private Shared Function Near(ByVal bmp As Bitmap, ByVal x As Double, ByVal y As Double, ByVal col As Color) As Boolean
        For dx As Integer = -2 To 2
            For dy As Integer = -2 To 2
                Dim p As Color = bmp.GetPixel(CInt(x) + dx, CInt(y) + dy)
                If Math.Abs(CInt(p.R) - col.R) + Math.Abs(CInt(p.G) - col.G) + Math.Abs(CInt(p.B) - col.B) < 90 Then Return True
            Next
        Next
        Return False
    End Function

    <Fact>
    Public Sub CurvesLieWhereTheScalesPutThem()
        Using f = Drawn(Sub(c) Manual(c.XAxis(0).Scale, 0, 100))
            Dim bmp As Bitmap = f.Chart.GetChartImage()
            Dim rx = Results(f.Chart, "typXScale", 0), ry = Results(f.Chart, "typYScale", 0)
            For x As Integer = 0 To 100 Step 10
                Assert.True(Near(bmp, Pixel(rx, x, False), Pixel(ry, 0.8 * x + 10, True), Color.Red), "profile 0 at x=" & x)
                Assert.True(Near(bmp, Pixel(rx, x, False), Pixel(ry, 90 - 0.5 * x, True), Color.Blue), "profile 1 at x=" & x)
            Next
            Assert.Empty(f.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub AutoScaleCoversTheDataOnWholeTicks()
        Using f = Drawn(Sub(c) c.YAxis(0).Scale.ScaleMode = ScaleModes.smAuto, Function(x) x * 0.461 - 3.7)
            Dim ry = Results(f.Chart, "typYScale", 0)
            Assert.True(R(ry, "dAbsMin") <= -3.7 And R(ry, "dAbsMax") >= 90, "auto Y spans " & R(ry, "dAbsMin") & ".." & R(ry, "dAbsMax"))
            ' Widened to the enclosing ticks: the first and last tick are the ends.
            Assert.Equal(R(ry, "dAbsMin"), R(ry, "dMin"), 9)
            Assert.Equal(R(ry, "dAbsMax"), R(ry, "dMax"), 9)
        End Using
    End Sub

    <Fact>
    Public Sub ManualLimitsAreHonoured()
        ' The ends stay where they are set, between ticks, whatever factor profile 1's own axes have.
        Using f = Drawn(Sub(c)
                            c.NumXScales = 2
                            c.NumYScales = 2
                            c.Profile(1).XScale = 1
                            c.Profile(1).YScale = 1
                            c.XAxis(1).Scale.ScaleFactor = 10
                            c.YAxis(1).Scale.ScaleFactor = 10
                            Manual(c.XAxis(0).Scale, 0, 100)
                            Manual(c.YAxis(0).Scale, 19, 81)
                        End Sub)
            Dim rx = Results(f.Chart, "typXScale", 0), ry = Results(f.Chart, "typYScale", 0)
            Assert.Equal(100.0, R(rx, "dAbsMax"))
            Assert.Equal(19.0, R(ry, "dAbsMin"))
            Assert.Equal(81.0, R(ry, "dAbsMax"))
            Dim l = Labels(f.Chart, "typYScale", 0)
            Assert.Equal("20", l.First())
            Assert.Equal("80", l.Last())
        End Using
    End Sub

    <Fact>
    Public Sub TrendShowsTheLastDisplayLengthOfX()
        Using f = Drawn(Sub(c)
                            c.Trend.Enable = True
                            c.Trend.DisplayLength = 30
                        End Sub)
            Dim rx = Results(f.Chart, "typXScale", 0)
            Assert.InRange(R(rx, "dAbsMin"), 60.0, 70.0)
            Assert.InRange(R(rx, "dAbsMax"), 100.0, 110.0)
            Assert.Empty(f.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub MinEqualToMaxOrAboveItIsMended()
        Using f = Drawn(Sub(c)
                            c.NumYScales = 2
                            c.Profile(1).YScale = 1
                            Manual(c.YAxis(0).Scale, 40, 40)
                            Manual(c.YAxis(1).Scale, 100, 0)
                        End Sub)
            Dim r0 = Results(f.Chart, "typYScale", 0), r1 = Results(f.Chart, "typYScale", 1)
            Assert.True(R(r0, "dAbsMin") < 40 And R(r0, "dAbsMax") > 40 And R(r0, "xNumMajorTicks") >= 2)
            Assert.Equal(0.0, R(r1, "dAbsMin"))
            Assert.Equal(100.0, R(r1, "dAbsMax"))
            Assert.Empty(f.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub AutoLabelsAreShortAndZeroIsZero()
        Using f = Drawn(Sub(c)
                            Manual(c.YAxis(0).Scale, -0.3, 0.3)
                            c.YAxis(0).Scale.ScaleInterval = 0.1
                        End Sub)
            Assert.Equal({"-0.3", "-0.2", "-0.1", "0", "0.1", "0.2", "0.3"}, Labels(f.Chart, "typYScale", 0))
        End Using
    End Sub

    <Fact>
    Public Sub TinyStepsGetTheirDecimals()
        ' A step of 1E-05 or 5E-06 is written in exponent form; labels keep its decimals.
        Using f = Drawn(Sub(c)
                            Manual(c.YAxis(0).Scale, 0, 0.00004)
                            c.YAxis(0).Scale.ScaleInterval = 0.00001
                        End Sub)
            Assert.Equal({"0", "1E-05", "2E-05", "3E-05", "4E-05"}, Labels(f.Chart, "typYScale", 0))
        End Using
        Using f = Drawn(Sub(c)
                            Manual(c.YAxis(0).Scale, 0, 0.00001)
                            c.YAxis(0).Scale.ScaleInterval = 0.000005
                        End Sub)
            Assert.Equal({"0", "5E-06", "1E-05"}, Labels(f.Chart, "typYScale", 0))
        End Using
        ' A mantissa's own decimals count too.
        Using f = Drawn(Sub(c)
                            Manual(c.YAxis(0).Scale, 0, 0.0000375)
                            c.YAxis(0).Scale.ScaleInterval = 0.0000125
                        End Sub)
            Assert.Equal({"0", "1.25E-05", "2.5E-05", "3.75E-05"}, Labels(f.Chart, "typYScale", 0))
        End Using
    End Sub

    <Fact>
    Public Sub LogScaleTicksAreDecades()
        Using f = Drawn(Sub(c)
                            c.YAxis(0).Scale.ScaleType = ScaleTypes.stLog
                            Manual(c.YAxis(0).Scale, 0.3, 7000)
                            c.XAxis(0).Scale.ScaleType = ScaleTypes.stLog
                            Manual(c.XAxis(0).Scale, 1, 100)
                        End Sub)
            Assert.Equal({"1", "10", "100", "1000"}, Labels(f.Chart, "typYScale", 0))
            Assert.Equal({"1", "10", "100"}, Labels(f.Chart, "typXScale", 0))
            Assert.Empty(f.Dialogs)
        End Using
    End Sub

    ' The plot of a Y stack, as the stack reports it.
    Private Shared Function StackPlot(ByVal c As XYChartNETCtl, ByVal i As Integer) As Rectangle
        Dim s = CType(GetType(XYChartNETCtl).GetField("m_YStack", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(c), C_YStack())(i)
        Return New Rectangle(s.Left, s.Top, s.Width, s.Height)
    End Function

    <Fact>
    Public Sub StacksAreLaidOutByTheirOwnScales()
        ' Stacks of 2, 1, 1 and 1 y scales, stack 0 with a large tick font: the gap over stack 2
        ' is what stack 1 and stack 2 overhang (xScaleOffset less xLabelOffset below stack 1,
        ' xScaleOffset above stack 2).
        Using f = Drawn(Sub(c)
                            c.NumYScales = 5
                            c.YAxis(0).Scale.TicksFont = New Font(FontFamily.GenericSansSerif, 24)
                            CType(c.Parent, ChartForm).StackY(2, 1, 1, 1)
                        End Sub)
            Dim p1 = StackPlot(f.Chart, 1), p2 = StackPlot(f.Chart, 2)
            Dim o1 = Fld(Scale(f.Chart, "typYScale", 2), "Properties"), o2 = Fld(Scale(f.Chart, "typYScale", 3), "Properties")
            Assert.Equal(CInt(Fld(o1, "xScaleOffset")) - CInt(Fld(o1, "xLabelOffset")) + CInt(Fld(o2, "xScaleOffset")), p2.Top - p1.Bottom)
            Assert.Empty(f.Dialogs)
        End Using
        ' Stacks asking for 3 y scales of 2: the third is dropped, with no message box (whose
        ' message loop would lay the chart out again inside the first layout).
        Using f = Drawn(Sub(c)
                            c.NumYScales = 2
                            c.LogEvent.DisplayErrorMsg = False
                            CType(c.Parent, ChartForm).StackY(1, 1, 1)
                        End Sub)
            Dim p0 = StackPlot(f.Chart, 0), p1 = StackPlot(f.Chart, 1)
            Assert.True(p0.Height > 50 And p1.Top > p0.Bottom And p1.Bottom > p1.Top + 50, "stacks " & p0.ToString() & " " & p1.ToString())
        End Using
    End Sub

    <Fact>
    Public Sub DateTimeTicksFallOnClockSteps()
        Dim t0 As Date = New Date(2024, 5, 6, 12, 0, 3)
        Using f = Drawn(Sub(c)
                            c.XAxis(0).Scale.FormatStyle = FormatStyles.fsDateTime
                            c.XAxis(0).Scale.DateTimeFormat = "HH:mm:ss"
                            Manual(c.XAxis(0).Scale, t0.ToOADate(), t0.AddSeconds(58).ToOADate())
                        End Sub)
            Dim l = Labels(f.Chart, "typXScale", 0)
            Dim steps = l.Zip(l.Skip(1), Function(a, b) (TimeSpan.Parse(b) - TimeSpan.Parse(a)).TotalSeconds).Distinct().ToArray()
            Assert.Single(steps)
            Assert.Contains(steps(0), {5.0, 10.0, 15.0, 30.0})
            ' The first tick is the first clock step after the set start, the last one is 12:01:00.
            Dim first As Double = TimeSpan.Parse(l.First()).TotalSeconds - t0.TimeOfDay.TotalSeconds
            Assert.InRange(first, 0.0, steps(0))
            Assert.Equal(0.0, TimeSpan.Parse(l.First()).TotalSeconds Mod steps(0))
            Assert.Equal("12:01:00", l.Last())
        End Using
    End Sub

End Class
