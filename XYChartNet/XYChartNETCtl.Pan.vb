#Region "Imports directives"
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System
Imports System.Drawing.Drawing2D
Imports System.Diagnostics.StackFrame
Imports Microsoft.VisualBasic.CompilerServices
#End Region

Partial Public Class XYChartNETCtl
    Inherits System.Windows.Forms.UserControl

#Region "Scroll bar specifications For Scale pan"
    ''' <summary>
    ''' A fraction of a scale's absolute span is multiplied by this to give a scroll value, so 0.25
    ''' of the span becomes 250,000,000. Fractions above about 2.147 no longer fit an Integer, and
    ''' the conversion throws.
    ''' </summary>
    Private Const cSCROLLBARFACTOR As Double = 1000000000.0
    Friend WithEvents HScroll1 As HScrollBar
#End Region

#Region " Variables used by the user control "

#Region "Constants related events"
    Private m_NumXScales As Integer 'the number of X scales
    Private m_NumYScales As Integer 'the number of Y scales
    Private m_YStacking As Boolean
#End Region

#Region "Classes used by the control"
    ''' <summary>
    ''' Shared, so every instance of the control logs through the same handler.
    ''' </summary>
    Private Shared m_LogEvent As C_LogEvent 'Log event handler used to handle errors
#End Region

