Option Strict Off
Imports XYChartNet.XYChartNETCtl

' Toolbar modes and scroll bars: the initial toolbar state, zoom out all, crosshairs on request, the scroll bars' settings.
Partial Public Class XYChartNETCtl

    ''' <summary>
    ''' The toolbar button under the pointer when the left button went down, -1 when it went down
    ''' elsewhere. MouseUp clicks the button only when it is released on that same button.
    ''' </summary>
    Private ToolbarDownButtonIndex As Integer = -1

    ''' <summary>
    ''' Puts the toolbar back to no mode selected: crosshairs, zoom and pan off, pan disabled and
    ''' the scroll bars hidden. It does nothing when nothing is set, so Refresh can call it on every
    ''' trend update.
    ''' </summary>
    Private Sub InitToolbarState()
        Try
            gstrErrLastAction = ""
            If Not (CrosshairsSelect Or ZoomSelect Or ZoomOutAllSelect Or PanSelect Or ZoomStarted Or PanStarted _
                    Or bHorizScrollbarEnabled Or bVertScrollbarEnabled Or m_Toolbar.Buttons.PanEnabled) Then Exit Sub

            ' Crosshairs shrank the plot when they were selected. Before construction ends there
            ' is no layout to give back.
            If CrosshairsSelect Then
                CrosshairsSelect = False
                If bInitDone Then
                    gstrErrLastAction = "DisableCrosshairsNCoords"
                    DisableCrosshairsNCoords(True)
                End If
            End If
            ZoomSelect = False
            ZoomOutAllSelect = False
            PanSelect = False
            ZoomStarted = False
            PanStarted = False
            m_Toolbar.Buttons.SetButtonPressedState(False, False, False, False)

            gstrErrLastAction = "Hide scroll bars"
            bHorizScrollbarEnabled = False
            bVertScrollbarEnabled = False
            ShowScrollbars()
        Catch ex As Exception
            m_LogEvent.ErrHandling("InitToolbarState", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub

    ''' <summary>
    ''' Shows every scale's whole range again (the absolute limits the layout worked out), with
    ''' nothing left to scroll or pan. Crosshair and zoom modes stay as they are.
    ''' </summary>
    Private Sub SetToolbarZoomOutAll()
        Dim i As Integer
        Try
            gstrErrLastAction = ""
            RaiseEvent ZoomOutAllSelected()

            gstrErrLastAction = "Set absolute min and max"
            For i = 0 To m_NumXScales - 1
                MinX(i) = AbsMinX(i)
                MaxX(i) = AbsMaxX(i)
                typXScale(i).Properties.dMin = MinX(i)
                typXScale(i).Properties.dMax = MaxX(i)
                GenerateXScale(i)
            Next
            For i = 0 To m_NumYScales - 1
                MinY(i) = AbsMinY(i)
                MaxY(i) = AbsMaxY(i)
                typYScale(i).Properties.dMin = MinY(i)
                typYScale(i).Properties.dMax = MaxY(i)
                GenerateYScale(i)
            Next

            gstrErrLastAction = "SetScrollProps"
            bHorizScrollbarEnabled = False
            bVertScrollbarEnabled = False
            PanSelect = False
            PanStarted = False
            SetScrollProps()
            m_Toolbar.Buttons.SetButtonPressedState(CrosshairsSelect, ZoomSelect, ZoomOutAllSelect, PanSelect)

            ' The scroll bars may have gone, so the plot is laid out again.
            gstrErrLastAction = "PosSizeObjects"
            PosSizeObjects()
            gstrErrLastAction = "GenerateChart"
            GenerateChart()
            RaiseEvent ZoomOutAllComplete()
        Catch ex As Exception
            m_LogEvent.ErrHandling("SetToolbarZoomOutAll", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub

    ''' <summary>
    ''' Sets crosshair mode on or off, as the crosshairs button does when the mode differs.
    ''' </summary>
    Private Sub SetToolbarCrosshairs(ByVal ButtonSelected As Boolean)
        If ButtonSelected <> CrosshairsSelect Then ToolBarButtonClick(TOOLBAR_CROSSHAIRS_INDEX)
    End Sub

    ''' <summary>
    ''' Places the horizontal scroll bar (X scale 0) and the vertical ones (the first Y scale of
    ''' each stack, or Y scale 0) on the windows the generated scales show, then shows the bars
    ''' that bHorizScrollbarEnabled/bVertScrollbarEnabled and Scrollbars allow. Pan is enabled
    ''' while either bar is.
    ''' </summary>
    Private Sub SetScrollProps()
        Dim intX, intYScale As Integer
        Try
            gstrErrLastAction = "Get current min/max"
            ' Read back from the generated scale, which decides the window actually shown.
            MinX(0) = typXScale(0).Results.dAbsMin
            MaxX(0) = typXScale(0).Results.dAbsMax
            ' HScrollChange and VScrollChange do nothing while this is True, so the assignments
            ' below do not feed back into MinX/MaxX and MinY/MaxY.
            bManualSetScrollValue = True
            gstrErrLastAction = "Set HS scroll properties"
            SetScrollbarRange(HScroll1, MinX(0), MaxX(0), AbsMinX(0), AbsMaxX(0), typXScale(0).Results.dScale, XLogScale(0), XInvertScale(0))

            ' Without stacking only the first vertical scroll bar is used.
            For intX = 0 To If(m_YStacking, m_NumYStacks - 1, 0)
                gstrErrLastAction = "Set VS scroll properties for graph " & CStr(intX)
                intYScale = If(m_YStacking, ArrYStackYScaleStart(intX), 0)
                MinY(intYScale) = typYScale(intYScale).Results.dAbsMin
                MaxY(intYScale) = typYScale(intYScale).Results.dAbsMax
                ' A vertical bar's value grows downward, so without inversion the offset is
                ' measured from AbsMaxY at the top of the axis, the reverse of the horizontal bar.
                SetScrollbarRange(VScrollArray(intX), MinY(intYScale), MaxY(intYScale), AbsMinY(intYScale), AbsMaxY(intYScale), _
                                  typYScale(intYScale).Results.dScale, YLogScale(intYScale), Not YInvertScale(intYScale))
            Next intX
            bManualSetScrollValue = False

            ShowScrollbars()
        Catch ex As Exception
            bManualSetScrollValue = False
            m_LogEvent.ErrHandling("SetScrollProps", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub

    ''' <summary>
    ''' Sets one scroll bar for a window dMin..dMax of the absolute range dAbsMin..dAbsMax. The
    ''' whole range is mapped onto 0..cSCROLLBARFACTOR units; Value is the window's offset from
    ''' dAbsMin, or from dAbsMax when bFromMax. Example: absolute 0..100 with 20..45 visible gives
    ''' Value 200,000,000, LargeChange 250,000,000 and Maximum 1,000,000,000. An empty or (log)
    ''' non-positive absolute range leaves the bar as it is.
    ''' </summary>
    Private Sub SetScrollbarRange(ByVal bar As ScrollBar, ByVal dMin As Double, ByVal dMax As Double, ByVal dAbsMin As Double, ByVal dAbsMax As Double, _
                                  ByVal dScale As Double, ByVal bLog As Boolean, ByVal bFromMax As Boolean)
        Dim dblDataWindow, dblAbsDataWindow, dblDisplayRange, dblOffset As Double

        If bLog Then
            If dMin <= 0 Or dAbsMin <= 0 Then Exit Sub
            dMin = Math.Log10(dMin) : dMax = Math.Log10(dMax)
            dAbsMin = Math.Log10(dAbsMin) : dAbsMax = Math.Log10(dAbsMax)
        End If
        dblDataWindow = dMax - dMin
        dblAbsDataWindow = dAbsMax - dAbsMin
        If Not (dblAbsDataWindow > 0) Then Exit Sub
        ' A generated scale can end a hair outside the absolute range; the travel stays >= 0.
        If dblDataWindow > dblAbsDataWindow Then dblDataWindow = dblAbsDataWindow
        If bFromMax Then
            dblOffset = dAbsMax - dMax
        Else
            dblOffset = dMin - dAbsMin
        End If

        With bar
            .Minimum = 0
            ' Maximum first holds only the travel, the part of the range off screen, so Value,
            ' which never exceeds it, stays in range.
            .Maximum = ((dblAbsDataWindow - dblDataWindow) * cSCROLLBARFACTOR) / dblAbsDataWindow
            ' Held inside 0..Maximum, which rounding could otherwise overstep by a unit.
            .Value = Math.Max(0, Math.Min(.Maximum, CInt((dblOffset * cSCROLLBARFACTOR) / dblAbsDataWindow)))

            ' Thumb size in scroll bar units. Maximum grows by the same amount because a WinForms
            ' scroll bar only reaches Maximum - LargeChange + 1. Below one unit, one unit is used
            ' so the thumb and page step never round to zero.
            dblDisplayRange = (dblDataWindow * cSCROLLBARFACTOR) / dblAbsDataWindow
            If dblDisplayRange < 1 Then
                .Maximum += 1
                .LargeChange = 1
            Else
                .Maximum += dblDisplayRange
                .LargeChange = dblDisplayRange
            End If

            ' On a log scale one small step is a tenth of the visible window. On a linear scale it
            ' is one scale step converted into scroll bar units, held between 1 and cINTEGER.
            If bLog Then
                dScale = dblDisplayRange / 10
            Else
                dScale = (dScale * cSCROLLBARFACTOR) / dblAbsDataWindow
            End If
            If dScale < 1 Then
                .SmallChange = 1
            ElseIf dScale > cINTEGER Then
                .SmallChange = cINTEGER
            Else
                .SmallChange = dScale
            End If
        End With
    End Sub

    ''' <summary>
    ''' Shows the scroll bars that are enabled and that Scrollbars lets show (with stacking, one
    ''' per visible stack), hides the rest, and enables Pan while either kind is enabled.
    ''' </summary>
    Private Sub ShowScrollbars()
        Dim intX As Integer
        Dim bShow As Boolean
        Me.SuspendLayout()
        HScroll1.Visible = bHorizScrollbarEnabled And m_Scrollbars.HorizontalVisible
        For intX = 0 To VScrollArray.Count - 1
            If m_YStacking Then
                bShow = intX < m_NumYStacks AndAlso m_YStack(intX).Visible
            Else
                bShow = (intX = 0)
            End If
            VScrollArray(intX).Visible = bShow And bVertScrollbarEnabled And m_Scrollbars.VerticalVisible
        Next
        Me.ResumeLayout()
        m_Toolbar.Buttons.PanEnabled = bHorizScrollbarEnabled Or bVertScrollbarEnabled
    End Sub

    ''' <summary>
    ''' Scrollbars.HorizontalVisible/VerticalVisible changed: show or hide the bars and lay the
    ''' chart out again at the next paint. RestoreDefaults raises it before construction ends.
    ''' </summary>
    Private Sub m_Scrollbars_ScrollbarChange() Handles m_Scrollbars.ScrollbarChange
        If Not bInitDone Then Exit Sub
        ShowScrollbars()
        bRefresh = True
        Invalidate()
    End Sub

    ''' <summary>
    ''' A toolbar button was shown or hidden: the button slots (ToolbarButtonVisible) and the
    ''' toolbar are redone by the layout at the next paint, once for several changes in a row.
    ''' </summary>
    Private Sub ToolbarButtons_ButtonStateChange()
        If Not bInitDone Then Exit Sub
        bRefresh = True
        Invalidate()
    End Sub

    ''' <summary>
    ''' The control's own Click and the matching area event, for the point and area the mouse
    ''' handlers found (index: the Y stack of the plot, the scale, or the legend row's profile or
    ''' Y scale).
    ''' </summary>
    Private Sub XYChartNETCtl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        RaiseEvent Click(XPosInUC, YPosInUC)
        If bInPlotArea Then
            RaiseEvent PlotClick(YIndex, XPosInUC, YPosInUC)
        ElseIf bInYScaleArea Then
            RaiseEvent YScaleClick(YIndex, XPosInUC, YPosInUC)
        ElseIf bInXScaleArea Then
            RaiseEvent XScaleClick(XIndex, XPosInUC, YPosInUC)
        ElseIf bInLegendArea Then
            RaiseEvent LegendClick(MouseButtonIndex, ClickedProfileNum, ClickedYScaleNum, XPosInUC, YPosInUC)
        End If
    End Sub

    Private Sub XYChartNETCtl_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DoubleClick
        RaiseEvent DoubleClick(XPosInUC, YPosInUC)
        If bInPlotArea Then
            RaiseEvent PlotDoubleClick(YIndex, XPosInUC, YPosInUC)
        ElseIf bInYScaleArea Then
            RaiseEvent YScaleDoubleClick(YIndex, XPosInUC, YPosInUC)
        ElseIf bInXScaleArea Then
            RaiseEvent XScaleDoubleClick(XIndex, XPosInUC, YPosInUC)
        ElseIf bInLegendArea Then
            RaiseEvent LegendDoubleClick(ClickedProfileNum, ClickedYScaleNum, XPosInUC, YPosInUC)
        End If
    End Sub

End Class
