' Draws all visible profiles of the chart onto the shared gGraphics surface. It first turns each X
' and Y scale's limits into a span and a pixels-per-unit factor, paints the background and empties
' the legend lists. Then, for each profile, it clips drawing to that profile's plot band and draws
' its bars, its line or step trace with optional fill, and its markers, in that order, adding one
' legend entry per drawn profile. Pen, brush, clip rectangle and point buffer are shared by all
' stages. Finally it raises DrawProfilesDone, shows the trial message and repositions an active
' crosshair.
Option Explicit On
Option Strict On

Partial Public Class XYChartNETCtl
    Inherits System.Windows.Forms.UserControl

#Region "Private Methods"

    ''' <summary>
    ''' Takes no arguments and returns nothing. Its inputs are the control's fields: scales,
    ''' profiles, chart data and plot geometry. Its outputs are drawing on gGraphics plus updates to
    ''' LegendDisplay, to profile fill state and to the crosshair position. Each stage writes a
    ''' short label into gstrErrLastAction before it starts, so an exception caught at the end is
    ''' reported with the stage that was running.
    ''' </summary>
    Private Sub DrawPlot()
        Try
            Dim LastXScale As Integer
            Dim LastYScale As Integer
            Dim LastProfile As Integer
            Dim K As Integer
            Dim XScaleFactor As Double
            Dim YScaleFactor As Double
            Dim iScale As Integer
            Dim Zero As Double
            Dim BarEndEU As Double
            Dim BarStartpFV As Double
            Dim BarEndpFV As Double
            Dim CurpFV As Double
            Dim NextpFV As Double
            Dim CurEU As Double
            Dim NextEU As Double
            Dim CurPixelX As Single
            Dim NextPixelX As Single
            Dim CurPixelY As Single
            Dim NextPixelY As Single
            Dim PixelX As Single
            Dim PixelY As Single
            Dim PixelX2 As Single
            Dim PixelY2 As Single
            Dim XTemp As Single
            Dim YTemp As Single
            Dim NumSamples As Integer
            Dim SampleNum As Integer
            ' Stride between plotted samples, taken from the profile's SampleStep. A step of 3
            ' pairs sample 0 with 3, then 3 with 6 and so on, so the bar and line passes skip the
            ' samples in between.
            Dim LastSampleStep As Integer
            ' Stride of the marker loop. It is independent of the line stride, so markers can sit
            ' on every Nth sample while lines use another step.
            Dim StepMarkers As Integer
            Dim XLog As Boolean
            Dim YLog As Boolean
            Dim XInvert As Boolean
            Dim YInvert As Boolean
            Dim MinEUX As Double
            Dim MinEUY As Double
            Dim SampleOK As Boolean
            Dim MarkerOK As Boolean
            ' Set once the profile has been added to its Y scale's legend list, so the bar, line
            ' and marker stages add at most one entry between them.
            Dim ProfileDrawn As Boolean
            ' Becomes true after the first marker of the current profile is drawn. Only from then
            ' on is a sample compared with PrevPixelX and PrevPixelY, so a marker falling on the
            ' same pixel as the previous one is skipped.
            Dim LegendPrtGraph As Boolean
            Dim MarkerSize As Integer
            Dim NumPoints As Integer
            Dim PrevPixelX As Single
            Dim PrevPixelY As Single
            ' EndOfProfile means APoint must be placed in front of the current run's points in the
            ' fill outline. EndOfProfile2 means EndPoint must be added after them. Both are reset
            ' at the start of each run.
            Dim EndOfProfile As Boolean
            Dim EndOfProfile2 As Boolean
            ' Set when a stair segment or an off-band stair start ends a run with fill enabled.
            ' After the fill outline is built, it raises the profile's VerticalLine1 flag.
            Dim CloseNULLData As Boolean
            Dim Slope As Double
            Dim NumFillPoints As Integer
            ' Index in Profile.FillPoints where the run's line points are copied. It lies just
            ' after any off-chart edge points and the APoint already stored for the run.
            Dim ArrSplinePtr As Integer
            Dim XScaleBottomPos As Integer
            Dim YScaleLeftPos As Integer
            Dim ScaleRightPos As Integer
            Dim ScaleBottomPos As Integer
            Dim NumberOfProfilesInScale As Integer
            Dim BarRef As Double
            ' Pixel of the major tick that exactly equals BarReference. It is used only when
            ' OkToPlotRefBar is set, so bar bases line up with that drawn tick.
            Dim BarRefPixels As Single
            Dim OkToPlotRefBar As Boolean
            Dim TickNum As Integer
            Dim APoint As PointF
            Dim EndPoint As PointF
            Dim ArrPoints() As PointF
            Dim Profile As C_Profile
            ' Multipliers read from the axis scale settings. Every non-null sample value is
            ' multiplied by them before it is mapped to pixels.
            Dim xLogFactor As Double
            Dim yLogFactor As Double
            Dim UseXFormatter As Boolean
            Dim UseYFormatter As Boolean
            Dim XOnOff As Boolean
            Dim YOnOff As Boolean
            Dim StairMode As Boolean
            Dim PenWidth As Integer
            Dim CurProfile As Integer
            Dim SplineTension As Single

            ' Counts become last indices. A count of zero gives -1, so the matching For loops
            ' below run no iterations.
            LastXScale = m_NumXScales - 1
            LastYScale = m_NumYScales - 1
            LastProfile = m_NumProfiles - 1

            ' Right edge of the plot area. Inverted X scales measure pixel offsets leftwards from
            ' this edge instead of rightwards from gScaleLeft.
            ScaleRightPos = gScaleLeft + gScaleWidth

            ' determine minimum and maximum for all XScales in EU
            For K = 0 To LastXScale
                ' Copies each X scale's computed absolute limits, linear and log, into the
                ' per-scale arrays that the mapping code below reads.
                With typXScale(K)
                    MinX(K) = .Results.dAbsMin
                    MaxX(K) = .Results.dAbsMax
                    MinLogX(K) = .Results.dLogAbsMin
                    MaxLogX(K) = .Results.dLogAbsMax
                End With
            Next

            ' determine minimum and maximum for all YScales in EU
            For K = 0 To LastYScale
                ' Same copy for the Y scales. MinY and MaxY also serve later as the bounds that
                ' decide whether a marker is drawn.
                With typYScale(K)
                    MinY(K) = .Results.dAbsMin
                    MaxY(K) = .Results.dAbsMax
                    MinLogY(K) = .Results.dLogAbsMin
                    MaxLogY(K) = .Results.dLogAbsMax
                End With
            Next

            gstrErrLastAction = "Calc span"

            For K = 0 To LastXScale
                ' On a log scale the span is the difference of the log limits; on a linear one it
                ' is the plain difference of the value limits.
                If XLogScale(K) = True Then
                    XGridSpan(K) = MaxLogX(K) - MinLogX(K)              ' determine total span between max & min in EU
                Else
                    XGridSpan(K) = MaxX(K) - MinX(K)                    ' determine total span between max & min in EU
                End If
                ' A zero span is replaced by 1 so the grid factor below is a finite division. For
                ' example, if min and max are both 5, the span becomes 1 and the factor equals the
                ' full pixel width.
                If XGridSpan(K) = 0 Then
                    XGridSpan(K) = 1.0#
                End If
            Next

            For K = 0 To LastYScale
                If YLogScale(K) = True Then
                    YGridSpan(K) = MaxLogY(K) - MinLogY(K)              ' determine total span between max & min in EU
                Else
                    YGridSpan(K) = MaxY(K) - MinY(K)                    ' determine total span between max & min in EU
                End If
                If YGridSpan(K) = 0 Then
                    YGridSpan(K) = 1.0#
                End If
            Next

            gstrErrLastAction = "Calc grid factor and increment"

            ' compute grid factor (index of pixels/unit) for each XScale
            For K = 0 To LastXScale
                ' Pixels per unit of span. With gScaleWidth 400 and a linear scale from 0 to 100
                ' the factor is 4, so a value of 25 lands 100 pixels from the scale's starting
                ' edge.
                XGridFactor(K) = (CDbl(gScaleWidth) / XGridSpan(K))       ' for converting data to pixels
            Next

            ' compute grid factor (index of pixels/unit) for each YScale
            For K = 0 To LastYScale
                ' With Y stacking each Y scale is drawn in its own band, looked up through
                ' ArrYScalesYStack, and the factor uses that band's height. Without stacking,
                ' every Y scale shares band 0.
                iScale = 0
                If m_YStacking = True Then
                    iScale = ArrYScalesYStack(K)
                End If
                YGridFactor(K) = CDbl(gScaleHeight(iScale)) / YGridSpan(K)   ' for converting data to pixels
            Next

            gstrErrLastAction = "DrawPlotBackground"
            ' The background is painted first so every profile trace drawn afterwards sits on top
            ' of it.
            DrawPlotBackground()

            gstrErrLastAction = "Init LegendDisplay"

            ' reset the legend entries of each YScale
            For K = 0 To LastYScale
                ' Each Y scale's legend list is emptied before the profile pass appends entries,
                ' so entries don't pile up across redraws.
                LegendDisplay(K).NumProfile = 0
            Next

            gstrErrLastAction = "Re-dim chart array"

            ' resize the data arrays of profiles whose number of samples changed
            For CurProfile = 0 To LastProfile
                Profile = m_Profile(CurProfile)
                NumSamples = Profile.NumSamples

                ' Only profiles flagged as changed are resized. ReDim Preserve keeps existing
                ' values up to the new length, and clearing the flag stops the next draw from
                ' resizing again. With NumSamples 0 the upper bound is -1, which gives empty
                ' arrays.
                If Profile.GetNumSamplesChanged = True Then
                    ReDim Preserve m_ChartData(CurProfile).xData(NumSamples - 1)
                    ReDim Preserve m_ChartData(CurProfile).yData(NumSamples - 1)
                    Profile.ClearNumSamplesChanged()
                End If
                Profile = Nothing
            Next

            gstrErrLastAction = "Plot Graphs"

            ' process each profile
            For CurProfile = 0 To LastProfile
                Profile = m_Profile(CurProfile)

                ' The profile's scale indexes pick the limits, factors and axis settings used for
                ' every pixel mapping of this profile.
                YScaleLeftPos = Profile.YScale
                XScaleBottomPos = Profile.XScale
                If m_YStacking = True Then
                    iScale = ArrYScalesYStack(YScaleLeftPos)
                Else
                    iScale = 0
                End If

                ' Invisible profiles, and profiles whose band has no height, are skipped entirely:
                ' they get no drawing and no legend entry. The DrawProfile event fires before
                ' anything of the profile is drawn and passes the shared graphics object.
                If Profile.Visible = True And GraphPicture(iScale).Height > 0 Then
                    RaiseEvent DrawProfile(CurProfile, gGraphics)
                    ProfileDrawn = False

                    ' Per-profile settings are copied into locals once, so the sample loops don't
                    ' re-read them for every sample.
                    LastSampleStep = Profile.SampleStep        ' tmp var holds the plot step
                    StepMarkers = Profile.MarkerSampleStep          ' tmp var holds the x markers step
                    XLog = XLogScale(XScaleBottomPos)            ' tmp var toggle for log scale
                    YLog = YLogScale(YScaleLeftPos)              ' tmp var toggle for log scale

                    ' Linear minimums of the scales. Log mappings take Log10 of these, so a log
                    ' pixel is the origin plus (Log10(value) - Log10(MinEUX)) times the factor.
                    MinEUX = MinX(XScaleBottomPos)
                    MinEUY = MinY(YScaleLeftPos)

                    XScaleFactor = XGridFactor(XScaleBottomPos)
                    YScaleFactor = YGridFactor(YScaleLeftPos)

                    ' These flags are reset for each profile because they depend on the axes that
                    ' profile uses.
                    UseYFormatter = False
                    UseXFormatter = False
                    YOnOff = False
                    XOnOff = False
                    ' A NumericFormat of Yes/No, On/Off or True/False marks an on/off axis.
                    ' Together with the fsNumeric format style, this selects the step-drawing
                    ' branches of the line pass.
                    With m_XAxis(XScaleBottomPos).Scale
                        xLogFactor = .ScaleFactor
                        XInvert = .Invert
                        If .FormatStyle = FormatStyles.fsNumeric Then UseXFormatter = True
                        If (.NumericFormat = "Yes/No" Or .NumericFormat = "On/Off" Or .NumericFormat = "True/False") Then
                            XOnOff = True
                        End If
                    End With

                    With m_YAxis(YScaleLeftPos).Scale
                        yLogFactor = .ScaleFactor
                        YInvert = .Invert
                        If .FormatStyle = FormatStyles.fsNumeric Then UseYFormatter = True
                        If (.NumericFormat = "Yes/No" Or .NumericFormat = "On/Off" Or .NumericFormat = "True/False") Then
                            YOnOff = True
                        End If
                    End With

                    StairMode = Profile.StairMode
                    ' On/off and stair traces have to stay rectangular, so spline tension is
                    ' forced to zero. This writes to the profile itself, so the tension stays zero
                    ' after the draw.
                    If XOnOff = True Or YOnOff = True Or StairMode = True Then
                        Profile.SplineTension = 0.0!
                    End If

                    SplineTension = Profile.SplineTension

                    ' Clips all drawing to the profile's band: X from gScaleLeft across
                    ' gScaleWidth, Y over the band's top and height. ScaleBottomPos is the band's
                    ' bottom edge and the origin for non-inverted Y mapping.
                    ScaleBottomPos = gScaleTop(iScale) + gScaleHeight(iScale)
                    gMyClipRegion.X = CSng(gScaleLeft)
                    gMyClipRegion.Y = CSng(gScaleTop(iScale))
                    gMyClipRegion.Width = gScaleWidth
                    gMyClipRegion.Height = gScaleHeight(iScale)
                    gGraphics.SetClip(gMyClipRegion, System.Drawing.Drawing2D.CombineMode.Replace)

                    ' draw bars
                    gstrErrLastAction = "Draw bars for profile " & CStr(CurProfile) & ", x-scale " & CStr(XScaleBottomPos) & ", y-scale " & CStr(YScaleLeftPos)
                    ' Bar stage. The border pen and fill brush take the profile's bar settings.
                    ' These are shared objects, so the line and marker stages set their own values
                    ' again before drawing.
                    If Profile.ChartFeatureType = ChartFeatureOptions.cfBar Then
                        PenWidth = CType(Profile.BarBorderWidth, Integer)
                        gMyPen.Color = Profile.BarBorderColor
                        gMyPen.Width = PenWidth
                        gMyPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
                        gMySolidBrush.Color = Profile.BarFillColor

                        OkToPlotRefBar = False
                        BarRef = Profile.BarReference

                        ' The reference value is looked up among the major ticks of the value
                        ' axis: X for horizontal bars, Y for vertical ones. A tick matches only on
                        ' exact equality. With dMin 0 and dScale 10, a BarReference of 20 matches
                        ' TickNum 2, and the base pixel is two tick spacings from dMinPosPixels.
                        If Profile.BarHorizontal Then
                            With typXScale(XScaleBottomPos)
                                For TickNum = 0 To .Results.xNumMajorTicks - 1
                                    If BarRef = .Results.dMin + .Results.dScale * TickNum Then
                                        OkToPlotRefBar = True
                                        If XInvert = True Then
                                            ' On an inverted axis the ticks count from the other
                                            ' end, so the offset is taken from dMaxPosPixels
                                            ' instead.
                                            BarRefPixels = CSng(.Results.dMaxPosPixels - .Results.dScalePixels * TickNum)
                                        Else
                                            BarRefPixels = CSng(.Results.dMinPosPixels + .Results.dScalePixels * TickNum)
                                        End If
                                        Exit For
                                    End If
                                Next
                            End With
                        Else
                            With typYScale(YScaleLeftPos)
                                For TickNum = 0 To .Results.xNumMajorTicks - 1
                                    If BarRef = .Results.dMin + .Results.dScale * TickNum Then
                                        OkToPlotRefBar = True
                                        If YInvert = True Then
                                            BarRefPixels = CSng(.Results.dMaxPosPixels + .Results.dScalePixels * TickNum)
                                        Else
                                            BarRefPixels = CSng(.Results.dMinPosPixels - .Results.dScalePixels * TickNum)
                                        End If
                                        Exit For
                                    End If
                                Next
                            End With
                        End If

                        ' Bars are drawn for samples 0, step, 2*step and so on, while the index
                        ' stays at most NumSamples - step. With 10 samples and step 3 only 0, 3
                        ' and 6 qualify, since 9 exceeds 7.
                        SampleNum = 0
                        Do While SampleNum <= Profile.NumSamples - LastSampleStep
                            With m_ChartData(CurProfile)
                                CurEU = .xData(SampleNum)
                                CurpFV = .yData(SampleNum)
                            End With

                            ' The null marker is left unscaled so the check below still recognises
                            ' it.
                            If CurEU <> cNULLDATA Then
                                CurEU = CurEU * xLogFactor
                            End If
                            If CurpFV <> cNULLDATA Then
                                CurpFV = CurpFV * yLogFactor
                            End If

                            ' Horizontal bars run along X from BarReference to the value and are
                            ' BarWidth thick around the Y value. Vertical bars are BarWidth wide
                            ' around the X value and run along Y from BarReference to the value;
                            ' CurEU 5 with BarWidth 2 gives X 4 to 6.
                            If Profile.BarHorizontal Then
                                Zero = Profile.BarReference                     'for horizontal ploting
                                BarEndEU = CurEU                                'for horizontal ploting
                                BarEndpFV = CurpFV + (Profile.BarWidth / 2)     'for horizontal ploting
                                BarStartpFV = CurpFV - (Profile.BarWidth / 2)   'for horizontal ploting
                            Else
                                Zero = CurEU - (Profile.BarWidth / 2)           'for vertical ploting
                                BarEndEU = CurEU + (Profile.BarWidth / 2)       'for vertical ploting
                                BarEndpFV = CurpFV                              'for vertical ploting
                                BarStartpFV = Profile.BarReference              'for vertical ploting
                            End If

                            ' A sample with a null coordinate draws no bar but still advances the
                            ' loop.
                            If CurEU <> cNULLDATA And CurpFV <> cNULLDATA Then
                                ' The X pixel is gScaleLeft plus the scaled offset from the
                                ' minimum, or ScaleRightPos minus it when the axis is inverted.
                                ' Log axes use the difference of Log10 values as the offset.
                                If XInvert = True Then ' scale going to left ?
                                    If XLog = True Then
                                        PixelX = CSng(ScaleRightPos - ((System.Math.Log10(Zero) - System.Math.Log10(MinEUX)) * XScaleFactor))
                                        PixelX2 = CSng(ScaleRightPos - ((System.Math.Log10(BarEndEU) - System.Math.Log10(MinEUX)) * XScaleFactor))
                                    Else
                                        PixelX = CSng(ScaleRightPos - ((Zero - MinEUX) * XScaleFactor))
                                        PixelX2 = CSng(ScaleRightPos - ((BarEndEU - MinEUX) * XScaleFactor))
                                    End If
                                Else
                                    If XLog = True Then
                                        PixelX = CSng(gScaleLeft + ((System.Math.Log10(Zero) - System.Math.Log10(MinEUX)) * XScaleFactor))
                                        PixelX2 = CSng(gScaleLeft + ((System.Math.Log10(BarEndEU) - System.Math.Log10(MinEUX)) * XScaleFactor))
                                    Else
                                        PixelX = CSng(gScaleLeft + ((Zero - MinEUX) * XScaleFactor))
                                        PixelX2 = CSng(gScaleLeft + ((BarEndEU - MinEUX) * XScaleFactor))
                                    End If
                                End If
                                ' Screen Y grows downward. A normal Y axis therefore subtracts the
                                ' offset from the band's bottom, and an inverted one adds it to
                                ' the band's top.
                                If YInvert = True Then ' scale going down ?
                                    If YLog = True Then
                                        PixelY = CSng(gScaleTop(iScale) + ((System.Math.Log10(BarEndpFV) - System.Math.Log10(MinEUY)) * YScaleFactor))
                                        PixelY2 = CSng(gScaleTop(iScale) + ((System.Math.Log10(BarStartpFV) - System.Math.Log10(MinEUY)) * YScaleFactor))
                                    Else
                                        PixelY = CSng(gScaleTop(iScale) + ((BarEndpFV - MinEUY) * YScaleFactor))
                                        PixelY2 = CSng(gScaleTop(iScale) + ((BarStartpFV - MinEUY) * YScaleFactor))
                                    End If
                                Else
                                    If YLog = True Then
                                        PixelY = CSng(ScaleBottomPos - ((System.Math.Log10(BarEndpFV) - System.Math.Log10(MinEUY)) * YScaleFactor))
                                        PixelY2 = CSng(ScaleBottomPos - ((System.Math.Log10(BarStartpFV) - System.Math.Log10(MinEUY)) * YScaleFactor))
                                    Else
                                        PixelY = CSng(ScaleBottomPos - ((BarEndpFV - MinEUY) * YScaleFactor))
                                        PixelY2 = CSng(ScaleBottomPos - ((BarStartpFV - MinEUY) * YScaleFactor))
                                    End If
                                End If

                                ' When the reference matched a tick, that tick's pixel replaces
                                ' the computed base edge of the bar.
                                If OkToPlotRefBar = True Then
                                    If Profile.BarHorizontal Then
                                        PixelX = BarRefPixels
                                    Else
                                        PixelY2 = BarRefPixels
                                    End If
                                End If

                                ' Which edge comes first depends on inversion and on whether the
                                ' value lies above or below the reference. The pairs are ordered
                                ' so the width and height passed to the rectangle calls are
                                ' non-negative.
                                If PixelX2 < PixelX Then
                                    XTemp = PixelX
                                    PixelX = PixelX2
                                    PixelX2 = XTemp
                                End If
                                If PixelY2 < PixelY Then
                                    YTemp = PixelY
                                    PixelY = PixelY2
                                    PixelY2 = YTemp
                                End If

                                ' A bar that collapses to zero pixels in width or height is not
                                ' drawn at all, not even its border.
                                If PixelX <> PixelX2 And PixelY <> PixelY2 Then
                                    gGraphics.FillRectangle(gMySolidBrush, PixelX, PixelY, PixelX2 - PixelX, PixelY2 - PixelY)
                                    gGraphics.DrawRectangle(gMyPen, PixelX, PixelY, PixelX2 - PixelX, PixelY2 - PixelY)
                                End If

                            End If
                            SampleNum = SampleNum + LastSampleStep
                        Loop

                        ' tell DisplayLegend to print this to legend
                        gstrErrLastAction = "LegendDisplay " & CStr(YScaleLeftPos)
                        ' Adds the profile to its Y scale's legend list at index NumProfile and
                        ' raises the count. Setting ProfileDrawn keeps the later stages from
                        ' adding it again.
                        If ProfileDrawn = False Then
                            With LegendDisplay(YScaleLeftPos)
                                NumberOfProfilesInScale = .NumProfile
                                With .Profile(NumberOfProfilesInScale)
                                    .ProfileNum = CurProfile
                                    .Label = m_Profile(CurProfile).Label
                                End With
                                .NumProfile = NumberOfProfilesInScale + 1
                            End With
                            ProfileDrawn = True
                        End If
                    End If

                    ' fill under plots or draw lines
                    gstrErrLastAction = "Draw lines for profile " & CStr(CurProfile) & ", x-scale " & CStr(XScaleBottomPos) & ", y-scale " & CStr(YScaleLeftPos)
                    ' Line stage, run only for profiles with a custom line option. The shared pen
                    ' is set to the profile's line colour, width and dash style.
                    If Profile.LineOption = LineOptions.loCustom Then
                        gMyPen.Color = Profile.LineColor
                        gMyPen.Width = CType(Profile.LineWidth, Integer)
                        Select Case Profile.LineStyle
                            Case StyleOptions.soSolid : gMyPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
                            Case StyleOptions.soDash : gMyPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash
                            Case StyleOptions.soDot : gMyPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
                            Case StyleOptions.soDashDot : gMyPen.DashStyle = System.Drawing.Drawing2D.DashStyle.DashDot
                            Case StyleOptions.soDashDotDot : gMyPen.DashStyle = System.Drawing.Drawing2D.DashStyle.DashDotDot
                        End Select

                        If DrawPlotPoints = True Then ' draw data on plot ?
                            ' The fill reference value is mapped to a pixel on the fill's axis and
                            ' clamped into the plot area. With gScaleLeft 50 and ScaleRightPos
                            ' 450, a reference that maps to 30 is stored as 50. The result is kept
                            ' on the profile as FillXRefPoint or FillYRefPoint.
                            If Profile.FillEnabled Then
                                If Profile.FillHorizontal Then
                                    If XInvert = True Then
                                        If XLog = True Then
                                            Profile.FillXRefPoint = ScaleRightPos - ((System.Math.Log10(Profile.FillReference) - System.Math.Log10(MinEUX)) * XScaleFactor)
                                        Else
                                            Profile.FillXRefPoint = ScaleRightPos - ((Profile.FillReference - MinEUX) * XScaleFactor)
                                        End If
                                    Else
                                        If XLog = True Then
                                            Profile.FillXRefPoint = gScaleLeft + ((System.Math.Log10(Profile.FillReference) - System.Math.Log10(MinEUX)) * XScaleFactor)
                                        Else
                                            Profile.FillXRefPoint = gScaleLeft + ((Profile.FillReference - MinEUX) * XScaleFactor)
                                        End If
                                    End If

                                    If Profile.FillXRefPoint < gScaleLeft Then
                                        Profile.FillXRefPoint = gScaleLeft
                                    End If
                                    If Profile.FillXRefPoint > ScaleRightPos Then
                                        Profile.FillXRefPoint = ScaleRightPos
                                    End If
                                Else
                                    If YInvert = True Then
                                        If YLog = True Then
                                            Profile.FillYRefPoint = gScaleTop(iScale) + ((System.Math.Log10(Profile.FillReference) - System.Math.Log10(MinEUY)) * YScaleFactor)
                                        Else
                                            Profile.FillYRefPoint = gScaleTop(iScale) + ((Profile.FillReference - MinEUY) * YScaleFactor)
                                        End If
                                    Else
                                        If YLog = True Then
                                            Profile.FillYRefPoint = ScaleBottomPos - ((System.Math.Log10(Profile.FillReference) - System.Math.Log10(MinEUY)) * YScaleFactor)
                                        Else
                                            Profile.FillYRefPoint = ScaleBottomPos - ((Profile.FillReference - MinEUY) * YScaleFactor)
                                        End If
                                    End If

                                    If Profile.FillYRefPoint < gScaleTop(iScale) Then
                                        Profile.FillYRefPoint = gScaleTop(iScale)
                                    End If
                                    If Profile.FillYRefPoint > ScaleBottomPos Then
                                        Profile.FillYRefPoint = ScaleBottomPos
                                    End If
                                End If
                            End If

                            ' The outer loop splits the profile into runs. A run ends at a null
                            ' sample, when a segment is clipped at an edge, or at the last pair.
                            ' Each run is filled and drawn on its own, and the next run starts at
                            ' the following pair.
                            SampleNum = 0
                            ' The VerticalLine flags are reset once per profile, before its first
                            ' run. The state below is reset at every run.
                            Profile.VerticalLine1 = False
                            Profile.VerticalLine2 = False
                            Do While SampleNum < Profile.NumSamples - LastSampleStep
                                ' Per-run state. SampleOK keeps the inner loop going, NumPoints
                                ' counts line points in ArrPoints, and NumFillPoints counts points
                                ' already stored in Profile.FillPoints.
                                SampleOK = True
                                NumPoints = 0             ' set up Points counter
                                NumFillPoints = 0
                                EndOfProfile = False
                                EndOfProfile2 = False
                                CloseNULLData = False
                                ' The array is sized for the worst case. The on/off step branches
                                ' add three points per sample pair, and there are fewer pairs than
                                ' samples. Only the first NumPoints entries are read, so a run that
                                ' drew nothing leaves the array for the next: every empty sample
                                ' starts a run, and a new array each time made a trend of
                                ' thousands of empty samples take seconds to draw.
                                If ArrPoints Is Nothing OrElse ArrPoints.Length <> Profile.NumSamples * 3 + 1 Then
                                    ' An upper bound of NumSamples*3 gives NumSamples*3+1
                                    ' elements, which is the length the test above compares
                                    ' against. For example, 100 samples give 301 elements.
                                    ReDim ArrPoints(Profile.NumSamples * 3)
                                End If

                                Do While SampleOK
                                    ' The pair (SampleNum, SampleNum + step) is used only while
                                    ' its second index stays inside the data. With 10 samples and
                                    ' step 3 the pairs are 0-3, 3-6 and 6-9; then 9 < 7 fails and
                                    ' the run ends.
                                    If SampleNum < Profile.NumSamples - LastSampleStep Then
                                        With m_ChartData(CurProfile)
                                            CurEU = .xData(SampleNum)
                                            CurpFV = .yData(SampleNum)
                                            NextEU = .xData(SampleNum + LastSampleStep)
                                            NextpFV = .yData(SampleNum + LastSampleStep)
                                        End With

                                        If CurEU <> cNULLDATA Then      ' check for end of profile marked by cNULLDATA
                                            CurEU = CurEU * xLogFactor
                                        End If
                                        If CurpFV <> cNULLDATA Then     ' check for end of profile marked by cNULLDATA
                                            CurpFV = CurpFV * yLogFactor
                                        End If
                                        If NextEU <> cNULLDATA Then     ' check for end of profile marked by cNULLDATA
                                            NextEU = NextEU * xLogFactor
                                        End If
                                        If NextpFV <> cNULLDATA Then     ' check for end of profile marked by cNULLDATA
                                            NextpFV = NextpFV * yLogFactor
                                        End If
                                        ' Any null coordinate in the pair closes the run, and
                                        ' SampleNum still advances below. With step 1 and sample 3
                                        ' null, pair 2-3 ends one run, pair 3-4 gives an empty
                                        ' run, and the next run starts at pair 4-5.
                                        If CurEU = cNULLDATA Or CurpFV = cNULLDATA Or NextEU = cNULLDATA Or NextpFV = cNULLDATA Then   'read a end of profile marked by cNULLDATA
                                            SampleOK = False    'exit the loop
                                        Else
                                            If XInvert = True Then ' scale going to left ?
                                                If XLog = True Then    ' log scale?
                                                    CurPixelX = CSng(ScaleRightPos - ((System.Math.Log10(CurEU) - System.Math.Log10(MinEUX)) * XScaleFactor))
                                                    NextPixelX = CSng(ScaleRightPos - ((System.Math.Log10(NextEU) - System.Math.Log10(MinEUX)) * XScaleFactor))
                                                Else
                                                    CurPixelX = CSng(ScaleRightPos - ((CurEU - MinEUX) * XScaleFactor))
                                                    NextPixelX = CSng(ScaleRightPos - ((NextEU - MinEUX) * XScaleFactor))
                                                End If
                                            Else
                                                If XLog = True Then    ' log scale?
                                                    CurPixelX = CSng(gScaleLeft + ((System.Math.Log10(CurEU) - System.Math.Log10(MinEUX)) * XScaleFactor))
                                                    NextPixelX = CSng(gScaleLeft + ((System.Math.Log10(NextEU) - System.Math.Log10(MinEUX)) * XScaleFactor))
                                                Else
                                                    CurPixelX = CSng(gScaleLeft + ((CurEU - MinEUX) * XScaleFactor))
                                                    NextPixelX = CSng(gScaleLeft + ((NextEU - MinEUX) * XScaleFactor))
                                                End If
                                            End If

                                            If YInvert = True Then ' scale going down ?
                                                If YLog = True Then ' log scale?
                                                    CurPixelY = CSng(gScaleTop(iScale) + ((System.Math.Log10(CurpFV) - System.Math.Log10(MinEUY)) * YScaleFactor))
                                                    NextPixelY = CSng(gScaleTop(iScale) + ((System.Math.Log10(NextpFV) - System.Math.Log10(MinEUY)) * YScaleFactor))
                                                Else
                                                    CurPixelY = CSng(gScaleTop(iScale) + ((CurpFV - MinEUY) * YScaleFactor))
                                                    NextPixelY = CSng(gScaleTop(iScale) + ((NextpFV - MinEUY) * YScaleFactor))
                                                End If
                                            Else
                                                If YLog = True Then ' log scale?
                                                    CurPixelY = CSng(ScaleBottomPos - ((System.Math.Log10(CurpFV) - System.Math.Log10(MinEUY)) * YScaleFactor))
                                                    NextPixelY = CSng(ScaleBottomPos - ((System.Math.Log10(NextpFV) - System.Math.Log10(MinEUY)) * YScaleFactor))
                                                Else
                                                    CurPixelY = CSng(ScaleBottomPos - ((CurpFV - MinEUY) * YScaleFactor))
                                                    NextPixelY = CSng(ScaleBottomPos - ((NextpFV - MinEUY) * YScaleFactor))
                                                End If
                                            End If

                                            ' VB evaluates And before Or here. With tension 0, a
                                            ' pair is left out of the line when both points are
                                            ' the same pixel or both lie beyond the same edge.
                                            ' With tension above 0, only identical points are left
                                            ' out, because the spline path below does no clipping.
                                            If SplineTension = 0 And (NextPixelX = CurPixelX And NextPixelY = CurPixelY Or (NextPixelX < gScaleLeft And CurPixelX < gScaleLeft) Or (NextPixelX > ScaleRightPos And CurPixelX > ScaleRightPos) Or (NextPixelY < gScaleTop(iScale) And CurPixelY < gScaleTop(iScale)) Or (NextPixelY > ScaleBottomPos And CurPixelY > ScaleBottomPos)) Or SplineTension > 0 And (NextPixelX = CurPixelX And NextPixelY = CurPixelY) Then
                                                'check if this point is outside the graph's boundaries or all the same datapoint repeated
                                                If Profile.FillEnabled And NumPoints > 0 Then
                                                    SampleOK = False   ' the next point is outside the boundaries, so we need to draw
                                                    If Not Profile.FillHorizontal Then
                                                        EndOfProfile2 = True
                                                        EndPoint.X = NextPixelX
                                                        If NextPixelX > ScaleRightPos Then
                                                            EndPoint.X = CSng(ScaleRightPos)
                                                        End If
                                                    End If
                                                End If
                                                ' With fill on and nothing drawn yet, the off-chart
                                                ' segment is still recorded, clamped to the plot
                                                ' edges, directly into Profile.FillPoints. This lets
                                                ' the fill outline follow the chart border while the
                                                ' trace is outside.
                                                If Profile.FillEnabled And NumPoints = 0 Then
                                                    'check if both equal
                                                    If NextPixelX = CurPixelX And NextPixelY = CurPixelY Then
                                                    Else 'outside the boundary
                                                        APoint.X = CurPixelX
                                                        APoint.Y = CurPixelY
                                                        EndPoint.X = NextPixelX
                                                        EndPoint.Y = NextPixelY

                                                        ' adjust pixel so that it is on the chart
                                                        If CurPixelX < gScaleLeft Then
                                                            APoint.X = CSng(gScaleLeft)
                                                        End If
                                                        If NextPixelX < gScaleLeft Then
                                                            EndPoint.X = CSng(gScaleLeft)
                                                        End If
                                                        If CurPixelX > ScaleRightPos Then
                                                            APoint.X = CSng(ScaleRightPos)
                                                        End If
                                                        If NextPixelX > ScaleRightPos Then
                                                            EndPoint.X = CSng(ScaleRightPos)
                                                        End If
                                                        If CurPixelY < gScaleTop(iScale) Then
                                                            APoint.Y = CSng(gScaleTop(iScale))
                                                        End If
                                                        If NextPixelY < gScaleTop(iScale) Then
                                                            EndPoint.Y = CSng(gScaleTop(iScale))
                                                        End If
                                                        If CurPixelY > ScaleBottomPos Then
                                                            APoint.Y = CSng(ScaleBottomPos)
                                                        End If
                                                        If NextPixelY > ScaleBottomPos Then
                                                            EndPoint.Y = CSng(ScaleBottomPos)
                                                        End If
                                                        'store new start and end points for fill
                                                        'points equal to the last stored one add no area
                                                        If NumFillPoints > 0 Then
                                                            If APoint.X = Profile.FillPoints(NumFillPoints - 1).X And APoint.Y = Profile.FillPoints(NumFillPoints - 1).Y Then
                                                            Else
                                                                NumFillPoints = NumFillPoints + 1
                                                                ReDim Preserve Profile.FillPoints(NumFillPoints - 1)
                                                                Profile.FillPoints(NumFillPoints - 1) = APoint
                                                            End If
                                                            If EndPoint.X = Profile.FillPoints(NumFillPoints - 1).X And EndPoint.Y = Profile.FillPoints(NumFillPoints - 1).Y Then
                                                            Else
                                                                NumFillPoints = NumFillPoints + 1
                                                                ReDim Preserve Profile.FillPoints(NumFillPoints - 1)
                                                                Profile.FillPoints(NumFillPoints - 1) = EndPoint
                                                            End If
                                                        Else
                                                            NumFillPoints = NumFillPoints + 2
                                                            ReDim Preserve Profile.FillPoints(NumFillPoints - 1)
                                                            Profile.FillPoints(NumFillPoints - 2) = APoint
                                                            Profile.FillPoints(NumFillPoints - 1) = EndPoint
                                                        End If
                                                    End If
                                                End If
                                            ElseIf UseYFormatter And YOnOff Then ' drawing step plot ?
                                                NumPoints = NumPoints + 3
                                                If NextPixelX < gScaleLeft Then
                                                    NextPixelX = gScaleLeft
                                                End If
                                                If CurPixelX < gScaleLeft Then
                                                    CurPixelX = gScaleLeft
                                                End If
                                                If NextPixelX > ScaleRightPos Then
                                                    NextPixelX = ScaleRightPos
                                                End If
                                                If CurPixelX > ScaleRightPos Then
                                                    CurPixelX = ScaleRightPos
                                                End If
                                                ArrPoints(NumPoints - 3).X = CurPixelX
                                                ArrPoints(NumPoints - 3).Y = CurPixelY
                                                ArrPoints(NumPoints - 2).X = NextPixelX
                                                ArrPoints(NumPoints - 2).Y = CurPixelY
                                                ArrPoints(NumPoints - 1).X = NextPixelX
                                                ArrPoints(NumPoints - 1).Y = NextPixelY
                                            ElseIf UseXFormatter And XOnOff Then
                                                NumPoints = NumPoints + 3
                                                If NextPixelX < gScaleLeft Then
                                                    NextPixelX = gScaleLeft
                                                End If
                                                If CurPixelX < gScaleLeft Then
                                                    CurPixelX = gScaleLeft
                                                End If
                                                If NextPixelX > ScaleRightPos Then
                                                    NextPixelX = ScaleRightPos
                                                End If
                                                If CurPixelX > ScaleRightPos Then
                                                    CurPixelX = ScaleRightPos
                                                End If
                                                ArrPoints(NumPoints - 3).X = CurPixelX
                                                ArrPoints(NumPoints - 3).Y = CurPixelY
                                                ArrPoints(NumPoints - 2).X = CurPixelX
                                                ArrPoints(NumPoints - 2).Y = NextPixelY
                                                ArrPoints(NumPoints - 1).X = NextPixelX
                                                ArrPoints(NumPoints - 1).Y = NextPixelY
                                            ElseIf StairMode Then ' drawing a stair plot ?
                                                If CurPixelY >= gScaleTop(iScale) And CurPixelY <= ScaleBottomPos Then
                                                    NumPoints = NumPoints + 2
                                                    ' Clamping any coordinate here ends the run after
                                                    ' this pair, because the trace has left the plot.
                                                    If CurPixelX < gScaleLeft Then
                                                        CurPixelX = gScaleLeft
                                                        SampleOK = False
                                                    End If
                                                    If CurPixelX > ScaleRightPos Then
                                                        CurPixelX = ScaleRightPos
                                                        SampleOK = False
                                                    End If
                                                    If CurPixelY < gScaleTop(iScale) Then
                                                        CurPixelY = gScaleTop(iScale)
                                                        SampleOK = False
                                                    End If
                                                    If CurPixelY > ScaleBottomPos Then
                                                        CurPixelY = ScaleBottomPos
                                                        SampleOK = False
                                                    End If
                                                    ArrPoints(NumPoints - 2).X = CurPixelX
                                                    ArrPoints(NumPoints - 2).Y = CurPixelY
                                                    ArrPoints(NumPoints - 1).Y = CurPixelY
                                                    If NextPixelX >= gScaleLeft And NextPixelX <= ScaleRightPos And CurPixelY <> NextPixelY Then    ' next value within pixel x?
                                                        NumPoints = NumPoints + 1
                                                        If NextPixelY < gScaleTop(iScale) Then
                                                            NextPixelY = gScaleTop(iScale)
                                                            SampleOK = False
                                                        End If
                                                        If NextPixelY > ScaleBottomPos Then
                                                            NextPixelY = ScaleBottomPos
                                                            SampleOK = False
                                                        End If
                                                        If NextPixelX < gScaleLeft Then
                                                            NextPixelX = gScaleLeft
                                                            SampleOK = False
                                                        End If
                                                        If NextPixelX > ScaleRightPos Then
                                                            NextPixelX = ScaleRightPos
                                                            SampleOK = False
                                                        End If

                                                        ArrPoints(NumPoints - 2).X = NextPixelX
                                                        ArrPoints(NumPoints - 1).X = NextPixelX
                                                        ArrPoints(NumPoints - 1).Y = NextPixelY
                                                        ' we'll use this when we want to fill under the plot
                                                        If Profile.FillEnabled Then
                                                            If Profile.FillHorizontal Then
                                                                EndOfProfile2 = True
                                                                EndPoint.X = NextPixelX
                                                                EndPoint.Y = NextPixelY
                                                                CloseNULLData = True
                                                            Else
                                                                EndOfProfile2 = False
                                                                EndPoint.Y = NextPixelY
                                                                CloseNULLData = True
                                                            End If
                                                        End If
                                                    Else ' next value not in range
                                                        If NextPixelX < gScaleLeft Then
                                                            NextPixelX = gScaleLeft
                                                            SampleOK = False
                                                        End If
                                                        If NextPixelX > ScaleRightPos Then
                                                            NextPixelX = ScaleRightPos
                                                            SampleOK = False
                                                        End If
                                                        If NextPixelY < gScaleTop(iScale) Then
                                                            NextPixelY = gScaleTop(iScale)
                                                            SampleOK = False
                                                        End If
                                                        If NextPixelY > ScaleBottomPos Then
                                                            NextPixelY = ScaleBottomPos
                                                            SampleOK = False
                                                        End If
                                                        ' Flat-step case: the reserved second point takes
                                                        ' the clamped next X.
                                                        ArrPoints(NumPoints - 1).X = NextPixelX
                                                        If Profile.FillEnabled Then
                                                            If Profile.FillHorizontal Then
                                                                If CurPixelY <> NextPixelY Then
                                                                    EndOfProfile2 = True
                                                                    EndPoint.X = NextPixelX
                                                                    EndPoint.Y = NextPixelY
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                ElseIf NextPixelX >= gScaleLeft And NextPixelX <= ScaleRightPos Then ' cur value is outside pixel y
                                                    NumPoints = NumPoints + 2
                                                    If CurPixelX < gScaleLeft Then
                                                        CurPixelX = gScaleLeft
                                                        SampleOK = False
                                                    End If
                                                    If CurPixelX > ScaleRightPos Then
                                                        CurPixelX = ScaleRightPos
                                                        SampleOK = False
                                                    End If
                                                    If CurPixelY < gScaleTop(iScale) Then
                                                        CurPixelY = gScaleTop(iScale)
                                                        SampleOK = False
                                                    End If
                                                    If CurPixelY > ScaleBottomPos Then
                                                        CurPixelY = ScaleBottomPos
                                                        SampleOK = False
                                                    End If
                                                    If NextPixelY < gScaleTop(iScale) Then
                                                        NextPixelY = gScaleTop(iScale)
                                                        SampleOK = False
                                                    End If
                                                    If NextPixelY > ScaleBottomPos Then
                                                        NextPixelY = ScaleBottomPos
                                                        SampleOK = False
                                                    End If
                                                    If NextPixelX < gScaleLeft Then
                                                        NextPixelX = gScaleLeft
                                                        SampleOK = False
                                                    End If
                                                    If NextPixelX > ScaleRightPos Then
                                                        NextPixelX = ScaleRightPos
                                                        SampleOK = False
                                                    End If
                                                    ArrPoints(NumPoints - 2).X = NextPixelX
                                                    ArrPoints(NumPoints - 2).Y = CurPixelY
                                                    ArrPoints(NumPoints - 1).X = NextPixelX
                                                    ArrPoints(NumPoints - 1).Y = NextPixelY
                                                    ' APoint records the clamped start, so the fill
                                                    ' outline begins at the band edge.
                                                    If Profile.FillEnabled Then
                                                        If Profile.FillHorizontal Then
                                                            EndOfProfile = True
                                                            APoint.X = CurPixelX
                                                            APoint.Y = CurPixelY
                                                        Else
                                                            EndOfProfile = True
                                                            APoint.X = CurPixelX
                                                            APoint.Y = CurPixelY
                                                            EndOfProfile2 = False
                                                            EndPoint.Y = NextPixelY
                                                            CloseNULLData = True
                                                        End If
                                                    End If
                                                Else ' cur x and next x out of range
                                                    ' Both X values lie outside the plot. When fill is
                                                    ' on and the run is still empty, the clamped segment
                                                    ' is stored in FillPoints, provided the start height
                                                    ' is inside the band. It goes in as a horizontal
                                                    ' edge at the start height, plus the end point if
                                                    ' its clamped X lies within the plot.
                                                    If Profile.FillEnabled And NumPoints = 0 Then
                                                        SampleOK = False
                                                        APoint.X = CurPixelX
                                                        APoint.Y = CurPixelY
                                                        EndPoint.X = NextPixelX
                                                        EndPoint.Y = NextPixelY
                                                        ' adjust pixel so that it is on the chart
                                                        If CurPixelX < gScaleLeft Then
                                                            APoint.X = CSng(gScaleLeft)
                                                        End If
                                                        If CurPixelX > ScaleRightPos Then
                                                            APoint.X = CSng(ScaleRightPos)
                                                        End If
                                                        If NextPixelX < gScaleLeft Then
                                                            EndPoint.X = CSng(gScaleLeft)
                                                        End If
                                                        If NextPixelX > ScaleRightPos Then
                                                            EndPoint.X = CSng(ScaleRightPos)
                                                        End If
                                                        If CurPixelY < gScaleTop(iScale) Then
                                                            APoint.Y = CSng(gScaleTop(iScale))
                                                        End If
                                                        If CurPixelY > ScaleBottomPos Then
                                                            APoint.Y = CSng(ScaleBottomPos)
                                                        End If
                                                        If NextPixelY < gScaleTop(iScale) Then
                                                            EndPoint.Y = CSng(gScaleTop(iScale))
                                                        End If
                                                        If NextPixelY > ScaleBottomPos Then
                                                            EndPoint.Y = CSng(ScaleBottomPos)
                                                        End If
                                                        If APoint.Y >= gScaleTop(iScale) And APoint.Y <= ScaleBottomPos Then
                                                            NumFillPoints = NumFillPoints + 2
                                                            ReDim Preserve Profile.FillPoints(NumFillPoints - 1)
                                                            Profile.FillPoints(NumFillPoints - 2).X = APoint.X
                                                            Profile.FillPoints(NumFillPoints - 2).Y = APoint.Y
                                                            Profile.FillPoints(NumFillPoints - 1).X = EndPoint.X
                                                            Profile.FillPoints(NumFillPoints - 1).Y = APoint.Y
                                                            If EndPoint.X >= gScaleLeft And EndPoint.X <= ScaleRightPos Then
                                                                NumFillPoints = NumFillPoints + 1
                                                                ReDim Preserve Profile.FillPoints(NumFillPoints - 1)
                                                                Profile.FillPoints(NumFillPoints - 1).X = EndPoint.X
                                                                Profile.FillPoints(NumFillPoints - 1).Y = EndPoint.Y
                                                            End If
                                                        End If
                                                    End If
                                                    ' we'll use this when we want to fill under the plot
                                                    If Profile.FillEnabled And NumPoints > 0 Then
                                                        SampleOK = False
                                                        If Not Profile.FillHorizontal Then
                                                            EndOfProfile2 = True
                                                            EndPoint.X = NextPixelX
                                                            If NextPixelX > ScaleRightPos Then
                                                                EndPoint.X = CSng(ScaleRightPos)
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                ' Straight-line path. Segments are clipped so the
                                                ' polyline stays within the plot, and any clipping
                                                ' ends the run after this segment.
                                                If SplineTension = 0 Then
                                                    ' Vertical and horizontal segments only need the one
                                                    ' coordinate that can leave the plot clamped. No
                                                    ' slope is computed for them, so there is no
                                                    ' division by a zero X difference.
                                                    If NextPixelX = CurPixelX Then
                                                        ' vertical line
                                                        If NextPixelY < gScaleTop(iScale) Then
                                                            NextPixelY = gScaleTop(iScale)
                                                            SampleOK = False
                                                        End If
                                                        If CurPixelY < gScaleTop(iScale) Then
                                                            CurPixelY = gScaleTop(iScale)
                                                            SampleOK = False
                                                        End If
                                                        If NextPixelY > ScaleBottomPos Then
                                                            NextPixelY = ScaleBottomPos
                                                            SampleOK = False
                                                        End If
                                                        If CurPixelY > ScaleBottomPos Then
                                                            CurPixelY = ScaleBottomPos
                                                            SampleOK = False
                                                        End If
                                                    ElseIf NextPixelY = CurPixelY Then
                                                        ' horizontal line
                                                        If NextPixelX < gScaleLeft Then
                                                            NextPixelX = gScaleLeft
                                                            SampleOK = False
                                                        End If
                                                        If CurPixelX < gScaleLeft Then
                                                            CurPixelX = gScaleLeft
                                                            SampleOK = False
                                                        End If
                                                        If NextPixelX > ScaleRightPos Then
                                                            NextPixelX = ScaleRightPos
                                                            SampleOK = False
                                                        End If
                                                        If CurPixelX > ScaleRightPos Then
                                                            CurPixelX = ScaleRightPos
                                                            SampleOK = False
                                                        End If
                                                    Else
                                                        ' Other segments are clipped along the line itself.
                                                        ' For cur (40,100) to next (60,80) with gScaleLeft
                                                        ' 50, the slope is -1. The current point moves to X
                                                        ' 50, Y = 80 - (-1)*(60-50) = 90, which is where the
                                                        ' line crosses the edge.
                                                        Slope = (NextPixelY - CurPixelY) / (NextPixelX - CurPixelX)
                                                        If NextPixelX < gScaleLeft Then   'adjust bounds to Left bounds
                                                            ' With fill on, the unclipped height at the edge is
                                                            ' kept as EndPoint, or as APoint on the start side,
                                                            ' so the fill outline can be closed from the edge.
                                                            If Profile.FillEnabled Then
                                                                EndOfProfile2 = True
                                                                EndPoint.X = CSng(gScaleLeft)
                                                                EndPoint.Y = NextPixelY
                                                            End If
                                                            NextPixelY = CSng(CurPixelY - (Slope * (CurPixelX - gScaleLeft)))
                                                            NextPixelX = gScaleLeft
                                                            SampleOK = False
                                                        End If
                                                        If CurPixelX < gScaleLeft Then   'adjust bounds to Left bounds
                                                            If Profile.FillEnabled Then
                                                                EndOfProfile = True
                                                                APoint.X = CSng(gScaleLeft)
                                                                APoint.Y = CurPixelY
                                                            End If
                                                            CurPixelY = CSng(NextPixelY - (Slope * (NextPixelX - gScaleLeft)))
                                                            CurPixelX = gScaleLeft
                                                            SampleOK = False
                                                        End If
                                                        If NextPixelX > ScaleRightPos Then   'adjust bounds to right bounds
                                                            If Profile.FillEnabled Then
                                                                EndOfProfile2 = True
                                                                EndPoint.X = CSng(ScaleRightPos)
                                                                EndPoint.Y = NextPixelY
                                                            End If
                                                            NextPixelY = CSng(CurPixelY - (Slope * (CurPixelX - ScaleRightPos)))
                                                            NextPixelX = ScaleRightPos
                                                            SampleOK = False
                                                        End If
                                                        If CurPixelX > ScaleRightPos Then   'adjust bounds to right bounds
                                                            If Profile.FillEnabled Then
                                                                EndOfProfile = True
                                                                APoint.X = CSng(ScaleRightPos)
                                                                APoint.Y = CurPixelY
                                                            End If
                                                            CurPixelY = CSng(NextPixelY - (Slope * (NextPixelX - ScaleRightPos)))
                                                            CurPixelX = ScaleRightPos
                                                            SampleOK = False
                                                        End If
                                                        ' Top and bottom clips use the inverse slope,
                                                        ' applied to X values already clipped against the
                                                        ' sides. For cur (100,20) to next (110,0) with top
                                                        ' 10, the slope is -2, so the next X becomes 100 -
                                                        ' (-1/2)*(20-10) = 105 at Y 10.
                                                        If NextPixelY < gScaleTop(iScale) Then   'adjust bounds to top bounds
                                                            If Profile.FillEnabled Then
                                                                EndOfProfile2 = True
                                                                EndPoint.X = NextPixelX
                                                                EndPoint.Y = CSng(gScaleTop(iScale))
                                                            End If
                                                            NextPixelX = CSng(CurPixelX - ((1 / Slope) * (CurPixelY - gScaleTop(iScale))))
                                                            NextPixelY = gScaleTop(iScale)
                                                            SampleOK = False
                                                        End If
                                                        If CurPixelY < gScaleTop(iScale) Then   'adjust bounds to top bounds
                                                            If Profile.FillEnabled Then
                                                                EndOfProfile = True
                                                                APoint.X = CurPixelX
                                                                APoint.Y = CSng(gScaleTop(iScale))
                                                            End If
                                                            CurPixelX = CSng(NextPixelX - ((1 / Slope) * (NextPixelY - gScaleTop(iScale))))
                                                            CurPixelY = gScaleTop(iScale)
                                                            SampleOK = False
                                                        End If
                                                        If NextPixelY > ScaleBottomPos Then   'adjust bounds to bottom bounds
                                                            If Profile.FillEnabled Then
                                                                EndOfProfile2 = True
                                                                EndPoint.X = NextPixelX
                                                                EndPoint.Y = CSng(ScaleBottomPos)
                                                            End If
                                                            NextPixelX = CSng(CurPixelX - ((1 / Slope) * (CurPixelY - ScaleBottomPos)))
                                                            NextPixelY = ScaleBottomPos
                                                            SampleOK = False
                                                        End If
                                                        If CurPixelY > ScaleBottomPos Then   'adjust bounds to bottom bounds
                                                            If Profile.FillEnabled Then
                                                                EndOfProfile = True
                                                                APoint.X = CurPixelX
                                                                APoint.Y = CSng(ScaleBottomPos)
                                                            End If
                                                            CurPixelX = CSng(NextPixelX - ((1 / Slope) * (NextPixelY - ScaleBottomPos)))
                                                            CurPixelY = ScaleBottomPos
                                                            SampleOK = False
                                                        End If
                                                    End If
                                                End If 'SplineTension = 0?

                                                ' Consecutive segments share a point. When this
                                                ' segment starts at the last stored point, only its
                                                ' end is appended, which keeps one continuous
                                                ' polyline; otherwise both ends are stored.
                                                If NumPoints >= 2 Then 'got at least 2 points ?
                                                    gstrErrLastAction = "Non-discrete profile after " & CStr(NumPoints) & " points"
                                                    If CurPixelX = ArrPoints(NumPoints - 1).X And CurPixelY = ArrPoints(NumPoints - 1).Y Then
                                                        NumPoints = NumPoints + 1       ' continue from the last stored point
                                                        ArrPoints(NumPoints - 1).X = NextPixelX
                                                        ArrPoints(NumPoints - 1).Y = NextPixelY
                                                    Else
                                                        NumPoints = NumPoints + 2       ' store both points of the segment
                                                        ArrPoints(NumPoints - 2).X = CurPixelX
                                                        ArrPoints(NumPoints - 2).Y = CurPixelY
                                                        ArrPoints(NumPoints - 1).X = NextPixelX
                                                        ArrPoints(NumPoints - 1).Y = NextPixelY
                                                    End If
                                                Else
                                                    ' Empty run: the segment's two points start the
                                                    ' polyline.
                                                    gstrErrLastAction = "Non-discrete profile - first two points"
                                                    NumPoints = NumPoints + 2
                                                    ArrPoints(NumPoints - 2).X = CurPixelX
                                                    ArrPoints(NumPoints - 2).Y = CurPixelY
                                                    ArrPoints(NumPoints - 1).X = NextPixelX
                                                    ArrPoints(NumPoints - 1).Y = NextPixelY
                                                End If
                                            End If
                                        End If 'close loop data is <> NULL
                                        ' The index advances for drawn, left-out and null pairs
                                        ' alike, so the next run starts with the pair after the
                                        ' one that ended this run.
                                        SampleNum = SampleNum + LastSampleStep
                                    Else
                                        SampleOK = False    ' reached last sample
                                    End If
                                Loop

                                ' The fill outline is built in this order: APoint if the run
                                ' started at an edge, then the run's line points copied from
                                ' ArrPoints, then EndPoint if it ended at an edge. All of these
                                ' come after any off-chart points stored during the run.
                                ' NumFillPoints restarts at 0 for each run, so ReDim Preserve
                                ' sizes FillPoints to this run's points.
                                If Profile.FillEnabled Then
                                    gstrErrLastAction = "Draw fill for profile " & CStr(CurProfile)
                                    If EndOfProfile Then
                                        NumFillPoints = NumFillPoints + 1
                                        ReDim Preserve Profile.FillPoints(NumFillPoints - 1)
                                        Profile.FillPoints(NumFillPoints - 1) = APoint
                                    End If
                                    ArrSplinePtr = NumFillPoints
                                    NumFillPoints = NumFillPoints + NumPoints
                                    ReDim Preserve Profile.FillPoints(NumFillPoints - 1)

                                    For K = 0 To NumPoints - 1
                                        Profile.FillPoints(ArrSplinePtr + K) = ArrPoints(K)
                                    Next
                                    If EndOfProfile2 Then
                                        NumFillPoints = NumFillPoints + 1
                                        ReDim Preserve Profile.FillPoints(NumFillPoints - 1)
                                        Profile.FillPoints(NumFillPoints - 1) = EndPoint
                                    End If
                                    ' CloseNULLData is passed on through the profile's
                                    ' VerticalLine1 flag. That flag stays set until the next line
                                    ' pass for this profile resets it.
                                    If CloseNULLData Then
                                        Profile.VerticalLine1 = True
                                        CloseNULLData = False
                                    End If
                                    ' A single point encloses nothing, so at least two are needed.
                                    ' Spline traces use the spline fill with the same tension as
                                    ' their line.
                                    If NumFillPoints > 1 Then
                                        If SplineTension = 0 Then
                                            gstrErrLastAction = "DrawFill"
                                            DrawFill(m_Profile(CurProfile))
                                        Else
                                            gstrErrLastAction = "DrawCardinalSplineFill"
                                            DrawCardinalSplineFill(m_Profile(CurProfile), SplineTension)
                                        End If
                                    End If
                                End If

                                ' Shrinking makes ArrPoints hold exactly the run's points, since
                                ' DrawStraightLines receives the whole array. The next run then
                                ' sees a different length and allocates a full-size buffer again.
                                If NumPoints > 1 Then
                                    ' shrink the array to the points in use
                                    ReDim Preserve ArrPoints(NumPoints - 1)
                                    If SplineTension = 0 Then
                                        gstrErrLastAction = "DrawLines"
                                        DrawStraightLines(gMyPen, ArrPoints)
                                    Else
                                        '-------- draw a cardinal spline by connecting the data points ----------
                                        gstrErrLastAction = "DrawCurve"
                                        DrawCardinalSpline(gMyPen, ArrPoints, NumPoints, SplineTension)
                                    End If
                                End If
                            Loop
                        End If

                        ' tell DisplayLegend to print this to legend
                        gstrErrLastAction = "LegendDisplay " & CStr(YScaleLeftPos)
                        ' Profiles that have lines but no bars get their legend entry here.
                        If ProfileDrawn = False Then
                            With LegendDisplay(YScaleLeftPos)
                                NumberOfProfilesInScale = .NumProfile
                                With .Profile(NumberOfProfilesInScale)
                                    .ProfileNum = CurProfile
                                    .Label = m_Profile(CurProfile).Label
                                End With
                                .NumProfile = NumberOfProfilesInScale + 1
                            End With
                            ProfileDrawn = True
                        End If
                    End If

                    ' draw markers at sample points
                    LegendPrtGraph = False
                    ' Marker stage. The shared pen is reset to a solid 1-pixel border in the
                    ' marker border colour.
                    If Profile.MarkerOption = LineOptions.loCustom Then
                        gMyPen.Color = Profile.MarkerBorderColor
                        gMyPen.Width = 1
                        gMyPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
                        MarkerSize = Profile.MarkerSize
                        If DrawPlotPoints = True Then ' draw data on plot ?
                            gstrErrLastAction = "Draw markers for profile " & CStr(CurProfile + 1)
                            ' Markers use their own stride, and their index may reach NumSamples -
                            ' 1. The line pass, by contrast, stops at the last full pair.
                            For SampleNum = 0 To Profile.NumSamples - 1 Step StepMarkers
                                With m_ChartData(CurProfile)
                                    CurEU = .xData(SampleNum)
                                    CurpFV = .yData(SampleNum)
                                End With

                                If CurEU <> cNULLDATA Then      ' check for end of profile marked by cNULLDATA
                                    CurEU = CurEU * xLogFactor
                                End If
                                If CurpFV <> cNULLDATA Then     ' check for end of profile marked by cNULLDATA
                                    CurpFV = CurpFV * yLogFactor
                                End If
                                ' A null sample only skips its own marker; it doesn't end
                                ' anything, unlike in the line pass.
                                If CurEU = cNULLDATA Or CurpFV = cNULLDATA Then
                                    Continue For ' check for end of profile marked by cNULLDATA
                                End If

                                If XInvert = True Then ' scale going to left ?
                                    If XLog = True Then ' log scale ?
                                        CurPixelX = CSng(ScaleRightPos - ((System.Math.Log10(CurEU) - System.Math.Log10(MinEUX)) * XScaleFactor))
                                    Else
                                        CurPixelX = CSng(ScaleRightPos - ((CurEU - MinEUX) * XScaleFactor))
                                    End If
                                Else
                                    If XLog = True Then ' log scale ?
                                        CurPixelX = CSng(gScaleLeft + ((System.Math.Log10(CurEU) - System.Math.Log10(MinEUX)) * XScaleFactor))
                                    Else
                                        CurPixelX = CSng(gScaleLeft + ((CurEU - MinEUX) * XScaleFactor))
                                    End If
                                End If

                                If YInvert = True Then ' scale going down ?
                                    If YLog = True Then ' log scale ?
                                        CurPixelY = CSng(gScaleTop(iScale) + ((System.Math.Log10(CurpFV) - System.Math.Log10(MinEUY)) * YScaleFactor))
                                    Else
                                        CurPixelY = CSng(gScaleTop(iScale) + ((CurpFV - MinEUY) * YScaleFactor))
                                    End If
                                Else
                                    If YLog = True Then ' log scale ?
                                        CurPixelY = CSng(ScaleBottomPos - ((System.Math.Log10(CurpFV) - System.Math.Log10(MinEUY)) * YScaleFactor))
                                    Else
                                        CurPixelY = CSng(ScaleBottomPos - ((CurpFV - MinEUY) * YScaleFactor))
                                    End If
                                End If

                                ' A marker is drawn only when the sample's scaled values lie
                                ' within the linear limits MinX..MaxX and MinY..MaxY. A marker on
                                ' the same pixel as the last drawn one is skipped, which thins out
                                ' dense data.
                                MarkerOK = True           ' assume sample will print
                                If CurEU < MinEUX Or CurEU > MaxX(XScaleBottomPos) Or (CurpFV < MinEUY Or CurpFV > MaxY(YScaleLeftPos)) Then
                                    MarkerOK = False      ' don't print this sample
                                ElseIf LegendPrtGraph = True Then   ' we've already printed a marker
                                    If CurPixelX = PrevPixelX And CurPixelY = PrevPixelY Then
                                        MarkerOK = False  ' don't print this sample
                                    End If
                                End If

                                If MarkerOK = True Then
                                    ' Circles and squares fill a box of 2*MarkerSize centred on
                                    ' the sample; MarkerSize 3 at (100,50) spans 97..103 and
                                    ' 47..53. Diamonds and triangles build a closed polygon whose
                                    ' last element repeats the first.
                                    Select Case Profile.MarkerStyle
                                        Case MarkerStyleOptions.msCircle
                                            gMySolidBrush.Color = Profile.MarkerFillColor
                                            gGraphics.FillPie(gMySolidBrush, CurPixelX - MarkerSize, CurPixelY - MarkerSize, 2 * MarkerSize, 2 * MarkerSize, 0, 360)
                                            gGraphics.DrawArc(gMyPen, CurPixelX - MarkerSize, CurPixelY - MarkerSize, 2 * MarkerSize, 2 * MarkerSize, 0, 360)
                                        Case MarkerStyleOptions.msSquare
                                            gMySolidBrush.Color = Profile.MarkerFillColor
                                            gGraphics.FillRectangle(gMySolidBrush, CurPixelX - MarkerSize, CurPixelY - MarkerSize, 2 * MarkerSize, 2 * MarkerSize)
                                            gGraphics.DrawRectangle(gMyPen, CurPixelX - MarkerSize, CurPixelY - MarkerSize, 2 * MarkerSize, 2 * MarkerSize)
                                        Case MarkerStyleOptions.msDiamond
                                            NumPoints = 4
                                            ' An upper bound of NumPoints leaves one extra element
                                            ' for the closing point. This replaces the line
                                            ' buffer, and the size test in the line pass
                                            ' reallocates it when needed.
                                            ReDim ArrPoints(NumPoints)
                                            ArrPoints(0).X = CurPixelX
                                            ArrPoints(0).Y = CurPixelY - MarkerSize
                                            ArrPoints(1).X = CurPixelX - MarkerSize
                                            ArrPoints(1).Y = CurPixelY
                                            ArrPoints(2).X = CurPixelX
                                            ArrPoints(2).Y = CurPixelY + MarkerSize
                                            ArrPoints(3).X = CurPixelX + MarkerSize
                                            ArrPoints(3).Y = CurPixelY
                                            ArrPoints(NumPoints) = ArrPoints(0)
                                            gMySolidBrush.Color = Profile.MarkerFillColor
                                            ' The polygon is filled with the marker fill colour
                                            ' and then outlined with the border pen, so the two
                                            ' colours are set independently.
                                            gGraphics.FillPolygon(gMySolidBrush, ArrPoints)
                                            gGraphics.DrawPolygon(gMyPen, ArrPoints)
                                        Case MarkerStyleOptions.msTriangle
                                            NumPoints = 3
                                            ReDim ArrPoints(NumPoints)
                                            ArrPoints(0).X = CurPixelX
                                            ArrPoints(0).Y = CurPixelY - MarkerSize
                                            ArrPoints(1).X = CurPixelX - MarkerSize
                                            ArrPoints(1).Y = CurPixelY + MarkerSize
                                            ArrPoints(2).X = CurPixelX + MarkerSize
                                            ArrPoints(2).Y = CurPixelY + MarkerSize
                                            ArrPoints(NumPoints) = ArrPoints(0)
                                            gMySolidBrush.Color = Profile.MarkerFillColor
                                            gGraphics.FillPolygon(gMySolidBrush, ArrPoints)
                                            gGraphics.DrawPolygon(gMyPen, ArrPoints)
                                    End Select
                                    PrevPixelX = CurPixelX
                                    PrevPixelY = CurPixelY
                                    LegendPrtGraph = True
                                End If
                            Next
                        End If

                        ' tell DisplayLegend to print this to legend
                        If ProfileDrawn = False Then
                            ' Profiles that draw only markers get their legend entry here.
                            ' ProfileDrawn isn't set afterwards because this is the last stage.
                            With LegendDisplay(YScaleLeftPos)
                                NumberOfProfilesInScale = .NumProfile
                                With .Profile(NumberOfProfilesInScale)
                                    .ProfileNum = CurProfile
                                    .Label = m_Profile(CurProfile).Label
                                End With
                                .NumProfile = NumberOfProfilesInScale + 1
                            End With
                        End If
                    End If
                    ' The clip is restored to the whole control area, so drawing done after the
                    ' profile loop isn't confined to the last profile's band.
                    gMyClipRegion.X = 0
                    gMyClipRegion.Y = 0
                    gMyClipRegion.Width = CSng(gCCWidth)
                    gMyClipRegion.Height = CSng(gCCHeight)
                    gGraphics.SetClip(gMyClipRegion, System.Drawing.Drawing2D.CombineMode.Replace)

                End If
                Profile = Nothing
            Next CurProfile

            ' all profiles are drawn
            RaiseEvent DrawProfilesDone(gGraphics)

            '--- display trial msg
            DisplayTrialMsg()

            '--- recompute cross hair position if previously selected
            If CrosshairsSelect = True And bToolbarButtonClicked = False Then
                ' The crosshair is repositioned only when it is selected and not driven by a
                ' toolbar click. After a scroll the flag is just cleared and the position left as
                ' is. A null X value leaves the method at once.
                If bPlotScrolled = True Then
                    gstrErrLastAction = "Plot scrolled"
                    bPlotScrolled = False
                Else
                    If XCrossHairValue = cNULLDATA Then
                        Exit Sub
                    End If
                    gstrErrLastAction = "Refresh/redraw"
                    ' The stored crosshair values are turned back into pixels against scale 0 and
                    ' band 0 only. Linear and not inverted: value 25 on 0..100 with gScaleWidth
                    ' 400 and gScaleLeft 50 gives 50 + 0.25*400 = 150.
                    If XLogScale(0) = True Then
                        If XInvertScale(0) = True Then
                            XCrossHair = gScaleLeft - (((XCrossHairValue - MaxLogX(0)) / (MaxLogX(0) - MinLogX(0))) * gScaleWidth)
                        Else
                            XCrossHair = (((XCrossHairValue - MinLogX(0)) / (MaxLogX(0) - MinLogX(0))) * gScaleWidth) + gScaleLeft
                        End If
                    Else
                        If XInvertScale(0) = True Then
                            XCrossHair = gScaleLeft - (((XCrossHairValue - MaxX(0)) / (MaxX(0) - MinX(0))) * gScaleWidth)
                        Else
                            XCrossHair = (((XCrossHairValue - MinX(0)) / (MaxX(0) - MinX(0))) * gScaleWidth) + gScaleLeft
                        End If
                    End If
                    ' Y is measured down from the maximum. With gScaleTop 20, height 300 and range
                    ' 0..100, value 25 gives 20 - (-0.75*300) = 245, a quarter of the way up from
                    ' the bottom at 320.
                    If YLogScale(0) = True Then
                        If YInvertScale(0) = True Then
                            YCrossHair = gScaleTop(0) + (((YCrossHairValue - MinLogY(0)) / (MaxLogY(0) - MinLogY(0))) * gScaleHeight(0))
                        Else
                            YCrossHair = gScaleTop(0) - (((YCrossHairValue - MaxLogY(0)) / (MaxLogY(0) - MinLogY(0))) * gScaleHeight(0))
                        End If
                    Else
                        If YInvertScale(0) = True Then
                            YCrossHair = gScaleTop(0) + (((YCrossHairValue - MinY(0)) / (MaxY(0) - MinY(0))) * gScaleHeight(0))
                        Else
                            YCrossHair = gScaleTop(0) - (((YCrossHairValue - MaxY(0)) / (MaxY(0) - MinY(0))) * gScaleHeight(0))
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception stops the rest of the draw and is logged with the method name, the
            ' message and the last stage label. gbPrevErrEncountered is set after the first
            ' failure and passed along with each later report.
            m_LogEvent.ErrHandling("DrawPlot", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If gbPrevErrEncountered = False Then
                gbPrevErrEncountered = True
            End If
        End Try
    End Sub


#End Region

End Class