#Region "Error parameters"
    ''' <summary>
    ''' Set before each step so that a logged error names the last step reached.
    ''' </summary>
    Private gstrErrLastAction As String
    Private gbPrevErrEncountered As Boolean
#End Region

#Region "Variables used for Pan functions mainly and Transform functions"
    ''' <summary>
    ''' In SyncAllYScales and in the stacked pan-all path this is a stack index. When one axis is
    ''' panned on its own, it is an X or Y scale index.
    ''' </summary>
    Private PanIndex As Integer 'used in Pan function only. It points to the correct x or y scale
    ''' <summary>
    ''' Read only in the single-axis path of DisplayPanWindow. Both can be True, and then X and Y
    ''' are panned with the same PanIndex.
    ''' </summary>
    Private XScalePanStarted As Boolean
    Private YScalePanStarted As Boolean
#End Region

    'To allow scroll
    Private bManualSetScrollValue As Boolean

#End Region

#Region " Lowest functions called in a chained statement "

#Region " Synchronisation "

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Repaint the chart with the new x min/max (called by horizontal scroll bar)
    ''' </summary>
    ''' ---------------------------------------------------------------------------
    Private Sub SyncAllXScales(ByVal x As Double)
        ' Pans scale 0 by x, then places every other X scale at the same relative position within
        ' its own absolute span, keeping each scale's own range, and finally moves HScroll1. x is
        ' in scale units for a linear scale 0 and in decades for a log one.
        Dim xRange As Double
        Dim xScrollRange As Double
        Dim nIndex As Integer
        Dim dMinLogX, dMaxLogX As Double
        Dim dMinX, dMaxX As Double
        Dim dtmp As Double
        Try

            'Get initial min and max. min and max represent the real min max and for scrollbar doesn't change
            ' but the scroll value does and must be read initially first
            gstrErrLastAction = "Get current min/max"

            ' Results holds the view as it is now, so each pan is relative to the current position
            ' rather than to whatever was last left in MinX and MaxX.
            For nIndex = 0 To m_NumXScales - 1
                MinX(nIndex) = typXScale(nIndex).Results.dAbsMin
                MaxX(nIndex) = typXScale(nIndex).Results.dAbsMax

                MinLogX(nIndex) = typXScale(nIndex).Results.dLogAbsMin
                MaxLogX(nIndex) = typXScale(nIndex).Results.dLogAbsMax

            Next

            dtmp = x
            ' An inverted scale moves the opposite way for the same delta.
            If XInvertScale(0) Then
                dtmp = -x
            End If
            gstrErrLastAction = "Sync all - Set min and max X"
            If XLogScale(0) Then
                ' The range is in decades, so the ratio max/min is kept. Example: a view of
                ' 10..100 (log 1..2) panned by 0.5 becomes about 31.6..316.
                xRange = MaxLogX(0) - MinLogX(0)
                MinX(0) = Math.Pow(10, MinLogX(0) + dtmp)
                MaxX(0) = Math.Pow(10, Math.Log10(MinX(0)) + xRange)
                ' The range is kept while clamping, so pulling the max back to the limit moves the
                ' min with it. Once the max has been clamped, the min is not checked again.
                If MaxX(0) > AbsMaxX(0) Then
                    MaxX(0) = AbsMaxX(0)
                    MinX(0) = Math.Pow(10, Math.Log10(MaxX(0)) - xRange)
                ElseIf MinX(0) < AbsMinX(0) Then
                    MinX(0) = AbsMinX(0)
                    MaxX(0) = Math.Pow(10, Math.Log10(MinX(0)) + xRange)
                End If
            Else
                xRange = MaxX(0) - MinX(0)
                MinX(0) = MinX(0) + dtmp
                MaxX(0) = MinX(0) + xRange
                If MaxX(0) > AbsMaxX(0) Then
                    MaxX(0) = AbsMaxX(0)
                    MinX(0) = MaxX(0) - xRange
                ElseIf MinX(0) < AbsMinX(0) Then
                    MinX(0) = AbsMinX(0)
                    MaxX(0) = MinX(0) + xRange
                End If
            End If

            If XLogScale(0) Then

                dMinLogX = Math.Log10(AbsMinX(0))
                dMaxLogX = Math.Log10(AbsMaxX(0))
                xScrollRange = dMaxLogX - dMinLogX

                dMinX = Math.Log10(MinX(0))
                dMaxX = Math.Log10(MaxX(0))

            Else
                dMinLogX = AbsMinX(0)
                dMaxLogX = AbsMaxX(0)
                xScrollRange = dMaxLogX - dMinLogX

                dMinX = MinX(0)
                dMaxX = MaxX(0)
            End If
            ' On a normal scale the relative position is measured from the top of the absolute
            ' span; on an inverted scale it is measured from the bottom. Example: span 0..100,
            ' view 20..40, normal scale: x becomes (100 - 40) / 100 = 0.6. A zero span gives NaN
            ' or Infinity here.
            If XInvertScale(0) Then
                'for invert scale the scroll must increase
                x = (dMinX - dMinLogX) / (xScrollRange)
            Else
                'for normal scale the scroll must decrease.
                x = (dMaxLogX - dMaxX) / (xScrollRange)
            End If


            'Update all x scales
            For nIndex = 1 To m_NumXScales - 1

                'Update x min and x max
                gstrErrLastAction = "Sync all - Set min and max X for index " & nIndex
                ' The loop starts at 1 because scale 0 is already placed. A scale whose absolute
                ' min and max both equal 0.1 is skipped here. It keeps the values read above and
                ' is still written back and regenerated below.
                If AbsMaxX(nIndex) = AbsMinX(nIndex) And AbsMinX(nIndex) = 0.1 Then
                    Continue For
                Else
                    If XLogScale(nIndex) Then

                        xRange = MaxLogX(nIndex) - MinLogX(nIndex)
                        If XInvertScale(nIndex) Then
                            ' Places the scale at scale 0's fraction within its own span.
                            ' Continuing the example, a normal scale with span 0..10 and range 3
                            ' gets max 10 - 0.6 * 10 = 4 and min 1. A log scale does the same in
                            ' decades.
                            MinX(nIndex) = Math.Pow(10, (x) * (Math.Log10(AbsMaxX(nIndex)) - Math.Log10(AbsMinX(nIndex))) + Math.Log10(AbsMinX(nIndex)))
                            MaxX(nIndex) = Math.Pow(10, Math.Log10(MinX(nIndex)) + xRange)
                        Else
                            MaxX(nIndex) = Math.Pow(10, Math.Log10(AbsMaxX(nIndex)) - (x) * (Math.Log10(AbsMaxX(nIndex)) - Math.Log10(AbsMinX(nIndex))))
                            MinX(nIndex) = Math.Pow(10, Math.Log10(MaxX(nIndex)) - xRange)
                        End If
                        If MaxX(nIndex) > AbsMaxX(nIndex) Then
                            MaxX(nIndex) = AbsMaxX(nIndex)
                            MinX(nIndex) = Math.Pow(10, Math.Log10(MaxX(nIndex)) - xRange)
                        ElseIf MinX(nIndex) < AbsMinX(nIndex) Then
                            MinX(nIndex) = AbsMinX(nIndex)
                            MaxX(nIndex) = Math.Pow(10, Math.Log10(MinX(nIndex)) + xRange)
                        End If
                    Else

                        xRange = MaxX(nIndex) - MinX(nIndex)
                        If XInvertScale(nIndex) Then
                            MinX(nIndex) = (x) * (AbsMaxX(nIndex) - AbsMinX(nIndex)) + AbsMinX(nIndex)
                            MaxX(nIndex) = MinX(nIndex) + xRange
                        Else
                            MaxX(nIndex) = AbsMaxX(nIndex) - (x) * (AbsMaxX(nIndex) - AbsMinX(nIndex))
                            MinX(nIndex) = MaxX(nIndex) - xRange
                        End If
                        If MaxX(nIndex) > AbsMaxX(nIndex) Then
                            MaxX(nIndex) = AbsMaxX(nIndex)
                            MinX(nIndex) = MaxX(nIndex) - xRange
                        ElseIf MinX(nIndex) < AbsMinX(nIndex) Then
                            MinX(nIndex) = AbsMinX(nIndex)
                            MaxX(nIndex) = MinX(nIndex) + xRange
                        End If
                    End If

                End If

            Next

            'Update properties and recompute min and max with the real function for all scales
            gstrErrLastAction = "Sync all - Update min/max X"
            ' Every X scale is frozen and regenerated here, including any skipped above.
            For nIndex = 0 To m_NumXScales - 1

                With typXScale(nIndex)
                    .Properties.dMin = MinX(nIndex)
                    .Properties.dMax = MaxX(nIndex)

                    'These two following statements are fundamentals and allow the control set .dMin, .dMax during generation
                    'The .dMin and .dMax are not set to the reauired min and max if .bFreezeScale is False but min and max are
                    ' the one in terms of the chart is spanning. E.g. If one asks min =0.249 and 2.01 but 0 and 2.5 span of the chart
                    ' If the ScaleType is Auto, the scale has to be reajusted but if the scale is frozen we keep the chart at min=0.249 and max=2.01

                    .Properties.bFreezeScale = True
                End With

                '       'Now update the canvas - only one canvas for an X-SCALE. Only one XScale is supported for all graphs
                gstrErrLastAction = "Sync all - GenerateXScale " & nIndex
                Call GenerateXScale(nIndex)

            Next

            'Set scroll depending if invert or not
            bManualSetScrollValue = True


            ' The scroll value is measured from the left of the absolute span on a normal scale
            ' and from the right on an inverted one. So 0 means the view touches AbsMinX (normal)
            ' or AbsMaxX (inverted). Example: span 0..100, view 20..40, normal scale: 20 * 1e9 /
            ' 100 = 200,000,000. CInt throws on NaN or overflow, and that ends in the Catch.
            If XInvertScale(0) Then
                HScroll1.Value = CInt((dMaxLogX - dMaxX) * cSCROLLBARFACTOR / xScrollRange)
            Else
                HScroll1.Value = CInt((dMinX - dMinLogX) * cSCROLLBARFACTOR / xScrollRange)
            End If

            ' Reached only when the assignment succeeded. If it throws, the Catch leaves
            ' bManualSetScrollValue True.
            bManualSetScrollValue = False

        Catch ex As Exception
            m_LogEvent.ErrHandling("SyncAllXScales", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            ' The flag is passed before it is set, so only the first error reaches ErrHandling
            ' with False.
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub

    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Repaint the chart with the new y min/max
    ''' </summary>
    ''' ---------------------------------------------------------------------------
    Private Sub SyncAllYScales(ByVal y As Double)
        ' Same as SyncAllXScales for Y, but limited to one stack when stacking is on. The first
        ' scale of stack PanIndex is panned by y and the rest of that stack follow it. Without
        ' stacking, scale 0 leads all Y scales.
        Dim ytmp As Double
        Dim YOrg As Double
        Dim yRange As Double
        Dim yStartIndex As Integer
        Dim ynIndex As Integer
        Dim yEndIndex As Integer
        Dim dMinLogY, dMaxLogY As Double
        Dim dMinY, dMaxY As Double
        Dim iYMinMaxIndex As Integer
        Dim iScrollIndex As Integer
        Try

            'Get initial min and max. min and max represent the real min max and for scrollbar doesn't change
            ' but the scroll value does and must be read first initially
            gstrErrLastAction = "Get current min/max"
            For ynIndex = 0 To m_NumYScales - 1
                MinY(ynIndex) = typYScale(ynIndex).Results.dAbsMin
                MaxY(ynIndex) = typYScale(ynIndex).Results.dAbsMax
                MinLogY(ynIndex) = typYScale(ynIndex).Results.dLogAbsMin
                MaxLogY(ynIndex) = typYScale(ynIndex).Results.dLogAbsMax
            Next
            If m_YStacking Then
                ' PanIndex is a stack index here. The stack's scales are the contiguous run that
                ' starts at ArrYStackYScaleStart(PanIndex).
                yStartIndex = ArrYStackYScaleStart(PanIndex)
                yEndIndex = yStartIndex + m_YStack(PanIndex).NumYScales - 1
                iYMinMaxIndex = yStartIndex
            Else
                yStartIndex = 0
                yEndIndex = m_NumYScales - 1
                iYMinMaxIndex = 0
            End If

            'Sets y min and y max
            gstrErrLastAction = "Sync all - Set min and max Y"
            YOrg = y
            If YInvertScale(iYMinMaxIndex) Then YOrg = -y

            If YLogScale(iYMinMaxIndex) Then
                ytmp = MaxLogY(iYMinMaxIndex) - MinLogY(iYMinMaxIndex)
                MinY(iYMinMaxIndex) = Math.Pow(10, MinLogY(iYMinMaxIndex) + YOrg)
                MaxY(iYMinMaxIndex) = Math.Pow(10, Math.Log10(MinY(iYMinMaxIndex)) + ytmp)
                If MaxY(iYMinMaxIndex) > AbsMaxY(iYMinMaxIndex) Then
                    MaxY(iYMinMaxIndex) = AbsMaxY(iYMinMaxIndex)
                    MinY(iYMinMaxIndex) = Math.Pow(10, Math.Log10(MaxY(iYMinMaxIndex)) - ytmp)
                ElseIf MinY(iYMinMaxIndex) < AbsMinY(iYMinMaxIndex) Then
                    MinY(iYMinMaxIndex) = AbsMinY(iYMinMaxIndex)
                    MaxY(iYMinMaxIndex) = Math.Pow(10, Math.Log10(MinY(iYMinMaxIndex)) + ytmp)
                End If
            Else
                ytmp = MaxY(iYMinMaxIndex) - MinY(iYMinMaxIndex)
                MinY(iYMinMaxIndex) = MinY(iYMinMaxIndex) + YOrg
                MaxY(iYMinMaxIndex) = MinY(iYMinMaxIndex) + ytmp
                If MaxY(iYMinMaxIndex) > AbsMaxY(iYMinMaxIndex) Then
                    MaxY(iYMinMaxIndex) = AbsMaxY(iYMinMaxIndex)
                    MinY(iYMinMaxIndex) = MaxY(iYMinMaxIndex) - ytmp
                ElseIf MinY(iYMinMaxIndex) < AbsMinY(iYMinMaxIndex) Then
                    MinY(iYMinMaxIndex) = AbsMinY(iYMinMaxIndex)
                    MaxY(iYMinMaxIndex) = MinY(iYMinMaxIndex) + ytmp
                End If
            End If


            If YLogScale(iYMinMaxIndex) Then

                dMinLogY = Math.Log10(AbsMinY(iYMinMaxIndex))
                dMaxLogY = Math.Log10(AbsMaxY(iYMinMaxIndex))
                yRange = dMaxLogY - dMinLogY

                dMinY = Math.Log10(MinY(iYMinMaxIndex))
                dMaxY = Math.Log10(MaxY(iYMinMaxIndex))

            Else
                dMinLogY = AbsMinY(iYMinMaxIndex)
                dMaxLogY = AbsMaxY(iYMinMaxIndex)
                yRange = dMaxLogY - dMinLogY

                dMinY = MinY(iYMinMaxIndex)
                dMaxY = MaxY(iYMinMaxIndex)
            End If
            ' Mirrors the X fraction. A vertical scroll value counts from the top of the bar, so
            ' on a normal scale the fraction runs from AbsMaxY down to the view's max.
            If YInvertScale(iYMinMaxIndex) Then
                'for invert scale the scroll must increase
                y = (dMinY - dMinLogY) / yRange
            Else
                'for normal scale the scroll must decrease.
                y = (dMaxLogY - dMaxY) / yRange
            End If


            'Update all y scales
            For ynIndex = yStartIndex + 1 To yEndIndex
                ' Starts after the leading scale, which is already placed. Scales whose absolute
                ' min and max both equal 0.1 are skipped, as in SyncAllXScales.
                gstrErrLastAction = "Sync all - Set min and max Y for scale index " & ynIndex & ", graph index = " & PanIndex

                'Update y min and y max
                If AbsMaxY(ynIndex) = AbsMinY(ynIndex) And AbsMinY(ynIndex) = 0.1 Then
                    Continue For
                Else
                    If YLogScale(ynIndex) Then
                        ytmp = MaxLogY(ynIndex) - MinLogY(ynIndex)

                        If YInvertScale(ynIndex) Then
                            MinY(ynIndex) = Math.Pow(10, (y) * (Math.Log10(AbsMaxY(ynIndex)) - Math.Log10(AbsMinY(ynIndex))) + Math.Log10(AbsMinY(ynIndex)))
                            MaxY(ynIndex) = Math.Pow(10, Math.Log10(MinY(ynIndex)) + (ytmp))
                        Else
                            MaxY(ynIndex) = Math.Pow(10, Math.Log10(AbsMaxY(ynIndex)) - (y) * (Math.Log10(AbsMaxY(ynIndex)) - Math.Log10(AbsMinY(ynIndex))))
                            MinY(ynIndex) = Math.Pow(10, Math.Log10(MaxY(ynIndex)) - (ytmp))
                        End If
                        If MaxY(ynIndex) > AbsMaxY(ynIndex) Then
                            MaxY(ynIndex) = AbsMaxY(ynIndex)
                            MinY(ynIndex) = Math.Pow(10, Math.Log10(MaxY(ynIndex)) - (ytmp))
                        ElseIf MinY(ynIndex) < AbsMinY(ynIndex) Then
                            MinY(ynIndex) = AbsMinY(ynIndex)
                            MaxY(ynIndex) = Math.Pow(10, Math.Log10(MinY(ynIndex)) + (ytmp))
                        End If
                    Else
                        ytmp = MaxY(ynIndex) - MinY(ynIndex)

                        If YInvertScale(ynIndex) Then
                            MinY(ynIndex) = (y) * (AbsMaxY(ynIndex) - AbsMinY(ynIndex)) + AbsMinY(ynIndex)
                            MaxY(ynIndex) = MinY(ynIndex) + ytmp
                        Else
                            MaxY(ynIndex) = AbsMaxY(ynIndex) - (y) * (AbsMaxY(ynIndex) - AbsMinY(ynIndex))
                            MinY(ynIndex) = MaxY(ynIndex) - ytmp
                        End If
                        If MaxY(ynIndex) > AbsMaxY(ynIndex) Then
                            MaxY(ynIndex) = AbsMaxY(ynIndex)
                            MinY(ynIndex) = MaxY(ynIndex) - ytmp
                        ElseIf MinY(ynIndex) < AbsMinY(ynIndex) Then
                            MinY(ynIndex) = AbsMinY(ynIndex)
                            MaxY(ynIndex) = MinY(ynIndex) + ytmp
                        End If
                    End If

                End If
            Next

            'Update properties and recompute min and max with the real function for all scales
            gstrErrLastAction = "Sync all - Update min/max Y"
            ' Runs over every Y scale, not just the panned stack. The others are written back with
            ' the values read at the start, so they are frozen and regenerated without moving.
            For ynIndex = 0 To m_NumYScales - 1

                With typYScale(ynIndex)
                    .Properties.dMin = MinY(ynIndex)
                    .Properties.dMax = MaxY(ynIndex)

                    'These two following statements are fundamentals and allow the control set .dMin, .dMax during generation
                    'The .dMin and .dMax are not set to the reauired min and max if .bFreezeScale is False but min and max are
                    ' the one in terms of the chart is spanning. E.g. If one asks min =0.249 and 2.01 but 0 and 2.5 span of the chart
                    ' If the scale type is auto, the scale has to be reajusted but if the scale is frozen we keep the chart at min=0.249 and max=2.01

                    .Properties.bFreezeScale = True
                End With

                'Now update the canvas depending if overlay or separate. Only one canvas for overlay
                gstrErrLastAction = "Sync all - GenerateYScale " & ynIndex
                Call GenerateYScale(ynIndex)

            Next

            ' There is one vertical scroll bar per stack when stacking; otherwise bar 0 is used.
            iScrollIndex = 0
            If m_YStacking Then
                iScrollIndex = PanIndex
            End If
            gstrErrLastAction = "Sync all - Update vertical scrollbar " & iScrollIndex
            'Set scroll depending if invert or not
            bManualSetScrollValue = True

            ' Value is set late-bound from a Double and converted to Integer at run time. NaN,
            ' overflow, or a value outside the bar's Minimum..Maximum throws into the Catch and
            ' leaves bManualSetScrollValue True.
            If YInvertScale(iYMinMaxIndex) Then
                'for invert scale the scroll must increase
                VScrollArray(iScrollIndex).Value = (dMinY - dMinLogY) * cSCROLLBARFACTOR / yRange
            Else
                'for normal scale the scroll must decrease.
                VScrollArray(iScrollIndex).Value = (dMaxLogY - dMaxY) * cSCROLLBARFACTOR / yRange
            End If

            bManualSetScrollValue = False


        Catch ex As Exception
            m_LogEvent.ErrHandling("SyncAllYScales", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Pan the chart left/right/up/down (called by horizontal or vertical scrollbar)
    ''' </summary>
    ''' ---------------------------------------------------------------------------
    Private Sub DisplayPanWindow(ByVal x As Double, ByVal y As Double, ByVal bPanAll As Boolean)
        ' With bPanAll, every X scale and the Y scales of the current stack move. Otherwise only
        ' scale PanIndex moves, on each axis whose pan flag is set. The plot is redrawn once at
        ' the end, after all scales are updated.
        Dim xRange, xRangeTemp As Double
        Dim yRange, yRangeTemp As Double
        Dim yStartIndex As Integer
        Dim yEndIndex As Integer
        Dim ynIndex As Integer
        Dim ytmp, xtmp As Double
        Dim xnIndex As Integer
        Dim iYScalesYStack As Integer
        Dim iYStackYScaleStart As Integer
        Dim iYMinMaxIndex As Integer
        Try

            'Get initial min and max. min and max represent the real min max and for scrollbar doesn't change
            gstrErrLastAction = "Get current min/max X"

            For xnIndex = 0 To m_NumXScales - 1
                MinX(xnIndex) = typXScale(xnIndex).Results.dAbsMin
                MaxX(xnIndex) = typXScale(xnIndex).Results.dAbsMax

                MinLogX(xnIndex) = typXScale(xnIndex).Results.dLogAbsMin
                MaxLogX(xnIndex) = typXScale(xnIndex).Results.dLogAbsMax
            Next

            gstrErrLastAction = "Get current min/max Y"
            For ynIndex = 0 To m_NumYScales - 1
                MinY(ynIndex) = typYScale(ynIndex).Results.dAbsMin
                MaxY(ynIndex) = typYScale(ynIndex).Results.dAbsMax
                MinLogY(ynIndex) = typYScale(ynIndex).Results.dLogAbsMin
                MaxLogY(ynIndex) = typYScale(ynIndex).Results.dLogAbsMax
            Next

            ' In the pan-all path PanIndex is a stack index; in the single-axis path it is a scale
            ' index.
            If bPanAll Then
                'Check if it's one or multiple X scale(s)
                If HScroll1.Visible = True Then
                    ' When HScroll1 is visible, the X scales move synchronised by relative
                    ' position. Otherwise each scale is shifted by the same fraction of its own
                    ' range.
                    Call SyncAllXScales(x)
                Else
                    If XLogScale(0) Then
                        xRangeTemp = MaxLogX(0) - MinLogX(0)
                    Else
                        xRangeTemp = MaxX(0) - MinX(0)
                    End If
                    For xnIndex = 0 To m_NumXScales - 1
                        If XLogScale(xnIndex) Then
                            xRange = MaxLogX(xnIndex) - MinLogX(xnIndex)
                        Else
                            xRange = MaxX(xnIndex) - MinX(xnIndex)
                        End If
                        ' Ranges are in decades for log scales and in units otherwise. Example: if
                        ' scale 0 has range 10 and is panned by 2, a scale with range 50 moves by
                        ' 2 / 10 * 50 = 10. A zero range on scale 0 gives Infinity or NaN.
                        xtmp = (x) / xRangeTemp * xRange
                        Call PanXScale(xtmp, xnIndex)
                    Next
                End If


                ' Only bar 0's visibility decides, and it decides for every stack.
                If CBool(VScrollArray(0).Visible) Then
                    Call SyncAllYScales(y)
                Else

                    If m_YStacking Then
                        yStartIndex = ArrYStackYScaleStart(PanIndex)
                        yEndIndex = yStartIndex + m_YStack(PanIndex).NumYScales - 1
                        iYMinMaxIndex = yStartIndex
                    Else
                        yStartIndex = 0
                        yEndIndex = m_NumYScales - 1
                        iYMinMaxIndex = 0
                    End If

                    If YLogScale(iYMinMaxIndex) Then
                        yRangeTemp = MaxLogY(iYMinMaxIndex) - MinLogY(iYMinMaxIndex)
                    Else
                        yRangeTemp = MaxY(iYMinMaxIndex) - MinY(iYMinMaxIndex)
                    End If

                    ' Starts at the stack's first scale, since none of its scales has moved yet,
                    ' unlike the loop in SyncAllYScales.
                    For ynIndex = yStartIndex To yEndIndex
                        If YLogScale(ynIndex) Then
                            yRange = MaxLogY(ynIndex) - MinLogY(ynIndex)
                        Else
                            yRange = MaxY(ynIndex) - MinY(ynIndex)
                        End If
                        ytmp = (y) / yRangeTemp * yRange
                        Call PanYScale(ytmp, ynIndex)
                    Next
                End If
            Else
                'one axis at a time

                'Check if Xscale should be panned
                If XScalePanStarted Then
                    ' PanIndex is an X scale index here.
                    Call PanXScale(x, PanIndex)

                    bManualSetScrollValue = True

                    ' HScroll1 follows scale 0 whichever scale was panned, with the same mapping
                    ' as in SyncAllXScales. Log scales use decades.
                    If XLogScale(0) Then
                        If XInvertScale(0) Then
                            HScroll1.Value = CInt((Math.Log10(AbsMaxX(0)) - MaxLogX(0)) * cSCROLLBARFACTOR / (Math.Log10(AbsMaxX(0)) - Math.Log10(AbsMinX(0))))
                        Else
                            HScroll1.Value = CInt((MinLogX(0) - Math.Log10(AbsMinX(0))) * cSCROLLBARFACTOR / (Math.Log10(AbsMaxX(0)) - Math.Log10(AbsMinX(0))))
                        End If
                    Else
                        If XInvertScale(0) Then
                            HScroll1.Value = CInt((AbsMaxX(0) - MaxX(0)) * cSCROLLBARFACTOR / (AbsMaxX(0) - AbsMinX(0)))
                        Else
                            HScroll1.Value = CInt((MinX(0) - AbsMinX(0)) * cSCROLLBARFACTOR / (AbsMaxX(0) - AbsMinX(0)))
                        End If
                    End If

                    bManualSetScrollValue = False

                End If


                'Check if one Yfunction should be panned
                If YScalePanStarted Then
                    Call PanYScale(y, PanIndex)

                    bManualSetScrollValue = True
                    If m_YStacking Then
                        ' The stack's bar follows the stack's first scale, not necessarily the
                        ' scale that was panned.
                        iYScalesYStack = ArrYScalesYStack(PanIndex)
                        iYStackYScaleStart = ArrYStackYScaleStart(iYScalesYStack)
                        If YLogScale(iYStackYScaleStart) Then
                            If YInvertScale(iYStackYScaleStart) Then
                                VScrollArray(iYScalesYStack).Value = (MinLogY(iYStackYScaleStart) - Math.Log10(AbsMinY(iYStackYScaleStart))) * cSCROLLBARFACTOR / (Math.Log10(AbsMaxY(iYStackYScaleStart)) - Math.Log10(AbsMinY(iYStackYScaleStart)))
                            Else
                                VScrollArray(iYScalesYStack).Value = (Math.Log10(AbsMaxY(iYStackYScaleStart)) - MaxLogY(iYStackYScaleStart)) * cSCROLLBARFACTOR / (Math.Log10(AbsMaxY(iYStackYScaleStart)) - Math.Log10(AbsMinY(iYStackYScaleStart)))
                            End If
                        Else
                            If YInvertScale(iYStackYScaleStart) Then
                                VScrollArray(iYScalesYStack).Value = (MinY(iYStackYScaleStart) - AbsMinY(iYStackYScaleStart)) * cSCROLLBARFACTOR / (AbsMaxY(iYStackYScaleStart) - AbsMinY(iYStackYScaleStart))
                            Else
                                VScrollArray(iYScalesYStack).Value = (AbsMaxY(iYStackYScaleStart) - MaxY(iYStackYScaleStart)) * cSCROLLBARFACTOR / (AbsMaxY(iYStackYScaleStart) - AbsMinY(iYStackYScaleStart))
                            End If
                        End If
                    Else

                        'Temporary only one Y scale although in some cases it should be possible to get synchronize 2 y scales
                        If YLogScale(0) Then
                            If YInvertScale(0) Then
                                VScrollArray(0).Value = (MinLogY(0) - Math.Log10(AbsMinY(0))) * cSCROLLBARFACTOR / (Math.Log10(AbsMaxY(0)) - Math.Log10(AbsMinY(0)))
                            Else
                                VScrollArray(0).Value = (Math.Log10(AbsMaxY(0)) - MaxLogY(0)) * cSCROLLBARFACTOR / (Math.Log10(AbsMaxY(0)) - Math.Log10(AbsMinY(0)))
                            End If
                        Else
                            If YInvertScale(0) Then
                                VScrollArray(0).Value = (MinY(0) - AbsMinY(0)) * cSCROLLBARFACTOR / (AbsMaxY(0) - AbsMinY(0))
                            Else
                                VScrollArray(0).Value = (AbsMaxY(0) - MaxY(0)) * cSCROLLBARFACTOR / (AbsMaxY(0) - AbsMinY(0))
                            End If
                        End If
                    End If
                    bManualSetScrollValue = False
                End If

            End If


            'Now update the canvas
            Call RedrawGridsNPlot(RedrawGridNPlotOptions.optPan)
        Catch ex As Exception
            m_LogEvent.ErrHandling("DisplayPanWindow", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Pan x scale left/right by changing the Xmin and xmax
    ''' </summary>
    ''' <param name="x">scroll delta value (ydu) to pan</param>
    ''' <param name="XScaleIndex">index for single scale</param>
    ''' ---------------------------------------------------------------------------
    Private Sub PanXScale(ByVal x As Double, ByVal XScaleIndex As Integer)
        ' Shifts one X scale by x (scale units, or decades on a log scale) while keeping its
        ' range. It then clamps the scale to its absolute limits, freezes it and regenerates it.
        ' It does not touch the scroll bar or redraw the plot.
        Dim xRange As Double
        Dim xOrg As Double
        Try
            'Get initial min and max. min and max represent the real min max and for scrollbar doesn't change
            gstrErrLastAction = "Get current min/max"
            With typXScale(XScaleIndex)
                MinX(XScaleIndex) = typXScale(XScaleIndex).Results.dAbsMin
                MaxX(XScaleIndex) = typXScale(XScaleIndex).Results.dAbsMax

                MinLogX(XScaleIndex) = typXScale(XScaleIndex).Results.dLogAbsMin
                MaxLogX(XScaleIndex) = typXScale(XScaleIndex).Results.dLogAbsMax
            End With

            xOrg = x
            ' Negated so that an inverted scale moves the other way for the same delta.
            If XInvertScale(XScaleIndex) Then xOrg = -x

            'sets new x min and x max
            gstrErrLastAction = "XScale Pan - Set min and max for index " & XScaleIndex
            If XLogScale(XScaleIndex) Then

                xRange = MaxLogX(XScaleIndex) - MinLogX(XScaleIndex)

                ' Example: a log view of 1..100 (0..2 decades) panned by 1 gives 10..1000. If
                ' AbsMaxX is lower than 1000, the max is pulled back and the min follows.
                MinX(XScaleIndex) = Math.Pow(10, MinLogX(XScaleIndex) + xOrg)
                MaxX(XScaleIndex) = Math.Pow(10, Math.Log10(MinX(XScaleIndex)) + xRange)
                If MaxX(XScaleIndex) > AbsMaxX(XScaleIndex) Then
                    MaxX(XScaleIndex) = AbsMaxX(XScaleIndex)
                    MinX(XScaleIndex) = Math.Pow(10, Math.Log10(MaxX(XScaleIndex)) - xRange)
                ElseIf MinX(XScaleIndex) < AbsMinX(XScaleIndex) Then
                    MinX(XScaleIndex) = AbsMinX(XScaleIndex)
                    MaxX(XScaleIndex) = Math.Pow(10, Math.Log10(MinX(XScaleIndex)) + xRange)
                End If
                ' The new window in decades, for the scroll bar the caller sets.
                MinLogX(XScaleIndex) = Math.Log10(MinX(XScaleIndex))
                MaxLogX(XScaleIndex) = Math.Log10(MaxX(XScaleIndex))
            Else
                xRange = MaxX(XScaleIndex) - MinX(XScaleIndex)

                ' Example: a view of 20..40 panned by 70 with AbsMaxX 100 becomes 90..110, which
                ' is then clamped to 80..100.
                MinX(XScaleIndex) = MinX(XScaleIndex) + xOrg
                MaxX(XScaleIndex) = MinX(XScaleIndex) + xRange
                If MaxX(XScaleIndex) > AbsMaxX(XScaleIndex) Then
                    MaxX(XScaleIndex) = AbsMaxX(XScaleIndex)
                    MinX(XScaleIndex) = MaxX(XScaleIndex) - xRange
                ElseIf MinX(XScaleIndex) < AbsMinX(XScaleIndex) Then
                    MinX(XScaleIndex) = AbsMinX(XScaleIndex)
                    MaxX(XScaleIndex) = MinX(XScaleIndex) + xRange
                End If
            End If

            gstrErrLastAction = "XScale Pan - Update min/max for index " & XScaleIndex
            With typXScale(XScaleIndex)
                .Properties.dMin = MinX(XScaleIndex)
                .Properties.dMax = MaxX(XScaleIndex)

                'These two following statements are fundamentals and allow the control set .dMin, .dMax during generation
                'The .dMin and .dMax are not set to the reauired min and max if .bFreezeScale is False but min and max are
                ' the one in terms of the chart is spanning. E.g. If one asks min =0.249 and 2.01 but 0 and 2.5 span of the chart
                ' If the scale type is auto, the scale has to be reajusted but if the scale is frozen we keep the chart at min=0.249 and max=2.01

                .Properties.bFreezeScale = True
            End With
            'Now update the canvas
            GenerateXScale(XScaleIndex)
        Catch ex As Exception
            m_LogEvent.ErrHandling("PanXScale", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Pan y scale up/down by changing the Ymin and ymax
    ''' </summary>
    ''' <param name="y">delta value to pan</param>
    ''' <param name="YScaleIndex">index for single scale</param>
    ''' ---------------------------------------------------------------------------
    Private Sub PanYScale(ByVal y As Double, ByVal YScaleIndex As Integer)
        ' Y counterpart of PanXScale, with the same units, clamping and freezing. It also leaves
        ' the scroll bars and the redraw to the caller.
        Dim yRange As Double
        Dim yOrg As Double
        Try
            'Get initial min and max. min and max represent the real min max and for scrollbar doesn't change
            gstrErrLastAction = "Get current min/max"

            With typYScale(YScaleIndex)

                MinY(YScaleIndex) = typYScale(YScaleIndex).Results.dAbsMin
                MaxY(YScaleIndex) = typYScale(YScaleIndex).Results.dAbsMax
                MinLogY(YScaleIndex) = typYScale(YScaleIndex).Results.dLogAbsMin
                MaxLogY(YScaleIndex) = typYScale(YScaleIndex).Results.dLogAbsMax
            End With

            yOrg = y
            If YInvertScale(YScaleIndex) Then
                yOrg = -y
            End If
            gstrErrLastAction = "YScale Pan - Set min and max Y for index " & YScaleIndex
            'sets new y min and y max
            If YLogScale(YScaleIndex) Then
                yRange = MaxLogY(YScaleIndex) - MinLogY(YScaleIndex)
                MinY(YScaleIndex) = Math.Pow(10, MinLogY(YScaleIndex) + (yOrg))
                MaxY(YScaleIndex) = Math.Pow(10, Math.Log10(MinY(YScaleIndex)) + (yRange))
                If MaxY(YScaleIndex) > AbsMaxY(YScaleIndex) Then
                    MaxY(YScaleIndex) = AbsMaxY(YScaleIndex)
                    MinY(YScaleIndex) = Math.Pow(10, Math.Log10(MaxY(YScaleIndex)) - (yRange))
                ElseIf MinY(YScaleIndex) < AbsMinY(YScaleIndex) Then
                    MinY(YScaleIndex) = AbsMinY(YScaleIndex)
                    MaxY(YScaleIndex) = Math.Pow(10, Math.Log10(MinY(YScaleIndex)) + (yRange))
                End If
                MinLogY(YScaleIndex) = Math.Log10(MinY(YScaleIndex))
                MaxLogY(YScaleIndex) = Math.Log10(MaxY(YScaleIndex))
            Else

                yRange = MaxY(YScaleIndex) - MinY(YScaleIndex)
                MinY(YScaleIndex) = MinY(YScaleIndex) + (yOrg)
                MaxY(YScaleIndex) = MinY(YScaleIndex) + (yRange)
                If MaxY(YScaleIndex) > AbsMaxY(YScaleIndex) Then
                    MaxY(YScaleIndex) = AbsMaxY(YScaleIndex)
                    MinY(YScaleIndex) = MaxY(YScaleIndex) - (yRange)
                ElseIf MinY(YScaleIndex) < AbsMinY(YScaleIndex) Then
                    MinY(YScaleIndex) = AbsMinY(YScaleIndex)
                    MaxY(YScaleIndex) = MinY(YScaleIndex) + (yRange)
                End If
            End If

            gstrErrLastAction = "YScale Pan - Update min/max for index " & YScaleIndex
            With typYScale(YScaleIndex)
                .Properties.dMin = MinY(YScaleIndex)
                .Properties.dMax = MaxY(YScaleIndex)

                'These two following statements are fundamentals and allow the control set .dMin, .dMax during generation
                'The .dMin and .dMax are not set to the reauired min and max if .bFreezeScale is False but min and max are
                ' the one in terms of the chart is spanning. E.g. If one asks min =0.249 and 2.01 but 0 and 2.5 span of the chart
                ' If the scale type is auto, the scale has to be reajusted but if the scale is frozen we keep the chart at min=0.249 and max=2.01

                .Properties.bFreezeScale = True
            End With
            'Now update the canvas
            GenerateYScale(YScaleIndex)
        Catch ex As Exception
            m_LogEvent.ErrHandling("PanYScale", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try

    End Sub

#End Region

#End Region

End Class
