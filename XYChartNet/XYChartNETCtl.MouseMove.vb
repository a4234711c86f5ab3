' Handles mouse and keyboard input over the chart control, prints the chart image, reads and
' writes trial time stamps in the registry, and copies X axis settings into the internal X scale
' records. On each mouse move the pointer is tested against the plot area, the Y scales, the X
' scales, the legend and the toolbar, in that order. The resulting flags then pick the cursor,
' update the crosshairs, compute plot and scale pans, raise the area events and size the zoom
' rectangle. The pan and zoom start state (PanStarted, PanIndex, XPanStart, ZoomStarted,
' ZoomStartX and the like) is only read here and never turned on here. SetRegTimeStamp writes a
' scaled OLE date that ValidateRegKey and CheckRegKey read back and compare with the current time.
Option Explicit On 

Partial Public Class XYChartNETCtl
    Inherits System.Windows.Forms.UserControl

#Region "Member declarations"
    ''' <summary>
    ''' Sub-key under HKEY_LOCAL_MACHINE that all three registry methods open with write access; a
    ''' missing key is logged and treated as a failure, never created.
    ''' </summary>
    Private Const TRIALNET_REGKEY As String = "SOFTWARE\RenlaNex\XYChartNETT"
    ''' <summary>
    ''' Value name that SetRegTimeStamp writes its fixed code to; no method here reads it back.
    ''' </summary>
    Private Const TRIALNET_VERSION_VALUE As String = "Version"
    ''' <summary>
    ''' Value name holding the time stamp, which is the OLE date times 3; SetRegTimeStamp writes it
    ''' and ValidateRegKey and CheckRegKey divide by 3 when reading it.
    ''' </summary>
    Private Const TRIALNET_VERSION_INFO_VALUE As String = "Version Info"

    ''' <summary>
    ''' Text compared with a scale font's ToString in SetXScaleProperties; a font whose string
    ''' equals this is replaced with gDefaultFont.
    ''' </summary>
    Private Const cFONT As String = "[Font]"

    'Objects used in drawing control

    'Variables to keep track of mouse and keydown variables when the control is on a form

#End Region

#Region "Declarations for MouseMove event"

    ''' <summary>
    ''' Runs a chain of steps, and each one sets gstrErrLastAction before it starts, so the Catch
    ''' block can log which step failed.
    ''' </summary>
    Private Sub XYChartNETCtl_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove

        Dim dXAbsMax As Double
        Dim dXAbsMin As Double
        Dim iRowIndex As Integer
        Dim iColumnIndex As Integer
        Dim iLoop As Integer
        Dim iStartIndex As Integer
        Dim iYScaleIndex As Integer
        Dim dYAbsMax As Double
        Dim dYAbsMin As Double
        Dim XLast As Integer
        Dim YLast As Integer
        Dim ZoomStartXLast As Integer
        Dim ZoomStartYLast As Integer
        Dim ZoomWidthLast As Integer
        Dim ZoomHeightLast As Integer

        Try
            gstrErrLastAction = ""

            'Capture mouse pointer position
            XLast = e.X
            YLast = e.Y
            ' XPosInUC and YPosInUC keep the last position between calls, so a repeated event at
            ' the same pixel returns here and skips every test, timer, pan and event below.
            If ((XPosInUC = XLast) And (YPosInUC = YLast)) Then
                Exit Sub
            End If
            XPosInUC = e.X
            YPosInUC = e.Y

            'Initialize all mouse over variables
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
            'Calculate current location of mouse pointer
            gstrErrLastAction = "MouseMove location"
            ' With stacking, the bands share gScaleLeft and gScaleWidth but each has its own
            ' gScaleTop and gScaleHeight, and the first visible band containing the pointer sets
            ' YIndex. Bounds include both edges, so a band with top 20 and height 100 accepts Y
            ' from 20 to 120.
            If (m_YStacking) Then
                If ((XPosInUC >= gScaleLeft) And (XPosInUC <= gScaleLeft + gScaleWidth)) Then
                    For iLoop = FirstYStackIndex To LastYStackIndex
                        If ((m_YStack(iLoop).Visible) AndAlso (YPosInUC >= gScaleTop(iLoop)) And (YPosInUC <= gScaleTop(iLoop) + gScaleHeight(iLoop))) Then
                            bInPlotArea = True
                            YIndex = iLoop
                            Exit For
                        End If
                    Next iLoop
                End If
            Else
                ' Without stacking only band 0 is tested and YIndex stays 0.
                If ((XPosInUC >= gScaleLeft) And (XPosInUC <= gScaleLeft + gScaleWidth) And (YPosInUC >= gScaleTop(0)) And (YPosInUC <= gScaleTop(0) + gScaleHeight(0))) Then
                    bInPlotArea = True
                End If
            End If
            ' Y scale boxes are tested only outside the plot, and hidden scales are skipped; on a
            ' hit YIndex holds a Y scale number, not a stack band.
            If (bInPlotArea = False) Then
                For iLoop = 0 To m_NumYScales - 1
                    If (m_YAxis(iLoop).Scale.Visible) Then
                        With YScaleNLabel(iLoop)
                            If ((XPosInUC >= .Left) And (XPosInUC <= .Left + .Width) And (YPosInUC >= .Top) And (YPosInUC <= .Top + .Height)) Then
                                bInYScaleArea = True
                                YIndex = iLoop
                                Exit For
                            End If
                        End With
                    End If
                Next iLoop
            End If
            ' This test is gated only by bInYScaleArea, so it also runs after a plot hit; on a hit
            ' XIndex holds the X scale number.
            If (bInYScaleArea = False) Then
                For iLoop = 0 To m_NumXScales - 1
                    If (m_XAxis(iLoop).Scale.Visible) Then
                        With XScaleNLabel(iLoop)
                            If ((XPosInUC >= .Left) And (XPosInUC <= .Left + .Width) And (YPosInUC >= .Top) And (YPosInUC <= .Top + .Height)) Then
                                bInXScaleArea = True
                                XIndex = iLoop
                                Exit For
                            End If
                        End With
                    End If
                Next iLoop
            End If

            ' The legend's bottom edge is excluded (<), unlike the other areas, so a pointer on
            ' the last pixel row below the legend gives no hit.
            If ((bInXScaleArea = False) AndAlso (m_Legend.Visible)) Then
                With LegendView
                    If ((XPosInUC >= .Left) And (XPosInUC <= .Left + .Width) And (YPosInUC >= .Top) And (YPosInUC < .Top + .Height)) Then
                        bInLegendArea = True
                        ' Integer division turns the offset from the legend top into a row number;
                        ' with top 200, font height 15 and Y 231, (231 - 200) \ 15 = 2.
                        iRowIndex = (YPosInUC - .Top) \ LegendFont.Height
                        With LegendRow(iRowIndex)
                            ' Each legend row refers either to a profile or to a Y scale, so only
                            ' one of the two numbers is set and the other stays -1.
                            If (.ProfileLabel) Then
                                ClickedProfileNum = .Num
                            Else
                                ClickedYScaleNum = .Num
                            End If
                        End With
                    End If
                End With
            End If
            If (bInLegendArea = False) Then
                With m_Toolbar
                    ' The comparisons are strict and inset by one pixel, so the toolbar's outer
                    ' two-pixel border never counts as a hit.
                    If ((.Visible) AndAlso ((XPosInUC > .Left + 1) And (XPosInUC < .Left + .Width - 1) And (YPosInUC > .Top + 1) And (YPosInUC < .Top + .Height - 1))) Then
                        Select Case .Dock
                            Case PositionOptions.poTop, PositionOptions.poBottom
                                ' With a horizontal dock only points left of the last button's
                                ' right edge count. ToolbarPosIndex is ceiling(X / width) - 1;
                                ' with a button width of 24 and X 50, ceiling(2.08) = 3, giving
                                ' position 2.
                                If (XPosInUC < .Left + (TOOLBAR_BUTTON_WIDTH * (.Buttons.GetCount))) Then
                                    bInToolbarArea = True
                                    ToolbarPosIndex = CInt(Math.Ceiling(XPosInUC / TOOLBAR_BUTTON_WIDTH)) - 1
                                End If
                            ' The vertical dock uses the same formula on Y with the button height.
                            Case PositionOptions.poLeft, PositionOptions.poRight
                                If (YPosInUC < .Top + (TOOLBAR_BUTTON_HEIGHT * (.Buttons.GetCount))) Then
                                    bInToolbarArea = True
                                    ToolbarPosIndex = CInt(Math.Ceiling(YPosInUC / TOOLBAR_BUTTON_HEIGHT)) - 1
                                End If
                        End Select
                        ' ToolbarPosIndex counts visible buttons only, so the loop walks every
                        ' slot and counts visible ones until the count matches; hidden slots are
                        ' skipped. When nothing matches, ToolbarButtonIndex keeps its previous
                        ' value.
                        If (bInToolbarArea) Then
                            iColumnIndex = 0
                            For iLoop = 0 To TOOLBAR_UBOUND_INDEX
                                If (ToolbarButtonVisible(iLoop)) Then
                                    If (iColumnIndex = ToolbarPosIndex) Then
                                        ToolbarButtonIndex = iLoop
                                        Exit For
                                    Else
                                        iColumnIndex = iColumnIndex + 1
                                    End If
                                End If
                            Next iLoop
                            ' Before the hover flag is set, each move in the toolbar restarts the
                            ' 1500 ms timer. Once hovered, the timer restarts only when the
                            ' pointer reaches a different button while bInToolbarHover is False;
                            ' Stop before Start resets the countdown.
                            If (bInToolbarHovered = False) Then
                                PrevToolbarButtonIndex = ToolbarButtonIndex
                                With ToolbarHoverTimer
                                    .Enabled = True
                                    .Interval = 1500
                                    .Start()
                                End With
                            Else
                                If ((bInToolbarHover = False) And (PrevToolbarButtonIndex <> ToolbarButtonIndex)) Then
                                    PrevToolbarButtonIndex = ToolbarButtonIndex
                                    With ToolbarHoverTimer
                                        .Stop()
                                        .Enabled = True
                                        .Interval = 1500
                                        .Start()
                                    End With
                                End If
                            End If
                            ' Repaints on every move inside the toolbar, even when the button has
                            ' not changed.
                            Invalidate()
                        End If
                    End If
                End With
            End If
            ' Leaving the toolbar while hovered clears both hover flags, stops the timer and syncs
            ' PrevToolbarButtonIndex, so the next entry starts a fresh countdown.
            If ((bInToolbarArea = False) And (bInToolbarHovered)) Then
                bInToolbarHovered = False
                bInToolbarHover = False
                PrevToolbarButtonIndex = ToolbarButtonIndex
                With ToolbarHoverTimer
                    .Stop()
                    .Enabled = False
                End With
                Invalidate()
            End If

            'Select cursor to display
            gstrErrLastAction = "Set Cursor"
            ' Cursor priority is zoom in the plot, then pan in the plot, then pan over a scale
            ' whose scrollbar is enabled but hidden, and otherwise the default. A black plot
            ' background gets its own zoom cursor.
            If ((ZoomSelect) And (bInPlotArea)) Then
                If (m_Plot.BackColor.Equals(Color.Black)) Then
                    Cursor = gZoomInBlackBackgroundCursor
                Else
                    Cursor = gZoomInCursor
                End If
            Else
                If ((PanSelect) And (bInPlotArea)) Then
                    Cursor = gPanCursor
                Else
                    ' Not binds tighter than And, so each bracketed group reads as enabled, not
                    ' visible, and in that scale area.
                    If ((bVertScrollbarEnabled And Not m_Scrollbars.VerticalVisible And bInYScaleArea) Or (bHorizScrollbarEnabled And Not m_Scrollbars.HorizontalVisible And bInXScaleArea)) Then
                        Cursor = gPanCursor
                    Else
                        Cursor = Cursors.Default
                    End If
                End If
            End If

            'Redraw or update crosshairs if necessary
            gstrErrLastAction = "CrosshairsSelect"
            ' Crosshairs follow only while the left button is down and more than 10 ms have passed
            ' since the last update, which limits repaints during fast drags. PreviousTime
            ' advances only when the crosshair really moves.
            If ((CrosshairsSelect) And (Date.Now.Subtract(PreviousTime).TotalMilliseconds > 10) And (e.Button = Windows.Forms.MouseButtons.Left)) Then
                If (bInPlotArea) Then
                    PreviousTime = Date.Now
                    XCrossHair = XPosInUC
                    YCrossHair = YPosInUC
                    ' LastYIndex keeps the stack band of the last update; KeyDown uses it to bound
                    ' vertical arrow moves.
                    LastYIndex = YIndex
                    CrossHairsLeftGraph = False
                    Invalidate()
                    RaiseEvent CrossHairsMove()
                Else
                    ' When stacking, a pointer outside every band but within the plot's horizontal
                    ' extent, such as in a gap between bands, moves only the vertical line;
                    ' YCrossHair and LastYIndex keep their values.
                    If ((m_YStacking) And (XPosInUC >= gScaleLeft) And (XPosInUC <= gScaleLeft + gScaleWidth)) Then
                        PreviousTime = Date.Now
                        XCrossHair = XPosInUC
                        CrossHairsLeftGraph = False
                        Invalidate()
                        RaiseEvent CrossHairsMove()
                    End If
                End If
            End If

            'Pan function
            gstrErrLastAction = "Pan"
            ' A plot pan needs the left button, a pointer in the plot and, when stacking, the same
            ' band the pan began in (PanIndex).
            If ((PanStarted) And (bInPlotArea) And (e.Button = System.Windows.Forms.MouseButtons.Left) And ((m_YStacking = False) Or (m_YStacking And (PanIndex = YIndex)))) Then
                If (CrosshairsSelect) Then
                    bPlotScrolled = True
                End If
                iStartIndex = 0
                iYScaleIndex = 0
                If (m_YStacking) Then
                    ' When stacking PanIndex is a band, and ArrYStackYScaleStart maps it to that
                    ' band's first Y scale. X always uses scale 0.
                    iYScaleIndex = ArrYStackYScaleStart(PanIndex)
                    iStartIndex = PanIndex
                End If
                ' Log scales use their log range, so the pan amount is in log units.
                If (XLogScale(0)) Then
                    dXAbsMax = typXScale(0).Results.dLogAbsMax
                    dXAbsMin = typXScale(0).Results.dLogAbsMin
                Else
                    dXAbsMax = typXScale(0).Results.dAbsMax
                    dXAbsMin = typXScale(0).Results.dAbsMin
                End If
                If (YLogScale(iYScaleIndex)) Then
                    dYAbsMax = typYScale(iYScaleIndex).Results.dLogAbsMax
                    dYAbsMin = typYScale(iYScaleIndex).Results.dLogAbsMin
                Else
                    dYAbsMax = typYScale(iYScaleIndex).Results.dAbsMax
                    dYAbsMin = typYScale(iYScaleIndex).Results.dAbsMin
                End If

                ' Turns the pixel drag into data units: (start - current) / pixel size × range.
                ' Dragging 50 px left on a 500 px plot with range 0 to 100 gives XPan = 10. Y is
                ' negated because screen Y grows downward; dragging 20 px down on a 200 px band
                ' with range 50 gives YPan = 5.
                XPan = ((XPanStart - XPosInUC) / gScaleWidth) * ((dXAbsMax - dXAbsMin))
                YPan = (-(YPanStart - YPosInUC) / gScaleHeight(iStartIndex)) * ((dYAbsMax - dYAbsMin))

                ' The plot pan passes True here, while both scale pans pass False.
                DisplayPanWindow(XPan, YPan, True)
                ' Moving the start point to the current pixel makes each event pan only by the
                ' step since the last event; without it, each move would reapply the whole drag
                ' distance.
                XPanStart = XPosInUC
                YPanStart = YPosInUC
                ' Every scale's freeze flag is cleared after each plot pan.
                For iLoop = 0 To m_NumXScales - 1
                    typXScale(iLoop).Properties.bFreezeScale = False
                Next
                For iLoop = 0 To m_NumYScales - 1
                    typYScale(iLoop).Properties.bFreezeScale = False
                Next
            End If

            'Pan on Y axis
            gstrErrLastAction = "YScalePan"
            ' PanIndex is a Y scale number here. Every Y scale is frozen during DisplayPanWindow,
            ' and afterwards every X and Y scale is unfrozen again.
            If ((YScalePanStarted) And (bInYScaleArea) And (e.Button = System.Windows.Forms.MouseButtons.Left)) Then
                If (CrosshairsSelect) Then
                    bPlotScrolled = True
                End If
                If (YLogScale(PanIndex)) Then
                    dYAbsMax = typYScale(PanIndex).Results.dLogAbsMax
                    dYAbsMin = typYScale(PanIndex).Results.dLogAbsMin
                Else
                    dYAbsMax = typYScale(PanIndex).Results.dAbsMax
                    dYAbsMin = typYScale(PanIndex).Results.dAbsMin
                End If
                For iLoop = 0 To m_NumYScales - 1
                    typYScale(iLoop).Properties.bFreezeScale = True
                Next
                iStartIndex = 0
                If (m_YStacking) Then
                    ' ArrYScalesYStack maps the Y scale to its stack band, so the band's own pixel
                    ' height scales the drag.
                    iStartIndex = ArrYScalesYStack(PanIndex)
                End If
                XPan = 0
                YPan = (-(YPanStart - YPosInUC) / gScaleHeight(iStartIndex)) * ((dYAbsMax - dYAbsMin))
                DisplayPanWindow(XPan, YPan, False)
                XPanStart = 0
                YPanStart = YPosInUC
                For iLoop = 0 To m_NumXScales - 1
                    typXScale(iLoop).Properties.bFreezeScale = False
                Next
                For iLoop = 0 To m_NumYScales - 1
                    typYScale(iLoop).Properties.bFreezeScale = False
                Next
            End If

            'Pan on X axis
            gstrErrLastAction = "XScalePan"
            ' Same as the Y scale pan on the X axis: PanIndex is an X scale number, every X scale
            ' is frozen during the pan, and the shared gScaleWidth converts pixels to data units.
            If ((XScalePanStarted) And (bInXScaleArea) And (e.Button = System.Windows.Forms.MouseButtons.Left)) Then
                If (CrosshairsSelect) Then
                    bPlotScrolled = True
                End If

                If (XLogScale(PanIndex)) Then
                    dXAbsMax = typXScale(PanIndex).Results.dLogAbsMax
                    dXAbsMin = typXScale(PanIndex).Results.dLogAbsMin
                Else
                    dXAbsMax = typXScale(PanIndex).Results.dAbsMax
                    dXAbsMin = typXScale(PanIndex).Results.dAbsMin
                End If
                For iLoop = 0 To m_NumXScales - 1
                    typXScale(iLoop).Properties.bFreezeScale = True
                Next

                XPan = ((XPanStart - XPosInUC) / gScaleWidth) * ((dXAbsMax - dXAbsMin))
                YPan = 0
                DisplayPanWindow(XPan, YPan, False)
                XPanStart = XPosInUC
                YPanStart = 0
                For iLoop = 0 To m_NumXScales - 1
                    typXScale(iLoop).Properties.bFreezeScale = False
                Next
                For iLoop = 0 To m_NumYScales - 1
                    typYScale(iLoop).Properties.bFreezeScale = False
                Next
            End If

            gstrErrLastAction = "Raise MouseMove event"
            ' The plot event fires on every move inside the plot. On leaving it with crosshairs
            ' on, CrossHairsLeave fires once, and CrossHairsLeftGraph blocks repeats until a
            ' crosshair update clears it.
            If (bInPlotArea) Then
                RaiseEvent PlotMouseMove(e.Button, YIndex, XPosInUC, YPosInUC)
            Else
                If ((CrosshairsSelect) AndAlso (CrossHairsLeftGraph = False)) Then
                    RaiseEvent CrossHairsLeave()
                    CrossHairsLeftGraph = True
                End If
            End If

            ' At most one of the Y scale, X scale and legend events fires per move, in that
            ' priority, whether or not the plot event also fired.
            If (bInYScaleArea) Then
                RaiseEvent YScaleMouseMove(e.Button, YIndex, XPosInUC, YPosInUC)
            Else
                If (bInXScaleArea) Then
                    RaiseEvent XScaleMouseMove(e.Button, XIndex, XPosInUC, YPosInUC)
                Else
                    If (bInLegendArea) Then
                        ' MouseButtonIndex was set from e.Button above; one of the two numbers
                        ' passed is always -1.
                        RaiseEvent LegendMouseMove(MouseButtonIndex, ClickedProfileNum, ClickedYScaleNum, XPosInUC, YPosInUC)
                    End If
                End If
            End If

            'Zoom function
            gstrErrLastAction = "Zoom"
            ' Keeps the rectangle's width and height non-negative by using the current point as
            ' the corner when the drag goes left or up. A start of (100, 80) with the pointer at
            ' (60, 120) gives X 60, width 40, Y 80, height 40. The rectangle is not clipped to the
            ' plot.
            If (ZoomStarted) Then
                gstrErrLastAction = "Set zoom window"
                With ZoomRectangle
                    ZoomWidthLast = XLast - ZoomStartX
                    ZoomHeightLast = YLast - ZoomStartY
                    ZoomStartXLast = ZoomStartX
                    ZoomStartYLast = ZoomStartY

                    If (ZoomStartX > XLast) Then
                        ZoomStartXLast = XLast
                        ZoomWidthLast = ZoomStartX - ZoomStartXLast
                    End If
                    If (ZoomStartY > YLast) Then
                        ZoomStartYLast = YLast
                        ZoomHeightLast = ZoomStartY - ZoomStartYLast
                    End If
                    .X = ZoomStartXLast
                    .Y = ZoomStartYLast
                    .Width = ZoomWidthLast
                    .Height = ZoomHeightLast
                End With

                Invalidate()
            End If

        Catch excpt As Exception
            ' gbPrevErrEncountered is passed to ErrHandling on every error and stays True after
            ' the first one.
            m_LogEvent.ErrHandling("XYChartNETCtl_MouseMove", excpt.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not (gbPrevErrEncountered) Then gbPrevErrEncountered = True
        End Try
    End Sub

    ''' <summary>
    ''' With crosshairs on, the arrow keys are input keys, so they reach XYChartNETCtl_KeyDown
    ''' instead of moving the focus.</summary>
    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        Select Case keyData
            Case Keys.Left, Keys.Right, Keys.Up, Keys.Down
                If CrosshairsSelect Then Return True
        End Select
        Return MyBase.IsInputKey(keyData)
    End Function

    ''' <summary>
    ''' With crosshairs on, each arrow key moves the crosshair one pixel within the plot edges, both
    ''' edges included. Vertical limits use the band in LastYIndex, the one from the last mouse
    ''' update. CrossHairsMove is raised before the repaint; other keys do nothing.
    ''' </summary>
    Private Sub XYChartNETCtl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim bUpdateCrosshairs As Boolean = False
        ' Handle Keydown event
        If (CrosshairsSelect) Then
            If (e.KeyCode = Windows.Forms.Keys.Left) Then
                If (XCrossHair > gScaleLeft) Then
                    XCrossHair = XCrossHair - 1
                    bUpdateCrosshairs = True
                End If
            ElseIf (e.KeyCode = Windows.Forms.Keys.Right) Then
                If (XCrossHair < gScaleLeft + gScaleWidth) Then
                    XCrossHair = XCrossHair + 1
                    bUpdateCrosshairs = True
                End If
            ElseIf (e.KeyCode = Windows.Forms.Keys.Up) Then
                If (YCrossHair > gScaleTop(LastYIndex)) Then
                    YCrossHair = YCrossHair - 1
                    bUpdateCrosshairs = True
                End If
            ElseIf (e.KeyCode = Windows.Forms.Keys.Down) Then
                If (YCrossHair < gScaleTop(LastYIndex) + gScaleHeight(LastYIndex)) Then
                    YCrossHair = YCrossHair + 1
                    bUpdateCrosshairs = True
                End If
            End If

            If (bUpdateCrosshairs) Then
                RaiseEvent CrossHairsMove()
                Invalidate()
            End If
        End If
    End Sub

#End Region

#Region "Events from UC"

    Private Sub HScroll1_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles HScroll1.MouseEnter
        ' Entering the scrollbar sets the control cursor back to default, whatever MouseMove had
        ' last chosen.
        Cursor = Cursors.Default
    End Sub


    Private Sub HScroll1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HScroll1.ValueChanged
        Call HScrollChange()
    End Sub



    Private Sub LegendScrollbar_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LegendScrollbar.ValueChanged
        ' TopRowIndex takes the scrollbar value as the first legend row shown, then the layout is
        ' recomputed and the chart regenerated.
        TopRowIndex = LegendScrollbar.Value
        Call PosSizeObjects()
        GenerateChart()
    End Sub

#End Region

#Region "Print to printer & Error handling routines"


    ''' <summary>
    ''' Scales the in-memory chart image to fit the printable area, keeping its aspect ratio, and
    ''' draws it at the top-left margin on a single page.
    ''' </summary>
    Private Sub PrintDocument_PrintPage(ByVal Sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument.PrintPage
        Dim iYMarg As Integer
        Dim iXMarg As Integer
        Dim yMarg As Double
        Dim xMarg As Double

        Dim dTmpVar As Double
        Dim dOldAspectRatio As Double
        Dim dNewAspectRatio As Double

        Dim nWidth As Double
        Dim nHeight As Double

        Try
            gstrErrLastAction = ""
            ' e.PageSettings holds what the print or preview uses, including changes made in the
            ' print dialog.
            With e.PageSettings
                ' Printable size is the paper minus the margins. It is swapped for landscape, so
                ' xMarg is always the width across the rotated page.
                yMarg = .PaperSize.Height - .Margins.Top - .Margins.Bottom
                xMarg = .PaperSize.Width - .Margins.Left - .Margins.Right
                If (.Landscape) Then
                    dTmpVar = yMarg
                    yMarg = xMarg
                    xMarg = dTmpVar
                End If
                iXMarg = .Margins.Left
                iYMarg = .Margins.Top
            End With

            With gMemImage
                dOldAspectRatio = .Width / .Height
                dNewAspectRatio = xMarg / yMarg

                ' Fits by the tighter side: an 800×400 image (ratio 2) on a 750×1000 area (ratio
                ' 0.75) gives 750×375; when the area is wider than the image, the height fills
                ' instead.
                If (dOldAspectRatio >= dNewAspectRatio) Then
                    nWidth = xMarg
                    nHeight = xMarg / dOldAspectRatio

                Else
                    nHeight = yMarg
                    nWidth = yMarg * dOldAspectRatio
                End If
            End With

            e.Graphics.DrawImage(gMemImage, CSng(iXMarg), CSng(iYMarg), CSng(nWidth), CSng(nHeight))
            ' The whole chart is drawn on one page, so printing stops here.
            e.HasMorePages = False
        Catch excpt As Exception
            m_LogEvent.ErrHandling("PrintDocument_PrintPage", excpt.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not (gbPrevErrEncountered) Then gbPrevErrEncountered = True
        End Try


    End Sub


    ' Sets LocalMachine/Software/RenlaNex/XYChartNETT sub-key
    Private Sub SetRegTimeStamp()
        Dim RegKey As Microsoft.Win32.RegistryKey
        Dim strTimeStamp As String
        Dim strTimeStampCode As String

        Try
            gstrErrLastAction = "Open registry key"

            ' Open the sub-key for editing
            RegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(TRIALNET_REGKEY, True)
            If RegKey Is Nothing Then
                m_LogEvent.ErrLogging("SetRegTimeStamp", "Unable to open Registry key", EventLogEntryType.Error)
                Exit Sub
            End If

            ' Write to the registry

            gstrErrLastAction = "Set registry value"
            ' A fixed code, stored as is.
            strTimeStampCode = "1T"
            RegKey.SetValue(TRIALNET_VERSION_VALUE, strTimeStampCode)

            gstrErrLastAction = "Set registry value 2"
            ' Multiplies the OLE date by 3 to match the divide-by-3 in ValidateRegKey and
            ' CheckRegKey; the Double becomes text implicitly, and CDbl converts it back on
            ' reading.
            strTimeStamp = Date.Now.ToOADate * 3
            RegKey.SetValue(TRIALNET_VERSION_INFO_VALUE, strTimeStamp)
        Catch excpt As Exception
            m_LogEvent.ErrHandling("SetRegTimeStamp", "Unable to access Registry key", gstrErrLastAction, gbPrevErrEncountered)
            If Not (gbPrevErrEncountered) Then gbPrevErrEncountered = True
        Finally
            If Not (RegKey Is Nothing) Then
                RegKey.Close()
            End If
        End Try
    End Sub

    'This sub checks for validity of the time stamp.  The Rows/Cols limitation is now handled
    ' at the transaction level (adding profile, x scale, y scale)
    Private Function ValidateRegKey() As Integer
        Dim objKeyVal As Object
        Dim nDateDiff As System.TimeSpan
        Dim LastInstance As Date
        Dim RegKey As Microsoft.Win32.RegistryKey
        Dim nValidateKeyReturnCode As New Integer

        ' Get the DateTime stamp
        RegKey = Nothing
        nValidateKeyReturnCode = 0

        Try
            RegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(TRIALNET_REGKEY, True)
            If RegKey Is Nothing Then
                nValidateKeyReturnCode = 2
                m_LogEvent.ErrLogging("ValidateRegKey", "Unable to open Registry key", EventLogEntryType.Error)
                ' Exit Try skips to the Finally block, keeping return code 2.
                Exit Try
            End If

            objKeyVal = RegKey.GetValue(TRIALNET_VERSION_INFO_VALUE)
            If objKeyVal Is Nothing Then
                nValidateKeyReturnCode = 2
                m_LogEvent.ErrLogging("ValidateRegKey", "Unable to query Registry value", EventLogEntryType.Error)
            Else
                LastInstance = Date.FromOADate(CDbl(objKeyVal) / 3)

                nDateDiff = Date.Now.Subtract(LastInstance)
                If (nDateDiff.TotalMinutes > 5) Then
                    gstrErrMsg = 5 & " minute trial period has expired."
                    m_LogEvent.ErrLogging("ValidateRegKey", gstrErrMsg, EventLogEntryType.Error)
                    nValidateKeyReturnCode = 1
                ElseIf (nDateDiff.TotalMinutes < 0) Then
                    gstrErrMsg = "Trial period has expired."
                    m_LogEvent.ErrLogging("ValidateRegKey", gstrErrMsg, EventLogEntryType.Error)
                    nValidateKeyReturnCode = 1
                End If
            End If

        Catch excpt As Exception
            m_LogEvent.ErrLogging("ValidateRegKey", "Unable to validate Registry value", EventLogEntryType.Error)
            nValidateKeyReturnCode = 2
        Finally
            If Not (RegKey Is Nothing) Then
                RegKey.Close()
            End If
        End Try
        Return (nValidateKeyReturnCode)

    End Function

    ''' <summary>
    ''' Returns the whole minutes since the stamp, rounded by CInt, when it is within 0 to 5
    ''' minutes, and 5 on every failure or expiry. For example, 2.4 minutes gives 2 and 4.6 gives 5,
    ''' so 5 can mean either a recent stamp or a failure.
    ''' </summary>
    Private Function CheckRegKey() As Integer
        Dim objKeyVal As Object
        Dim nDateDiff As System.TimeSpan
        Dim LastInstance As Date
        Dim RegKey As Microsoft.Win32.RegistryKey

        ' Get the DateTime stamp
        RegKey = Nothing
        CheckRegKey = 5

        Try
            RegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(TRIALNET_REGKEY, True)
            If RegKey Is Nothing Then
                m_LogEvent.ErrLogging("CheckRegKey", "Unable to open Registry key", EventLogEntryType.Error)
                CheckRegKey = 5
                ' Exit Function still runs the Finally block, so the key is closed; the return
                ' value is already 5.
                Exit Function
            End If

            objKeyVal = RegKey.GetValue(TRIALNET_VERSION_INFO_VALUE)
            If objKeyVal Is Nothing Then
                m_LogEvent.ErrLogging("CheckRegKey", "Unable to query Registry value", EventLogEntryType.Error)
                CheckRegKey = 5
            Else
                LastInstance = Date.FromOADate(CDbl(objKeyVal) / 3)

                nDateDiff = Date.Now.Subtract(LastInstance)
                If (nDateDiff.TotalMinutes > 5) Then
                    gstrErrMsg = 5 & " minute trial period has expired."
                    m_LogEvent.ErrLogging("CheckRegKey", gstrErrMsg, EventLogEntryType.Error)
                    CheckRegKey = 5
                ElseIf (nDateDiff.TotalMinutes < 0) Then
                    gstrErrMsg = "Trial period has expired."
                    m_LogEvent.ErrLogging("CheckRegKey", gstrErrMsg, EventLogEntryType.Error)
                    CheckRegKey = 5
                Else
                    CheckRegKey = CInt(nDateDiff.TotalMinutes)
                End If
            End If

        Catch excpt As Exception
            m_LogEvent.ErrLogging("CheckRegKey", "Unable to get Registry value", EventLogEntryType.Error)
            CheckRegKey = 5
        Finally
            If Not (RegKey Is Nothing) Then
                RegKey.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Copies each X axis scale's public settings into its typXScale record. Log and invert flags
    ''' are cleared first for every scale, and a date-time format always makes the scale linear.
    ''' Slots from m_NumXScales through 99 are hidden, so typXScale must have at least 100 entries.
    ''' </summary>
    Private Sub SetXScaleProperties()

        Dim iXScaleIndex As Integer
        Dim bLocalDateTime As Boolean
        Dim tDateTimeFormat As String
        Dim iScaleWidthHeight As Integer
        Dim dScaleInterval As Double
        Dim ScaleLabelColor As Color
        Dim ScaleLabelFont As Font
        Dim TicksColor As Color
        Dim TicksFont As Font
        Dim tNumericFormat As String
        Dim tScaleLabel As String
        Dim bScaleVisible As Boolean
        Dim dTickLabelSpacing As Double
        Dim typScalePosition As ScalePositionOptions

        Try
            gstrErrLastAction = ""
            For iXScaleIndex = 0 To m_NumXScales - 1
                XLogScale(iXScaleIndex) = False
                XInvertScale(iXScaleIndex) = False
            Next iXScaleIndex

            For iXScaleIndex = 0 To m_NumXScales - 1
                With m_XAxis(iXScaleIndex).Scale
                    ' A font whose text equals cFONT is swapped for gDefaultFont before its
                    ' settings are copied.
                    If (.LabelFont.ToString.Equals(cFONT)) Then .LabelFont = gDefaultFont
                    If (.TicksFont.ToString.Equals(cFONT)) Then .TicksFont = gDefaultFont
                End With
                bLocalDateTime = False
                tDateTimeFormat = ""
                tNumericFormat = ""

                With m_XAxis(iXScaleIndex).Scale
                    bScaleVisible = .Visible
                    tScaleLabel = .Label
                    ScaleLabelColor = .LabelColor
                    ScaleLabelFont = .LabelFont
                    TicksColor = .TicksColor
                    TicksFont = .TicksFont
                    dTickLabelSpacing = .TickLabelSpacing
                    typScalePosition = .Position
                    iScaleWidthHeight = .ScaleWidthHeight
                    dScaleInterval = .ScaleInterval
                    If .FormatStyle = FormatStyles.fsDateTime Then
                        bLocalDateTime = True
                        ' String.Copy stores a separate string instance in the record.
                        tDateTimeFormat = String.Copy(.DateTimeFormat)
                        XLogScale(iXScaleIndex) = False
                    Else
                        tNumericFormat = .NumericFormat
                        If .ScaleType = ScaleTypes.stLog Then
                            XLogScale(iXScaleIndex) = True
                        Else
                            XLogScale(iXScaleIndex) = False
                        End If
                    End If
                    XInvertScale(iXScaleIndex) = .Invert
                End With
                With typXScale(iXScaleIndex)
                    .Properties.Label.LabelText = tScaleLabel
                    .Properties.Label.LabelColor = ScaleLabelColor
                    .Properties.Label.LabelFont = ScaleLabelFont

                    .Properties.ScaleFont = TicksFont
                    .Properties.ScaleColor = TicksColor
                    .Properties.bVisible = bScaleVisible

                    ' bAlignRightTop is True only for spLeftOrBottom and False for every other
                    ' position.
                    If (typScalePosition = ScalePositionOptions.spLeftOrBottom) Then
                        .Properties.bAlignRightTop = True
                    Else
                        .Properties.bAlignRightTop = False
                    End If

                    .Properties.bLog = XLogScale(iXScaleIndex)
                    .Properties.bDateTime = bLocalDateTime
                    .Properties.tDateTimeFormat = tDateTimeFormat
                    .Properties.tNumericFormat = tNumericFormat
                    .Properties.dTickLabelSpacing = dTickLabelSpacing
                    .Properties.dScaleInterval = dScaleInterval
                    .Properties.dScaleWidth = iScaleWidthHeight
                End With

            Next iXScaleIndex

            ' Hides the unused slots, so those records' visibility always matches the current
            ' scale count.
            For iXScaleIndex = m_NumXScales To 99
                typXScale(iXScaleIndex).Properties.bVisible = False
            Next iXScaleIndex

        Catch excpt As Exception
            m_LogEvent.ErrHandling("SetXScaleProperties", excpt.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not (gbPrevErrEncountered) Then gbPrevErrEncountered = True
        End Try

    End Sub


#End Region

End Class
