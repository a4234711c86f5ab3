Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports XYChartNet
Imports Xunit

''' <summary>
''' The toolbar and the mouse on a chart shown under Xvfb, driven through the control's own mouse
''' handlers (OnMouseDown/Move/Up, OnClick) at the pixels a user would click: zoom box and zoom
''' out all, pan and the scroll bars, crosshairs, the events raised to the host and
''' the toolbar tooltip. Private layout and scale state is read by reflection.
''' </summary>
<Collection("Chart")>
Public Class ChartToolbarTests

    ''' <summary>
    ''' Reaches the chart's private fields and the protected handlers declared on Control. Member
    ''' also adds Public, so it finds public fields of the nested records as well.
    ''' </summary>
    Private Const AnyInstance As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>
    ''' A form whose chart holds y = x / 2 for x = first..first + 99, laid out and drawn; setup, if
    ''' given, runs on the chart before the data goes in.
    ''' </summary>
    Private Shared Function NewChart(Optional ByVal first As Integer = 0, Optional ByVal setup As Action(Of XYChartNETCtl) = Nothing) As ChartForm
        Dim f As New ChartForm(700, 450)
        ' Rows by columns: column 0 holds x and column 1 holds y. With first = 0 the last row is
        ' (99, 49.5). With first = 1, as the log test uses, x runs 1..100 and y runs 0.5..50, so
        ' no value is zero.
        Dim d(99, 1) As Double
        For r As Integer = 0 To 99
            d(r, 0) = first + r : d(r, 1) = (first + r) / 2
        Next
        f.Chart.Profile(0).Label = "half"
        ' Runs before AddData, so settings such as log scales, manual limits and hidden bars are
        ' in place when the data is scaled.
        If setup IsNot Nothing Then setup(f.Chart)
        ' Data goes in through the trend; off again, so a Refresh leaves the toolbar state alone.
        f.Chart.Trend.Enable = True
        ' Set to the 100 rows that AddData passes in.
        f.Chart.Trend.DisplayLength = 100
        f.Chart.Trend.AddData(100, d)
        f.Chart.Trend.Enable = False
        ' Refresh and Pump let layout and scaling run, so the private fields that the helpers read
        ' hold real values before any test reads them.
        f.Chart.Refresh()
        f.Pump()
        Return f
    End Function

    Private Shared Function Field(ByVal c As XYChartNETCtl, ByVal name As String) As Object
        ' GetField returns Nothing for a name it does not find, so a wrong name ends here in a
        ' NullReferenceException.
        Return GetType(XYChartNETCtl).GetField(name, AnyInstance).GetValue(c)
    End Function

    Private Shared Function Member(ByVal o As Object, ByVal name As String) As Object
        ' Looks up the field on the object's runtime type, so boxed structures and classes both
        ' work. Only fields are found, not properties.
        Return o.GetType().GetField(name, BindingFlags.Public Or AnyInstance).GetValue(o)
    End Function

    ''' <summary>The range scale 0 of "typXScale" or "typYScale" shows.</summary>
    Private Shared Function Range(ByVal c As XYChartNETCtl, ByVal scales As String) As Double()
        ' The scale field is an array with one record per axis; element 0 is the first axis. Its
        ' Results member holds the computed absolute minimum and maximum, which come back as {min,
        ' max}.
        Dim results As Object = Member(CType(Field(c, scales), Array).GetValue(0), "Results")
        Return {CDbl(Member(results, "dAbsMin")), CDbl(Member(results, "dAbsMax"))}
    End Function

    ''' <summary>Plot rectangle of stack 0: left, top, width, height.</summary>
    Private Shared Function Plot(ByVal c As XYChartNETCtl) As Rectangle
        ' Left and width are single values shared by every stack. Top and height are arrays
        ' indexed by Y stack, and only stack 0's entry is taken.
        Return New Rectangle(CInt(Field(c, "gScaleLeft")), CInt(CType(Field(c, "gScaleTop"), Array).GetValue(0)),
                             CInt(Field(c, "gScaleWidth")), CInt(CType(Field(c, "gScaleHeight"), Array).GetValue(0)))
    End Function

    Private Shared Function Area(ByVal c As XYChartNETCtl, ByVal name As String) As Rectangle
        Dim o As Object = Field(c, name)
        ' Some layout areas are kept per stack as arrays; for those, stack 0's element is used.
        If TypeOf o Is Array Then o = CType(o, Array).GetValue(0)
        Return New Rectangle(CInt(Member(o, "Left")), CInt(Member(o, "Top")), CInt(Member(o, "Width")), CInt(Member(o, "Height")))
    End Function

    Private Shared Sub Mouse(ByVal c As XYChartNETCtl, ByVal handler As String, ByVal x As Integer, ByVal y As Integer,
                             Optional ByVal button As MouseButtons = MouseButtons.Left)
        ' Invokes the protected Control method by name, so the chart's own override runs as it
        ' would for a real message. The event has a click count of 1 and a wheel delta of 0.
        GetType(Control).GetMethod(handler, AnyInstance).Invoke(c, {New MouseEventArgs(button, 1, x, y, 0)})
    End Sub

    ''' <summary>Press and release at one point, then the Click the control gets from that.</summary>
    Private Shared Sub ClickAt(ByVal c As XYChartNETCtl, ByVal x As Integer, ByVal y As Integer)
        ' This is the order WinForms itself uses on a release: Click comes before MouseUp.
        Mouse(c, "OnMouseDown", x, y)
        Mouse(c, "OnClick", x, y)
        Mouse(c, "OnMouseUp", x, y)
    End Sub

    Private Shared Sub Drag(ByVal c As XYChartNETCtl, ByVal p1 As Point, ByVal p2 As Point)
        Mouse(c, "OnMouseDown", p1.X, p1.Y)
        ' Moves first to the midpoint, rounded down by integer division, and then to the end
        ' point. The handlers therefore see a drag in progress before the release.
        Mouse(c, "OnMouseMove", (p1.X + p2.X) \ 2, (p1.Y + p2.Y) \ 2)
        Mouse(c, "OnMouseMove", p2.X, p2.Y)
        Mouse(c, "OnMouseUp", p2.X, p2.Y)
    End Sub

    ''' <summary>Toolbar buttons (all visible, docked on top) sit in 24 pixel slots.</summary>
    Private Shared Sub ClickButton(ByVal f As ChartForm, ByVal index As Integer)
        ' Button n is clicked at its slot centre, x = 24n + 12 and y = 12; button 1 is clicked at
        ' (36, 12) and button 3 at (84, 12). In these tests 0 turns crosshairs off, 1 picks the
        ' zoom box, 2 zooms out all and 3 picks pan. Pump(100) gives the control time to act on
        ' the click.
        ClickAt(f.Chart, 24 * index + 12, 12)
        f.Pump(100)
    End Sub

    Private Shared Function ZoomBox(ByVal f As ChartForm) As Double()
        Dim p As Rectangle = Plot(f.Chart)
        ClickButton(f, 1)
        ' Drags from the quarter point to the three-quarter point of the plot. For a plot 400 wide
        ' at left 60, the drag runs from x = 160 to x = 360, so the new X window should be about
        ' the middle half of the old one.
        Drag(f.Chart, New Point(p.Left + p.Width \ 4, p.Top + p.Height \ 4), New Point(p.Left + 3 * p.Width \ 4, p.Top + 3 * p.Height \ 4))
        f.Pump(100)
        Return Range(f.Chart, "typXScale")
    End Function

    <Fact>
    Public Sub ZoomBoxSetsTheScalesAndZoomOutAllRestoresThem()
        Using f As ChartForm = NewChart()
            Dim c As XYChartNETCtl = f.Chart
            Dim log As New List(Of String)
            AddHandler c.ZoomInSelected, Sub() log.Add("in")
            AddHandler c.ZoomInComplete, Sub() log.Add("in done")
            AddHandler c.ZoomOutAllSelected, Sub() log.Add("all")
            AddHandler c.ZoomOutAllComplete, Sub() log.Add("all done")
            Dim x0 As Double() = Range(c, "typXScale"), y0 As Double() = Range(c, "typYScale")
            Dim span As Double = x0(1) - x0(0)

            Dim x1 As Double() = ZoomBox(f)
            Dim y1 As Double() = Range(c, "typYScale")
            Assert.Equal({"in", "in done"}, log)
            ' The box covered the middle half of the plot.
            Assert.InRange(x1(0), x0(0) + span * 0.2, x0(0) + span * 0.3)
            Assert.InRange(x1(1), x0(0) + span * 0.7, x0(0) + span * 0.8)
            ' Y is only required to narrow on both sides, not to match the box.
            Assert.True(y1(0) > y0(0) AndAlso y1(1) < y0(1), "Y window " & y1(0) & ".." & y1(1))

            ClickButton(f, 2)
            Assert.Equal({"in", "in done", "all", "all done"}, log)
            ' Zoom out all must restore the exact scale values, not just values close to them.
            Assert.Equal(x0, Range(c, "typXScale"))
            Assert.Equal(y0, Range(c, "typYScale"))
            Assert.Empty(f.Dialogs)
            ' After zoom out all, the horizontal bar is hidden again. The pan test shows that a
            ' zoom makes it visible.
            Assert.False(c.Controls.OfType(Of HScrollBar).Single().Visible)
        End Using
    End Sub

    <Fact>
    Public Sub AZoomBoxOfNoWidthOrHeightChangesNothing()
        Using f As ChartForm = NewChart()
            Dim c As XYChartNETCtl = f.Chart
            Dim done As Integer = 0
            AddHandler c.ZoomInComplete, Sub() done += 1
            Dim x0 As Double() = Range(c, "typXScale"), y0 As Double() = Range(c, "typYScale")
            Dim p As Rectangle = Plot(c)
            ClickButton(f, 1)
            ' First a click with no movement, then a purely vertical drag and a purely horizontal
            ' drag. Each box has zero width or zero height, so none of them may zoom or raise
            ' ZoomInComplete.
            ClickAt(c, p.Left + p.Width \ 2, p.Top + p.Height \ 2)
            Drag(c, New Point(p.Left + 20, p.Top + 20), New Point(p.Left + 20, p.Top + 120))
            Drag(c, New Point(p.Left + 20, p.Top + 20), New Point(p.Left + 120, p.Top + 20))
            f.Pump(100)
            Assert.Equal(0, done)
            Assert.Equal(x0, Range(c, "typXScale"))
            Assert.Equal(y0, Range(c, "typYScale"))
            Assert.Empty(f.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub PanAndTheScrollBarsMoveTheZoomedWindow()
        Using f As ChartForm = NewChart()
            Dim c As XYChartNETCtl = f.Chart
            Dim scrolls As New List(Of String)
            AddHandler c.XScroll, Sub() scrolls.Add("x")
            AddHandler c.YScroll, Sub(i) scrolls.Add("y" & i)
            Dim x0 As Double() = Range(c, "typXScale")
            Dim x1 As Double() = ZoomBox(f)
            Dim hs As HScrollBar = c.Controls.OfType(Of HScrollBar).Single()
            ' Vertical bars are kept per Y stack in an ArrayList field. The horizontal bar is the
            ' only HScrollBar among the child controls.
            Dim vs As VScrollBar = CType(CType(Field(c, "VScrollArray"), ArrayList)(0), VScrollBar)
            Assert.True(hs.Visible AndAlso vs.Visible)

            ' Pan: drag the plot 60 pixels to the left, the window moves right by as much data.
            ClickButton(f, 3)
            Dim p As Rectangle = Plot(c)
            ' Data units per pixel in the zoomed window. A 60 pixel drag to the left should raise
            ' the lower bound by about 60 × perPixel; the 50..70 band allows for pixel rounding.
            Dim perPixel As Double = (x1(1) - x1(0)) / p.Width
            Drag(c, New Point(p.Left + p.Width \ 2, p.Top + p.Height \ 2), New Point(p.Left + p.Width \ 2 - 60, p.Top + p.Height \ 2))
            f.Pump(100)
            Dim x2 As Double() = Range(c, "typXScale")
            Assert.InRange(x2(0) - x1(0), 50 * perPixel, 70 * perPixel)
            ' Pan moves the window without resizing it, so the width must match to 6 decimal
            ' places.
            Assert.Equal(x1(1) - x1(0), x2(1) - x2(0), 6)

            ' The horizontal bar at its start shows the data from the scale's start.
            hs.Value = hs.Minimum
            ' Setting Value from code, with no user scroll, must still raise XScroll exactly once.
            ' Moving the bar to its Minimum brings the lower bound back to the unzoomed start.
            f.Pump(100)
            Assert.Equal({"x"}, scrolls)
            Assert.Equal(x0(0), Range(c, "typXScale")(0), 6)
            vs.Value = vs.Minimum
            f.Pump(100)
            ' YScroll passes the index of the stack whose bar moved, which here is stack 0.
            Assert.Equal({"x", "y0"}, scrolls)

            ' Scrollbars.HorizontalVisible hides the horizontal bar.
            c.Scrollbars.HorizontalVisible = False
            f.Pump(100)
            Assert.False(hs.Visible)
            Assert.True(vs.Visible)
            Assert.Empty(f.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub DraggingALogScaleMovesItsHiddenScrollBar()
        ' With the bars hidden a drag on a scale pans that scale alone; its bar, hidden or not,
        ' must follow. A bar's value / 1E9 is the share of the whole range, in decades, left of
        ' the X window or above the Y window.
        Using f As ChartForm = NewChart(1, Sub(ch)
                                               ch.Scrollbars.HorizontalVisible = False
                                               ch.Scrollbars.VerticalVisible = False
                                               ch.XAxis(0).Scale.ScaleType = XYChartNETCtl.ScaleTypes.stLog
                                               ch.YAxis(0).Scale.ScaleType = XYChartNETCtl.ScaleTypes.stLog
                                               ch.XAxis(0).Scale.ScaleMode = XYChartNETCtl.ScaleModes.smManual
                                               ch.XAxis(0).Scale.ScaleManualMin = 1
                                               ch.XAxis(0).Scale.ScaleManualMax = 1000
                                               ch.YAxis(0).Scale.ScaleMode = XYChartNETCtl.ScaleModes.smManual
                                               ch.YAxis(0).Scale.ScaleManualMin = 0.1
                                               ch.YAxis(0).Scale.ScaleManualMax = 1000
                                           End Sub)
            Dim c As XYChartNETCtl = f.Chart
            Dim hs As HScrollBar = c.Controls.OfType(Of HScrollBar).Single()
            Dim vs As VScrollBar = CType(CType(Field(c, "VScrollArray"), ArrayList)(0), VScrollBar)
            Dim x0 As Double() = Range(c, "typXScale"), y0 As Double() = Range(c, "typYScale")
            ' Zooms first, so there is a window that can move inside the full 1..1000 X range and
            ' the 0.1..1000 Y range.
            Dim x1 As Double() = ZoomBox(f), y1 As Double() = Range(c, "typYScale")
            Dim xs As Rectangle = Area(c, "XScaleNLabel"), ys As Rectangle = Area(c, "YScaleNLabel")
            ' Drags the X scale strip 60 pixels to the left at 5 pixels below its top, then the Y
            ' scale strip 40 pixels down at 5 pixels inside its left edge.
            Drag(c, New Point(xs.Left + xs.Width \ 2, xs.Top + 5), New Point(xs.Left + xs.Width \ 2 - 60, xs.Top + 5))
            Drag(c, New Point(ys.Left + 5, ys.Top + ys.Height \ 2), New Point(ys.Left + 5, ys.Top + ys.Height \ 2 + 40))
            f.Pump(100)
            Dim x2 As Double() = Range(c, "typXScale"), y2 As Double() = Range(c, "typYScale")
            ' Dragging left moves the X window up the data, and dragging down moves the Y window
            ' up. So the X lower bound and the Y upper bound must both grow.
            Assert.True(x2(0) > x1(0) AndAlso y2(1) > y1(1), "X " & x1(0) & " to " & x2(0) & ", Y " & y1(1) & " to " & y2(1))
            ' Measured in decades from the X scale's start. With x0 = 1..1000, three decades, a
            ' lower bound of 10 gives a share of 1/3, so the bar value should be near 333,333,333.
            Dim share As Double = Math.Log10(x2(0) / x0(0)) / Math.Log10(x0(1) / x0(0))
            Assert.InRange(hs.Value / 1000000000.0, share - 0.005, share + 0.005)
            ' For Y the share is measured from the top. With y0 = 0.1..1000, four decades, an
            ' upper bound of 100 gives log10(1000/100)/4 = 0.25.
            share = Math.Log10(y0(1) / y2(1)) / Math.Log10(y0(1) / y0(0))
            Assert.InRange(vs.Value / 1000000000.0, share - 0.005, share + 0.005)
            Assert.Empty(f.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub CrosshairsFollowTheMouseAndThePlotGetsItsSizeBack()
        Using f As ChartForm = NewChart()
            Dim c As XYChartNETCtl = f.Chart
            Dim log As New List(Of String)
            AddHandler c.CrossHairsSelected, Sub() log.Add("on")
            AddHandler c.CrossHairsMove, Sub() log.Add("move")
            AddHandler c.CrossHairsNotSelected, Sub() log.Add("off")
            c.Crosshairs.YCoordInLegend = True
            c.Refresh()
            f.Pump()
            ' Taken before crosshairs are turned on, so it can be checked after they are turned
            ' off.
            Dim p0 As Rectangle = Plot(c)
            Dim legend0 As Rectangle = Area(c, "LegendView")

            c.SetCrosshairsMode(True)
            f.Pump(100)
            Dim p1 As Rectangle = Plot(c)
            ' With YCoordInLegend set, the legend gets wider to hold the Y value, and the plot
            ' narrows by the same amount.
            Assert.True(p1.Width < p0.Width, "the legend makes room for the Y value")
            Mouse(c, "OnMouseDown", p1.Left + 40, p1.Top + 30)
            Mouse(c, "OnMouseMove", p1.Left + 50, p1.Top + 60)
            Mouse(c, "OnMouseUp", p1.Left + 50, p1.Top + 60)
            f.Pump(100)
            ' The crosshair ends at the release x, given in pixels.
            Assert.Equal(CDbl(p1.Left + 50), CDbl(Field(c, "XCrossHair")))
            ' The red vertical line is painted where the mouse is.
            Using bmp As New Bitmap(c.Width, c.Height)
                c.DrawToBitmap(bmp, New Rectangle(0, 0, c.Width, c.Height))
                ' Samples the crosshair's column 5 pixels above the plot's bottom edge.
                Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(p1.Left + 50, p1.Top + p1.Height - 5).ToArgb())
            End Using
            ' An arrow key moves it one pixel. The key message goes the way the message loop takes
            ' it: pre-processing (where dialog keys move the focus), then the window procedure.
            c.Focus()
            ' &H100 is WM_KEYDOWN, with the key code in wParam. Focus comes first so that the
            ' control is the one taking the key.
            Dim key As Message = Message.Create(c.Handle, &H100, New IntPtr(Keys.Left), IntPtr.Zero)
            ' If pre-processing consumes the key, for example as a dialog key, it never reaches
            ' WndProc. This is the same as in the real message loop. WndProc is protected, so it
            ' is reached by reflection.
            If c.PreProcessControlMessage(key) <> PreProcessControlState.MessageProcessed Then
                GetType(Control).GetMethod("WndProc", AnyInstance).Invoke(c, {key})
            End If
            f.Pump(100)
            ' The Left arrow moves the crosshair one pixel to the left, from p1.Left + 50 to
            ' p1.Left + 49.
            Assert.Equal(CDbl(p1.Left + 49), CDbl(Field(c, "XCrossHair")))

            ' Off by the button, on and off again: no drift.
            ClickButton(f, 0)
            c.SetCrosshairsMode(True)
            c.SetCrosshairsMode(False)
            f.Pump(100)
            ' The two moves come from the mouse gesture and the arrow key together. Turning
            ' crosshairs on or off, by SetCrosshairsMode or by toolbar button 0, raises the
            ' selected and not-selected events.
            Assert.Equal({"on", "move", "move", "off", "on", "off"}, log)
            ' Exact equality means repeated toggling never adds to or takes from the plot and
            ' legend sizes.
            Assert.Equal(p0, Plot(c))
            Assert.Equal(legend0, Area(c, "LegendView"))
            Assert.Empty(f.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub CrosshairsMoveEveryYStackAlike()
        ' Two Y stacks, the legend on the left: the legend widens for the Y value and every plot
        ' moves right by as much, and back.
        Using f As ChartForm = NewChart()
            Dim c As XYChartNETCtl = f.Chart
            c.NumYScales = 2
            f.StackY(1, 1)
            c.Legend.Position = XYChartNETCtl.RLPositionOptions.rlLeft
            c.Crosshairs.YCoordInLegend = True
            c.Refresh()
            f.Pump()
            ' One layout record per Y stack. The records are read after each mode change, so they
            ' show the current left edge and width.
            Dim stacks = CType(Field(c, "m_YStack"), XYChartNETCtl.C_YStack())
            Dim left0 As Integer = stacks(0).Left
            For Each mode As Boolean In {True, False}
                c.SetCrosshairsMode(mode)
                f.Pump(100)
                ' With the legend on the left, turning crosshairs on shifts stack 0 right by
                ' exactly LegendProfValWidth, and turning them off puts it back at left0.
                Assert.Equal(If(mode, left0 + CInt(Field(c, "LegendProfValWidth")), left0), stacks(0).Left)
                ' Every stack follows stack 0, with the same left edge and width.
                Assert.Equal(stacks(0).Left, stacks(1).Left)
                Assert.Equal(stacks(0).Width, stacks(1).Width)
            Next
            Assert.Empty(f.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub ClicksOnThePlotScalesAndLegendRaiseTheirEvents()
        Using f As ChartForm = NewChart()
            Dim c As XYChartNETCtl = f.Chart
            Dim log As New List(Of String)
            AddHandler c.Click, Sub(x, y) log.Add("click " & x & "," & y)
            AddHandler c.DoubleClick, Sub(x, y) log.Add("double " & x & "," & y)
            AddHandler c.PlotClick, Sub(i, x, y) log.Add("plot " & i & " " & x & "," & y)
            AddHandler c.PlotDoubleClick, Sub(i, x, y) log.Add("plot double " & i)
            AddHandler c.XScaleClick, Sub(i, x, y) log.Add("x scale " & i)
            AddHandler c.XScaleDoubleClick, Sub(i, x, y) log.Add("x scale double " & i)
            AddHandler c.YScaleClick, Sub(i, x, y) log.Add("y scale " & i)
            AddHandler c.YScaleDoubleClick, Sub(i, x, y) log.Add("y scale double " & i)
            AddHandler c.LegendClick, Sub(b, pr, sc, x, y) log.Add("legend " & b.ToString())
            AddHandler c.LegendDoubleClick, Sub(pr, sc, x, y) log.Add("legend double")

            Dim p As Rectangle = Plot(c)
            ' First a click, then a down, double click, up sequence at the same plot point. Each
            ' raises the general event first and then the plot event, which carries stack index 0.
            ClickAt(c, p.Left + 30, p.Top + 40)
            Mouse(c, "OnMouseDown", p.Left + 30, p.Top + 40)
            Mouse(c, "OnDoubleClick", p.Left + 30, p.Top + 40)
            Mouse(c, "OnMouseUp", p.Left + 30, p.Top + 40)
            Assert.Equal({"click " & (p.Left + 30) & "," & (p.Top + 40), "plot 0 " & (p.Left + 30) & "," & (p.Top + 40),
                          "double " & (p.Left + 30) & "," & (p.Top + 40), "plot double 0"}, log)

            log.Clear()
            Dim xs As Rectangle = Area(c, "XScaleNLabel"), ys As Rectangle = Area(c, "YScaleNLabel"), lg As Rectangle = Area(c, "LegendView")
            ClickAt(c, xs.Left + xs.Width \ 2, xs.Top + xs.Height \ 2)
            ClickAt(c, ys.Left + ys.Width \ 2, ys.Top + ys.Height \ 2)
            ClickAt(c, lg.Left + 5, lg.Top + 3)
            Mouse(c, "OnDoubleClick", lg.Left + 5, lg.Top + 3)
            ' The general click and double entries are filtered out, since every click raises them
            ' as well. A legend click reports the mouse button, here Left.
            Assert.Equal({"x scale 0", "y scale 0", "legend Left", "legend double"}, log.Where(Function(s) Not s.StartsWith("click") AndAlso Not s.StartsWith("double")))
            Assert.Empty(f.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub HoveringAToolbarButtonShowsItsTooltip()
        Using f As ChartForm = NewChart()
            Dim c As XYChartNETCtl = f.Chart
            ' A hover over button 2 with no mouse button pressed.
            Mouse(c, "OnMouseMove", 24 * 2 + 12, 12, MouseButtons.None)
            f.Pump(500)
            ' After 500 ms the hover state is not set yet, but it is set by about 2000 ms.
            Assert.False(CBool(Field(c, "bInToolbarHover")))
            f.Pump(1500)
            Assert.True(CBool(Field(c, "bInToolbarHover")))
            ' The tooltip box is light yellow, below the toolbar.
            Using bmp As New Bitmap(c.Width, c.Height)
                c.DrawToBitmap(bmp, New Rectangle(0, 0, c.Width, c.Height))
                ' x = 48 + 3 is 3 pixels inside button 2's slot. y = 24 + 6 + 3 is 3 pixels into
                ' an area that starts 6 pixels below the 24 pixel toolbar.
                Assert.Equal(Color.LightYellow.ToArgb(), bmp.GetPixel(24 * 2 + 3, 24 + 6 + 3).ToArgb())
            End Using
            Assert.Empty(f.Dialogs)
        End Using
    End Sub

End Class
