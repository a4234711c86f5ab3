' Moves the chart's visible X and Y windows when it is zoomed and when the horizontal scrollbar
' moves. SetScalesWithNewMinMax copies the MinX/MaxX and MinY/MaxY arrays into the scale
' properties, regenerates each scale, enables both scrollbars and redraws. HScrollChange works the
' other way round. It reads the window each X scale currently shows and works out a window of the
' same width from the horizontal scrollbar position. It then writes that window back into the
' scales before redrawing the grids and plot. Between the two ends of the bar, scale 0 follows the
' bar value and the other X scales take the same relative position within their own absolute
' ranges.
Option Strict Off
Option Explicit On

Partial Public Class XYChartNETCtl
	Inherits System.Windows.Forms.UserControl

#Region "SetScalesWithNewMinMax"
    ''' <summary>
    ''' Pushes MinX/MaxX and MinY/MaxY into every scale, then sets the scrollbar range, position and
    ''' steps from the result (SetScrollProps) and redraws.
    ''' </summary>
    Private Sub SetScalesWithNewMinMax()
        Dim intX As Integer

        'Regenerate scales with new min/max values
        For intX = 0 To (m_NumXScales - 1)
            ' Each scale gets its new limits and is regenerated before moving to the next index;
            ' with m_NumXScales at 0 the loop body never runs.
            typXScale(intX).Properties.dMin = MinX(intX)
            typXScale(intX).Properties.dMax = MaxX(intX)
            GenerateXScale(intX)
        Next intX

        ' Same as the X loop, indexes 0 to m_NumYScales - 1.
        For intX = 0 To (m_NumYScales - 1)
            typYScale(intX).Properties.dMin = MinY(intX)
            typYScale(intX).Properties.dMax = MaxY(intX)
            GenerateYScale(intX)
        Next intX

        ' The zoomed window can now be scrolled and panned. SetScrollProps places the bars on the
        ' windows the generated scales show and shows them as Scrollbars allows; PosSizeObjects
        ' runs afterwards so it sizes the plot for the bars finally shown.
        bHorizScrollbarEnabled = True
        bVertScrollbarEnabled = True
        SetScrollProps()

        PosSizeObjects()

        ' The chart is regenerated only after the plot has been sized, so it is drawn into the
        ' final layout.
        Call GenerateChart()

        ' Raised last, so handlers see the chart already rebuilt for the new window.
        RaiseEvent ZoomInComplete()
	End Sub
#End Region

