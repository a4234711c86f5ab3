Option Strict On
Option Explicit On

Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Math

Partial Public Class XYChartNETCtl

    Inherits System.Windows.Forms.UserControl

    'TopLevel Properties

    'When the following are set to true, the built-in Save Image, Export Data, and Print buttons
    'get overridden.  These flags get checked by the Toolbar method "DrawButtonBitmaps" to see what
    'was pressed.

    'Note: when adding profiles, new profile x,y data must be allocated for

    'cursor position
                                            'used only for testing the Control's XYChartNETCtl.DLL, not in a client exe.

    'Global declarations

    'Error "global" variables

    'crosshairs

    'trend 
    'Used in "CalculateAvgMinMax" to calculate absolute Xmin, Xmax, Ymin, Ymax values
    'in UNSCALED units.  Unscaled units because the graphs will need to be drawn in
    'unscaled chart coordinates.  Even though the abmoves are unscaled (child, parent)
    'coordinates are used to that if the chart moves,children move too.  There is an 
    'array for each profile in the ArryAbs...

    '4 initial values - these are used to calculate absolute min,max 
    'values.  Note:  absolute min,max are different than the plot features the user
    'can set min,max for each profile.

    'property variables which allow base YScale, XScale others to be undone after user changes them.

    'this sub sets the chart's properties to a known (default) state (values)
    Public Sub RestoreDefaults()
        Dim i, OldNumProfiles As Integer

        ' m_LogEvent is Shared, so these settings apply to every instance of the control, not just
        ' this one.
        With m_LogEvent
            .Enable = False
            .CTRLInstName = "XYChartNETCtl1"
            .FormName = "Form1"
            .DisplayErrorMsg = True
        End With

        m_BackColor = Color.LightGray
        ' MyBase.BackColor is assigned too, so the control surface itself takes the default color,
        ' not just the stored value.
        MyBase.BackColor = m_BackColor

        With m_Gradient
            .GradientOption = GradientOptions.goNone
            .StartColor = Color.Black
            .EndColor = Color.White
            .Orientation = OrientationOptions.ooHorizontal
        End With

        With m_Trend
            .Enable = True
            .DisplayLength = 1
            .Enable = False
            .StartPosition = TrendStartOptions.tsoRight
        End With

        With m_Title
            .Label = ""
            .Font = gDefaultFont
            .Color = Color.Black
            .Position = PositionOptions.poTop
            With .Gradient
                .GradientOption = GradientOptions.goNone
                .StartColor = Color.Black
                .EndColor = Color.White
                .Orientation = OrientationOptions.ooHorizontal
            End With
        End With

        'set the profile array size to 1, but first save the old profile num
        OldNumProfiles = m_NumProfiles
        m_NumProfiles = 1

        m_NumYScales = 1
        m_NumXScales = 1
        m_YStacking = False
        m_NumYStacks = 1
        'Note: m_YStack() is allocated 0...99 in the new() sub.

        'Need to loop through all 100 YStacks
        For i = 0 To 99
            With m_YStack(i)
                .HeightPercentage = 100
                .SetNumYScales(m_NumYScales)
                .Visible = True
                ' The saved visibility is kept equal to the current one, so no visibility change
                ' is seen after a reset.
                m_OldYStackVisible(i) = .Visible
            End With
        Next

        With m_Scrollbars
            .HorizontalVisible = True
            .VerticalVisible = True
        End With

        With m_Toolbar
            With .Buttons
                .CrosshairsToolTipText = "Crosshairs"
                .CrosshairsVisible = True
                .ExportDataToolTipText = "Export Data"
                .ExportDataVisible = True
                .PageSetupToolTipText = "Page Setup"
                .PageSetupVisible = True
                .PanToolTipText = "Pan"
                .PanVisible = True
                .PrintPreviewToolTipText = "Print Preview"
                .PrintPreviewVisible = True
                .PrintToolTipText = "Print Chart"
                .PrintVisible = True
                .SaveImageToolTipText = "Save Image"
                .SaveImageVisible = True
                .ZoomInOutToolTipText = "Zoom in/out"
                .ZoomOutAllToolTipText = "Zoom out all"
                .ZoomVisible = True
            End With

            .Visible = True
            .BackColor = Color.LightGray
            .Dock = PositionOptions.poTop
        End With

        With m_Legend
            .BorderVisible = False
            .Visible = True
            .YScaleVisible = False
            .Position = RLPositionOptions.rlRight
        End With

        'Enumerate LegendDisplay array so that each (profile) subelement is defined for each Y-scale
        ' One row per profile plus one per Y scale, which gives 2 rows with the defaults.
        SizeLegendArrays()

        With m_CrossHairs
            .Color = Color.Red
            .CoordsBackcolor = Color.Yellow
            .CoordsVisible = True
            .HorizontalVisible = True
            .VerticalVisible = True
            .Width = WidthOptions.woOnePoint
            .YCoordInLegend = False
        End With

        With m_PrintSettings
            .Color = False
            .DocumentName = "XYChartNET document"
            .NumCopies = 1
            .Orientation = PrintOrientationOptions.poPortrait
            .ShowDialog = True
            .BottomMargin = 75
            .LeftMargin = 75
            .RightMargin = 75
            .TopMargin = 75
        End With
        ' Called after all margins and options are assigned, so it sees the complete default set.
        Call UpdatePrintSettings()

        With m_Border
            .LineOption = LineOptions.loNone
            .LineColor = Color.Black
            .LineStyle = StyleOptions.soSolid
            .LineWidth = WidthOptions.woOnePoint
        End With

        With m_Plot
            .BackColor = Color.White
            .Transparent = False
            With .Border
                .LineOption = LineOptions.loCustom
                .LineColor = Color.Black
                .LineStyle = StyleOptions.soSolid
                .LineWidth = WidthOptions.woOnePoint
            End With
        End With

        'Set scale defaults for all m_XAxis() 
        For i = 0 To 99
            With m_XAxis(i)
                With .Grid
                    .LineOption = LineOptions.loCustom
                    .LineColor = Color.Black
                    .LineStyle = StyleOptions.soSolid
                    .LineWidth = WidthOptions.woOnePoint
                End With
                With .Scale
                    .DateTimeFormat = "hh:mm:ss"
                    .FormatStyle = FormatStyles.fsNumeric
                    .Label = "Time (s)"
                    .LabelColor = Color.Black
                    .LabelFont = gDefaultFont
                    With .LabelGradient
                        'Set gradient properties for x scale labels
                        .GradientOption = GradientOptions.goNone
                        .StartColor = Color.Black
                        .EndColor = Color.White
                        .Orientation = OrientationOptions.ooHorizontal
                    End With
                    .NumericFormat = cNUMERICAUTOFORMAT
                    .ScaleFactor = 1
                    .ScaleInterval = 0
                    .ScaleMode = ScaleModes.smManual
                    .ScaleManualMax = 0
                    .ScaleManualMin = 0
                    ' The scale ends in auto mode. The manual limits are zeroed first, so a later
                    ' switch to manual starts from 0..0.
                    .ScaleMode = ScaleModes.smAuto
                    .ScaleType = ScaleTypes.stLinear

                    .ScaleWidthHeight = 0

                    .TickLabelSpacing = 1
                    .TicksColor = Color.Black
                    .TicksFont = gDefaultFont
                    .Position = ScalePositionOptions.spLeftOrBottom
                    .Invert = False
                    .ForceZeroDisplay = False
                    .Visible = True

                    ' The stored old factor and invert flag match the values just set. The next
                    ' Refresh or Redraw then finds no change and does not rescale or mirror.
                    .SetOldScaleFactor(1)
                    .SetOldScaleInvert(False)

                End With
            End With
        Next

        'define initial x-scale scaling/ranging state informatino
        For i = 0 To 99
            ' These match the defaults just applied, so the next Refresh sees no mode or limit
            ' change on any X scale.
            OldXScaleMode(i) = ScaleModes.smAuto
            OldXMin(i) = 0
            OldXMax(i) = 0
        Next

        'Set scale defaults for all m_yAxis() 
        For i = 0 To 99
            With m_YAxis(i)
                With .Grid
                    .LineOption = LineOptions.loCustom
                    .LineColor = Color.Black
                    .LineStyle = StyleOptions.soSolid
                    .LineWidth = WidthOptions.woOnePoint
                End With
                With .Scale
                    .LabelVertical = ""
                    .LabelVerticalColor = Color.Black
                    .LabelVerticalFont = gDefaultFont
                    With .LabelVerticalGradient
                        .GradientOption = GradientOptions.goNone
                        .StartColor = Color.Black
                        .EndColor = Color.White
                        .Orientation = OrientationOptions.ooHorizontal
                    End With
                    .DateTimeFormat = "hh:mm:ss"
                    .FormatStyle = FormatStyles.fsNumeric
                    .Label = ""
                    .LabelColor = Color.Black
                    .LabelFont = gDefaultFont
                    With .LabelGradient
                        'Set gradient properties for y scale labels
                        .GradientOption = GradientOptions.goNone
                        .StartColor = Color.Black
                        .EndColor = Color.White
                        .Orientation = OrientationOptions.ooHorizontal
                    End With
                    .NumericFormat = cNUMERICAUTOFORMAT
                    .ScaleFactor = 1
                    .ScaleInterval = 0
                    .ScaleMode = ScaleModes.smManual
                    .ScaleManualMax = 0
                    .ScaleManualMin = 0
                    .ScaleMode = ScaleModes.smAuto
                    .ScaleType = ScaleTypes.stLinear

                    .ScaleWidthHeight = 0

                    .TickLabelSpacing = 1
                    .TicksColor = Color.Black
                    .TicksFont = gDefaultFont
                    .Position = ScalePositionOptions.spLeftOrBottom
                    .Invert = False
                    .ForceZeroDisplay = False
                    .Visible = True

                    ' Same as for the X scales: old factor and invert match the defaults, so no
                    ' rescale follows.
                    .SetOldScaleFactor(1)
                    .SetOldScaleInvert(False)
                End With
            End With
        Next

        'define initial y-scale scaling/ranging state informatino
        For i = 0 To 99
            ' These match the Y defaults, so the next Refresh sees no mode or limit change on any
            ' Y scale.
            OldYScaleMode(i) = ScaleModes.smAuto
            OldYMin(i) = 0
            OldYMax(i) = 0
        Next

        'need to null out profiles
        If m_NumProfiles < OldNumProfiles Then
            For i = m_NumProfiles To OldNumProfiles - 1
                m_Profile(i) = Nothing
            Next
        End If

        'reset cursor locations
        m_Row = 0
        m_Column = 0

        'Don't redim m_rowdata and m_columndata.  That will occur in numprofile/numsamples procedures
        ReDim m_ChartData(0 To m_NumProfiles - 1)
        ReDim Preserve m_Profile(0 To m_NumProfiles - 1)

        For i = 0 To m_NumProfiles - 1
            With m_Profile(i)
                .ChartFeatureType = ChartFeatureOptions.cfNone

                'Default values for Bar feature
                .BarHorizontal = False
                .BarBorderWidth = WidthOptions.woOnePoint
                .BarBorderColor = Color.Black
                .BarFillColor = Color.Black
                .BarWidth = 1
                .BarReference = 0

                'Default values for Fill feature
                .FillEnabled = False
                .FillColor = Color.LightYellow
                .FillHorizontal = False
                .FillReference = 0

                .DisplayInLegend = True
                ' Default labels are "Profile0", "Profile1" and so on, from the zero-based index.
                .Label = "Profile" & i

                .LineOption = LineOptions.loCustom
                .LineColor = Color.Black
                .LineStyle = StyleOptions.soSolid
                .LineWidth = WidthOptions.woOnePoint

                .MarkerBorderColor = Color.Black
                .MarkerFillColor = Color.Black
                .MarkerOption = LineOptions.loCustom
                .MarkerSize = 1
                .MarkerStyle = MarkerStyleOptions.msCircle

                .NumSamples = 100
                .SampleStep = 1
                .MarkerSampleStep = 1
                .SplineTension = 0
                .StairMode = False
                .Visible = True
                .XScale = 0
                .YScale = 0
                ' Upper bounds are count minus one, so with the defaults only scale 0 is a valid
                ' target.
                .SetYScaleUB(m_NumYScales - 1)
                .SetXScaleUB(m_NumXScales - 1)
                .SetProfileIndex(i)

                '2 lines below replaces calling procs UpdateNumProfiles, UpdateNumSamples
                ReDim m_ChartData(i).xData(0 To .NumSamples - 1)
                ReDim m_ChartData(i).yData(0 To .NumSamples - 1)
            End With

        Next
        Call ClearChartData()

        m_ZoomWindowColor = Color.Gray
        ' Left set so the absolute ranges are recalculated after a reset.
        CalcAbsXY = True
        DrawPlotPoints = False

        bRefresh = False
        bRedraw = False
        TrendStarted = False

        bManualSetScrollValue = False
        bScrollbarChanged = False
        bInToolbarArea = False
        bInToolbarHover = False
        bInToolbarHovered = False
        bInToolbarMouseDown = False

        TopRowIndex = 0
        NumLegendRows = 0
        NumLegendRowsPerPage = 0

        ' Called after the toolbar, scrollbar and trend flags are cleared, so it starts from that
        ' cleared state.
        InitToolbarState()

        m_OverrideSaveImageButton = False
        m_OverrideExportDataButton = False
        m_OverridePrintButton = False

    End Sub

    'this sub removes the hatching (erasing prior drawing)
    Public Overrides Sub Refresh()

        Dim NewX, OldX, PercentX As Double
        Dim NewY, OldY, PercentY As Double
        Dim bNeedToRecalcAbsXY, bXScaleFactorChanged, bYScaleFactorChanged, bXScaleInverted, bYScaleInverted As Boolean
        Dim XIndex, YIndex As Integer

        Try
            gstrErrLastAction = ""
            gbPrevErrEncountered = False

            bNeedToRecalcAbsXY = False
            For XIndex = 0 To m_NumXScales - 1
                With m_XAxis(XIndex).Scale
                    ' A change of scale mode, or of the manual limits while in manual mode, marks
                    ' the absolute X range for recalculation. The new values are stored so the
                    ' same change is seen only once.
                    If OldXScaleMode(XIndex) <> .ScaleMode Or _
                            (.ScaleMode = ScaleModes.smManual And _
                            (OldXMin(XIndex) <> .ScaleManualMin Or OldXMax(XIndex) <> .ScaleManualMax)) _
                            Then
                        bNeedToRecalcAbsXY = True
                        OldXScaleMode(XIndex) = .ScaleMode
                        OldXMin(XIndex) = .ScaleManualMin
                        OldXMax(XIndex) = .ScaleManualMax
                    End If

                    'use internal, private variables to track scale factor, etc changes
                    OldX = .GetOldScaleFactor
                    NewX = .ScaleFactor
                    If OldX <> NewX Then
                        bNeedToRecalcAbsXY = True
                        ' Limits are kept in scaled units, so they are rescaled by NewX / OldX.
                        ' Factor 1 to 1000 turns a minimum of 2 into 2000. Both factors are
                        ' divisors here and must be nonzero.
                        MinX(XIndex) = MinX(XIndex) / OldX * NewX
                        MaxX(XIndex) = MaxX(XIndex) / OldX * NewX

                        ' only want to update/change scale factor if crosshairs are visible
                        If CrosshairsSelect And XIndex = 0 Then XCrossHairValue = XCrossHairValue / OldX * NewX
                        ' Recording the applied factor keeps the next pass from rescaling the same
                        ' limits again.
                        .SetOldScaleFactor(.ScaleFactor)
                    End If

                    'use internal, private variables to track scale factor, etc changes 
                    bXScaleInverted = .GetOldScaleInvert
                    ' The invert flag flipped since the last pass, so the visible window is
                    ' mirrored within the absolute range. Its width and its offset from the
                    ' opposite end stay the same.
                    If bXScaleInverted <> .Invert Then
                        ' The mirror starts from the range the scale last generated, not from the
                        ' working MinX/MaxX.
                        MinX(XIndex) = typXScale(XIndex).Results.dAbsMin
                        MaxX(XIndex) = typXScale(XIndex).Results.dAbsMax
                        If .ScaleType = ScaleTypes.stLog Then
                            ' On a log scale the mirror is done in decades. With absolute 1..1000
                            ' and view 1..10, the width is 1 decade and the offset is 0, so the
                            ' inverted view is 100..1000. Log10 needs every limit above zero: zero
                            ' gives -Infinity and a negative value gives NaN.
                            NewX = Log10(MaxX(XIndex)) - Log10(MinX(XIndex))
                            If .Invert Then
                                OldX = Log10(MinX(XIndex)) - Log10(AbsMinX(XIndex))
                                MaxX(XIndex) = 10 ^ (Log10(AbsMaxX(XIndex)) - OldX)
                                MinX(XIndex) = 10 ^ (Log10(AbsMaxX(XIndex)) - OldX - NewX)
                            Else
                                OldX = Log10(AbsMaxX(XIndex)) - Log10(MaxX(XIndex))
                                MinX(XIndex) = 10 ^ (Log10(AbsMinX(XIndex)) + OldX)
                                MaxX(XIndex) = 10 ^ (Log10(AbsMinX(XIndex)) + OldX + NewX)
                            End If
                        Else
                            ' Linear mirror: with absolute 0..100 and view 20..30, the width is 10
                            ' and the offset from the minimum is 20, so the inverted view is
                            ' 70..80. Inverting back takes the offset from the maximum (100 - 80 =
                            ' 20) and returns 20..30.
                            NewX = MaxX(XIndex) - MinX(XIndex)
                            If .Invert Then
                                OldX = MinX(XIndex) - AbsMinX(XIndex)
                                MaxX(XIndex) = AbsMaxX(XIndex) - OldX
                                MinX(XIndex) = MaxX(XIndex) - NewX
                            Else
                                OldX = AbsMaxX(XIndex) - MaxX(XIndex)
                                MinX(XIndex) = AbsMinX(XIndex) + OldX
                                MaxX(XIndex) = MinX(XIndex) + NewX
                            End If
                        End If

                        'set the current invert flag to the new one (value)
                        .SetOldScaleInvert(.Invert)

                        ' need to complete other scale initialization here - i.e., Min & Max
                        typXScale(XIndex).Properties.dMin = MinX(XIndex)
                        typXScale(XIndex).Properties.dMax = MaxX(XIndex)

                        GenerateXScale(XIndex)
                    End If
                End With
            Next

            'Do the same thing with YScales
            For YIndex = 0 To m_NumYScales - 1
                With m_YAxis(YIndex).Scale
                    ' Same change detection as for the X scales, using the Y copies of the old
                    ' mode and limits.
                    If OldYScaleMode(YIndex) <> .ScaleMode Or _
                            (.ScaleMode = ScaleModes.smManual And _
                            (OldYMin(YIndex) <> .ScaleManualMin Or OldYMax(YIndex) <> .ScaleManualMax)) _
                            Then
                        bNeedToRecalcAbsXY = True
                        OldYScaleMode(YIndex) = .ScaleMode
                        OldYMin(YIndex) = .ScaleManualMin
                        OldYMax(YIndex) = .ScaleManualMax
                    End If

                    'Do these tests here to see if info needs to be updated somewhere
                    OldY = .GetOldScaleFactor
                    NewY = .ScaleFactor
                    If OldY <> NewY Then
                        bNeedToRecalcAbsXY = True
                        ' Y limits are rescaled by NewY / OldY. Factor 1 to 0.5 turns a maximum of
                        ' 40 into 20.
                        MinY(YIndex) = MinY(YIndex) / OldY * NewY
                        MaxY(YIndex) = MaxY(YIndex) / OldY * NewY

                        ' only want to update/change scale factor if crosshairs are visible
                        If CrosshairsSelect And YIndex = 0 Then YCrossHairValue = YCrossHairValue / OldY * NewY
                        .SetOldScaleFactor(.ScaleFactor)
                    End If

                    bYScaleInverted = .GetOldScaleInvert
                    ' Y mirror: same width and offset rules as the X mirror above, applied to the
                    ' Y absolute range.
                    If bYScaleInverted <> .Invert Then
                        MinY(YIndex) = typYScale(YIndex).Results.dAbsMin
                        MaxY(YIndex) = typYScale(YIndex).Results.dAbsMax
                        If .ScaleType = ScaleTypes.stLog Then
                            NewY = Log10(MaxY(YIndex)) - Log10(MinY(YIndex))
                            If .Invert Then
                                OldY = Log10(MinY(YIndex)) - Log10(AbsMinY(YIndex))
                                MaxY(YIndex) = 10 ^ (Log10(AbsMaxY(YIndex)) - OldY)
                                MinY(YIndex) = 10 ^ (Log10(AbsMaxY(YIndex)) - OldY - NewY)
                            Else
                                OldY = Log10(AbsMaxY(YIndex)) - Log10(MaxY(YIndex))
                                MinY(YIndex) = 10 ^ (Log10(AbsMinY(YIndex)) + OldY)
                                MaxY(YIndex) = 10 ^ (Log10(AbsMinY(YIndex)) + OldY + NewY)
                            End If
                        Else
                            NewY = MaxY(YIndex) - MinY(YIndex)
                            If .Invert Then
                                OldY = MinY(YIndex) - AbsMinY(YIndex)
                                MaxY(YIndex) = AbsMaxY(YIndex) - OldY
                                MinY(YIndex) = MaxY(YIndex) - NewY
                            Else
                                OldY = AbsMaxY(YIndex) - MaxY(YIndex)
                                MinY(YIndex) = AbsMinY(YIndex) + OldY
                                MaxY(YIndex) = MinY(YIndex) + NewY
                            End If
                        End If

                        'set the current invert flag to the new one (value)
                        .SetOldScaleInvert(.Invert)

                        ' need to complete other scale initialization here - i.e., Min & Max
                        typYScale(YIndex).Properties.dMin = MinY(YIndex)
                        typYScale(YIndex).Properties.dMax = MaxY(YIndex)

                        GenerateYScale(YIndex)
                    End If
                End With
            Next


            'Recalc Absolute X, Y limits here? because profile ranges may change
            If bNeedToRecalcAbsXY Or CalcAbsXY Then
                CalcAbsXY = True
            End If


            If m_Trend.Enable Then
                TrendStarted = True

                'This covers the case when trend is enabled, then disabled, then enabled
                'Only reinit toolbar if first time trend enabled or if something changed
                InitToolbarState()

            ElseIf TrendStarted Then  'Otherwise trend enable set false
                ' The scroll range is rebuilt only when the generated minimum of the first X scale
                ' lies above its absolute minimum.
                If typXScale(0).Results.dAbsMin > AbsMinX(0) Then
                    ' Need to reset the scrollbar -- otherwise scrolling only works the 1st time
                    ' Chart should be refreshed with x = 1st data point and y = ymin - some loose
                    'value like 100 * xmin.  Then the Y scroll bar works 2x.  Need to set back
                    'to work all the time.
                    'However, this means that tmp must be converted to AbsX
                    SetScrollProps()
                End If
                TrendStarted = False
            End If

            ' Each Refresh scrolls the legend back to its first row.
            TopRowIndex = 0

            ' The flag is set before MyBase.Refresh because that call repaints at once, and the
            ' paint must already see it.
            bRefresh = True
            MyBase.Refresh()

        Catch ex As Exception
            ' The previous-error flag goes to the logger, then is set, so later failures are
            ' reported as repeats until the next Refresh clears it.
            m_LogEvent.ErrHandling("Refresh", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub

    'This sub keeps the hatching but redraws:  good for zooming and panning.
    Public Sub Redraw()

        Dim NewX, OldX, PercentX As Double
        Dim NewY, OldY, PercentY As Double
        Dim bNeedToRecalcAbsXY, bXScaleFactorChanged, bYScaleFactorChanged, bXScaleInverted, bYScaleInverted As Boolean
        Dim XIndex, YIndex As Integer

        ' Unlike Refresh, Redraw does not check scale mode or manual limits, and it does not reset
        ' the previous-error flag.
        Try
            gstrErrLastAction = ""

            bNeedToRecalcAbsXY = False

            For XIndex = 0 To m_NumXScales - 1
                With m_XAxis(XIndex).Scale
                    'use internal, private variables to track scale factor, etc changes
                    OldX = .GetOldScaleFactor
                    NewX = .ScaleFactor
                    If OldX <> NewX Then
                        bNeedToRecalcAbsXY = True
                        MinX(XIndex) = MinX(XIndex) / OldX * NewX
                        MaxX(XIndex) = MaxX(XIndex) / OldX * NewX

                        ' only want to update/change scale factor if crosshairs are visible
                        If CrosshairsSelect And XIndex = 0 Then XCrossHairValue = XCrossHairValue / OldX * NewX
                        .SetOldScaleFactor(.ScaleFactor)
                    End If

                    'use internal, private variables to track scale factor, etc changes
                    bXScaleInverted = .GetOldScaleInvert
                    If bXScaleInverted <> .Invert Then
                        MinX(XIndex) = typXScale(XIndex).Results.dAbsMin
                        MaxX(XIndex) = typXScale(XIndex).Results.dAbsMax
                        If .ScaleType = ScaleTypes.stLog Then
                            NewX = Log10(MaxX(XIndex)) - Log10(MinX(XIndex))
                            If .Invert Then
                                OldX = Log10(MinX(XIndex)) - Log10(AbsMinX(XIndex))
                                MaxX(XIndex) = 10 ^ (Log10(AbsMaxX(XIndex)) - OldX)
                                MinX(XIndex) = 10 ^ (Log10(AbsMaxX(XIndex)) - OldX - NewX)
                            Else
                                OldX = Log10(AbsMaxX(XIndex)) - Log10(MaxX(XIndex))
                                MinX(XIndex) = 10 ^ (Log10(AbsMinX(XIndex)) + OldX)
                                MaxX(XIndex) = 10 ^ (Log10(AbsMinX(XIndex)) + OldX + NewX)
                            End If
                        Else
                            NewX = MaxX(XIndex) - MinX(XIndex)
                            If .Invert Then
                                OldX = MinX(XIndex) - AbsMinX(XIndex)
                                MaxX(XIndex) = AbsMaxX(XIndex) - OldX
                                MinX(XIndex) = MaxX(XIndex) - NewX
                            Else
                                OldX = AbsMaxX(XIndex) - MaxX(XIndex)
                                MinX(XIndex) = AbsMinX(XIndex) + OldX
                                MaxX(XIndex) = MinX(XIndex) + NewX
                            End If
                        End If

                        'set the current invert flag to the new one (value)
                        .SetOldScaleInvert(.Invert)

                        ' need to complete other scale initialization here - i.e., Min & Max
                        typXScale(XIndex).Properties.dMin = MinX(XIndex)
                        typXScale(XIndex).Properties.dMax = MaxX(XIndex)

                        GenerateXScale(XIndex)
                    End If
                End With
            Next

            'Do the same thing with YScales 
            For YIndex = 0 To m_NumYScales - 1
                With m_YAxis(YIndex).Scale
                    OldY = .GetOldScaleFactor
                    NewY = .ScaleFactor
                    ' Y limits are rescaled by NewY / OldY, as in Refresh.
                    If OldY <> NewY Then
                        bNeedToRecalcAbsXY = True
                        MinY(YIndex) = MinY(YIndex) / OldY * NewY
                        MaxY(YIndex) = MaxY(YIndex) / OldY * NewY

                        ' only want to update/change scale factor if crosshairs are visible
                        If CrosshairsSelect And YIndex = 0 Then YCrossHairValue = YCrossHairValue / OldY * NewY
                        .SetOldScaleFactor(.ScaleFactor)
                    End If

                    bYScaleInverted = .GetOldScaleInvert
                    ' Y mirror: same width and offset rules as in Refresh.
                    If bYScaleInverted <> .Invert Then
                        MinY(YIndex) = typYScale(YIndex).Results.dAbsMin
                        MaxY(YIndex) = typYScale(YIndex).Results.dAbsMax
                        If .ScaleType = ScaleTypes.stLog Then
                            NewY = Log10(MaxY(YIndex)) - Log10(MinY(YIndex))
                            If .Invert Then
                                OldY = Log10(MinY(YIndex)) - Log10(AbsMinY(YIndex))
                                MaxY(YIndex) = 10 ^ (Log10(AbsMaxY(YIndex)) - OldY)
                                MinY(YIndex) = 10 ^ (Log10(AbsMaxY(YIndex)) - OldY - NewY)
                            Else
                                OldY = Log10(AbsMaxY(YIndex)) - Log10(MaxY(YIndex))
                                MinY(YIndex) = 10 ^ (Log10(AbsMinY(YIndex)) + OldY)
                                MaxY(YIndex) = 10 ^ (Log10(AbsMinY(YIndex)) + OldY + NewY)
                            End If
                        Else
                            NewY = MaxY(YIndex) - MinY(YIndex)
                            If .Invert Then
                                OldY = MinY(YIndex) - AbsMinY(YIndex)
                                MaxY(YIndex) = AbsMaxY(YIndex) - OldY
                                MinY(YIndex) = MaxY(YIndex) - NewY
                            Else
                                OldY = AbsMaxY(YIndex) - MaxY(YIndex)
                                MinY(YIndex) = AbsMinY(YIndex) + OldY
                                MaxY(YIndex) = MinY(YIndex) + NewY
                            End If
                        End If

                        'set the current invert flag to the new one (value)
                        .SetOldScaleInvert(.Invert)

                        ' need to complete other scale initialization here - i.e., Min & Max
                        typYScale(YIndex).Properties.dMin = MinY(YIndex)
                        typYScale(YIndex).Properties.dMax = MaxY(YIndex)

                        GenerateYScale(YIndex)
                    End If
                End With
            Next

            'Recalc Absolute X, Y limits here? because profile ranges may change
            If bNeedToRecalcAbsXY Then
                Call CalculateAbsXY()

                ' Update min & max for both Base scale and regular scale (for x scales)
                For XIndex = 0 To m_NumXScales - 1
                    typXScale(XIndex).Properties.dMin = MinX(XIndex)
                    typXScale(XIndex).Properties.dMax = MaxX(XIndex)
                    ' The scroll limits are set equal to the new limits, so scrolling covers
                    ' exactly the recalculated range.
                    typXScale(XIndex).Properties.dMinScroll = typXScale(XIndex).Properties.dMin
                    typXScale(XIndex).Properties.dMaxScroll = typXScale(XIndex).Properties.dMax
                Next

                ' Update min & max for both Base scale and regular scale (for y scales)
                For YIndex = 0 To m_NumYScales - 1
                    typYScale(YIndex).Properties.dMin = MinY(YIndex)
                    typYScale(YIndex).Properties.dMax = MaxY(YIndex)
                    typYScale(YIndex).Properties.dMinScroll = typYScale(YIndex).Properties.dMin
                    typYScale(YIndex).Properties.dMaxScroll = typYScale(YIndex).Properties.dMax
                Next
            End If

            ' Cleared here even when no recalculation ran, so the request left by Refresh is
            ' consumed by the next Redraw.
            CalcAbsXY = False

            bRedraw = True

            ' Invalidate queues a repaint instead of painting at once, so several Redraw calls can
            ' merge into one paint.
            Invalidate()
        Catch ex As Exception
            m_LogEvent.ErrHandling("Redraw", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub

    'Opens About dialog box on request
    Public Sub ShowAboutBox()
        ' ShowDialog is modal, so this call blocks until the box is closed.
        dlgAboutForm.Label1.Text = " Professional"
        dlgAboutForm.ShowDialog()
    End Sub

    'yscale to zero based ystack size array
    Public Function GetYStackIndex(ByVal YScaleIndex As Integer) As Integer
        Dim RetVal As Integer = 0

        ' An invalid index is logged and the function returns 0, the same value it returns when
        ' stacking is off.
        If YScaleIndex < 0 Or YScaleIndex >= m_NumYScales Then
            gstrErrMsg = "Invalid YScaleIndex (" & YScaleIndex & ")"
            m_LogEvent.ErrLogging("GetYStackIndex", gstrErrMsg, EventLogEntryType.Error)
            Exit Function
        End If

        ' Without stacking every Y scale belongs to stack 0.
        If m_YStacking Then
            RetVal = ArrYScalesYStack(YScaleIndex)
        End If

        Return RetVal
    End Function

    'Need to export this sub
    Public Sub SetZoomOutAll()
        ' The action is marked as a toolbar click before it runs, so a call from code takes the
        ' same path as the button.
        bToolbarButtonClicked = True
        Call SetToolbarZoomOutAll()
    End Sub

    'Need to export this sub
    Public Sub SetCrosshairsMode(ByVal ButtonSelected As Boolean)
        ' As with zoom-out-all, the click flag is set first so this matches pressing the
        ' crosshairs button.
        bToolbarButtonClicked = True
        Call SetToolbarCrosshairs(ButtonSelected)
    End Sub

End Class
