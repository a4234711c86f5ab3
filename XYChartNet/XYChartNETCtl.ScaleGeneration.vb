Option Strict Off
Imports XYChartNet.XYChartNETCtl

' Scales: Y scale generation, the scale arithmetic, tick formatting and the drawing of the X and Y scales.
Partial Public Class XYChartNETCtl

    ' The Y counterpart of GenerateXLinearScale/GenerateXLogScale: how many divisions fit the scale's
    ' height, the scale arithmetic, and the pixel of the first major tick. xScaleOffset comes from
    ' SetYScaleProperties and the width from CalcYScaleWidth afterwards, so neither is set here.
    Private Sub GenerateYScale(ByVal iScale As Integer)
        Dim MaxTTHeight As Integer, xNumMajDivs As Integer, dOffset As Double
        Try
            With typYScale(iScale)
                ' The span of the ticks is the plot interior less the grid line width (as in CalcYScaleWidthLog).
                MaxTTHeight = YScaleNLabel(iScale).Height - 2 * .Properties.xScaleOffset + .Properties.xLabelOffset
                If MaxTTHeight <= 0 Then Exit Sub
                If Not .Properties.bDateTime And (.Properties.tNumericFormat = "True/False" Or .Properties.tNumericFormat = "Yes/No" Or .Properties.tNumericFormat = "On/Off") Then
                    ' Boolean-style formats get one division over the scroll bounds, as on the X scales.
                    .Results = fnGraphScale(.Properties.bLog, False, .Properties.bFreezeScale, If(.Properties.bLog, .Results.dLogScale, .Results.dScale), .Properties.dMinScroll, .Properties.dMaxScroll, .Properties.dScaleInterval, 1, m_YAxis(iScale).Scale.ScaleMode = ScaleModes.smManual)
                Else
                    ' Each label needs the font height plus dTickLabelSpacing times it as a gap, less one; at least 2.
                    xNumMajDivs = Math.Max(2, CInt(MaxTTHeight / (.Properties.dTickLabelSpacing * .Properties.ScaleFont.Height + .Properties.ScaleFont.Height) - 1))
                    .Results = fnGraphScale(.Properties.bLog, .Properties.bDateTime, .Properties.bFreezeScale, If(.Properties.bLog, .Results.dLogScale, .Results.dScale), .Properties.dMin, .Properties.dMax, .Properties.dScaleInterval, xNumMajDivs, m_YAxis(iScale).Scale.ScaleMode = ScaleModes.smManual)
                End If
                If .Results.xNumMajorTicks < 1 Then Exit Sub

                If .Properties.bLog Then
                    .Results.dScalePixels = MaxTTHeight * .Results.dLogScale / (.Results.dLogAbsMax - .Results.dLogAbsMin)
                    dOffset = (.Results.dLogMin - .Results.dLogAbsMin) / .Results.dLogScale * .Results.dScalePixels
                Else
                    .Results.dScalePixels = MaxTTHeight * .Results.dScale / (.Results.dAbsMax - .Results.dAbsMin)
                    dOffset = (.Results.dMin - .Results.dAbsMin) / .Results.dScale * .Results.dScalePixels
                End If
                ' Screen y grows downward: the first tick sits dOffset above the bottom of the span, or
                ' below its top when inverted, and dMaxPosPixels is then the first tick's pixel (as on X).
                If m_YAxis(iScale).Scale.Invert Then
                    .Results.dMaxPosPixels = YScaleNLabel(iScale).Top + .Properties.xScaleOffset + dOffset
                    .Results.dMinPosPixels = .Results.dMaxPosPixels + .Results.xNumMajorTicks * .Results.dScalePixels
                Else
                    .Results.dMinPosPixels = YScaleNLabel(iScale).Top + .Properties.xScaleOffset + MaxTTHeight - dOffset
                    .Results.dMaxPosPixels = .Results.dMinPosPixels - .Results.xNumMajorTicks * .Results.dScalePixels
                End If
            End With
        Catch ex As Exception
            m_LogEvent.ErrHandling("GenerateYScale", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub

    ' The scale arithmetic of the X and Y scales. The major step is dScaleInterval when set, the previous
    ' step (dPrevScale) while the scale is frozen, else the smallest step giving at most iNumMajDivs
    ' divisions: 1-2-5 steps, clock steps (1 s to 1 day) for date-times under a day, whole decades for
    ' logs. An auto scale that is not frozen is widened to the enclosing major ticks and the limits passed
    ' in are set to what it spans (0.249..2.01 becomes 0..2.5, as SyncAllXScales tells);
    ' a frozen or manual (bManual) one keeps its limits. In the results, linear: dMin/dMax are the first and last major tick
    ' and dScale the step; log: the same in decades (dLogScale), dLogMin/dLogMax the log10 of the first
    ' and last major tick, and dScale the minor step of the first interval (1 for 1..10). xNumMajorTicks
    ' counts the major ticks, 0 for limits it cannot scale. The pixel fields are left to the callers.
    Private Function fnGraphScale(ByVal bLog As Boolean, ByVal bDateTime As Boolean, ByVal bFreezeScale As Boolean, _
        ByVal dPrevScale As Double, ByRef dMin As Double, ByRef dMax As Double, ByVal dScaleInterval As Double, _
        ByVal iNumMajDivs As Integer, ByVal bManual As Boolean) As typSCALERESULTS
        Dim r As typSCALERESULTS, dLo As Double, dHi As Double, dStep As Double, dBase As Double, dFirst As Double
        Dim aSteps() As Double, i As Integer
        If Not (dMax > dMin) Or Double.IsInfinity(dMax - dMin) Or (bLog And dMin <= 0) Or iNumMajDivs < 1 Then Return r
        dLo = If(bLog, Math.Log10(dMin), dMin)
        dHi = If(bLog, Math.Log10(dMax), dMax)
        ' Divisions a step gives once the limits are widened to it (a millionth of a step absorbs rounding).
        Dim Fits = Function(s As Double) Math.Ceiling(dHi / s - 0.000001) - Math.Floor(dLo / s + 0.000001) <= iNumMajDivs

        If dScaleInterval > 0 Then
            dStep = dScaleInterval
        ElseIf bFreezeScale And dPrevScale > 0 Then
            dStep = dPrevScale
        Else
            If bLog Then
                aSteps = Enumerable.Range(1, CInt(Math.Ceiling(dHi - dLo)) + 1).Select(Function(n) CDbl(n)).ToArray()
                dBase = 1
            ElseIf bDateTime And (dHi - dLo) / iNumMajDivs <= 1 Then
                aSteps = New Double() {1, 2, 5, 10, 15, 30, 60, 120, 300, 600, 900, 1800, 3600, 7200, 10800, 21600, 43200, 86400}
                dBase = 1 / 86400
            Else
                aSteps = New Double() {1, 2, 5, 10, 20, 50, 100}
                dBase = 10 ^ Math.Floor(Math.Log10((dHi - dLo) / iNumMajDivs))
            End If
            For i = 0 To UBound(aSteps)
                dStep = aSteps(i) * dBase
                If Fits(dStep) Then Exit For
            Next
        End If
        If bLog Then dStep = Math.Max(1, Math.Round(dStep))

        If Not bFreezeScale And Not bManual Then
            dLo = Math.Floor(dLo / dStep + 0.000001) * dStep
            dHi = Math.Ceiling(dHi / dStep - 0.000001) * dStep
        End If
        dFirst = Math.Ceiling(dLo / dStep - 0.000001) * dStep
        With r
            .xNumMajorTicks = CInt(Math.Floor((dHi - dFirst) / dStep + 0.000001)) + 1
            If bLog Then
                .dLogAbsMin = dLo : .dLogAbsMax = dHi : .dLogScale = dStep
                .dLogMin = dFirst : .dLogMax = dFirst + (.xNumMajorTicks - 1) * dStep
                .dAbsMin = 10 ^ dLo : .dAbsMax = 10 ^ dHi
                .dMin = 10 ^ .dLogMin : .dMax = 10 ^ .dLogMax
                .dScale = 10 ^ (.dLogMin + dStep - 1)
            Else
                .dAbsMin = dLo : .dAbsMax = dHi : .dScale = dStep
                .dMin = dFirst : .dMax = dFirst + (.xNumMajorTicks - 1) * dStep
            End If
        End With
        If Not bFreezeScale And Not bManual Then dMin = r.dAbsMin : dMax = r.dAbsMax
        Return r
    End Function

    ' Verifies that min is less than max and not equal (CalculateAbsXY, before each scale is generated).
    ' A limit that is not a number or is the no-data marker counts as 0; date-times are held within
    ' cDATETIMEMAXALLOWEDVALUE; limits in the wrong order are swapped; a log scale gets positive limits
    ' (a min three decades under the max); equal limits are widened by cAUTOSCALEFACTOR of their value
    ' (by 1 at 0, and by a day for date-times). The scroll limits follow.
    Private Sub EnsureValidMinMax(ByRef props As typSCALEPROPERTIES)
        Dim dTmp As Double
        With props
            If Double.IsNaN(.dMin) Or Double.IsInfinity(.dMin) Or .dMin = cNULLDATA Then .dMin = 0
            If Double.IsNaN(.dMax) Or Double.IsInfinity(.dMax) Or .dMax = cNULLDATA Then .dMax = 0
            If .bDateTime Then
                .dMin = Math.Max(-cDATETIMEMAXALLOWEDVALUE, Math.Min(.dMin, cDATETIMEMAXALLOWEDVALUE))
                .dMax = Math.Max(-cDATETIMEMAXALLOWEDVALUE, Math.Min(.dMax, cDATETIMEMAXALLOWEDVALUE))
            End If
            If .dMin > .dMax Then dTmp = .dMin : .dMin = .dMax : .dMax = dTmp
            If .bLog Then
                If .dMax <= 0 Then .dMax = 1
                If .dMin <= 0 Then .dMin = .dMax / 1000
            End If
            If .dMin = .dMax Then
                dTmp = Math.Abs(.dMin) * cAUTOSCALEFACTOR
                If dTmp = 0 Or .bDateTime Then dTmp = 1
                .dMin = .dMin - dTmp
                .dMax = .dMax + dTmp
            End If
            .dMinScroll = .dMin
            .dMaxScroll = .dMax
        End With
    End Sub

    ' Tick label text: date-times in tDateTimeFormat; "(Auto)" numbers as the shortest text of the value
    ' rounded to CalcNumDec decimals (a rounding residue next to zero shows as 0; CDbl reads the text
    ' back); any other format through Format, which also knows Yes/No, On/Off and True/False.
    Private Function FormatTickValue(ByVal dValue As Double, ByRef typScale As typSCALE) As String
        With typScale
            If .Properties.bDateTime Then
                If Math.Abs(dValue) > cDATETIMEMAXALLOWEDVALUE Then Return ""
                Return Format(Date.FromOADate(dValue), .Properties.tDateTimeFormat)
            ElseIf .Properties.tNumericFormat = cNUMERICAUTOFORMAT Then
                If Math.Abs(dValue) < .Results.dScale * 0.000000001 Then dValue = 0
                ' GenerateXLogScale sizes its labels before a log scale's first results: no step to count decimals by yet.
                If .Properties.bLog And .Results.dLogScale = 0 Then Return CStr(dValue)
                Return CStr(Math.Round(dValue, Math.Min(15, Math.Max(0, CalcNumDec(dValue, typScale)))))
            End If
            Return Format(dValue, .Properties.tNumericFormat)
        End With
    End Function

    ' The separator CStr writes in the current culture (CalcNumDec and the width code look for it).
    Private Function GetDecimalSeparator() As String
        Return Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
    End Function

    ' Draws every visible X scale: ticks hang from the edge of its area next to the plot, labels below
    ' them on a bottom scale (bAlignRightTop) or above them on a top one, then the scale's label.
    Private Sub DrawXScale()
        Dim i As Integer, b As Boolean
        Try
            For i = 0 To m_NumXScales - 1
                If typXScale(i).Properties.bVisible Then
                    gstrErrLastAction = "DrawXScale " & i
                    b = typXScale(i).Properties.bAlignRightTop
                    With XScaleNLabel(i)
                        DrawScaleTicks(typXScale(i), m_XAxis(i).Scale.Invert, False, If(b, .Top, .Top + .Height), If(b, 1, -1), gScaleLeft, gScaleLeft + gScaleWidth)
                    End With
                    DisplayXLabel(i)
                End If
            Next
        Catch ex As Exception
            m_LogEvent.ErrHandling("DrawXScale", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub

    ' Draws every visible Y scale of a visible stack: ticks from the edge of its area next to the plot,
    ' labels right-aligned to their left on a left scale (bAlignRightTop) or to their right on a right
    ' one, then the scale's labels.
    Private Sub DrawYScale()
        Dim i As Integer, iStack As Integer, b As Boolean
        Try
            For i = 0 To m_NumYScales - 1
                iStack = If(m_YStacking, ArrYScalesYStack(i), 0)
                If typYScale(i).Properties.bVisible And (Not m_YStacking OrElse m_YStack(iStack).Visible) Then
                    gstrErrLastAction = "DrawYScale " & i
                    b = typYScale(i).Properties.bAlignRightTop
                    With YScaleNLabel(i)
                        DrawScaleTicks(typYScale(i), m_YAxis(i).Scale.Invert, True, If(b, .Left + .Width, .Left), If(b, -1, 1), gScaleTop(iStack), gScaleTop(iStack) + gScaleHeight(iStack))
                    End With
                    DisplayYLabel(i)
                End If
            Next
        Catch ex As Exception
            m_LogEvent.ErrHandling("DrawYScale", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub

    ' Draws one scale's ticks and tick labels in ScaleFont/ScaleColor. A tick sits at the first major
    ' tick's pixel plus its distance in steps (log: in dLogScale decades) times dScalePixels, rightwards
    ' and upwards, or the other way when inverted (as DrawGrids places the grid lines). Ticks run from
    ' xBase in direction iDir (major cXMAJORTICKLENGTH, minor cXMINORTICKLENGTH) and labels start
    ' cMAJORTICKTEXTGAP past a major tick, centred on it; only ticks within dFrom..dTo (the plot) are
    ' drawn. When a log interval is over 65 px its minor ticks 2..9 are drawn too (also those before the
    ' first major tick), labelled where the label keeps clear of the major labels and the last minor one.
    Private Sub DrawScaleTicks(ByRef typScale As typSCALE, ByVal bInvert As Boolean, ByVal bVertical As Boolean, _
        ByVal xBase As Integer, ByVal iDir As Integer, ByVal dFrom As Double, ByVal dTo As Double)
        Dim iPass As Integer, k As Integer, m As Integer, iLen As Integer, iSign As Integer
        Dim dValue As Double, dSteps As Double, dPos As Double, dCross As Double, dLast As Double = -1.0E+300
        Dim tText As String, sz As SizeF, dExt As Double
        With typScale.Results
            If .xNumMajorTicks < 1 Then Exit Sub
            iSign = If(bVertical Xor bInvert, -1, 1)
            gMyPen.Color = typScale.Properties.ScaleColor
            gMyPen.Width = 1
            gMyPen.DashStyle = Drawing2D.DashStyle.Solid
            gMySolidBrush.Color = typScale.Properties.ScaleColor
            For iPass = 0 To If(typScale.Properties.bLog And .dScalePixels > 65, 1, 0)
                For k = -iPass To .xNumMajorTicks - 1
                    For m = If(iPass = 0, 1, 2) To If(iPass = 0, 1, 9)
                        If iPass = 0 Then
                            dSteps = k
                            dValue = If(typScale.Properties.bLog, 10 ^ (.dLogMin + k * .dLogScale), .dMin + k * .dScale)
                        Else
                            dValue = m * .dScale * 10 ^ (k * .dLogScale)
                            dSteps = (Math.Log10(dValue) - .dLogMin) / .dLogScale
                        End If
                        dPos = If(bInvert, .dMaxPosPixels, .dMinPosPixels) + iSign * dSteps * .dScalePixels
                        If dPos >= dFrom - 1 And dPos <= dTo Then
                            iLen = If(iPass = 0, cXMAJORTICKLENGTH, cXMINORTICKLENGTH)
                            If bVertical Then
                                gGraphics.DrawLine(gMyPen, CSng(xBase), CSng(dPos), CSng(xBase + iDir * iLen), CSng(dPos))
                            Else
                                gGraphics.DrawLine(gMyPen, CSng(dPos), CSng(xBase), CSng(dPos), CSng(xBase + iDir * iLen))
                            End If
                            tText = FormatTickValue(dValue, typScale)
                            sz = gScaleGraphics.MeasureString(tText, typScale.Properties.ScaleFont)
                            dExt = If(bVertical, sz.Height, sz.Width)
                            If iPass = 0 OrElse (Math.Abs(dSteps - Math.Round(dSteps)) * .dScalePixels >= dExt And Math.Abs(dPos - dLast) >= dExt) Then
                                dLast = If(iPass = 0, dLast, dPos)
                                dCross = xBase + iDir * (cXMAJORTICKLENGTH + cMAJORTICKTEXTGAP)
                                If iDir < 0 Then dCross = dCross - If(bVertical, sz.Width, sz.Height)
                                If bVertical Then
                                    gGraphics.DrawString(tText, typScale.Properties.ScaleFont, gMySolidBrush, CSng(dCross), CSng(dPos - dExt / 2))
                                Else
                                    gGraphics.DrawString(tText, typScale.Properties.ScaleFont, gMySolidBrush, CSng(dPos - dExt / 2), CSng(dCross))
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End With
    End Sub

End Class