#Region "HScrollChange"
    ''' <summary>
    ''' Repositions every X window after the horizontal bar moves, keeping each window's width and
    ''' changing only where it sits. There are three cases: the bar at 0, the bar at its highest
    ''' reachable value, or anywhere in between.
    ''' </summary>
    Private Sub HScrollChange()
        Dim dblScale As Double
        Dim dblAbsDataWindow As Double
        Dim dblDataWindow As Double
        Dim dblPercentLeft As Double
        Dim intX As Integer
        Dim intLastScale As Integer

        ' Any exception is logged together with the last step recorded in gstrErrLastAction.
        Try
            ' Changes made while SetScrollProps positions the bar are ignored here.
            If bManualSetScrollValue = False Then
                ' gstrErrLastAction is updated before each step so the error log can name the step
                ' that failed.
                gstrErrLastAction = ""
                intLastScale = (m_NumXScales - 1)
                'Calculate new max/min values
                gstrErrLastAction = "Get current min/max"
                ' Starts from the window each scale actually shows (its generated Results), so the
                ' widths taken below are the displayed widths, in data units and in log decades.
                For intX = 0 To intLastScale
                    MinX(intX) = typXScale(intX).Results.dAbsMin
                    MaxX(intX) = typXScale(intX).Results.dAbsMax
                    MinLogX(intX) = typXScale(intX).Results.dLogAbsMin
                    MaxLogX(intX) = typXScale(intX).Results.dLogAbsMax
                Next intX

                gstrErrLastAction = "Set min and max X"
                With HScroll1
                    ' At 0 each window is pinned to the start of its range, which is AbsMinX
                    ' normally and AbsMaxX when inverted. Example: AbsMinX 0 and a shown window of
                    ' 10 to 30 gives 0 to 20.
                    If .Value = 0 Then
                        For intX = 0 To intLastScale
                            gstrErrLastAction = "(At min) Set min and max X for index " & CStr(intX)
                            If XLogScale(intX) = True Then
                                ' On a log scale the width is in decades. Example: AbsMinX 1 with
                                ' a 2-decade window gives MaxX = 10^(0 + 2) = 100.
                                dblDataWindow = (MaxLogX(intX) - MinLogX(intX))
                                If XInvertScale(intX) = True Then
                                    MaxX(intX) = AbsMaxX(intX)
                                    MinX(intX) = 10 ^ (Math.Log10(MaxX(intX)) - dblDataWindow)
                                Else
                                    MinX(intX) = AbsMinX(intX)
                                    MaxX(intX) = 10 ^ (Math.Log10(MinX(intX)) + dblDataWindow)
                                End If
                            Else
                                dblDataWindow = (MaxX(intX) - MinX(intX))
                                If XInvertScale(intX) = True Then
                                    MaxX(intX) = AbsMaxX(intX)
                                    MinX(intX) = (MaxX(intX) - dblDataWindow)
                                Else
                                    MinX(intX) = AbsMinX(intX)
                                    MaxX(intX) = (MinX(intX) + dblDataWindow)
                                End If
                            End If
                        Next intX
                    ' Maximum - LargeChange + 1 is the highest value a WinForms scrollbar reaches
                    ' by user interaction, so this case pins each window to the other end of its
                    ' range.
                    ElseIf .Value >= .Maximum - .LargeChange + 1 Then
                        For intX = 0 To intLastScale
                            gstrErrLastAction = "(At max) Set min and max X for index " & CStr(intX)
                            If XLogScale(intX) = True Then
                                dblDataWindow = (MaxLogX(intX) - MinLogX(intX))
                                If XInvertScale(intX) = True Then
                                    MinX(intX) = AbsMinX(intX)
                                    MaxX(intX) = 10 ^ (Math.Log10(MinX(intX)) + dblDataWindow)
                                Else
                                    MaxX(intX) = AbsMaxX(intX)
                                    MinX(intX) = 10 ^ (Math.Log10(MaxX(intX)) - dblDataWindow)
                                End If
                            Else
                                dblDataWindow = (MaxX(intX) - MinX(intX))
                                If XInvertScale(intX) = True Then
                                    MinX(intX) = AbsMinX(intX)
                                    MaxX(intX) = (MinX(intX) + dblDataWindow)
                                Else
                                    MaxX(intX) = AbsMaxX(intX)
                                    MinX(intX) = (MaxX(intX) - dblDataWindow)
                                End If
                            End If
                        Next intX
                    Else
                        gstrErrLastAction = "Set min and max X for index 0"
                        If XLogScale(0) = True Then
                            ' Both widths are measured in decades here. Example: AbsMinX 1 and
                            ' AbsMaxX 10000 span 4 decades; a fraction of 0.25 with a 1-decade
                            ' window gives MinX = 10^(1 + 0) = 10 and MaxX = 100.
                            dblAbsDataWindow = (Math.Log10(AbsMaxX(0)) - Math.Log10(AbsMinX(0)))
                            dblDataWindow = (MaxLogX(0) - MinLogX(0))
                            If XInvertScale(0) = True Then
                                ' Reverse of the mapping in SetScrollbarRange:
                                ' Value/cSCROLLBARFACTOR is the fraction of the absolute range
                                ' before the window.
                                MaxX(0) = 10 ^ (Math.Log10(AbsMaxX(0)) - ((.Value / cSCROLLBARFACTOR) * dblAbsDataWindow))
                                MinX(0) = 10 ^ (Math.Log10(MaxX(0)) - dblDataWindow)
                            Else
                                MinX(0) = 10 ^ (((.Value / cSCROLLBARFACTOR) * dblAbsDataWindow) + Math.Log10(AbsMinX(0)))
                                MaxX(0) = 10 ^ (Math.Log10(MinX(0)) + dblDataWindow)
                            End If

                            ' If the computed window runs past either absolute limit, it is slid
                            ' back inside while its width is kept, so scrolling never shows data
                            ' outside AbsMinX..AbsMaxX.
                            If MaxX(0) > AbsMaxX(0) Then
                                MaxX(0) = AbsMaxX(0)
                                MinX(0) = 10 ^ (Math.Log10(MaxX(0)) - dblDataWindow)
                            ElseIf MinX(0) < AbsMinX(0) Then
                                MinX(0) = AbsMinX(0)
                                MaxX(0) = 10 ^ (Math.Log10(MinX(0)) + dblDataWindow)
                            End If
                            If XInvertScale(0) = True Then
                                ' dblPercentLeft is the fraction of the absolute range lying
                                ' beyond the window on the side away from the scale's start. It is
                                ' the share used to place the other scales below.
                                dblPercentLeft = (Math.Log10(MinX(0)) - Math.Log10(AbsMinX(0))) / dblAbsDataWindow
                            Else
                                dblPercentLeft = (Math.Log10(AbsMaxX(0)) - Math.Log10(MaxX(0))) / dblAbsDataWindow
                            End If
                        Else
                            dblAbsDataWindow = (AbsMaxX(0) - AbsMinX(0))
                            dblDataWindow = (MaxX(0) - MinX(0))
                            If XInvertScale(0) = True Then
                                MaxX(0) = (AbsMaxX(0) - ((.Value / cSCROLLBARFACTOR) * dblAbsDataWindow))
                                MinX(0) = (MaxX(0) - dblDataWindow)
                            Else
                                ' Example: AbsMinX 0, AbsMaxX 100, a 20-wide window and a bar
                                ' fraction of 0.5 give 50 to 70, and dblPercentLeft = (100 - 70) /
                                ' 100 = 0.3.
                                MinX(0) = ((.Value / cSCROLLBARFACTOR) * dblAbsDataWindow + AbsMinX(0))
                                MaxX(0) = (MinX(0) + dblDataWindow)
                            End If

                            If MaxX(0) > AbsMaxX(0) Then
                                MaxX(0) = AbsMaxX(0)
                                MinX(0) = (MaxX(0) - dblDataWindow)
                            ElseIf MinX(0) < AbsMinX(0) Then
                                MinX(0) = AbsMinX(0)
                                MaxX(0) = (MinX(0) + dblDataWindow)
                            End If
                            If XInvertScale(0) = True Then
                                dblPercentLeft = (MinX(0) - AbsMinX(0)) / dblAbsDataWindow
                            Else
                                dblPercentLeft = (AbsMaxX(0) - MaxX(0)) / dblAbsDataWindow
                            End If
                        End If
                        ' The remaining scales are not driven by the bar value directly but by
                        ' dblPercentLeft from scale 0. This keeps them scrolled in step even when
                        ' their ranges differ.
                        For intX = 1 To intLastScale
                            gstrErrLastAction = "Set min and max X for index " & CStr(intX)
                            ' A scale whose absolute min and max are both 0.1 is left with the
                            ' window read from its Results above.
                            If AbsMaxX(intX) = AbsMinX(intX) And AbsMinX(intX) = 0.1 Then
                                'skip this as it's a non-time axis
                            Else
                                If XLogScale(intX) = True Then
                                    dblDataWindow = (MaxLogX(intX) - MinLogX(intX))
                                    If XInvertScale(intX) = True Then
                                        ' Inverted scales measure the fraction from the min end,
                                        ' mirroring the dblPercentLeft calculation for an inverted
                                        ' scale 0.
                                        MinX(intX) = 10 ^ (dblPercentLeft * (Math.Log10(AbsMaxX(intX)) - Math.Log10(AbsMinX(intX))) + Math.Log10(AbsMinX(intX)))
                                        MaxX(intX) = 10 ^ (Math.Log10(MinX(intX)) + dblDataWindow)
                                    Else
                                        MaxX(intX) = 10 ^ (Math.Log10(AbsMaxX(intX)) - (dblPercentLeft * (Math.Log10(AbsMaxX(intX)) - Math.Log10(AbsMinX(intX)))))
                                        MinX(intX) = 10 ^ (Math.Log10(MaxX(intX)) - dblDataWindow)
                                    End If
                                    If MaxX(intX) > AbsMaxX(intX) Then
                                        MaxX(intX) = AbsMaxX(intX)
                                        MinX(intX) = 10 ^ (Math.Log10(MaxX(intX)) - dblDataWindow)
                                    ElseIf MinX(intX) < AbsMinX(intX) Then
                                        MinX(intX) = AbsMinX(intX)
                                        MaxX(intX) = 10 ^ (Math.Log10(MinX(intX)) + dblDataWindow)
                                    End If
                                Else
                                    dblDataWindow = (MaxX(intX) - MinX(intX))
                                    If XInvertScale(intX) = True Then
                                        MinX(intX) = ((dblPercentLeft * (AbsMaxX(intX) - AbsMinX(intX))) + AbsMinX(intX))
                                        MaxX(intX) = (MinX(intX) + dblDataWindow)
                                    Else
                                        ' Continuing the example, a scale with range 0 to 1000 and
                                        ' a 200-wide window gets MaxX = 1000 - 0.3 * 1000 = 700
                                        ' and MinX = 500.
                                        MaxX(intX) = (AbsMaxX(intX) - (dblPercentLeft * (AbsMaxX(intX) - AbsMinX(intX))))
                                        MinX(intX) = (MaxX(intX) - dblDataWindow)
                                    End If

                                    ' Same clamp as for scale 0, applied per scale against its own
                                    ' limits.
                                    If MaxX(intX) > AbsMaxX(intX) Then
                                        MaxX(intX) = AbsMaxX(intX)
                                        MinX(intX) = (MaxX(intX) - dblDataWindow)
                                    ElseIf MinX(intX) < AbsMinX(intX) Then
                                        MinX(intX) = AbsMinX(intX)
                                        MaxX(intX) = (MinX(intX) + dblDataWindow)
                                    End If
                                End If
                            End If
                        Next intX
                    End If
                End With

                gstrErrLastAction = "Update min/max"

                'Regenerate scale with new min/max values
                For intX = 0 To intLastScale
                    ' The new windows are written into every X scale, including skipped ones,
                    ' which simply receive their current window again.
                    typXScale(intX).Properties.dMin = MinX(intX)
                    typXScale(intX).Properties.dMax = MaxX(intX)
                    ' bFreezeScale stays set only across this regeneration and the redraw that
                    ' follows, then is cleared for each scale.
                    typXScale(intX).Properties.bFreezeScale = True
                    GenerateXScale(intX)
                Next intX

                ' bPlotScrolled is raised only while crosshairs are selected; otherwise it is left
                ' as it was.
                If CrosshairsSelect = True Then
                    bPlotScrolled = True
                End If
                RedrawGridsNPlot(RedrawGridNPlotOptions.optHScroll)

                For intX = 0 To intLastScale
                    typXScale(intX).Properties.bFreezeScale = False
                Next intX
                ' XScroll is raised after the redraw and after the freeze flags are cleared.
                RaiseEvent XScroll()
            End If
        Catch ex As Exception
            ' The handler logs the failure and sets gbPrevErrEncountered, which is passed to
            ' ErrHandling on later failures.
            m_LogEvent.ErrHandling("HScrollChange", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If gbPrevErrEncountered = False Then
                gbPrevErrEncountered = True
            End If
		End Try

	End Sub
#End Region

End Class
