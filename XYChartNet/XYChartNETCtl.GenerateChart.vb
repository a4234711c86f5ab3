' Composes the chart's picture on a shared bitmap and Graphics object (gBitmap, gGraphics), then
' shows it as the control's BackgroundImage. GenerateChart paints the pieces in a fixed order:
' toolbar, plot, X scales, Y scales, title, border, then the legend if visible. RedrawGridsNPlot
' clears the image and runs the same order. For crosshair select and unselect, it first moves and
' resizes the plot, legend, scroll bars and scale labels by LegendProfValWidth. DisplayTitle,
' DrawChartBorder and DrawToolbar each paint one piece, reusing shared objects (gMyRectangle,
' gMyPen, gMySolidBrush, gMyStringFormat) whose settings carry over between calls. Exceptions are
' logged through m_LogEvent.ErrHandling rather than rethrown, so a failure inside one of those
' three helpers does not stop the remaining steps.
Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D
Imports Microsoft.Win32.Registry
Imports System.Data.OleDb
Imports System.Math
Imports System.Data.Common

Partial Public Class XYChartNETCtl
    Inherits System.Windows.Forms.UserControl



#Region " Private Methods "

    ''' <summary>
    ''' Builds the whole chart image in one pass. Later drawing paints over earlier drawing, so the
    ''' border and legend land on top of the plot and scales. The toolbar comes first because
    ''' DrawPlot uses the GraphPicture coordinates the toolbar layout depends on.
    ''' </summary>
    Private Sub GenerateChart()
        Dim nValidateResult As Integer
        Try
            'Exit sub if the client area is not defined
            If Me.ClientRectangle.Width <= 0 Or Me.ClientRectangle.Height <= 0 Then Exit Sub

            ' gstrErrLastAction names the step in progress, so a logged exception says where it
            ' happened.
            gstrErrLastAction = "Check version"
            bTrialVersion = False
Versions:   Select Case 0
                Case 0  'Registered version
                Case 4  '30 Days Trial
                    bTrialVersion = True
                    'Check for experiation date
                    nValidateResult = ValidateRegKey()
                    If nValidateResult <> 0 Then
                        'Trial expired
                        ClearChartImage()
                        DrawTrialExpiredMsg()
                        GoTo ShowImage
                    End If
            End Select
            ' The same sequence appears in RedrawGridsNPlot, so a change of order here should be
            ' mirrored there.
            DrawToolbar()
            DrawPlot()
            DrawXScale()
            DrawYScale()
            DisplayTitle()
            DrawChartBorder()
            ' The legend is drawn last and only when visible, so it sits above everything else in
            ' the bitmap.
            If m_Legend.Visible Then DisplayLegend(False, Nothing)
ShowImage:
            ' The finished bitmap becomes the control's background, which is how the drawing
            ' reaches the screen.
            Me.BackgroundImage = gBitmap
            Me.ResumeLayout()
        Catch ex As Exception
            ' The flag is passed before it is set, so the logger sees False on the first error and
            ' True on every later one.
            m_LogEvent.ErrHandling("GenerateChart", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            'Catch and log only the first error for the control
            If gbPrevErrEncountered = False Then gbPrevErrEncountered = True
        End Try

    End Sub

    ''' <summary>
    ''' drawOpt picks the layout change. Pan, scroll and zoom options leave the layout untouched and
    ''' only force a refresh. Crosshair select narrows the plot by LegendProfValWidth and widens the
    ''' legend by the same amount; unselect undoes it with opposite signs. The two must therefore be
    ''' called in pairs: two selects in a row shrink the plot by twice the width.
    ''' </summary>
    Private Sub RedrawGridsNPlot(ByVal drawOpt As RedrawGridNPlotOptions)
        'RedrawGridNPlot is called to redraw the parts of the grid and data series affected
        'Note that the toolbar must be drawn before the plots are redrawn because the 
        'GraphPicture(&) size and position is affected and the DrawPlot procedure uses their coordinates
        Dim j As Integer
        Dim bRedraw As Boolean
        Dim nYStackBaseIndex As Integer
        Dim nRightSide As Integer
        Dim i As Integer
        Dim nValidateResult As Integer
        Try
            gstrErrLastAction = ""
            bRedraw = False
            ' Layout is suspended while controls are moved, and resumed after the new image is
            ' assigned.
            Me.SuspendLayout()
            ' The image is cleared first so the redraw does not paint over the previous chart.
            ClearChartImage()
Versions:   Select Case 0
                Case 0  'Registered version
                Case 4  '30 Days Trial
                    'Check for experiation date
                    nValidateResult = ValidateRegKey()
                    If nValidateResult <> 0 Then
                        'Trial expired
                        DrawTrialExpiredMsg()
                        GoTo ShowImage
                    End If
            End Select

            ' With Y stacking, the layout change is applied to the first stacked GraphPicture only
            ' and copied to the other stacks after the Select block; without stacking,
            ' GraphPicture(0) is the plot.
            nYStackBaseIndex = 0
            If m_YStacking = True Then
                nYStackBaseIndex = FirstYStackIndex
            End If

            Select Case drawOpt
                ' These options need no control movement; they fall through to bRedraw = True
                ' further down.
                Case RedrawGridNPlotOptions.optPan, _
                        RedrawGridNPlotOptions.optVScroll, _
                        RedrawGridNPlotOptions.optHScroll, _
                        RedrawGridNPlotOptions.optZoomIn, _
                        RedrawGridNPlotOptions.optZoomOutAll

                ' Shrinking the plot and growing the legend by the same LegendProfValWidth keeps
                ' the total width unchanged, giving the legend room for profile values.
                Case RedrawGridNPlotOptions.optCrossHairsSelect
                    gstrErrLastAction = "optCrossHairsSelect"
                    'Shrink the Plot Width
                    GraphPicture(nYStackBaseIndex).Width = GraphPicture(nYStackBaseIndex).Width - LegendProfValWidth
                    ' The scale width is the plot's inner width, excluding the border on both
                    ' sides. Example: width 500, LegendProfValWidth 60, border 2 gives a plot
                    ' width of 440 and gScaleWidth 436.
                    gScaleWidth = GraphPicture(nYStackBaseIndex).Width - gPlotBorderThickness * 2
                    LegendView.Width = LegendView.Width + LegendProfValWidth
                    ' The horizontal scroll bar is kept exactly as wide as the plot.
                    HScroll1.Width = GraphPicture(nYStackBaseIndex).Width
                    'Shink scale and label widths
                    For j = m_NumXScales - 1 To 0 Step -1
                        XScaleNLabel(j).Width = XScaleNLabel(j).Width - LegendProfValWidth
                    Next j
                    'Change scale and label alignment
                    For j = 0 To m_NumXScales - 1
                        GenerateXScale(j)
                    Next j
                    ' With the legend on the right, the legend's left edge moves left by the width
                    ' it gained, so its right edge stays put. Right-hand Y scales follow it, and
                    ' the plot keeps its left edge. Example: plot left 100, width 440 gives a
                    ' right side of 540, where the vertical scroll bars are placed.
                    If m_Legend.Position = RLPositionOptions.rlRight Then
                        LegendView.Left = LegendView.Left - LegendProfValWidth
                        For j = m_NumYScales - 1 To 0 Step -1
                            If m_YAxis(j).Scale.Position = ScalePositionOptions.spRightOrTop Then _
                                YScaleNLabel(j).Left = YScaleNLabel(j).Left - LegendProfValWidth
                        Next j
                        nRightSide = GraphPicture(nYStackBaseIndex).Left + GraphPicture(nYStackBaseIndex).Width
                        If m_YStacking = True Then
                            For j = 0 To m_NumYStacks - 1
                                ' Each stack has its own vertical scroll bar, and all are lined up
                                ' against the plot's new right edge.
                                VScrollArray.Item(j).Left = nRightSide
                            Next
                        Else
                            VScrollArray.Item(0).Left = nRightSide
                        End If

                    Else
                        ' With the legend on the left, the legend grows to the right, so left-hand
                        ' Y scales, the plot, gScaleLeft, the horizontal scroll bar and the X
                        ' scales all shift right by LegendProfValWidth. Example: left 100, width
                        ' 500 becomes left 160, width 440, so the right side stays at 600.
                        For j = m_NumYScales - 1 To 0 Step -1
                            If m_YAxis(j).Scale.Position = ScalePositionOptions.spLeftOrBottom Then
                                YScaleNLabel(j).Left = YScaleNLabel(j).Left + LegendProfValWidth
                            End If
                        Next j
                        GraphPicture(nYStackBaseIndex).Left = GraphPicture(nYStackBaseIndex).Left + LegendProfValWidth
                        gScaleLeft = gScaleLeft + LegendProfValWidth
                        HScroll1.Left = GraphPicture(nYStackBaseIndex).Left
                        nRightSide = GraphPicture(nYStackBaseIndex).Left + GraphPicture(nYStackBaseIndex).Width
                        If m_YStacking = True Then
                            For j = 0 To m_NumYStacks - 1
                                VScrollArray.Item(j).Left = nRightSide
                            Next j
                        Else
                            VScrollArray.Item(0).Left = nRightSide
                        End If

                        For j = m_NumXScales - 1 To 0 Step -1
                            XScaleNLabel(j).Left = XScaleNLabel(j).Left + LegendProfValWidth
                        Next j
                    End If


                ' Mirror of the select case: every width and left offset changed there is changed
                ' back by the same LegendProfValWidth, and the X scales are regenerated for the
                ' restored width.
                Case RedrawGridNPlotOptions.optCrossHairsUnSelect
                    gstrErrLastAction = "optCrossHairsUnSelect"
                    GraphPicture(nYStackBaseIndex).Width = GraphPicture(nYStackBaseIndex).Width + LegendProfValWidth
                    gScaleWidth = GraphPicture(nYStackBaseIndex).Width - gPlotBorderThickness * 2
                    LegendView.Width = LegendView.Width - LegendProfValWidth
                    HScroll1.Width = GraphPicture(nYStackBaseIndex).Width
                    For j = m_NumXScales - 1 To 0 Step -1
                        XScaleNLabel(j).Width = XScaleNLabel(j).Width + LegendProfValWidth
                    Next j
                    For j = 0 To m_NumXScales - 1
                        GenerateXScale(j)
                    Next j
                    ' With the legend on the right, it moves back right and right-hand Y scales
                    ' follow. The plot's left stays fixed, so its right side and the scroll bars
                    ' move right by LegendProfValWidth.
                    If m_Legend.Position = RLPositionOptions.rlRight Then
                        LegendView.Left = LegendView.Left + LegendProfValWidth
                        For j = m_NumYScales - 1 To 0 Step -1
                            If m_YAxis(j).Scale.Position = ScalePositionOptions.spRightOrTop Then YScaleNLabel(j).Left = YScaleNLabel(j).Left + LegendProfValWidth
                        Next j
                        nRightSide = GraphPicture(nYStackBaseIndex).Left + GraphPicture(nYStackBaseIndex).Width
                        If m_YStacking = True Then
                            For j = 0 To m_NumYStacks - 1
                                VScrollArray.Item(j).Left = nRightSide
                            Next j
                        Else
                            VScrollArray.Item(0).Left = nRightSide
                        End If

                    Else
                        ' With the legend on the left, the left-hand Y scales, plot, gScaleLeft,
                        ' horizontal scroll bar and X scales all move back left by
                        ' LegendProfValWidth.
                        For j = m_NumYScales - 1 To 0 Step -1
                            If m_YAxis(j).Scale.Position = ScalePositionOptions.spLeftOrBottom Then YScaleNLabel(j).Left = YScaleNLabel(j).Left - LegendProfValWidth
                        Next j
                        GraphPicture(nYStackBaseIndex).Left = GraphPicture(nYStackBaseIndex).Left - LegendProfValWidth
                        gScaleLeft = gScaleLeft - LegendProfValWidth
                        HScroll1.Left = GraphPicture(nYStackBaseIndex).Left
                        nRightSide = GraphPicture(nYStackBaseIndex).Left + GraphPicture(nYStackBaseIndex).Width
                        If m_YStacking = True Then
                            For j = 0 To m_NumYStacks - 1
                                VScrollArray.Item(j).Left = nRightSide
                            Next j
                        Else
                            VScrollArray.Item(0).Left = nRightSide
                        End If
                        For j = m_NumXScales - 1 To 0 Step -1
                            XScaleNLabel(j).Left = XScaleNLabel(j).Left - LegendProfValWidth
                        Next j
                    End If
            End Select
            ' After a crosshair layout change, the new plot bounds must be passed to the Y stack
            ' objects so their drawing matches the resized GraphPicture.
            If drawOpt = RedrawGridNPlotOptions.optCrossHairsSelect Or drawOpt = RedrawGridNPlotOptions.optCrossHairsUnSelect Then
                If m_YStacking = True Then
                    'Set all the Stacks equal to the left and width of the first
                    'Stacked Y Axis
                    For j = FirstYStackIndex + 1 To LastYStackIndex
                        ' Copies left and width from the first stacked picture to stacks
                        ' FirstYStackIndex + 1 through LastYStackIndex; tops and heights are left
                        ' alone.
                        GraphPicture(j).Left = GraphPicture(FirstYStackIndex).Left
                        GraphPicture(j).Width = GraphPicture(FirstYStackIndex).Width
                    Next j
                    For i = 0 To m_NumYStacks - 1
                        ' Only stacks flagged in ArrYStacks receive the new plot location through
                        ' SetPlotLocation, using GraphPicture(i) for stack i.
                        If ArrYStacks(i) = True Then
                            With GraphPicture(i)
                                m_YStack(i).SetPlotLocation(.Left, .Width, .Top, .Height)
                            End With
                        End If
                    Next i
                Else
                    With GraphPicture(0)
                        m_YStack(0).SetPlotLocation(.Left, .Width, .Top, .Height)
                    End With
                End If

            Else
                ' Every option other than crosshair select or unselect sets bRedraw, which causes
                ' the MyBase.Refresh call after layout resumes.
                bRedraw = True
            End If
            ' Same drawing order as GenerateChart; the toolbar still comes first, because the plot
            ' drawing relies on the GraphPicture positions already set.
            DrawToolbar()
            DrawPlot()
            DrawXScale()
            DrawYScale()
            DisplayTitle()
            DrawChartBorder()
            If m_Legend.Visible Then DisplayLegend(False, Nothing)
ShowImage:
            Me.BackgroundImage = gBitmap
            Me.ResumeLayout()
            ' The refresh runs only for the pan, scroll and zoom options; crosshair changes rely
            ' on the new background image alone.
            If bRedraw = True Then
                'Fix Winforms bug
                MyBase.Refresh()
            End If
        Catch ex As Exception
            ' Errors are logged under this method's name with whatever step gstrErrLastAction last
            ' named; an empty string means the failure came before any crosshair step.
            m_LogEvent.ErrHandling("RedrawGridsNPlot", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            'Catch and log only the first error for the control
            If gbPrevErrEncountered = False Then gbPrevErrEncountered = True
        End Try

    End Sub


    ''' <summary>
    ''' Draws the title text into the TitleLabel area of the shared bitmap. An empty label draws
    ''' nothing. For left or right positions the text is rotated to read bottom to top.
    ''' </summary>
    Private Sub DisplayTitle()
        Dim nXLoc As Integer = 0
        Dim nYLoc As Integer = 0
        Dim nWidth As Integer = 0
        Dim nHeight As Integer = 0
        Dim bNeedRotation As Boolean = False

        Try
            With m_Title
                If .Label = "" Then Exit Sub
                gstrErrLastAction = "Set area"
                Select Case .Position
                    ' For top and bottom titles, the drawing rectangle is simply the TitleLabel
                    ' bounds.
                    Case PositionOptions.poTop, PositionOptions.poBottom
                        nXLoc = TitleLabel.Left
                        nYLoc = TitleLabel.Top
                        nWidth = TitleLabel.Width
                        nHeight = TitleLabel.Height
                    ' For side titles, the origin moves to TitleLabel's bottom-left corner and the
                    ' axes are turned -90 degrees, so the rectangle starts at (0,0) with width and
                    ' height swapped. Example: Left 5, Top 40, Width 20, Height 300 gives origin
                    ' (5,340) and a 300 by 20 box. On screen this covers x 5 to 25 and y 40 to
                    ' 340, with text running upward.
                    Case PositionOptions.poLeft, PositionOptions.poRight
                        nXLoc = 0
                        nYLoc = 0
                        nWidth = TitleLabel.Height
                        nHeight = TitleLabel.Width
                        'Locate the origin and rotate the coordinate system
                        gGraphics.TranslateTransform(TitleLabel.Left, TitleLabel.Top + TitleLabel.Height)
                        gGraphics.RotateTransform(-90)
                        bNeedRotation = True
                End Select
                gMyRectangle.X = nXLoc
                gMyRectangle.Y = nYLoc
                gMyRectangle.Width = nWidth
                gMyRectangle.Height = nHeight
                ' Text is centred along the title's length and set against the near edge. For a
                ' rotated title, the near edge is the label's left side on screen.
                With gMyStringFormat
                    .Alignment = StringAlignment.Center
                    .LineAlignment = StringAlignment.Near
                End With

                gstrErrLastAction = "Draw title"
                ' Circular and rectangular orientations have no LinearGradientMode, so they fall
                ' back to Horizontal. Any other Orientation value is assigned straight into
                ' LinearGradientMode, which relies on the two enums sharing numeric values, since
                ' Option Strict Off allows the implicit conversion.
                If .Gradient.GradientOption = GradientOptions.goCustom Then
                    Dim LGmode As LinearGradientMode
                    Dim myLGBrush As LinearGradientBrush
                    With .Gradient
                        If .Orientation = OrientationOptions.ooCircular Or .Orientation = OrientationOptions.ooRectangular Then
                            'Use default value for Circular and Rectangular Patterns
                            LGmode = LinearGradientMode.Horizontal
                        Else
                            LGmode = .Orientation
                        End If
                        ' The brush is built from the title rectangle so the gradient spans
                        ' exactly the text area. It is created for this call and disposed after
                        ' drawing, unlike the shared solid brush.
                        myLGBrush = New LinearGradientBrush(gMyRectangle, .StartColor, .EndColor, LGmode)
                    End With
                    gGraphics.DrawString(.Label, .Font, myLGBrush, gMyRectangle, gMyStringFormat)
                    myLGBrush.Dispose()
                Else
                    gMySolidBrush.Color = .Color
                    gGraphics.DrawString(.Label, .Font, gMySolidBrush, gMyRectangle, gMyStringFormat)
                End If
                'Remove rotation
                If bNeedRotation Then
                    gGraphics.ResetTransform()
                End If
            End With
        Catch ex As Exception
            m_LogEvent.ErrHandling("DisplayTitle", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            'Catch and log only the first error for the control
            If gbPrevErrEncountered = False Then gbPrevErrEncountered = True
        End Try

    End Sub

    ''' <summary>
    ''' Draws a rectangle around the chart area left after the toolbar, only when the border's
    ''' LineOption is custom. Pen colour, width and dash style are written into the shared gMyPen,
    ''' so they remain set for the next code that uses that pen.
    ''' </summary>
    Private Sub DrawChartBorder()
        Dim nXLoc As Integer = 0
        Dim nYLoc As Integer = 0
        Dim nWidth As Integer = 0
        Dim nHeight As Integer = 0
        Dim nToolbarHeight As Integer
        Dim nToolbarTop As Integer
        Dim nToolbarLeft As Integer
        Dim nToolbarWidth As Integer

        Try
            With m_Border
                If .LineOption = LineOptions.loCustom Then
                    gMyPen.Color = .LineColor
                    gMyPen.Width = .LineWidth

                    gstrErrLastAction = "DashStyle"
                    ' A LineStyle outside these five cases leaves gMyPen with whatever dash style
                    ' it already had.
                    Select Case .LineStyle
                        Case StyleOptions.soSolid
                            gMyPen.DashStyle = DashStyle.Solid
                        Case StyleOptions.soDash
                            gMyPen.DashStyle = DashStyle.Dash
                        Case StyleOptions.soDot
                            gMyPen.DashStyle = DashStyle.Dot
                        Case StyleOptions.soDashDot
                            gMyPen.DashStyle = DashStyle.DashDot
                        Case StyleOptions.soDashDotDot
                            gMyPen.DashStyle = DashStyle.DashDotDot
                    End Select

                    gstrErrLastAction = "Create rectangle"
                    'The toolbar can be visible or invisible
                    nToolbarTop = 0
                    ' Each dock position sets an offset (left or top) and a size (width or height)
                    ' to cut out of the border rectangle. An invisible toolbar leaves all four at
                    ' zero, so the border spans the whole control.
                    With m_Toolbar
                        If .Visible Then
                            Select Case .Dock
                                Case PositionOptions.poTop
                                    nToolbarTop = .Height
                                    nToolbarHeight = nToolbarTop
                                    Exit Select
                                Case PositionOptions.poLeft
                                    nToolbarLeft = .Width
                                    nToolbarWidth = nToolbarLeft
                                    Exit Select
                                Case PositionOptions.poRight
                                    nToolbarLeft = 0
                                    nToolbarWidth = .Width
                                    Exit Select
                                Case PositionOptions.poBottom
                                    nToolbarTop = 0
                                    nToolbarHeight = .Height
                                    Exit Select
                            End Select
                        End If
                    End With
                    ' A pen stroke is centred on the rectangle edge, so the rectangle is inset by
                    ' half the line width to keep the full stroke inside the bitmap; integer
                    ' division rounds odd widths down (3 gives 1). Example: gCCWidth 400,
                    ' gCCHeight 300, width 4, top toolbar 30 gives X 2, Y 32, width 396, height
                    ' 266. The outer stroke edges then reach 400 and 300.
                    nXLoc = nToolbarLeft + .LineWidth \ 2
                    nYLoc = nToolbarTop + .LineWidth \ 2
                    nWidth = gCCWidth - .LineWidth - nToolbarWidth
                    nHeight = gCCHeight - .LineWidth - nToolbarHeight
                    gMyRectangle.X = nXLoc
                    gMyRectangle.Y = nYLoc
                    gMyRectangle.Width = nWidth
                    gMyRectangle.Height = nHeight

                    gstrErrLastAction = "Draw border"
                    gGraphics.DrawRectangle(gMyPen, gMyRectangle)
                End If
            End With
        Catch ex As Exception
            m_LogEvent.ErrHandling("DrawChartBorder", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            'Catch and log only the first error for the control
            If gbPrevErrEncountered = False Then gbPrevErrEncountered = True
        End Try

    End Sub


    ''' <summary>
    ''' Fills the toolbar area with its BackColor, then draws each visible button image in a fixed
    ''' order. Each visible button moves the next one along by a button width when docked top or
    ''' bottom, or by a button height when docked left or right. Pressed buttons are offset one
    ''' pixel and framed with dark top and left lines and light bottom and right lines, which gives
    ''' a sunken look.
    ''' </summary>
    Private Sub DrawToolbar()
        Dim clrLighter As Color
        Dim clrDarker As Color
        Dim nButtonTop As Integer
        Dim nButtonLeft As Integer
        Dim nBtnTopIncrement As Integer
        Dim nBtnLeftIncrement As Integer
        Dim lngColor As Integer
        Dim r As Integer
        Dim g As Integer
        Dim b As Integer

        Try
            With m_Toolbar
                If .Visible Then
                    ' ToOle packs the colour as red in the low byte, green in the next and blue in
                    ' the third. Each part is masked out and divided down. The masked values are
                    ' exact multiples, so the Double division converts back to Integer exactly.
                    ' Example: RGB(230,240,250) gives r 230, g 240, b 250.
                    lngColor = ColorTranslator.ToOle(.BackColor)
                    r = lngColor And 255L
                    g = (lngColor And 65280L) / 256
                    b = (lngColor And 16711680) / 65536
                    ' A background with all three channels at 225 or above is near white, so the
                    ' frame uses LightGray and Black for contrast; darker backgrounds get White
                    ' and DarkGray.
                    If r >= 225 And g >= 225 And b >= 225 Then
                        'Define colors for 3 D layout
                        clrLighter = Color.LightGray
                        clrDarker = Color.Black
                    Else
                        'Define colors for 3 D layout
                        clrLighter = Color.White
                        clrDarker = Color.DarkGray
                    End If

                    gMyRectangle.X = .Left
                    gMyRectangle.Y = .Top
                    gMyRectangle.Width = .Width
                    gMyRectangle.Height = .Height
                    gMySolidBrush.Color = .BackColor
                    gGraphics.FillRectangle(gMySolidBrush, gMyRectangle)

                    'The following are references to the left and top side of the first button
                    nButtonLeft = .Left + TOOLBAR_BUTTON_PAD 'Refer to first button
                    nButtonTop = .Top + TOOLBAR_BUTTON_PAD

                    'Note that nBtnLeftIncrement and nBtnTopIncrement set the next button after adding an image
                    Select Case .Dock
                        ' Horizontal docks advance buttons left to right; vertical docks stack
                        ' them top to bottom. Any other Dock value leaves both steps at zero, so
                        ' every button would be drawn in the same place.
                        Case PositionOptions.poTop, PositionOptions.poBottom
                            nBtnTopIncrement = 0
                            nBtnLeftIncrement = TOOLBAR_BUTTON_WIDTH
                        Case PositionOptions.poLeft, PositionOptions.poRight
                            nBtnTopIncrement = TOOLBAR_BUTTON_HEIGHT
                            nBtnLeftIncrement = 0
                    End Select

                    'Add images
                    With .Buttons
                        'Crosshair Button
                        If .CrosshairsVisible Then
                            'Check to see if the Crosshairs button is pressed
                            If .CrosshairsPressed Then
                                'Display a frame around the crosshair button
                                gGraphics.DrawImage(gCrosshairs, nButtonLeft + 1, nButtonTop + 1)
                                'Dim the Crosshairs button
                                With gMyPen
                                    ' The pen is set fully here because earlier drawing may have
                                    ' left it with another colour, width or dash style. Width 2
                                    ' gives the frame a visible bevel.
                                    .Color = clrDarker
                                    .Width = 2
                                    .DashStyle = DashStyle.Solid
                                End With
                                ' Left and top frame lines use the darker colour, and bottom and
                                ' right use the lighter one, drawn one pixel inside the cell's top
                                ' and bottom.
                                gGraphics.DrawLine(gMyPen, nButtonLeft - TOOLBAR_BUTTON_PAD, nButtonTop - TOOLBAR_BUTTON_PAD + 1, nButtonLeft - TOOLBAR_BUTTON_PAD, nButtonTop + TOOLBAR_BUTTON_HEIGHT - TOOLBAR_BUTTON_PAD - 1)
                                gGraphics.DrawLine(gMyPen, nButtonLeft - TOOLBAR_BUTTON_PAD, nButtonTop - TOOLBAR_BUTTON_PAD + 1, nButtonLeft + TOOLBAR_BUTTON_WIDTH - TOOLBAR_BUTTON_PAD, nButtonTop - TOOLBAR_BUTTON_PAD + 1)
                                gMyPen.Color = clrLighter
                                gGraphics.DrawLine(gMyPen, nButtonLeft - TOOLBAR_BUTTON_PAD, nButtonTop + TOOLBAR_BUTTON_HEIGHT - TOOLBAR_BUTTON_PAD - 1, nButtonLeft + TOOLBAR_BUTTON_WIDTH - TOOLBAR_BUTTON_PAD, nButtonTop + TOOLBAR_BUTTON_HEIGHT - TOOLBAR_BUTTON_PAD - 1)
                                gGraphics.DrawLine(gMyPen, nButtonLeft + TOOLBAR_BUTTON_WIDTH - TOOLBAR_BUTTON_PAD, nButtonTop - TOOLBAR_BUTTON_PAD + 1, nButtonLeft + TOOLBAR_BUTTON_WIDTH - TOOLBAR_BUTTON_PAD, nButtonTop + TOOLBAR_BUTTON_HEIGHT - TOOLBAR_BUTTON_PAD - 1)

                            Else
                                gGraphics.DrawImage(gCrosshairs, nButtonLeft, nButtonTop)
                            End If
                            'Increment to the top and left of the next button
                            nButtonLeft += nBtnLeftIncrement
                            nButtonTop += nBtnTopIncrement
                        End If

                        'Zoom Button
                        If .ZoomVisible Then
                            'Check to see if the Zoom button is pressed
                            If .ZoomInOutPressed Then
                                'Display a frame around the zoom button
                                gGraphics.DrawImage(gZoom, nButtonLeft + 1, nButtonTop + 1)

                                'Dim the Zoom button
                                With gMyPen
                                    .Color = clrDarker
                                    .Width = 2
                                    .DashStyle = DashStyle.Solid
                                End With
                                gGraphics.DrawLine(gMyPen, nButtonLeft - TOOLBAR_BUTTON_PAD, nButtonTop - TOOLBAR_BUTTON_PAD + 1, nButtonLeft - TOOLBAR_BUTTON_PAD, nButtonTop + TOOLBAR_BUTTON_HEIGHT - TOOLBAR_BUTTON_PAD - 1)
                                gGraphics.DrawLine(gMyPen, nButtonLeft - TOOLBAR_BUTTON_PAD, nButtonTop - TOOLBAR_BUTTON_PAD + 1, nButtonLeft + TOOLBAR_BUTTON_WIDTH - TOOLBAR_BUTTON_PAD, nButtonTop - TOOLBAR_BUTTON_PAD + 1)
                                gMyPen.Color = clrLighter
                                gGraphics.DrawLine(gMyPen, nButtonLeft - TOOLBAR_BUTTON_PAD, nButtonTop + TOOLBAR_BUTTON_HEIGHT - TOOLBAR_BUTTON_PAD - 1, nButtonLeft + TOOLBAR_BUTTON_WIDTH - TOOLBAR_BUTTON_PAD, nButtonTop + TOOLBAR_BUTTON_HEIGHT - TOOLBAR_BUTTON_PAD - 1)
                                gGraphics.DrawLine(gMyPen, nButtonLeft + TOOLBAR_BUTTON_WIDTH - TOOLBAR_BUTTON_PAD, nButtonTop - TOOLBAR_BUTTON_PAD + 1, nButtonLeft + TOOLBAR_BUTTON_WIDTH - TOOLBAR_BUTTON_PAD, nButtonTop + TOOLBAR_BUTTON_HEIGHT - TOOLBAR_BUTTON_PAD - 1)

                            Else
                                gGraphics.DrawImage(gZoom, nButtonLeft, nButtonTop)
                            End If
                            'Increment to the top and left of the next button
                            nButtonLeft += nBtnLeftIncrement
                            ' The zoom-out-all button shares ZoomVisible with the zoom button, so
                            ' both appear or disappear together and each takes its own slot.
                            nButtonTop += nBtnTopIncrement

                            'Zoom Out All Button
                            'Check to see if the ZoomOutAll button is pressed
                            If .ZoomOutAllPressed Then
                                'Display a frame around the zoom out all button
                                gGraphics.DrawImage(gZoomOutAll, nButtonLeft + 1, nButtonTop + 1)
                                'Dim the Zoom All Out button
                                With gMyPen
                                    .Color = clrDarker
                                    .Width = 2
                                    .DashStyle = DashStyle.Solid
                                End With
                                gGraphics.DrawLine(gMyPen, nButtonLeft - TOOLBAR_BUTTON_PAD, nButtonTop - TOOLBAR_BUTTON_PAD + 1, nButtonLeft - TOOLBAR_BUTTON_PAD, nButtonTop + TOOLBAR_BUTTON_HEIGHT - TOOLBAR_BUTTON_PAD - 1)
                                gGraphics.DrawLine(gMyPen, nButtonLeft - TOOLBAR_BUTTON_PAD, nButtonTop - TOOLBAR_BUTTON_PAD + 1, nButtonLeft + TOOLBAR_BUTTON_WIDTH - TOOLBAR_BUTTON_PAD, nButtonTop - TOOLBAR_BUTTON_PAD + 1)
                                gMyPen.Color = clrLighter
                                gGraphics.DrawLine(gMyPen, nButtonLeft - TOOLBAR_BUTTON_PAD, nButtonTop + TOOLBAR_BUTTON_HEIGHT - TOOLBAR_BUTTON_PAD - 1, nButtonLeft + TOOLBAR_BUTTON_WIDTH - TOOLBAR_BUTTON_PAD, nButtonTop + TOOLBAR_BUTTON_HEIGHT - TOOLBAR_BUTTON_PAD - 1)
                                gGraphics.DrawLine(gMyPen, nButtonLeft + TOOLBAR_BUTTON_WIDTH - TOOLBAR_BUTTON_PAD, nButtonTop - TOOLBAR_BUTTON_PAD + 1, nButtonLeft + TOOLBAR_BUTTON_WIDTH - TOOLBAR_BUTTON_PAD, nButtonTop + TOOLBAR_BUTTON_HEIGHT - TOOLBAR_BUTTON_PAD - 1)

                            Else
                                gGraphics.DrawImage(gZoomOutAll, nButtonLeft, nButtonTop)
                            End If
                            'Increment to the top and left of the next button
                            nButtonLeft += nBtnLeftIncrement
                            nButtonTop += nBtnTopIncrement
                        End If


                        'Display Pan Button
                        If .PanVisible Then
                            'Check to see if the Pan button is enabled
                            If .PanEnabled Then
                                'Check to see if the Pan button is pressed
                                If .PanPressed Then
                                    'Display a frame around the pan button
                                    gGraphics.DrawImage(gPan, nButtonLeft + 1, nButtonTop + 1)
                                    'Dim the Pan button
                                    With gMyPen
                                        .Color = clrDarker
                                        .Width = 2
                                        .DashStyle = DashStyle.Solid
                                    End With
                                    gGraphics.DrawLine(gMyPen, nButtonLeft - TOOLBAR_BUTTON_PAD, nButtonTop - TOOLBAR_BUTTON_PAD + 1, nButtonLeft - TOOLBAR_BUTTON_PAD, nButtonTop + TOOLBAR_BUTTON_HEIGHT - TOOLBAR_BUTTON_PAD - 1)
                                    gGraphics.DrawLine(gMyPen, nButtonLeft - TOOLBAR_BUTTON_PAD, nButtonTop - TOOLBAR_BUTTON_PAD + 1, nButtonLeft + TOOLBAR_BUTTON_WIDTH - TOOLBAR_BUTTON_PAD, nButtonTop - TOOLBAR_BUTTON_PAD + 1)
                                    gMyPen.Color = clrLighter
                                    gGraphics.DrawLine(gMyPen, nButtonLeft - TOOLBAR_BUTTON_PAD, nButtonTop + TOOLBAR_BUTTON_HEIGHT - TOOLBAR_BUTTON_PAD - 1, nButtonLeft + TOOLBAR_BUTTON_WIDTH - TOOLBAR_BUTTON_PAD, nButtonTop + TOOLBAR_BUTTON_HEIGHT - TOOLBAR_BUTTON_PAD - 1)
                                    gGraphics.DrawLine(gMyPen, nButtonLeft + TOOLBAR_BUTTON_WIDTH - TOOLBAR_BUTTON_PAD, nButtonTop - TOOLBAR_BUTTON_PAD + 1, nButtonLeft + TOOLBAR_BUTTON_WIDTH - TOOLBAR_BUTTON_PAD, nButtonTop + TOOLBAR_BUTTON_HEIGHT - TOOLBAR_BUTTON_PAD - 1)
                                Else
                                    ' A pan button that is visible but not enabled still takes a
                                    ' slot and shows the disabled image, never a pressed frame.
                                    gGraphics.DrawImage(gPan, nButtonLeft, nButtonTop)
                                End If
                            Else
                                'Display disabled image
                                gGraphics.DrawImage(gPanDisabled, nButtonLeft, nButtonTop)
                            End If
                            'Increment to the top and left of the next button
                            nButtonLeft += nBtnLeftIncrement
                            nButtonTop += nBtnTopIncrement
                        End If


                        'Display Save Image Button
                        If .SaveImageVisible Then
                            ' Save image, export data, page setup, print preview and print have no
                            ' pressed state; each visible one draws its image and takes the next
                            ' slot.
                            gGraphics.DrawImage(gSaveImage, nButtonLeft, nButtonTop)
                            'Increment to the top and left of the next button
                            nButtonLeft += nBtnLeftIncrement
                            nButtonTop += nBtnTopIncrement
                        End If

                        'Display Export Data Button
                        If .ExportDataVisible Then
                            gGraphics.DrawImage(gExportData, nButtonLeft, nButtonTop)
                            'Increment to the top and left of the next button
                            nButtonLeft += nBtnLeftIncrement
                            nButtonTop += nBtnTopIncrement
                        End If


                        'Display Page Setup Button
                        If .PageSetupVisible Then
                            gGraphics.DrawImage(gPageSetup, nButtonLeft, nButtonTop)
                            'Increment to the top and left of the next button
                            nButtonLeft += nBtnLeftIncrement
                            nButtonTop += nBtnTopIncrement
                        End If

                        'Display Print Preview Button
                        If .PrintPreviewVisible Then
                            gGraphics.DrawImage(gPrintPreview, nButtonLeft, nButtonTop)
                            'Increment to the top and left of the next button
                            nButtonLeft += nBtnLeftIncrement
                            nButtonTop += nBtnTopIncrement
                        End If

                        'Display Print Button
                        If .PrintVisible Then
                            gGraphics.DrawImage(gPrintChart, nButtonLeft, nButtonTop)
                            'Increment to the top and left of the next button
                            nButtonLeft += nBtnLeftIncrement
                            nButtonTop += nBtnTopIncrement
                        End If
                    End With
                End If
            End With
        Catch ex As Exception
            ' Unlike the other helpers, this method never sets gstrErrLastAction, so a logged
            ' error carries whatever step an earlier method left there.
            m_LogEvent.ErrHandling("DrawToolbar", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            'Catch and log only the first error for the control
            If gbPrevErrEncountered = False Then gbPrevErrEncountered = True
        End Try

    End Sub

#End Region

End Class
