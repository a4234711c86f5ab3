Option Explicit On
Imports Microsoft.Win32

Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Partial Public Class XYChartNETCtl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Lays the chart out in a fixed order: stack membership, scale properties, borders and
    ''' toolbar, vertical space above and below, stack gaps and heights, y scale heights,
    ''' horizontal margins, y scale positions, plot width, x scales, title, scrollbars, legend.
    ''' Heights are settled before widths: GenerateYScale runs before the y scale widths are
    ''' measured, and GenerateXScale runs only after the plot width is known.
    ''' </summary>
    Private Sub PosSizeObjects()
        ' Procedure:    PosSizeObjects
        ' Description:  This procedure is called after a change has been made to the control or when the
        '               control is resized.  It positions and sizes various controls on the control.
        '               In addition, it calculates the following control local variables: gCCWidth, gCCHeight, 
        '               gChartBorderThickness, gPlotBorderThickness and gScaleWidth.
        Dim i As Integer, p As Integer, idx As Integer, stackIdx As Integer, maxIdx As Integer, rightIdx As Integer

        Dim Scale As C_Scale

        Try
            ' Cleared so that a failure before the first named stage is not reported under a
            ' stage left over from an earlier call.
            gstrErrLastAction = ""
            ' When the XY Chart NET Control is minimized on the screen, the height and width are less than
            ' or equal to zero and no scales are created.  In this situation, it is good programming
            ' practice to exit the Sub to avoid any run-time errors.
            If Me.ClientRectangle.Width <= 0 Or Me.ClientRectangle.Height <= 0 Then Exit Sub
            ' The size is stored only after the zero-size check, so a minimized control keeps
            ' the values from the last layout.
            gCCWidth = Me.ClientRectangle.Width
            gCCHeight = Me.ClientRectangle.Height

            Dim numXMax As Int32 = Me.m_NumXScales - 1
            Dim numYMax As Int32 = Me.m_NumYScales - 1
            Dim numYStackMax As Int32 = Me.m_NumYStacks - 1
            '***************************************************************************************************
            ' To determine the number of y scales per y stack, it is necessary to initialize
            ' the ArrYScalesYStack array to zero whenever PosSizeObjects is called since y stacking could
            ' have been turned off or the y stack's numyscales might have changed.
            For p = 0 To 99
                ' The count per stack is rebuilt from zero on each call; only entries 0 to 99
                ' are cleared.
                ArrYScalesYStack(p) = 0
            Next p

            strDecimalSeparator = GetDecimalSeparator()
            ' FirstYStackIndex and LastYStackIndex are use zero-based indexing
            gstrErrLastAction = "YStack indices"
            ' With stacking off both stay 0, so picture 0 and y scale 0 are used for the
            ' stack-dependent values.
            FirstYStackIndex = 0
            LastYStackIndex = 0
            If m_YStacking = True Then
                Dim bFirstYStackFound As Boolean = False
                For idx = 0 To numYStackMax
                    ArrGapSpacing(idx) = 0
                    ArrYStacks(idx) = m_YStack(idx).Visible
                    If ArrYStacks(idx) = True Then
                        ' Only the first visible stack sets FirstYStackIndex, while
                        ' LastYStackIndex follows every visible one. If none is visible, both
                        ' stay 0.
                        If bFirstYStackFound = False Then FirstYStackIndex = idx : bFirstYStackFound = True
                        LastYStackIndex = idx
                    End If
                Next idx
                '***************************************************************************************************
                ' Determine the number of y scales that each YStack uses.
                Dim numYScalesCumulative As Integer = 0
                Dim YStack As C_YStack
                For idx = 0 To numYStackMax
                    ' Once earlier stacks have used up all NumYScales, the remaining stacks
                    ' are dropped by lowering m_NumYStacks itself, and numYStackMax is
                    ' refreshed for the later loops. Exit For is needed because the loop bound
                    ' was fixed on entry. For example, 5 y scales with stacks of 2, 3 and 1
                    ' leave NumYStacks at 2.
                    If numYScalesCumulative >= m_NumYScales Then
                        m_NumYStacks = idx
                        numYStackMax = m_NumYStacks - 1
                        ' The dropped stacks no longer count: the last visible stack is the
                        ' highest visible one kept, and with none kept both indices are 0.
                        Do While LastYStackIndex > numYStackMax OrElse (LastYStackIndex > 0 AndAlso Not ArrYStacks(LastYStackIndex))
                            LastYStackIndex = LastYStackIndex - 1
                        Loop
                        If FirstYStackIndex > LastYStackIndex Then FirstYStackIndex = LastYStackIndex
                        gstrErrMsg = "YStack's cumulative number of yscales exceeds NumYScales.  NumYStacks changed to " & m_NumYStacks & "."
                        m_LogEvent.ErrLogging("PosSizeObjects", gstrErrMsg, EventLogEntryType.Error)
                        Exit For
                    Else
                        YStack = m_YStack(idx)
                        ' A stack that would go past NumYScales is trimmed, and the change is
                        ' stored on the stack. For example, 5 y scales with stacks of 2, 2 and
                        ' 3 cut the third stack to 1.
                        If numYScalesCumulative + YStack.NumYScales > m_NumYScales Then
                            Dim reduceYScalesValue As Integer = numYScalesCumulative + YStack.NumYScales - m_NumYScales
                            YStack.NumYScales = YStack.NumYScales - reduceYScalesValue
                            gstrErrMsg = "YStack's cumulative number of yscales exceeds NumYScales.  YStack(" & idx & ").NumYScales changed to " & YStack.NumYScales & "."
                            m_LogEvent.ErrLogging("PosSizeObjects", gstrErrMsg, EventLogEntryType.Error)
                        End If
                        ' Each stack owns a contiguous run of y scales starting at
                        ' ArrYStackYScaleStart. ArrYScalesYStack maps every y scale back to
                        ' its stack.
                        ArrYStackYScaleStart(idx) = numYScalesCumulative
                        For stackIdx = numYScalesCumulative To numYScalesCumulative + YStack.NumYScales - 1
                            ArrYScalesYStack(stackIdx) = idx
                        Next stackIdx
                        numYScalesCumulative = numYScalesCumulative + YStack.NumYScales
                        YStack = Nothing
                    End If
                Next idx
            End If
            '****************************************************************************************************
            ' Assume the x-scale offset is the same for all x scales.  This implies it is possible
            ' to stack log and non-log scales since they will all be positioned by the distance from 
            ' the zero point which is always at the same pixel location.
            '
            ' Positioning the y scale controls is accomplished after all the x scale sizes have been determined.
            '
            ' In this subroutine, the plot size is adjusted when the control size is changed or a property
            ' setting is changed which affects the plot.
            ' First, we must determine the plot size.  Sounds easy, but there's alot of shaving and
            ' adding that must be done to determine the maximum size a plot can become.
            '
            '****************************************************************************************************
            ' Initialize the vertical position for the plot
            Dim intYStackOption As Int32 = 0
            ' intYStackOption picks the stack whose picture, scrollbar and first y scale drive
            ' the shared measurements.
            If m_YStacking = True Then intYStackOption = FirstYStackIndex
            ' Scale properties are refreshed before the absolute range is calculated and
            ' before any xScaleOffset is read below.
            SetXScaleProperties()
            SetYScaleProperties()
            ' The absolute range replaces the current minimum and maximum only once. Clearing
            ' CalcAbsXY keeps later layouts from resetting MinX, MaxX, MinY and MaxY.
            If CalcAbsXY = True Then
                gstrErrLastAction = "CalculateAbsXY"
                CalculateAbsXY()
                For idx = 0 To numXMax
                    MinX(idx) = AbsMinX(idx)
                    MaxX(idx) = AbsMaxX(idx)
                Next idx
                For idx = 0 To numYMax
                    MinY(idx) = AbsMinY(idx)
                    MaxY(idx) = AbsMaxY(idx)
                Next idx
                CalcAbsXY = False
            End If

            ' Suspend the auto positioning of the controls
            Me.SuspendLayout()

            gChartBorderThickness = 0
            With m_Border
                ' Only a custom border line takes space; any other option counts as zero
                ' thickness.
                If .LineOption = LineOptions.loCustom Then gChartBorderThickness = .LineWidth
            End With
            gPlotBorderThickness = 0
            Dim Plot As C_Plot = m_Plot
            With Plot.Border
                If .LineOption = LineOptions.loCustom Then gPlotBorderThickness = .LineWidth
            End With

            ' Position the Toolbar
            Dim tbLeft As Integer = 0
            Dim tbRight As Integer = 0
            Dim tbTop As Integer = 0
            Dim tbBottom As Integer = 0
            With m_Toolbar
                If .Visible Then
                    Select Case .Dock
                        Case PositionOptions.poTop
                            ' The toolbar takes a 24-pixel band on its docked side, and only
                            ' that side's tb value is nonzero. The arguments run left, width,
                            ' top, height.
                            m_Toolbar.SetToolbarLocation(0, gCCWidth, 0, TOOLBAR_BUTTON_HEIGHT)
                            tbTop = TOOLBAR_BUTTON_HEIGHT
                        Case PositionOptions.poLeft
                            m_Toolbar.SetToolbarLocation(0, TOOLBAR_BUTTON_WIDTH, 0, gCCHeight)
                            tbLeft = TOOLBAR_BUTTON_WIDTH
                        Case PositionOptions.poRight
                            m_Toolbar.SetToolbarLocation(gCCWidth - TOOLBAR_BUTTON_WIDTH, TOOLBAR_BUTTON_WIDTH, 0, gCCHeight)
                            tbRight = TOOLBAR_BUTTON_WIDTH
                        Case PositionOptions.poBottom
                            m_Toolbar.SetToolbarLocation(0, gCCWidth, gCCHeight - TOOLBAR_BUTTON_HEIGHT, TOOLBAR_BUTTON_HEIGHT)
                            tbBottom = TOOLBAR_BUTTON_HEIGHT
                    End Select
                    With .Buttons
                        ' Slots 1 and 2 both follow ZoomVisible.
                        ToolbarButtonVisible(TOOLBAR_CROSSHAIRS_INDEX) = .CrosshairsVisible
                        ToolbarButtonVisible(TOOLBAR_ZOOMINOUT_INDEX) = .ZoomVisible
                        ToolbarButtonVisible(TOOLBAR_ZOOMOUTALL_INDEX) = .ZoomVisible
                        ToolbarButtonVisible(TOOLBAR_PAN_INDEX) = .PanVisible
                        ToolbarButtonVisible(TOOLBAR_SAVEIMAGE_INDEX) = .SaveImageVisible
                        ToolbarButtonVisible(TOOLBAR_EXPORTDATA_INDEX) = .ExportDataVisible
                        ToolbarButtonVisible(TOOLBAR_PAGESETUP_INDEX) = .PageSetupVisible
                        ToolbarButtonVisible(TOOLBAR_PRINTPREVIEW_INDEX) = .PrintPreviewVisible
                        ToolbarButtonVisible(TOOLBAR_PRINTCHART_INDEX) = .PrintVisible
                    End With
                End If
            End With

            gstrErrLastAction = "ClearChartImage"
            ClearChartImage()

            ' Accommodate the x scales at the bottom and at the top
            Dim xGridWidth As Int32 = 0
            Dim yGridWidth As Int32 = 0
            Dim xAdjBottom As Int32 = 0
            Dim xAdjTop As Int32 = 0
            For idx = numXMax To 0 Step -1
                Scale = m_XAxis(idx).Scale
                If Scale.Visible = True Then
                    CalcXScaleHeight(idx)
                    If Scale.Position = ScalePositionOptions.spLeftOrBottom Then
                        xAdjBottom += XScaleNLabel(idx).Height + 6
                    Else
                        xAdjTop += XScaleNLabel(idx).Height + 6
                    End If
                End If

                Scale = Nothing
            Next
            '***************************************************************************************************
            ' There was some extra padding when calculating XAdjBottom and XAdjTop.  Take it out now.
            If xAdjBottom Then xAdjBottom = xAdjBottom - 3
            If xAdjTop Then xAdjTop = xAdjTop - 3

            gstrErrLastAction = "ControlsAboveGraph"
            ' Accomodate Title above the graph
            Dim ControlsAboveGraph As Int32 = tbTop
            Dim titleSpaceHeight As Int32
            Dim lineTop As Int32
            Dim topPadding As Int32

            If m_YStacking = True Then
                ' Top padding starts at the xScaleOffset of the first y scale in the top
                ' stack, so its top label can overhang the plot. The title and top x scales
                ' replace it only when they need more.
                topPadding = typYScale(ArrYStackYScaleStart(intYStackOption)).Properties.xScaleOffset
            Else
                topPadding = typYScale(intYStackOption).Properties.xScaleOffset
            End If
            Dim totalHeight As Int32 = 3 + xAdjTop
            With m_Title
                If .Position = PositionOptions.poTop And .Label <> "" Then
                    ' A font whose text form equals cFONT is swapped for gDefaultFont before
                    ' its height is used. The same check is repeated wherever the title is
                    ' measured.
                    If .Font.ToString.Equals(cFONT) Then .Font = gDefaultFont
                    totalHeight += .Font.Height + 3
                End If
            End With
            If totalHeight > topPadding Then topPadding = totalHeight
            ControlsAboveGraph = ControlsAboveGraph + topPadding

            ' Shave space at the bottom for the Title object and the x scale offsets
            gstrErrLastAction = "ShaveBottom"
            Dim ControlsBelowGraph As Int32

            ' Set the space at the bottom of the square chart
            ControlsBelowGraph = 3 + xAdjBottom
            With m_Title
                If .Position = PositionOptions.poBottom And .Label <> "" Then
                    If .Font.ToString.Equals(cFONT) Then .Font = gDefaultFont
                    ControlsBelowGraph += .Font.Height + 3
                End If
            End With
            If m_YStacking = True Then
                Dim lastStackIdx As Integer = LastYStackIndex
                ' Below the graph, room is kept for the bottom overhang of the first y scale
                ' in the last visible stack, if that is larger than the space for the title
                ' and bottom x scales.
                If typYScale(ArrYStackYScaleStart(lastStackIdx)).Properties.xScaleOffset - typYScale(ArrYStackYScaleStart(lastStackIdx)).Properties.xLabelOffset > ControlsBelowGraph Then
                    ControlsBelowGraph = typYScale(ArrYStackYScaleStart(lastStackIdx)).Properties.xScaleOffset - typYScale(ArrYStackYScaleStart(lastStackIdx)).Properties.xLabelOffset
                End If
            Else
                If typYScale(intYStackOption).Properties.xScaleOffset - typYScale(intYStackOption).Properties.xLabelOffset > ControlsBelowGraph Then
                    ControlsBelowGraph = typYScale(intYStackOption).Properties.xScaleOffset - typYScale(intYStackOption).Properties.xLabelOffset
                End If
            End If
            ControlsBelowGraph = ControlsBelowGraph + tbBottom

            ' Position all of the x scales controls in the right order
            Dim firstPass As Boolean = True, firstPassRight As Boolean = True
            For idx = numXMax To 0 Step -1
                Scale = m_XAxis(idx).Scale
                If Scale.Visible = True Then
                    If Scale.Position = ScalePositionOptions.spLeftOrBottom Then
                        p = idx
                        If firstPass = True Then
                            firstPass = False
                            ' Scales are visited from the highest index down. The first
                            ' visible one is placed at the outer edge of the band below the
                            ' plot, and each later one 6 pixels closer to the plot, so scale 0
                            ' ends up next to the plot. maxIdx holds the previously placed
                            ' scale and is read only after firstPass is cleared.
                            XScaleNLabel(p).Top = gCCHeight - gChartBorderThickness - XScaleNLabel(p).Height - ControlsBelowGraph + xAdjBottom
                        Else
                            XScaleNLabel(p).Top = XScaleNLabel(maxIdx).Top - XScaleNLabel(p).Height - 6
                        End If
                        maxIdx = idx
                    Else
                        p = idx
                        If firstPassRight = True Then
                            firstPassRight = False
                            ' Same order above the plot: the highest visible index sits at the
                            ' top of the band, and later ones stack downward toward the plot.
                            XScaleNLabel(p).Top = gChartBorderThickness + ControlsAboveGraph - xAdjTop
                        Else
                            XScaleNLabel(p).Top = XScaleNLabel(rightIdx).Top + XScaleNLabel(rightIdx).Height + 6
                        End If
                        rightIdx = idx
                    End If
                End If
                Scale = Nothing
            Next idx

            '***************************************************************************************************
            ' Calculate gap spacing between YStacks
            Dim gap As Int32 = 0
            If m_YStacking = True Then
                Dim prevYStackIdx As Int32 = ArrYStackYScaleStart(FirstYStackIndex)
                Dim curYStackIdx As Int32
                Dim stackGap As Int32
                For idx = FirstYStackIndex + 1 To LastYStackIndex
                    stackGap = 0
                    If m_YStack(idx).Visible = True Then
                        curYStackIdx = ArrYStackYScaleStart(idx)

                        ' The gap between two stacks holds the overhang below the previous
                        ' stack (xScaleOffset minus xLabelOffset) plus the overhang above the
                        ' current one (its xScaleOffset). With a 2-pixel plot border the
                        ' minimum is 10. Gaps are summed so the plot heights are computed from
                        ' what remains.
                        stackGap = typYScale(prevYStackIdx).Properties.xScaleOffset - typYScale(prevYStackIdx).Properties.xLabelOffset + typYScale(curYStackIdx).Properties.xScaleOffset
                        ' Make sure the gap is at least greater than the graph's border (otherwise
                        '  - if xLabelOffset(prevYScale) and xScaleOffset(prevYScale) are both 0, then the gap will come
                        '   back at 0, and if showing the y-axis line, then the y-axis line of the stacks will
                        '   over lap with the x-axis line of the stack above it.  So we add a little extra margin to
                        '   force the gap to be at least in just a little bit.
                        If stackGap < gPlotBorderThickness * 2 + 6 Then stackGap = gPlotBorderThickness * 2 + 6

                        ArrGapSpacing(idx) = stackGap
                        gap = gap + stackGap
                        prevYStackIdx = curYStackIdx
                    End If
                Next idx
            End If

            ' Set the width of the cWidth variable to the width of the scroll control.
            ' If the Visible property of the scroll control is True, then the Width property 
            ' of the scroll control is added to the cWidth variable.
            Dim cWidth As Int32 = 0
            With HScroll1
                ' The horizontal scrollbar counts below the graph only when it is visible. The
                ' vertical one is measured on the first visible stack only, and its width is
                ' reserved on the right.
                If .Visible = True Then ControlsBelowGraph += .Height
            End With
            With VScrollArray(intYStackOption)
                If CBool(.Visible) = True Then cWidth = CType(.Width, Int32)
            End With
            For idx = 0 To numYStackMax
                ' Every stack's plot location is zeroed first. Only visible stacks get a real
                ' location at the end, so hidden stacks keep zero.
                m_YStack(idx).SetPlotLocation(0, 0, 0, 0)
            Next
            ' Now, set the height of the plot
            gstrErrLastAction = "Set Graph height"
            Dim fullChartHeight As Int32 = gChartBorderThickness * 2 _
                                    + ControlsAboveGraph + gap + ControlsBelowGraph
            ' Clamped so the plot height computed below is never negative; the plot then gets
            ' zero height.
            If fullChartHeight >= gCCHeight Then
                ' No room for the graph 
                fullChartHeight = gCCHeight
            End If

            If m_YStacking = True Then
                Dim prevIdx As Int32 = 0
                Dim heightPercentage As Single
                Dim cumulutiveHeightPercentage As Single = 0
                For idx = 0 To numYStackMax
                    stackIdx = idx
                    If ArrYStacks(idx) = True Then
                        ' Heights are shares of what is left after borders, controls and gaps.
                        ' The running total is capped at 100: a stack asking for more than
                        ' remains gets only the remainder, and stacks after the total reaches
                        ' 100 get zero height. For example, 400 pixels and stacks of 60, 50
                        ' and 30 percent give 240, 160 and 0.
                        If cumulutiveHeightPercentage >= 100 Then
                            GraphPicture(stackIdx).Height = 0
                        Else
                            heightPercentage = m_YStack(idx).HeightPercentage
                            If heightPercentage > 100 - cumulutiveHeightPercentage Then heightPercentage = 100 - cumulutiveHeightPercentage
                            GraphPicture(stackIdx).Height = CType((heightPercentage * (gCCHeight - fullChartHeight)) / 100, Int32)
                            cumulutiveHeightPercentage = cumulutiveHeightPercentage + heightPercentage
                        End If

                        ' The first visible stack hangs from the space above the graph and the
                        ' last is pinned to the bottom, so pixels lost when rounding the
                        ' percentages end up in the last gap. That gap is then re-measured
                        ' into ArrGapSpacing. A middle stack follows the one before it with
                        ' its planned gap. With a single visible stack, the first branch
                        ' applies.
                        If idx = FirstYStackIndex Then
                            GraphPicture(stackIdx).Top = gChartBorderThickness + ControlsAboveGraph
                        ElseIf idx = LastYStackIndex Then
                            GraphPicture(stackIdx).Top = gCCHeight - (gChartBorderThickness + ControlsBelowGraph) - GraphPicture(stackIdx).Height
                            ArrGapSpacing(idx) = GraphPicture(stackIdx).Top - (GraphPicture(prevIdx).Top + GraphPicture(prevIdx).Height)
                        Else
                            GraphPicture(stackIdx).Top = GraphPicture(prevIdx).Top + GraphPicture(prevIdx).Height + ArrGapSpacing(idx)
                        End If
                        prevIdx = idx
                        ' gScaleHeight and gScaleTop describe the plot's interior inside its
                        ' border.
                        gScaleHeight(idx) = GraphPicture(stackIdx).Height - gPlotBorderThickness * 2
                        gScaleTop(idx) = GraphPicture(stackIdx).Top + gPlotBorderThickness
                    Else
                        GraphPicture(stackIdx).Height = 0
                    End If
                Next
            Else
                stackIdx = 0
                GraphPicture(stackIdx).Top = gChartBorderThickness + ControlsAboveGraph
                GraphPicture(stackIdx).Height = gCCHeight - fullChartHeight
                gScaleHeight(0) = GraphPicture(stackIdx).Height - gPlotBorderThickness * 2
                gScaleTop(0) = GraphPicture(stackIdx).Top + gPlotBorderThickness
            End If

            ' Now, position the y scales based on the gScaleTop and gScaleHeight.
            ' When performing the positioning, the .Top and .Height values for each control,
            ' which are based on gScaleTop and gScaleHeight, are adjusted by the y scale offsets
            ' so that the first and last labels do not run off the screen.

            gstrErrLastAction = "Set y-scale height"
            If m_YStacking = True Then
                Dim stackIndex As Integer
                Dim yScaleIndex As Integer
                Dim maxYScaleIdx As Integer
                For i = 0 To numYStackMax
                    yScaleIndex = ArrYStackYScaleStart(i)
                    If ArrYStacks(i) = True Then
                        maxYScaleIdx = yScaleIndex + m_YStack(i).NumYScales - 1
                        For stackIndex = yScaleIndex To maxYScaleIdx
                            yGridWidth = CType(m_YAxis(stackIndex).Grid.LineWidth, Int32)
                            idx = stackIndex
                            ' The y scale control reaches xScaleOffset above the plot interior
                            ' and xScaleOffset minus xLabelOffset below it. It is shrunk by
                            ' the grid line width, half at each end, so the end labels can
                            ' overhang the plot. For example, gScaleTop 50, gScaleHeight 300,
                            ' offsets 8 and 3 and a 2-pixel grid give Top 43 and Height 311.
                            YScaleNLabel(stackIndex).Top = _
                                (gScaleTop(i) - typYScale(idx).Properties.xScaleOffset + (yGridWidth \ 2))
                            YScaleNLabel(stackIndex).Height = _
                                gScaleHeight(i) + (typYScale(idx).Properties.xScaleOffset * 2 - typYScale(idx).Properties.xLabelOffset) - yGridWidth
                        Next
                    End If
                Next
            Else
                For idx = 0 To numYMax
                    yGridWidth = CType(m_YAxis(idx).Grid.LineWidth, Int32)
                    YScaleNLabel(idx).Top = gScaleTop(0) - typYScale(idx).Properties.xScaleOffset + (yGridWidth \ 2)
                    YScaleNLabel(idx).Height = gScaleHeight(0) + (typYScale(idx).Properties.xScaleOffset * 2 - typYScale(idx).Properties.xLabelOffset) - yGridWidth
                Next
            End If
            For idx = 0 To numYMax
                ' Runs after every y scale's Top and Height are set, and before
                ' CalcYScaleWidth measures the scales for the margins.
                GenerateYScale(idx)
            Next idx

            LegendProfValWidth = 0
            ' Now, determine the width of the chart:

            ' First, take into account any Title on the left or right.
            Dim xLeft As Int32 = 0
            Dim xRight As Int32 = 0
            Dim TitleOnLeftRight As Int32 = 3
            Dim TitleOnRightRight As Int32 = 3 + cWidth

            ' Largest xScaleOffset over all x scales, hidden ones included.
            XScaleLargestOffset = 0
            Dim xScaleOffset As Int32
            For i = 0 To numXMax
                xScaleOffset = typXScale(i).Properties.xScaleOffset
                If XScaleLargestOffset < xScaleOffset Then XScaleLargestOffset = xScaleOffset
            Next
            With m_Title
                If Not .Label = "" Then
                    If .Position = PositionOptions.poLeft Then
                        If .Font.ToString.Equals(cFONT) Then .Font = gDefaultFont
                        TitleOnLeftRight = TitleOnLeftRight + .Font.Height + 3
                    ElseIf .Position = PositionOptions.poRight Then
                        If .Font.ToString.Equals(cFONT) Then .Font = gDefaultFont
                        TitleOnRightRight = TitleOnRightRight + .Font.Height + 3
                    End If
                End If
            End With

            Dim maxLeftLabelWidth(numYStackMax) As Int32
            Dim maxRightLabelWidth(numYStackMax) As Int32
            Dim maxLeftWidth As Int32 = 0
            Dim maxRightWidth As Int32 = 0

            ' Accomodate all the y scales
            Dim yScalesStartIdx As Integer
            Dim yScalesEndIdx As Integer
            Dim YScale As C_YScale
            If m_YStacking = True Then
                For idx = FirstYStackIndex To LastYStackIndex
                    If ArrYStacks(idx) = True Then
                        yScalesStartIdx = ArrYStackYScaleStart(idx)
                        yScalesEndIdx = yScalesStartIdx + m_YStack(idx).NumYScales - 1
                        maxLeftLabelWidth(idx) = 0
                        maxRightLabelWidth(idx) = 0
                        For i = yScalesEndIdx To yScalesStartIdx Step -1
                            YScale = m_YAxis(i).Scale
                            If YScale.Visible = True Then
                                CalcYScaleWidth(i)
                                If YScale.Position = ScalePositionOptions.spLeftOrBottom Then
                                    maxLeftLabelWidth(idx) = maxLeftLabelWidth(idx) + YScaleNLabel(i).Width + 6
                                Else
                                    maxRightLabelWidth(idx) = maxRightLabelWidth(idx) + YScaleNLabel(i).Width + 6
                                End If
                            End If
                            YScale = Nothing
                        Next i
                        '***************************************************************************************************
                        ' There was some extra padding when calculating the maxLeft/RightLabelWidth.  Take it out now.
                        ' If no y scale on a side is visible, then don't subtract the margin.
                        If maxLeftLabelWidth(idx) Then
                            maxLeftLabelWidth(idx) = maxLeftLabelWidth(idx) - 3
                        End If
                        If maxRightLabelWidth(idx) Then
                            maxRightLabelWidth(idx) = maxRightLabelWidth(idx) - 3
                        End If

                        If maxLeftLabelWidth(idx) > maxLeftWidth Then maxLeftWidth = maxLeftLabelWidth(idx)
                        If maxRightLabelWidth(idx) > maxRightWidth Then maxRightWidth = maxRightLabelWidth(idx)
                    End If
                Next idx
            Else
                For idx = numYMax To 0 Step -1
                    YScale = m_YAxis(idx).Scale
                    If YScale.Visible = True Then
                        CalcYScaleWidth(idx)
                        If YScale.Position = ScalePositionOptions.spLeftOrBottom Then
                            maxLeftWidth = maxLeftWidth + YScaleNLabel(idx).Width + 6
                        Else
                            maxRightWidth = maxRightWidth + YScaleNLabel(idx).Width + 6
                        End If
                    End If
                    YScale = Nothing
                Next
                '***************************************************************************************************
                ' There was some extra padding when calculating the maxLeft/RightLabelWidth.  Take it out now.
                If maxLeftWidth Then maxLeftWidth = maxLeftWidth - 3
                If maxRightWidth Then maxRightWidth = maxRightWidth - 3
            End If
            TitleOnLeftRight = TitleOnLeftRight + maxLeftWidth
            TitleOnRightRight = TitleOnRightRight + maxRightWidth

            ' LegendProfValWidth was reset to 0 above, so this is cLEGENDPROFILEPAD on every
            ' layout.
            LegendProfValWidth = LegendProfValWidth + cLEGENDPROFILEPAD
            gstrErrLastAction = "Longest Legend Label"
            ' Now, the longest legend text that is displayed on the y-scale controls must be determined
            ' so that the legend can be sized and positioned correctly.

            ' Longest y scale label -- the legend all normally begin reading under the y scale labels
            ' so the y scale labels are checked before adding the space for the y scale values
            xRight = 0
            If m_Legend.Visible = True Then
                Dim maxYScaleWidth As Int32 = 0
                Dim maxProfileWidth As Int32 = 0
                With m_Legend
                    If .YScaleVisible Then
                        For idx = 0 To numYMax
                            Dim sText As String = m_YAxis(idx).Scale.Label
                            ' A multi-line y scale label is measured as one line, with spaces
                            ' in place of the line breaks.
                            If InStr(sText, vbCrLf) > 0 Then sText = Replace(sText, vbCrLf, " ")
                            maxProfileWidth = CInt(gScaleGraphics.MeasureString(sText, LegendFont).Width)
                            If maxProfileWidth > maxYScaleWidth Then maxYScaleWidth = maxProfileWidth
                        Next
                    End If

                    ' Add the profile value width
                    Dim profValueWidth As Int32 = 0
                    With m_CrossHairs
                        ' Room for the crosshair value is reserved only when crosshairs are
                        ' selected, the y coordinate is shown in the legend and the vertical
                        ' line is visible.
                        If CrosshairsSelect = True And (.YCoordInLegend = True And .VerticalVisible = True) Then
                            profValueWidth = LegendProfValWidth
                        End If
                    End With

                    For idx = 0 To m_NumProfiles - 1
                        With m_Profile(idx)
                            If .Visible And .DisplayInLegend Then
                                ' An entry's width is the label after one space, plus the
                                ' legend image and any crosshair value column.
                                maxProfileWidth = CInt(gScaleGraphics.MeasureString(" " & .Label, LegendFont).Width) + cLEGENDIMAGEWIDTH + profValueWidth
                                If maxProfileWidth > maxYScaleWidth Then maxYScaleWidth = maxProfileWidth
                            End If
                        End With
                    Next idx
                    LegendView.Width = maxYScaleWidth
                    ' Add the legend width to the picture width
                    xRight = 6 + LegendView.Width + LegendScrollbar.Width
                    If .BorderVisible Then xRight = xRight + 3
                    If .Position = RLPositionOptions.rlLeft Then
                        TitleOnLeftRight = TitleOnLeftRight + xRight
                    Else
                        TitleOnRightRight = TitleOnRightRight + xRight
                    End If
                End With
            End If

            ' Now let's take into account the x offsets because they determine the horizontal space
            ' needed at the left and right sides.

            If TitleOnLeftRight > XScaleLargestOffset Then
                xLeft = TitleOnLeftRight + tbLeft
            Else
                xLeft = XScaleLargestOffset + tbLeft
            End If

            If TitleOnRightRight > XScaleLargestOffset Then
                xRight = TitleOnRightRight + tbRight
            Else
                xRight = XScaleLargestOffset + tbRight
            End If

            If m_YStacking = True Then
                gstrErrLastAction = "Y-Stacking - position y-scale controls"
                Dim firstYscaleIdx As Integer
                Dim lastYScaleIdx As Integer
                Dim minRightIdx As Integer
                Dim maxLeftIdx As Integer
                For idx = FirstYStackIndex To LastYStackIndex
                    firstPass = True
                    firstPassRight = True

                    If ArrYStacks(idx) = True Then
                        yScalesStartIdx = ArrYStackYScaleStart(idx)
                        yScalesEndIdx = yScalesStartIdx + m_YStack(idx).NumYScales - 1
                        For i = yScalesEndIdx To yScalesStartIdx Step -1
                            YScale = m_YAxis(i).Scale
                            If YScale.Visible = True Then
                                If YScale.Position = ScalePositionOptions.spLeftOrBottom Then
                                    If firstPass = True Then
                                        firstPass = False
                                        ' Left y scales of a stack start at the plot's left
                                        ' minus that stack's own label width, so each stack's
                                        ' scales end against the plot even when another
                                        ' stack's scales are wider. The highest index is
                                        ' outermost; each later one is placed 6 pixels to the
                                        ' right of the one before.
                                        YScaleNLabel(i).Left = _
                                            gChartBorderThickness + xLeft - maxLeftLabelWidth(idx)
                                    Else
                                        firstYscaleIdx = maxLeftIdx
                                        YScaleNLabel(i).Left = YScaleNLabel(firstYscaleIdx).Left + _
                                        YScaleNLabel(firstYscaleIdx).Width + 6
                                    End If
                                    maxLeftIdx = i
                                Else
                                    lastYScaleIdx = i
                                    If firstPassRight = True Then
                                        firstPassRight = False
                                        ' The outermost right y scale ends at the plot's right
                                        ' edge plus the vertical scrollbar width plus the
                                        ' label width, so right scales sit outside the
                                        ' scrollbar. Each later, lower-index scale is placed 6
                                        ' pixels to its left.
                                        YScaleNLabel(lastYScaleIdx).Left = _
                                            gCCWidth - gChartBorderThickness - xRight + cWidth + maxRightLabelWidth(idx) - YScaleNLabel(lastYScaleIdx).Width
                                    Else
                                        YScaleNLabel(lastYScaleIdx).Left = YScaleNLabel(minRightIdx).Left - _
                                        YScaleNLabel(lastYScaleIdx).Width - 6
                                    End If
                                    minRightIdx = i
                                End If
                            End If
                            YScale = Nothing
                        Next i
                    End If
                Next idx
            Else
                gstrErrLastAction = "Position y-scale controls"
                Dim minRightIdx As Integer
                Dim maxRightIdx As Integer
                Dim maxLeftIdx As Integer
                Dim prevLeftIdx As Integer
                firstPass = True
                firstPassRight = True
                For idx = numYMax To 0 Step -1
                    YScale = m_YAxis(idx).Scale
                    If YScale.Visible = True Then
                        If YScale.Position = ScalePositionOptions.spLeftOrBottom Then
                            If firstPass = True Then
                                firstPass = False
                                YScaleNLabel(idx).Left = gChartBorderThickness + xLeft - maxLeftWidth
                            Else
                                prevLeftIdx = maxLeftIdx
                                YScaleNLabel(idx).Left = YScaleNLabel(prevLeftIdx).Left + YScaleNLabel(prevLeftIdx).Width + 6
                            End If
                            maxLeftIdx = idx
                        Else
                            minRightIdx = idx
                            If firstPassRight = True Then
                                firstPassRight = False
                                YScaleNLabel(minRightIdx).Left = _
                                    gCCWidth - gChartBorderThickness - xRight + cWidth + maxRightWidth - YScaleNLabel(minRightIdx).Width
                            Else
                                YScaleNLabel(minRightIdx).Left = YScaleNLabel(maxRightIdx).Left - YScaleNLabel(minRightIdx).Width - 6
                            End If
                            maxRightIdx = idx
                        End If
                    End If
                    YScale = Nothing
                Next
            End If

            ' Determine the width of the chart -- when the tick isn't drawn on the left side, it seems to 
            ' attempt to start when the x-scale offset starts not at the very left of the whole control.
            ' Therefore, it is assumed the y scale tick runs the entire length of the x scale offset and
            ' the plot is placed so that its left begins when the 
            ' tick starts.  Conversely, the tick on the right side starts where you'd expect it to.
            gstrErrLastAction = "Set Graph width"
            Dim TotWidth As Int32 = gChartBorderThickness * 2 + xLeft + xRight
            ' Clamped so the plot width is never negative.
            If TotWidth >= gCCWidth Then TotWidth = gCCWidth
            idx = intYStackOption
            ' Width and left are computed once on the first visible stack's picture (or
            ' picture 0). They are copied to every visible stack below, so all stacks share
            ' one horizontal extent.
            GraphPicture(idx).Width = gCCWidth - TotWidth
            GraphPicture(idx).Left = gChartBorderThickness + xLeft
            gScaleWidth = GraphPicture(idx).Width - (gPlotBorderThickness * 2)
            gScaleLeft = GraphPicture(idx).Left + gPlotBorderThickness

            Dim startLeft As Int32 = GraphPicture(idx).Left
            Dim startWidth As Int32 = GraphPicture(idx).Width
            Dim startTop As Int32 = GraphPicture(idx).Top
            Dim startHeight As Int32 = GraphPicture(idx).Height

            If m_YStacking = True Then
                For i = 0 To numYStackMax
                    If ArrYStacks(i) = True Then
                        idx = i
                        ' Heights are refreshed from the final pictures; hidden stacks get
                        ' zero.
                        gScaleHeight(idx) = GraphPicture(idx).Height - gPlotBorderThickness * 2
                        GraphPicture(idx).Left = startLeft
                        GraphPicture(idx).Width = startWidth
                        m_YStack(idx).SetPlotLocation(GraphPicture(idx).Left, GraphPicture(idx).Width, GraphPicture(idx).Top, GraphPicture(idx).Height)
                    Else
                        gScaleHeight(i) = 0
                    End If
                Next i
            Else
                m_YStack(0).SetPlotLocation(GraphPicture(0).Left, GraphPicture(0).Width, GraphPicture(0).Top, GraphPicture(0).Height)
            End If

            ' Size the x-scale controls using the same logic as that was used to size
            ' the plot.
            gstrErrLastAction = "Set X Scales width"
            For idx = numXMax To 0 Step -1
                xGridWidth = CType(m_XAxis(idx).Grid.LineWidth, Int32)
                xScaleOffset = typXScale(idx).Properties.xScaleOffset
                ' Same pattern as the y scales: the x scale extends xScaleOffset past each
                ' side of the plot interior, less the grid line width. For example, a plot 400
                ' wide at left 60 with no border, offset 10 and a 1-pixel grid gives Width 419
                ' and Left 50.
                XScaleNLabel(idx).Width = startWidth + xScaleOffset * 2 - (gPlotBorderThickness * 2) - xGridWidth
                XScaleNLabel(idx).Left = startLeft + gPlotBorderThickness - xScaleOffset + (xGridWidth \ 2)
            Next
            ' This function must be placed after the call to the function above, otherwise, the offsets
            ' are incorrect because they are called based on the size of XScaleNLabel.Width.
            For idx = 0 To numXMax
                GenerateXScale(idx)
            Next idx

            gstrErrLastAction = "Position Title"
            ' Position the Title:
            With m_Title
                If .Label <> "" Then
                    Select Case .Position
                        Case PositionOptions.poTop
                            TitleLabel.Top = tbTop + gChartBorderThickness + 3
                            TitleLabel.Height = m_Title.Font.Height
                            ' One pixel is added to the measured width. A title wider than the
                            ' plot starts at the plot's left; otherwise it is centred. For
                            ' example, a 100-pixel title over a plot at 60 that is 400 wide
                            ' starts at 210.
                            TitleLabel.Width = CInt(gScaleGraphics.MeasureString(m_Title.Label, m_Title.Font).Width) + 1

                            ' If the Title is wider than the plot width,
                            ' it starts at the left of the plot
                            If TitleLabel.Width > startWidth Then
                                TitleLabel.Left = startLeft
                            Else
                                TitleLabel.Left = startLeft + startWidth \ 2 - TitleLabel.Width \ 2
                            End If
                        Case PositionOptions.poLeft
                            ' Height is limited to the space available between the borders and toolbars.
                            titleSpaceHeight = gCCHeight - (gChartBorderThickness * 2) - (tbTop + tbBottom)
                            lineTop = gChartBorderThickness + tbTop
                            TitleLabel.Left = tbLeft + gChartBorderThickness + 3
                            TitleLabel.Width = m_Title.Font.Height
                            TitleLabel.Height = CInt(gScaleGraphics.MeasureString(m_Title.Label, m_Title.Font).Width) + 1
                            If TitleLabel.Height > titleSpaceHeight Then
                                TitleLabel.Top = lineTop
                                TitleLabel.Height = titleSpaceHeight
                            Else
                                TitleLabel.Top = CInt(lineTop + titleSpaceHeight / 2 - TitleLabel.Height / 2)
                            End If
                        Case PositionOptions.poRight
                            ' Height is limited to the space available between the borders and toolbars.
                            titleSpaceHeight = gCCHeight - (gChartBorderThickness * 2) - (tbTop + tbBottom)
                            lineTop = gChartBorderThickness + tbTop
                            TitleLabel.Width = m_Title.Font.Height
                            TitleLabel.Left = gCCWidth - (tbRight + gChartBorderThickness + 3) - TitleLabel.Width
                            TitleLabel.Height = CInt(gScaleGraphics.MeasureString(m_Title.Label, m_Title.Font).Width) + 1
                            If TitleLabel.Height > titleSpaceHeight Then
                                TitleLabel.Top = lineTop
                                TitleLabel.Height = titleSpaceHeight
                            Else
                                TitleLabel.Top = CInt(lineTop + titleSpaceHeight / 2 - TitleLabel.Height / 2)
                            End If
                        Case PositionOptions.poBottom
                            TitleLabel.Height = m_Title.Font.Height
                            TitleLabel.Top = gCCHeight - (tbBottom + gChartBorderThickness + 3) - TitleLabel.Height
                            TitleLabel.Width = CInt(gScaleGraphics.MeasureString(m_Title.Label, m_Title.Font).Width) + 1

                            ' If the Title is wider than the plot width,
                            ' it starts at the left of the plot
                            If TitleLabel.Width > startWidth Then
                                TitleLabel.Left = startLeft
                            Else
                                TitleLabel.Left = startLeft + startWidth \ 2 - TitleLabel.Width \ 2
                            End If
                    End Select
                End If
            End With

            gstrErrLastAction = "Position Scrollbars"
            ' Position the scrollbars -- the scrollbars must be placed after the plot is positioned
            ' since their sizes are based on the plot.
            If m_YStacking = True Then
                With HScroll1
                    ' The horizontal scrollbar sits under the last visible stack, and each
                    ' vertical scrollbar matches its stack's top and height at the plot's
                    ' right edge.
                    .Top = GraphPicture(LastYStackIndex).Top + GraphPicture(LastYStackIndex).Height
                    .Left = startLeft
                    .Width = startWidth
                End With
                For i = 0 To numYStackMax
                    With VScrollArray(i)
                        .Top = GraphPicture(i).Top
                        .Left = startLeft + startWidth
                        .Height = GraphPicture(i).Height
                    End With
                Next

                For i = 0 To numYStackMax
                    With m_YStack(i)
                        ' Scrollbar visibility is set only when a stack's visibility differs
                        ' from the last layout, so a change made elsewhere survives until the
                        ' stack itself is shown or hidden.
                        If m_OldYStackVisible(i) <> .Visible Then
                            m_OldYStackVisible(i) = .Visible
                            If .Visible And bVertScrollbarEnabled And m_Scrollbars.VerticalVisible Then
                                VScrollArray(i).Visible = True
                            Else
                                VScrollArray(i).Visible = False
                            End If
                        End If
                    End With
                Next
            Else
                With HScroll1
                    .Top = startTop + startHeight
                    .Left = startLeft
                    .Width = startWidth
                End With
                With VScrollArray(0)
                    .Top = startTop
                    .Left = startLeft + startWidth
                    .Height = startHeight
                End With
            End If

            gstrErrLastAction = "Position Legend"
            ' Position the legend
            Dim Legend As C_Legend = m_Legend
            If Legend.Visible = True Then
                If Legend.Position = RLPositionOptions.rlRight Then
                    ' On the right, the legend follows the plot, the vertical scrollbar and
                    ' the right y scales, 6 pixels apart. On the left, it ends 6 pixels before
                    ' the left y scales.
                    LegendView.Left = startLeft + startWidth + cWidth + maxRightWidth + 6
                    LegendView.Top = startTop
                ElseIf Legend.Position = RLPositionOptions.rlLeft Then
                    LegendView.Left = gChartBorderThickness + xLeft - maxLeftWidth - LegendView.Width - LegendScrollbar.Width - 6
                    LegendView.Top = startTop
                End If
                With LegendScrollbar
                    .Top = LegendView.Top + 1
                    .Left = LegendView.Left + LegendView.Width
                End With
            Else
                ' Only the legend scrollbar is hidden here.
                LegendScrollbar.Visible = False
            End If
            Legend = Nothing
        Catch ex As Exception
            ' gstrErrLastAction names the stage that was running, so the log shows where the
            ' layout failed. gbPrevErrEncountered is set after the first failure.
            m_LogEvent.ErrHandling("PosSizeObjects", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If gbPrevErrEncountered = False Then gbPrevErrEncountered = True
        End Try
    End Sub

End Class
