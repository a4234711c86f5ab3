' Handles mouse presses and releases on the chart control. It turns them into area events, toolbar
' clicks, box zooms and zoom-out. MouseDown and MouseUp each run the same hit test over the plot
' panes, the y and x scale labels, the legend and the toolbar. They store the results in shared
' fields such as XPosInUC, YIndex and the bIn...Area flags, then raise the matching Plot, YScale,
' XScale or Legend event. MouseDown records start state that MouseUp consumes: the armed toolbar
' button, the zoom box's first corner and pane, and pan start points. MouseUp and MouseLeave both
' cancel toolbar hover and its timer once the pointer is off the toolbar.
Imports XYChartNet.XYChartNETCtl

Partial Public Class XYChartNETCtl
    Inherits System.Windows.Forms.UserControl


    'The following are used by other objects or the control

    Private Sub XYChartNETCtl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Dim i, intLegendRow, intVisibleCount As Integer

        Try
            ' gstrErrLastAction names the current step, and each later section sets it again so
            ' the Catch block can log where a failure happened.
            gstrErrLastAction = ""
            ' Hit-test results live in shared fields, not locals, and all are reset first so a
            ' miss leaves XIndex and YIndex at 0 and both clicked legend numbers at -1.
            XPosInUC = e.X
            YPosInUC = e.Y
            XIndex = 0
            YIndex = 0
            ClickedProfileNum = -1
            ClickedYScaleNum = -1
            MouseButtonIndex = e.Button
            bInPlotArea = False
            bInYScaleArea = False
            bInXScaleArea = False
            bInLegendArea = False
            bInToolbarArea = False
            ' -1 means no toolbar button is armed; MouseUp clicks a button only when the released
            ' button's index equals this value.
            ToolbarDownButtonIndex = -1

            gstrErrLastAction = "MouseDown location"
            ' With stacked y panes, the x range is tested once and then each visible pane from
            ' FirstYStackIndex to LastYStackIndex is tried in turn; the first pane holding the
            ' point sets YIndex. Unstacked, pane 0 is the only plot area and YIndex stays 0.
            If m_YStacking Then
                If XPosInUC >= gScaleLeft And XPosInUC <= gScaleLeft + gScaleWidth Then
                    For i = FirstYStackIndex To LastYStackIndex
                        If m_YStack(i).Visible AndAlso (YPosInUC >= gScaleTop(i) And YPosInUC <= gScaleTop(i) + gScaleHeight(i)) Then
                            bInPlotArea = True
                            YIndex = i
                            Exit For
                        End If
                    Next
                End If
            ElseIf XPosInUC >= gScaleLeft And XPosInUC <= gScaleLeft + gScaleWidth And YPosInUC >= gScaleTop(0) And YPosInUC <= gScaleTop(0) + gScaleHeight(0) Then
                bInPlotArea = True
            End If

            ' Each area test runs only when the test just before it missed, and edges count as
            ' inside; the raise chain below uses ElseIf, so the earliest area flag set wins.
            If Not bInPlotArea Then
                ' Only visible y scales are tested, in index order, and the first whose label
                ' rectangle holds the point sets YIndex.
                For i = 0 To m_NumYScales - 1
                    If m_YAxis(i).Scale.Visible Then
                        With YScaleNLabel(i)
                            If XPosInUC >= .Left And XPosInUC <= .Left + .Width And YPosInUC >= .Top And YPosInUC <= .Top + .Height Then
                                bInYScaleArea = True
                                YIndex = i
                                Exit For
                            End If
                        End With
                    End If
                Next
            End If

            If Not bInYScaleArea Then
                ' Visible x scales are tested the same way, and the first hit sets XIndex.
                For i = 0 To m_NumXScales - 1
                    If m_XAxis(i).Scale.Visible Then
                        With XScaleNLabel(i)
                            If XPosInUC >= .Left And XPosInUC <= .Left + .Width And YPosInUC >= .Top And YPosInUC <= .Top + .Height Then
                                bInXScaleArea = True
                                XIndex = i
                                Exit For
                            End If
                        End With
                    End If
                Next
            End If

            ' Unlike the other areas, the legend's bottom edge is excluded by the strict
            ' less-than.
            If Not bInXScaleArea AndAlso m_Legend.Visible AndAlso (XPosInUC >= LegendView.Left And XPosInUC <= LegendView.Left + LegendView.Width And YPosInUC >= LegendView.Top And YPosInUC < LegendView.Top + LegendView.Height) Then
                bInLegendArea = True
                ' Rows are one font height tall: with a 15-pixel font, a click 40 pixels below the
                ' legend top gives 40 \ 15 = row 2. A row carries either a profile or a y-scale
                ' number, so only one of the two clicked numbers leaves -1.
                intLegendRow = (YPosInUC - LegendView.Top) \ LegendFont.Height
                With LegendRow(intLegendRow)
                    If .ProfileLabel Then
                        ClickedProfileNum = .Num
                    Else
                        ClickedYScaleNum = .Num
                    End If
                End With
            End If

            If Not bInLegendArea Then
                With m_Toolbar
                    ' The toolbar box is shrunk by one pixel on every side. A hit also needs the
                    ' point within the span the buttons cover, which is button count times button
                    ' width when docked top or bottom, or times button height when docked left or
                    ' right.
                    If .Visible AndAlso (XPosInUC > .Left + 1 And XPosInUC < .Left + .Width - 1 And YPosInUC > .Top + 1 And YPosInUC < .Top + .Height - 1) Then
                        Select Case .Dock
                            Case PositionOptions.poTop, PositionOptions.poBottom
                                If XPosInUC < .Left + TOOLBAR_BUTTON_WIDTH * .Buttons.GetCount() Then
                                    bInToolbarArea = True
                                    ' The slot is Ceiling of the position over the button size,
                                    ' minus one: with 24-pixel buttons, X = 30 gives Ceiling(1.25)
                                    ' = 2, so slot 1.
                                    ToolbarPosIndex = CInt(Math.Ceiling(XPosInUC / TOOLBAR_BUTTON_WIDTH)) - 1
                                End If
                            Case PositionOptions.poLeft, PositionOptions.poRight
                                If YPosInUC < .Top + TOOLBAR_BUTTON_HEIGHT * .Buttons.GetCount() Then
                                    bInToolbarArea = True
                                    ToolbarPosIndex = CInt(Math.Ceiling(YPosInUC / TOOLBAR_BUTTON_HEIGHT)) - 1
                                End If
                        End Select
                        If bInToolbarArea Then
                            ' Slots count only visible buttons, so the scan maps slot n to the
                            ' n-th button whose ToolbarButtonVisible is True: with flags False,
                            ' True, True, slot 1 becomes button 2.
                            intVisibleCount = 0
                            For i = 0 To TOOLBAR_UBOUND_INDEX
                                If ToolbarButtonVisible(i) Then
                                    If intVisibleCount = ToolbarPosIndex Then
                                        ToolbarButtonIndex = i
                                        Exit For
                                    End If
                                    intVisibleCount = intVisibleCount + 1
                                End If
                            Next
                            ' Only a left press arms ToolbarDownButtonIndex. The hover timer is
                            ' stopped while the button is held, and MouseUp restarts it on
                            ' release.
                            bInToolbarMouseDown = True
                            PrevToolbarButtonIndex = ToolbarButtonIndex
                            If e.Button = MouseButtons.Left Then ToolbarDownButtonIndex = ToolbarButtonIndex
                            With ToolbarHoverTimer
                                .Stop()
                                .Enabled = False
                            End With
                            ' Invalidate forces a repaint with the new toolbar state.
                            Me.Invalidate()
                        End If
                    End If
                End With
            End If

            ' A press outside the toolbar ends any hover: the flags are cleared, the timer stopped
            ' and the control repainted, the same steps MouseUp and MouseLeave take.
            If Not bInToolbarArea And bInToolbarHovered Then
                bInToolbarHovered = False
                bInToolbarHover = False
                PrevToolbarButtonIndex = ToolbarButtonIndex
                With ToolbarHoverTimer
                    .Stop()
                    .Enabled = False
                End With
                Me.Invalidate()
            End If

            gstrErrLastAction = "Raise MouseDown event"
            ' At most one area event is raised, and a toolbar hit raises none of these. The legend
            ' event passes both clicked numbers, one of which is -1.
            If bInPlotArea Then
                RaiseEvent PlotMouseDown(e.Button, YIndex, XPosInUC, YPosInUC)
            ElseIf bInYScaleArea Then
                RaiseEvent YScaleMouseDown(e.Button, YIndex, XPosInUC, YPosInUC)
            ElseIf bInXScaleArea Then
                RaiseEvent XScaleMouseDown(e.Button, XIndex, XPosInUC, YPosInUC)
            ElseIf bInLegendArea Then
                RaiseEvent LegendMouseDown(MouseButtonIndex, ClickedProfileNum, ClickedYScaleNum, XPosInUC, YPosInUC)
            End If

            gstrErrLastAction = "y-scale panning"
            ' Dragging a y scale starts a pan only with the left button and only while the
            ' vertical scrollbar is hidden. Only the y start is recorded, and PanIndex names the
            ' scale under the pointer. The x-scale case below mirrors this with the horizontal
            ' scrollbar.
            If e.Button = MouseButtons.Left And bInYScaleArea And Not m_Scrollbars.VerticalVisible Then
                XPanStart = 0
                YPanStart = YPosInUC
                PanIndex = YIndex
                YScalePanStarted = True
            End If

            gstrErrLastAction = "x-scale panning"
            If e.Button = MouseButtons.Left And bInXScaleArea And Not m_Scrollbars.HorizontalVisible Then
                XPanStart = XPosInUC
                YPanStart = 0
                PanIndex = XIndex
                XScalePanStarted = True
            End If

            gstrErrLastAction = "ZoomSelect"
            ' The zoom box's first corner and its pane are saved here. MouseUp reads both, and
            ' uses LastYIndex to map a box drawn in another stacked pane onto the first pane.
            If ZoomSelect And e.Button = MouseButtons.Left And bInPlotArea Then
                ZoomStartX = XPosInUC
                ZoomStartY = YPosInUC
                LastYIndex = YIndex
                ZoomStarted = True
                RaiseEvent ZoomInSelected()
            End If

            gstrErrLastAction = "panning"
            ' Plot panning records both coordinates; PanIndex here holds the stacked pane index,
            ' not a scale index.
            If PanSelect And e.Button = MouseButtons.Left And bInPlotArea Then
                XPanStart = XPosInUC
                YPanStart = YPosInUC
                PanStarted = True
                PanIndex = YIndex
            End If

            gstrErrLastAction = "CrosshairsSelect"
            ' A left press moves the crosshairs to the pointer. LastYIndex records the pane, and
            ' CrossHairsLeftGraph is cleared because the point lies inside the plot.
            If CrosshairsSelect And bInPlotArea And e.Button = MouseButtons.Left Then
                XCrossHair = XPosInUC
                YCrossHair = YPosInUC
                LastYIndex = YIndex
                CrossHairsLeftGraph = False
                Me.Invalidate()
            End If

        Catch ex As Exception
            ' ErrHandling receives the step name from gstrErrLastAction and the earlier-error
            ' flag; after the first error the flag is set, so later calls pass True.
            m_LogEvent.ErrHandling("XYChartNETCtl_MouseDown", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then
                gbPrevErrEncountered = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Finishes what MouseDown began. It classifies the release point, clicks an armed toolbar
    ''' button, and applies a box zoom or a right-click zoom out. It then clears every drag flag and
    ''' raises the release area's MouseUp event.
    ''' </summary>
    Private Sub XYChartNETCtl_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        Dim i, intLegendRow, intLimit, intVisibleCount As Integer
        Dim dblRefMax, dblRefMin As Double
        Dim intTemp, intZoomHeight, intEndPos, intStartPos, intXMaxPos, intXMinPos, intYMaxPos, intYMinPos As Integer
        Dim dblMargin, dblAbsMax, dblAbsMin As Double

        Try
            gstrErrLastAction = ""
            ' The hit test repeats MouseDown's so the release point is classified on its own.
            ' ToolbarDownButtonIndex is not reset, because it carries the press over to this
            ' handler.
            XPosInUC = e.X
            YPosInUC = e.Y
            XIndex = 0
            YIndex = 0
            ClickedProfileNum = -1
            ClickedYScaleNum = -1
            MouseButtonIndex = e.Button
            bInPlotArea = False
            bInYScaleArea = False
            bInXScaleArea = False
            bInLegendArea = False
            bInToolbarArea = False

            gstrErrLastAction = "MouseUp location"
            If m_YStacking Then
                If XPosInUC >= gScaleLeft And XPosInUC <= gScaleLeft + gScaleWidth Then
                    For i = FirstYStackIndex To LastYStackIndex
                        If m_YStack(i).Visible AndAlso (YPosInUC >= gScaleTop(i) And YPosInUC <= gScaleTop(i) + gScaleHeight(i)) Then
                            bInPlotArea = True
                            YIndex = i
                            Exit For
                        End If
                    Next
                End If
            ElseIf XPosInUC >= gScaleLeft And XPosInUC <= gScaleLeft + gScaleWidth And YPosInUC >= gScaleTop(0) And YPosInUC <= gScaleTop(0) + gScaleHeight(0) Then
                bInPlotArea = True
            End If

            If Not bInPlotArea Then
                For i = 0 To m_NumYScales - 1
                    If m_YAxis(i).Scale.Visible Then
                        With YScaleNLabel(i)
                            If XPosInUC >= .Left And XPosInUC <= .Left + .Width And YPosInUC >= .Top And YPosInUC <= .Top + .Height Then
                                bInYScaleArea = True
                                YIndex = i
                                Exit For
                            End If
                        End With
                    End If
                Next
            End If

            If Not bInYScaleArea Then
                For i = 0 To m_NumXScales - 1
                    If m_XAxis(i).Scale.Visible Then
                        With XScaleNLabel(i)
                            If XPosInUC >= .Left And XPosInUC <= .Left + .Width And YPosInUC >= .Top And YPosInUC <= .Top + .Height Then
                                bInXScaleArea = True
                                XIndex = i
                                Exit For
                            End If
                        End With
                    End If
                Next
            End If

            If Not bInXScaleArea AndAlso m_Legend.Visible AndAlso (XPosInUC >= LegendView.Left And XPosInUC <= LegendView.Left + LegendView.Width And YPosInUC >= LegendView.Top And YPosInUC < LegendView.Top + LegendView.Height) Then
                bInLegendArea = True
                intLegendRow = (YPosInUC - LegendView.Top) \ LegendFont.Height
                With LegendRow(intLegendRow)
                    If .ProfileLabel Then
                        ClickedProfileNum = .Num
                    Else
                        ClickedYScaleNum = .Num
                    End If
                End With
            End If

            If Not bInLegendArea Then
                With m_Toolbar
                    If .Visible AndAlso (XPosInUC > .Left + 1 And XPosInUC < .Left + .Width - 1 And YPosInUC > .Top + 1 And YPosInUC < .Top + .Height - 1) Then
                        Select Case .Dock
                            Case PositionOptions.poTop, PositionOptions.poBottom
                                If XPosInUC < .Left + TOOLBAR_BUTTON_WIDTH * .Buttons.GetCount() Then
                                    bInToolbarArea = True
                                    ToolbarPosIndex = CInt(Math.Ceiling(XPosInUC / TOOLBAR_BUTTON_WIDTH)) - 1
                                End If
                            Case PositionOptions.poLeft, PositionOptions.poRight
                                If YPosInUC < .Top + TOOLBAR_BUTTON_HEIGHT * .Buttons.GetCount() Then
                                    bInToolbarArea = True
                                    ToolbarPosIndex = CInt(Math.Ceiling(YPosInUC / TOOLBAR_BUTTON_HEIGHT)) - 1
                                End If
                        End Select
                        If bInToolbarArea Then
                            intVisibleCount = 0
                            For i = 0 To TOOLBAR_UBOUND_INDEX
                                If ToolbarButtonVisible(i) Then
                                    If intVisibleCount = ToolbarPosIndex Then
                                        ToolbarButtonIndex = i
                                        Exit For
                                    End If
                                    intVisibleCount = intVisibleCount + 1
                                End If
                            Next
                            PrevToolbarButtonIndex = ToolbarButtonIndex
                            ' A left button pressed and released on the same toolbar button
                            ' clicks it.
                            If e.Button = MouseButtons.Left And ToolbarButtonIndex = ToolbarDownButtonIndex Then
                                ' Disarming before the click means the same press cannot click
                                ' again on a later release.
                                ToolbarDownButtonIndex = -1
                                ToolBarButtonClick(ToolbarButtonIndex)
                            End If
                            ' Releasing over the toolbar rearms hover: MouseDown stopped the timer
                            ' and this restarts it with a 1500 ms interval.
                            With ToolbarHoverTimer
                                .Enabled = True
                                .Interval = 1500
                                .Start()
                            End With
                            Me.Invalidate()
                        End If
                    End If
                End With
            End If

            If Not bInToolbarArea And bInToolbarHovered Then
                bInToolbarHovered = False
                bInToolbarHover = False
                PrevToolbarButtonIndex = ToolbarButtonIndex
                With ToolbarHoverTimer
                    .Stop()
                    .Enabled = False
                End With
                Me.Invalidate()
            End If

            ' Only a left release finishes a box zoom. ZoomStarted is set only by a left press in
            ' the plot with ZoomSelect on, and it is cleared below whatever happens here.
            If e.Button = MouseButtons.Left Then
                If ZoomStarted Then
                    gstrErrLastAction = "ZoomStarted"
                    ' A box with zero width or zero height is ignored, so a plain click in zoom
                    ' mode changes nothing.
                    If Not (ZoomStartX = XPosInUC) And Not (ZoomStartY = YPosInUC) Then
                        ' The swaps put the top-left corner in ZoomStartX and ZoomStartY and the
                        ' bottom-right corner in XPosInUC and YPosInUC, whichever way the box was
                        ' dragged.
                        If ZoomStartX > XPosInUC Then
                            intTemp = XPosInUC
                            XPosInUC = ZoomStartX
                            ZoomStartX = intTemp
                        End If
                        If ZoomStartY > YPosInUC Then
                            intTemp = YPosInUC
                            YPosInUC = ZoomStartY
                            ZoomStartY = intTemp
                        End If

                        ' Both x corners are capped at the plot's right edge; only the upper bound
                        ' is applied.
                        intLimit = gScaleLeft + gScaleWidth
                        If XPosInUC > intLimit Then
                            XPosInUC = intLimit
                        End If
                        If ZoomStartX > intLimit Then
                            ZoomStartX = intLimit
                        End If

                        ' Y values are computed against the first stacked pane, so a box drawn in
                        ' another pane is rescaled by the height ratio. Example: first pane top 50
                        ' height 200, box pane top 300 height 100, box y 320 to 360. Height is 40
                        ' * 200 \ 100 = 80, start is (320 - 300) * 200 \ 100 + 50 = 90, and end is
                        ' 170.
                        If m_YStacking AndAlso LastYIndex <> FirstYStackIndex Then
                            intZoomHeight = (YPosInUC - ZoomStartY) * gScaleHeight(FirstYStackIndex) \ gScaleHeight(LastYIndex)
                            ZoomStartY = (ZoomStartY - gScaleTop(LastYIndex)) * gScaleHeight(FirstYStackIndex) \ gScaleHeight(LastYIndex) + gScaleTop(FirstYStackIndex)
                            YPosInUC = ZoomStartY + intZoomHeight
                        End If

                        ' Both y corners are capped at the first pane's bottom edge.
                        intLimit = gScaleTop(FirstYStackIndex) + gScaleHeight(FirstYStackIndex)
                        If YPosInUC > intLimit Then
                            YPosInUC = intLimit
                        End If
                        If ZoomStartY > intLimit Then
                            ZoomStartY = intLimit
                        End If

                        gstrErrLastAction = "Obtain required values"
                        ' Each scale's current limits are copied from its Results into MinX/MaxX
                        ' and MinY/MaxY, in linear and log form, as the reference for turning
                        ' pixels back into values.
                        For i = 0 To m_NumXScales - 1
                            With typXScale(i)
                                MinX(i) = .Results.dAbsMin
                                MaxX(i) = .Results.dAbsMax
                                MinLogX(i) = .Results.dLogAbsMin
                                MaxLogX(i) = .Results.dLogAbsMax
                            End With
                        Next
                        For i = 0 To m_NumYScales - 1
                            With typYScale(i)
                                MinY(i) = .Results.dAbsMin
                                MaxY(i) = .Results.dAbsMax
                                MinLogY(i) = .Results.dLogAbsMin
                                MaxLogY(i) = .Results.dLogAbsMax
                            End With
                        Next

                        ' Spans use exponents for log scales. A zero span becomes 1, so the grid
                        ' factor below never divides by zero.
                        gstrErrLastAction = "Calc span"
                        For i = 0 To m_NumXScales - 1
                            If XLogScale(i) Then
                                XGridSpan(i) = MaxLogX(i) - MinLogX(i)
                            Else
                                XGridSpan(i) = MaxX(i) - MinX(i)
                            End If
                            If XGridSpan(i) = 0 Then
                                XGridSpan(i) = 1
                            End If
                        Next
                        For i = 0 To m_NumYScales - 1
                            If YLogScale(i) Then
                                YGridSpan(i) = MaxLogY(i) - MinLogY(i)
                            Else
                                YGridSpan(i) = MaxY(i) - MinY(i)
                            End If
                            If YGridSpan(i) = 0 Then
                                YGridSpan(i) = 1
                            End If
                        Next

                        gstrErrLastAction = "Calc grid factor"
                        ' The grid factor is pixels per unit: a 400-pixel-wide plot over a span of
                        ' 100 gives 4. Every y factor uses the first stacked pane's height, to
                        ' match the rescaled box.
                        For i = 0 To m_NumXScales - 1
                            XGridFactor(i) = gScaleWidth / XGridSpan(i)
                        Next
                        For i = 0 To m_NumYScales - 1
                            YGridFactor(i) = gScaleHeight(FirstYStackIndex) / YGridSpan(i)
                        Next

                        ' X positions are measured from the plot's left edge. With factor 4 and a
                        ' linear range starting at 0, box pixels 100 to 300 give a new range of 25
                        ' to 75.
                        intStartPos = ZoomStartX - gScaleLeft
                        intEndPos = XPosInUC - gScaleLeft
                        For i = 0 To m_NumXScales - 1
                            gstrErrLastAction = "Obtain X axis values for index " & CStr(i)
                            ' On an inverted scale the left pixel holds the larger value. So the
                            ' two positions swap roles, and values are counted down from the
                            ' current maximum instead of up from the minimum.
                            If XInvertScale(i) Then
                                intXMinPos = intEndPos
                                intXMaxPos = intStartPos
                            Else
                                intXMinPos = intStartPos
                                intXMaxPos = intEndPos
                            End If
                            ' For log scales the same linear math runs on exponents, and 10 ^
                            ' turns the result back into a value: a log range 1 to 3 over 400
                            ' pixels with box 100 to 300 gives 10 ^ 1.5 to 10 ^ 2.5.
                            If XLogScale(i) Then
                                If XInvertScale(i) Then
                                    dblRefMax = MaxLogX(i)
                                    MinX(i) = 10 ^ (dblRefMax - intXMinPos / XGridFactor(i))
                                    MaxX(i) = 10 ^ (dblRefMax - intXMaxPos / XGridFactor(i))
                                Else
                                    dblRefMin = MinLogX(i)
                                    MinX(i) = 10 ^ (intXMinPos / XGridFactor(i) + dblRefMin)
                                    MaxX(i) = 10 ^ (intXMaxPos / XGridFactor(i) + dblRefMin)
                                End If
                            ElseIf XInvertScale(i) Then
                                dblRefMax = MaxX(i)
                                MinX(i) = dblRefMax - intXMinPos / XGridFactor(i)
                                MaxX(i) = dblRefMax - intXMaxPos / XGridFactor(i)
                            Else
                                dblRefMin = MinX(i)
                                MinX(i) = intXMinPos / XGridFactor(i) + dblRefMin
                                MaxX(i) = intXMaxPos / XGridFactor(i) + dblRefMin
                            End If
                            ' Each new x range is clipped to the scale's absolute limits AbsMinX
                            ' and AbsMaxX.
                            If MinX(i) < AbsMinX(i) Then
                                MinX(i) = AbsMinX(i)
                            End If
                            If MaxX(i) > AbsMaxX(i) Then
                                MaxX(i) = AbsMaxX(i)
                            End If
                        Next

                        ' Y positions are heights above the first pane's bottom, so the lower
                        ' screen corner gives the smaller position. Example: pane top 50 height
                        ' 200, box y 90 to 170. Start is 200 - (170 - 50) = 80 and end is 200 -
                        ' (90 - 50) = 160.
                        intStartPos = gScaleHeight(FirstYStackIndex) - (YPosInUC - gScaleTop(FirstYStackIndex))
                        intEndPos = gScaleHeight(FirstYStackIndex) - (ZoomStartY - gScaleTop(FirstYStackIndex))
                        For i = 0 To m_NumYScales - 1
                            gstrErrLastAction = "Obtain Y axis values for index " & CStr(i)
                            ' Inversion and log handling mirror the x-axis loop above, with the
                            ' roles of min and max positions swapped on inverted scales.
                            If YInvertScale(i) Then
                                intYMinPos = intEndPos
                                intYMaxPos = intStartPos
                            Else
                                intYMinPos = intStartPos
                                intYMaxPos = intEndPos
                            End If
                            If YLogScale(i) Then
                                If YInvertScale(i) Then
                                    dblRefMax = MaxLogY(i)
                                    MaxY(i) = 10 ^ (dblRefMax - intYMaxPos / YGridFactor(i))
                                    MinY(i) = 10 ^ (dblRefMax - intYMinPos / YGridFactor(i))
                                Else
                                    dblRefMin = MinLogY(i)
                                    MaxY(i) = 10 ^ (intYMaxPos / YGridFactor(i) + dblRefMin)
                                    MinY(i) = 10 ^ (intYMinPos / YGridFactor(i) + dblRefMin)
                                End If
                            ElseIf YInvertScale(i) Then
                                dblRefMax = MaxY(i)
                                MaxY(i) = dblRefMax - intYMaxPos / YGridFactor(i)
                                MinY(i) = dblRefMax - intYMinPos / YGridFactor(i)
                            Else
                                dblRefMin = MinY(i)
                                MaxY(i) = intYMaxPos / YGridFactor(i) + dblRefMin
                                MinY(i) = intYMinPos / YGridFactor(i) + dblRefMin
                            End If
                            ' Each new y range is clipped to AbsMinY and AbsMaxY.
                            If MinY(i) < AbsMinY(i) Then
                                MinY(i) = AbsMinY(i)
                            End If
                            If MaxY(i) > AbsMaxY(i) Then
                                MaxY(i) = AbsMaxY(i)
                            End If
                        Next

                        ' The new ranges are in MinX, MaxX, MinY and MaxY when
                        ' SetScalesWithNewMinMax is called.
                        SetScalesWithNewMinMax()
                    End If
                End If
            ElseIf e.Button = MouseButtons.Right AndAlso (ZoomSelect And bInPlotArea) Then
                ' A right release zooms out only in zoom mode and inside the plot. ZoomOutSelected
                ' fires before any scale changes, and ZoomOutComplete fires after the chart is
                ' rebuilt.
                RaiseEvent ZoomOutSelected()

                gstrErrLastAction = "vbRightButton"
                For i = 0 To m_NumXScales - 1
                    With typXScale(i)
                        If XLogScale(i) Then
                            dblAbsMin = .Results.dLogAbsMin
                            dblAbsMax = .Results.dLogAbsMax
                            ' The margin equals the full current span, which triples the range
                            ' around the same center: 10 to 20 becomes 0 to 30 before clipping. On
                            ' log scales the margin is in exponents, so 1 to 2 becomes 10 ^ 0 to
                            ' 10 ^ 3.
                            dblMargin = (dblAbsMax - dblAbsMin) * 1
                            .Properties.dMin = 10 ^ (dblAbsMin - dblMargin)
                            .Properties.dMax = 10 ^ (dblAbsMax + dblMargin)
                        Else
                            dblAbsMin = .Results.dAbsMin
                            dblAbsMax = .Results.dAbsMax
                            dblMargin = (dblAbsMax - dblAbsMin) * 1
                            .Properties.dMin = dblAbsMin - dblMargin
                            .Properties.dMax = dblAbsMax + dblMargin
                        End If
                        ' After clipping to the absolute limits, a scale that reaches both limits
                        ' clears bHorizScrollbarEnabled.
                        If .Properties.dMin < AbsMinX(i) Then
                            .Properties.dMin = AbsMinX(i)
                        End If
                        If .Properties.dMax > AbsMaxX(i) Then
                            .Properties.dMax = AbsMaxX(i)
                        End If
                        If .Properties.dMin = AbsMinX(i) And .Properties.dMax = AbsMaxX(i) Then
                            bHorizScrollbarEnabled = False
                        End If
                    End With
                    gstrErrLastAction = "GenerateXScale"
                    ' Each x scale is regenerated from its new Properties before the next scale is
                    ' processed.
                    GenerateXScale(i)
                Next

                For i = 0 To m_NumYScales - 1
                    With typYScale(i)
                        If YLogScale(i) Then
                            dblAbsMin = .Results.dLogAbsMin
                            dblAbsMax = .Results.dLogAbsMax
                            dblMargin = (dblAbsMax - dblAbsMin) * 1
                            .Properties.dMin = 10 ^ (dblAbsMin - dblMargin)
                            .Properties.dMax = 10 ^ (dblAbsMax + dblMargin)
                        Else
                            dblAbsMin = .Results.dAbsMin
                            dblAbsMax = .Results.dAbsMax
                            dblMargin = (dblAbsMax - dblAbsMin) * 1
                            .Properties.dMin = dblAbsMin - dblMargin
                            .Properties.dMax = dblAbsMax + dblMargin
                        End If
                        If .Properties.dMin < AbsMinY(i) Then
                            .Properties.dMin = AbsMinY(i)
                        End If
                        If .Properties.dMax > AbsMaxY(i) Then
                            .Properties.dMax = AbsMaxY(i)
                        End If
                        ' Likewise, a y scale clipped to both absolute limits clears
                        ' bVertScrollbarEnabled.
                        If .Properties.dMin = AbsMinY(i) And .Properties.dMax = AbsMaxY(i) Then
                            bVertScrollbarEnabled = False
                        End If
                    End With
                    gstrErrLastAction = "GenerateYScale"
                    GenerateYScale(i)
                Next

                gstrErrLastAction = "SetScrollProps"
                ' Scroll settings, layout and the chart are rebuilt in this order, and only after
                ' every scale has been generated.
                SetScrollProps()
                gstrErrLastAction = "PosSizeObjects"
                PosSizeObjects()
                gstrErrLastAction = "GenerateChart"
                GenerateChart()
                RaiseEvent ZoomOutComplete()
            End If

            ' Every drag mode ends on any release, whichever button it was and whether or not a
            ' zoom was applied.
            ZoomStarted = False
            PanStarted = False
            XScalePanStarted = False
            YScalePanStarted = False

            ' The zoom box above reused XPosInUC and YPosInUC for its corners; the events report
            ' the release point.
            XPosInUC = e.X
            YPosInUC = e.Y

            If bInPlotArea Then
                RaiseEvent PlotMouseUp(e.Button, YIndex, XPosInUC, YPosInUC)
            ElseIf bInYScaleArea Then
                RaiseEvent YScaleMouseUp(e.Button, YIndex, XPosInUC, YPosInUC)
            ElseIf bInXScaleArea Then
                RaiseEvent XScaleMouseUp(e.Button, XIndex, XPosInUC, YPosInUC)
            ElseIf bInLegendArea Then
                RaiseEvent LegendMouseUp(MouseButtonIndex, ClickedProfileNum, ClickedYScaleNum, XPosInUC, YPosInUC)
            End If

        Catch ex As Exception
            ' Errors are logged as in MouseDown, tagged with this handler's name.
            m_LogEvent.ErrHandling("XYChartNETCtl_MouseUp", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then
                gbPrevErrEncountered = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Clears toolbar hover when the pointer leaves the whole control, so the hover timer stops
    ''' running once the pointer is gone.
    ''' </summary>
    Private Sub XYChartNETCtl_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        If bInToolbarHovered Then
            bInToolbarHovered = False
            bInToolbarHover = False
            PrevToolbarButtonIndex = ToolbarButtonIndex
            With ToolbarHoverTimer
                .Stop()
                .Enabled = False
            End With
            Me.Invalidate()
        End If
    End Sub
End Class
