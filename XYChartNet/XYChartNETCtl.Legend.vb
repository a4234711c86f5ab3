' Paints the plot areas, the trial watermarks and the legend of the chart control onto the shared
' drawing surface gGraphics, using one shared pen, brush, rectangle and string format that every
' routine here overwrites before use. DrawPlotBackground fills each visible plot, calls DrawGrids
' and then outlines it, and DisplayTrialMsg draws text over those same rectangles. DisplayLegend
' counts the legend rows, sizes LegendView and its scrollbar, then draws one page of rows, calling
' DrawLegendProfile for each profile's line and marker sample. Each routine records its current
' step in gstrErrLastAction so that a caught exception can be reported with that step through
' m_LogEvent.ErrHandling.
Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D

Partial Public Class XYChartNETCtl
    Inherits System.Windows.Forms.UserControl

    'Declare variables to store the original states of the Graph properties.

    'PROPERTY COLLECTIONS, includes the symbol table

    'Variables corresponding to properties that are always calculated run time.

    'Graphics-related and Drawing Support Variables

    'Error handling variables
    'the procedure from displaying error message at every turn. This prevents the procedure from crashing.

    'LegendView is the area where legend display are drawn if user is hovering the mouse over the legend rectangle. 
    'This is visible if NumLegendRows > NumLegendRowsPerPage.
    '   * Left, Top, Width, Height

    Private Sub DrawPlotBackground()
        'This subroutine only draws the background of the plot, setting its size, the color, shape and make apply the
        'appropriate gradient color if the gradient color is active.
        '
        'History
        'This function rewrote on October 11 2001 to separate the process of drawing the background and other
        'elements on the graph.

        Dim clrBorder As Color
        Dim iStyle, iWidth As Integer
        Dim bWithBorder, bFillFlag As Boolean
        Dim iPlotHeight, iPlotWidth, iPlotLeft, iPlotTop As Integer
        Dim clrFill As Color
        Dim iY As Integer

        ' A failure at any step ends the whole drawing pass for this call; nothing drawn before
        ' the failure is undone.
        Try
            gstrErrLastAction = "Get plot's properties"
            'Initializing Variables
            bWithBorder = False

            With m_Plot
                clrFill = .BackColor
                ' A transparent plot gets no fill at all, so the colour picked below for that case
                ' never reaches the brush in this routine.
                bFillFlag = Not .Transparent
                If .Transparent Then
                    If m_Gradient.GradientOption = GradientOptions.goNone Then
                        clrFill = m_BackColor
                    Else
                        clrFill = m_Gradient.StartColor
                    End If
                End If

                With .Border
                    ' A border is drawn only for the custom line option; any other option leaves
                    ' bWithBorder False and no outline is drawn.
                    If .LineOption = LineOptions.loCustom Then
                        bWithBorder = True
                        clrBorder = .LineColor
                        iWidth = .LineWidth
                        Select Case .LineStyle
                            Case StyleOptions.soSolid
                                ' The pen's DashStyle receives iStyle below. A style not listed
                                ' leaves 0, which is DashStyle.Solid.
                                iStyle = DashStyle.Solid
                            Case StyleOptions.soDash
                                iStyle = DashStyle.Dash
                            Case StyleOptions.soDot
                                iStyle = DashStyle.Dot
                            Case StyleOptions.soDashDot
                                iStyle = DashStyle.DashDot
                            Case StyleOptions.soDashDotDot
                                iStyle = DashStyle.DashDotDot
                        End Select
                    End If
                End With

            End With

            ' With stacking on, every stack from FirstYStackIndex to LastYStackIndex is painted on
            ' its own, and a stack is skipped when it is hidden or has no height, or when the
            ' shared scale width is zero or less.
            If m_YStacking Then
                For iY = FirstYStackIndex To LastYStackIndex
                    If m_YStack(iY).Visible And gScaleHeight(iY) > 0 And gScaleWidth > 0 Then
                        gstrErrLastAction = "Create plot " & iY
                        ' The fill uses the scale rectangle (gScaleLeft, gScaleTop, gScaleWidth,
                        ' gScaleHeight), while the border further down uses the GraphPicture
                        ' bounds, so the two rectangles can differ.
                        gMyRectangle.X = gScaleLeft
                        gMyRectangle.Y = gScaleTop(iY)
                        gMyRectangle.Width = gScaleWidth
                        gMyRectangle.Height = gScaleHeight(iY)

                        If bFillFlag Then
                            gMySolidBrush.Color() = clrFill
                            gGraphics.FillRectangle(gMySolidBrush, gMyRectangle)
                        End If

                        ' Grids are drawn after the fill and before the border, so the fill does
                        ' not cover them and the outline sits on top of them.
                        gstrErrLastAction = "DrawGrids"
                        DrawGrids(iY)

                        If bWithBorder Then
                            gstrErrLastAction = "Draw border for plot " & iY
                            With gMyPen
                                .Color() = clrBorder
                                .Width = iWidth
                                .DashStyle = iStyle
                            End With
                            ' The outline is pulled in by half the pen width and shrunk by the
                            ' full width, because a pen is centred on the path. For example, width
                            ' 4, picture left 50 and width 200 give X = 52 and Width = 196, so the
                            ' stroke covers 50 to 54 and 246 to 250, staying inside 50 to 250.
                            iPlotLeft = GraphPicture(iY).Left + iWidth \ 2
                            iPlotTop = GraphPicture(iY).Top + iWidth \ 2
                            iPlotWidth = GraphPicture(iY).Width - iWidth
                            iPlotHeight = GraphPicture(iY).Height - iWidth

                            gMyRectangle.X = iPlotLeft
                            gMyRectangle.Y = iPlotTop
                            gMyRectangle.Width = iPlotWidth
                            gMyRectangle.Height = iPlotHeight
                            gGraphics.DrawRectangle(gMyPen, gMyRectangle)
                        End If
                    End If
                Next 'For iY = FirstYStackIndex To LastYStackIndex
            Else
                ' Without stacking only index 0 is used, and the visibility flag of m_YStack is
                ' not checked.
                If gScaleHeight(0) > 0 And gScaleWidth > 0 Then
                    iY = 0
                    gstrErrLastAction = "Create plot"
                    gMyRectangle.X = gScaleLeft
                    gMyRectangle.Y = gScaleTop(0)
                    gMyRectangle.Width = gScaleWidth
                    gMyRectangle.Height = gScaleHeight(0)

                    If bFillFlag Then
                        gMySolidBrush.Color() = clrFill
                        gGraphics.FillRectangle(gMySolidBrush, gMyRectangle)
                    End If

                    gstrErrLastAction = "DrawGrids"
                    DrawGrids(0)

                    If bWithBorder Then
                        gstrErrLastAction = "Draw border"
                        With gMyPen
                            .Color = clrBorder
                            .Width = iWidth
                            .DashStyle = iStyle
                        End With
                        iPlotLeft = GraphPicture(iY).Left + iWidth \ 2
                        iPlotTop = GraphPicture(iY).Top + iWidth \ 2
                        iPlotWidth = GraphPicture(iY).Width - iWidth
                        iPlotHeight = GraphPicture(iY).Height - iWidth

                        gMyRectangle.X = iPlotLeft
                        gMyRectangle.Y = iPlotTop
                        gMyRectangle.Width = iPlotWidth
                        gMyRectangle.Height = iPlotHeight
                        gGraphics.DrawRectangle(gMyPen, gMyRectangle)
                    End If
                End If
            End If

        Catch exp As Exception
            ' The flag is passed before it is set, so ErrHandling sees False on the first error
            ' and True on every later error of any routine that shares gbPrevErrEncountered.
            m_LogEvent.ErrHandling("DrawPlotBackground", exp.Message, gstrErrLastAction, gbPrevErrEncountered)

            If Not gbPrevErrEncountered Then
                gbPrevErrEncountered = True
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Draws a centred two-line watermark over each visible plot rectangle, and only when
    ''' bTrialVersion is True; otherwise it draws nothing.
    ''' </summary>
    Private Sub DisplayTrialMsg()
        'This subroutine puts the Trial message on the images.

        Dim TrialFont As Font
        Dim FontSz As Single

        Dim lColor, lR, lG As Integer
        Dim bB As Integer
        Dim clrBackground As Color
        Dim mstring As String
        Dim iY As Integer

        Try
            If bTrialVersion = True Then
                mstring = "T r i a l   T r i a l   T r i a l" & vbCrLf & "T r i a l   T r i a l   T r i a l"

                gstrErrLastAction = "Get plot's properties"
                ' The background is judged from the plot colour, or from the control colour or
                ' gradient start when the plot is transparent. This is the same choice
                ' DrawPlotBackground makes, so the watermark contrasts with what was actually
                ' painted.
                With m_Plot
                    clrBackground = .BackColor
                    If .Transparent Then
                        If m_Gradient.GradientOption = GradientOptions.goNone Then
                            clrBackground = m_BackColor
                        Else
                            clrBackground = m_Gradient.StartColor
                        End If
                    End If
                End With

                If m_YStacking Then
                    gstrErrLastAction = "Trial"
                    ' The format is set once before the loop because nothing inside the loop
                    ' changes gMyStringFormat.
                    With gMyStringFormat
                        .Alignment = StringAlignment.Center
                        .LineAlignment = StringAlignment.Center
                    End With

                    For iY = FirstYStackIndex To LastYStackIndex
                        If m_YStack(iY).Visible And gScaleHeight(iY) > 0 And gScaleWidth > 0 Then
                            gstrErrLastAction = "Create plot " & iY
                            gMyRectangle.X = gScaleLeft
                            gMyRectangle.Y = gScaleTop(iY)
                            gMyRectangle.Width = gScaleWidth
                            gMyRectangle.Height = gScaleHeight(iY)

                            ' ToOle packs the colour as 0x00BBGGRR, so masking and dividing by 256
                            ' and 65536 pulls out red, green and blue.
                            lColor = ColorTranslator.ToOle(clrBackground)
                            lR = (lColor And &HFF&)
                            lG = (lColor And &HFF00&) / &H100 '256
                            bB = (lColor And &HFF0000) / &H10000 '65536
                            ' Only when all three channels lie between 171 and 231 inclusive does
                            ' the text turn white; any other background gets light gray. For
                            ' example, Color.Silver (192, 192, 192) gives white, and white (255,
                            ' 255, 255) gives light gray.
                            If lR >= 171 And lR <= 231 And (lG >= 171 And lG <= 231) And (bB >= 171 And bB <= 231) Then
                                gMyTrialSolidBrush.Color = Color.White
                            Else
                                gMyTrialSolidBrush.Color = Color.LightGray
                            End If

                            gstrErrLastAction = "Draw Trial string for plot " & iY
                            ' The font is one eighth of the picture height, with a floor of 9. A
                            ' height of 240 gives 30, and a height of 60 gives 7, which is raised
                            ' to 9.
                            FontSz = GraphPicture(iY).Height \ 8
                            If FontSz < 9 Then
                                FontSz = 9
                            End If

                            ' A new font is made and disposed for each plot because the size
                            ' depends on that plot's height.
                            TrialFont = New Font("Arial", FontSz, FontStyle.Regular)
                            gGraphics.DrawString(mstring, TrialFont, gMyTrialSolidBrush, gMyRectangle, gMyStringFormat)
                            TrialFont.Dispose()
                        End If
                    Next 'For iY = FirstYStackIndex To LastYStackIndex
                Else
                    If gScaleHeight(0) > 0 And gScaleWidth > 0 Then
                        iY = 0
                        gstrErrLastAction = "Create plot"
                        gMyRectangle.X = gScaleLeft
                        gMyRectangle.Y = gScaleTop(0)
                        gMyRectangle.Width = gScaleWidth
                        gMyRectangle.Height = gScaleHeight(0)

                        gstrErrLastAction = "Trial"
                        With gMyStringFormat
                            .Alignment = StringAlignment.Center
                            .LineAlignment = StringAlignment.Center
                        End With

                        lColor = ColorTranslator.ToOle(clrBackground)
                        lR = (lColor And &HFF&)
                        lG = (lColor And &HFF00&) / &H100 '256
                        bB = (lColor And &HFF0000) / &H10000 '65536
                        If lR >= 171 And lR <= 231 And (lG >= 171 And lG <= 231) And (bB >= 171 And bB <= 231) Then
                            gMyTrialSolidBrush.Color = Color.White
                        Else
                            gMyTrialSolidBrush.Color = Color.LightGray
                        End If

                        gstrErrLastAction = "DrawString"
                        FontSz = GraphPicture(iY).Height \ 8
                        If FontSz < 9 Then
                            FontSz = 9
                        End If

                        TrialFont = New Font("Arial", FontSz, FontStyle.Regular)
                        gGraphics.DrawString(mstring, TrialFont, gMyTrialSolidBrush, gMyRectangle, gMyStringFormat)
                        TrialFont.Dispose()
                    End If
                End If

            End If 'If bTrialVersion = True Then

        Catch exp As Exception
            m_LogEvent.ErrHandling("DisplayTrialMsg", exp.Message, gstrErrLastAction, gbPrevErrEncountered)

            If Not gbPrevErrEncountered Then
                gbPrevErrEncountered = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes TRIALNET_EXP_MSG centred in whatever rectangle gMyRectangle holds on entry, so the
    ''' caller must set gMyRectangle first; the font size also comes from that rectangle's height.
    ''' </summary>
    Private Sub DrawTrialExpiredMsg()
        'When the trial message has expired after 5 minutes, display a time out message in the center of the band.
        '

        Dim lColor, lR, lG As Integer
        Dim bB As Integer
        Dim clrBackground As System.Drawing.Color
        Dim mstring As String
        Dim TrialFont As Font
        Dim FontSz As Single

        Try
            ' InitToolbarState runs before any drawing, so it still runs even if the drawing below
            ' fails.
            InitToolbarState()
            mstring = TRIALNET_EXP_MSG

            ' Unlike DisplayTrialMsg, the plot colour is ignored here; only the control background
            ' or gradient start is tested.
            If m_Gradient.GradientOption = GradientOptions.goNone Then
                clrBackground = m_BackColor
            Else
                clrBackground = m_Gradient.StartColor
            End If

            With gMyStringFormat
                .Alignment = StringAlignment.Center
                .LineAlignment = StringAlignment.Center
            End With

            lColor = ColorTranslator.ToOle(clrBackground)
            lR = (lColor And &HFF&)
            lG = (lColor And &HFF00&) / &H100 '256
            bB = (lColor And &HFF0000) / &H10000 '65536
            ' This is the same 171 to 231 per-channel test used for the watermark, choosing white
            ' or light gray text.
            If lR >= 171 And lR <= 231 And (lG >= 171 And lG <= 231) And (bB >= 171 And bB <= 231) Then
                gMyTrialSolidBrush.Color = Color.White
            Else
                gMyTrialSolidBrush.Color = Color.LightGray
            End If

            gstrErrLastAction = "DrawString"
            ' Integer division gives one eighth of the rectangle height with a minimum of 9. For
            ' example, a height of 100 gives 12.
            FontSz = gMyRectangle.Height \ 8
            If FontSz < 9 Then
                FontSz = 9
            End If

            TrialFont = New Font("Arial", FontSz, FontStyle.Regular)
            gGraphics.DrawString(mstring, TrialFont, gMyTrialSolidBrush, gMyRectangle, gMyStringFormat)
            TrialFont.Dispose()


        Catch exp As Exception
            m_LogEvent.ErrHandling("DrawTrialExpiredMsg", exp.Message, gstrErrLastAction, gbPrevErrEncountered)

            If Not gbPrevErrEncountered Then
                gbPrevErrEncountered = True
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Returns |height·sin(angle) + width·cos(angle)|, with angle in radians as Math.Sin and
    ''' Math.Cos expect. For example, angle 0 gives width, π/2 gives height, and π/4 with width 10
    ''' and height 4 gives about 9.9.
    ''' </summary>
    Private Function CalcEffectiveWidth(ByVal angle As Single, ByVal width As Double, ByVal height As Double) As Double
        CalcEffectiveWidth = Math.Abs(height * Math.Sin(angle) + width * Math.Cos(angle))
    End Function

    ''' <summary>
    ''' Draws one legend row's sample of profile iProfNum: a line across the image column, then a
    ''' marker centred on it. The marker is drawn after the line, so it covers the line. The routine
    ''' leaves gMyPen and gMySolidBrush changed, so a caller must set them again before its own use.
    ''' </summary>
    Private Sub DrawLegendProfile(ByVal iProfNum As Integer, ByVal iTop As Integer, ByVal iHeight As Integer)
        Dim iStartX, iPLen, iMidY As Integer
        Dim iMarkerOffset, iMarkerX, iMarkerY, iMarkerSz As Integer
        Dim Markers() As PointF

        Try
            gstrErrLastAction = ""
            ' iHeight \ 2 puts the sample at the vertical middle of the row. For example, a
            ' 15-pixel row gives iMidY = 7.
            iMidY = iHeight \ 2 'Line and Marker must be drawn to the middle to align with the text.
            ' Every marker is centred at LegendView.Left + 2 + 12, that is 14 pixels into the
            ' image column.
            iMarkerOffset = 12 'Centre X coord for markers.
            iStartX = LegendView.Left

            With m_Profile(iProfNum)
                ' The line is drawn only for the custom line option; with no line and no marker
                ' the row keeps an empty image column.
                If .LineOption = LineOptions.loCustom Then
                    gstrErrLastAction = "Display line property"
                    gMyPen.Color = .LineColor
                    gMyPen.Width = .LineWidth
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
                    ' The sample line runs from 3 pixels in to cLEGENDIMAGEWIDTH, the same width
                    ' DisplayLegend later skips before the label text.
                    gGraphics.DrawLine(gMyPen, iStartX + 3, iTop + iMidY, iStartX + cLEGENDIMAGEWIDTH, iTop + iMidY)
                End If
                If .MarkerOption = LineOptions.loCustom Then
                    gstrErrLastAction = "Display marker property"
                    gMyPen.Color = .MarkerBorderColor
                    gMyPen.Width = 1
                    gMyPen.DashStyle = DashStyle.Solid
                    gMySolidBrush.Color = .MarkerFillColor
                    iMarkerSz = .MarkerSize
                    ' Marker size is capped at 5, so a marker spans at most 10 pixels whatever
                    ' size the plot uses. For example, MarkerSize 8 becomes 5.
                    If iMarkerSz > 5 Then iMarkerSz = 5
                    Select Case .MarkerStyle
                        Case MarkerStyleOptions.msCircle
                            ' The bounding box starts iMarkerSz to the left of and above the
                            ' centre. With size 5 that is a 10 by 10 box from centre−5 to
                            ' centre+5.
                            iMarkerX = iStartX + 2 + iMarkerOffset - iMarkerSz
                            iMarkerY = iTop + iMidY - iMarkerSz
                            ' A full 0 to 360 pie and arc produce a filled circle with a 1-pixel
                            ' border.
                            gGraphics.FillPie(gMySolidBrush, iMarkerX, iMarkerY, 2 * iMarkerSz, 2 * iMarkerSz, 0, 360)
                            gGraphics.DrawArc(gMyPen, iMarkerX, iMarkerY, 2 * iMarkerSz, 2 * iMarkerSz, 0, 360)
                        Case MarkerStyleOptions.msSquare
                            iMarkerX = iStartX + 2 + iMarkerOffset - iMarkerSz
                            iMarkerY = iTop + iMidY - iMarkerSz
                            gGraphics.FillRectangle(gMySolidBrush, iMarkerX, iMarkerY, 2 * iMarkerSz, 2 * iMarkerSz)
                            gGraphics.DrawRectangle(gMyPen, iMarkerX, iMarkerY, 2 * iMarkerSz, 2 * iMarkerSz)
                        Case MarkerStyleOptions.msDiamond
                            iPLen = 4
                            ' ReDim Markers(4) makes five points, indices 0 to 4: top, left,
                            ' bottom, right, and then the top again.
                            ReDim Markers(iPLen)
                            Markers(0).X = iStartX + 2 + iMarkerOffset : Markers(0).Y = iTop + iMidY - iMarkerSz
                            Markers(1).X = iStartX + 2 + iMarkerOffset - iMarkerSz : Markers(1).Y = iTop + iMidY
                            Markers(2).X = iStartX + 2 + iMarkerOffset : Markers(2).Y = iTop + iMidY + iMarkerSz
                            Markers(3).X = iStartX + 2 + iMarkerOffset + iMarkerSz : Markers(3).Y = iTop + iMidY
                            ' The last point repeats the first, so the outline closes on the
                            ' starting vertex.
                            Markers(iPLen) = Markers(0)
                            gGraphics.FillPolygon(gMySolidBrush, Markers)
                            gGraphics.DrawPolygon(gMyPen, Markers)
                        Case MarkerStyleOptions.msTriangle
                            iPLen = 3
                            ' ReDim Markers(3) gives four points: the apex, the two base corners,
                            ' and the apex repeated at index 3.
                            ReDim Markers(iPLen)
                            Markers(0).X = iStartX + 2 + iMarkerOffset : Markers(0).Y = iTop + iMidY - iMarkerSz
                            Markers(1).X = iStartX + 2 + iMarkerOffset - iMarkerSz : Markers(1).Y = iTop + iMidY + iMarkerSz
                            Markers(2).X = iStartX + 2 + iMarkerOffset + iMarkerSz : Markers(2).Y = iTop + iMidY + iMarkerSz
                            Markers(iPLen) = Markers(0)
                            gGraphics.FillPolygon(gMySolidBrush, Markers)
                            gGraphics.DrawPolygon(gMyPen, Markers)
                    End Select
                End If
            End With ' m_Profile(iProfNum)

        Catch exp As Exception
            m_LogEvent.ErrHandling("DrawLegendProfile", exp.Message, gstrErrLastAction, gbPrevErrEncountered)

            If Not gbPrevErrEncountered Then
                gbPrevErrEncountered = True
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Counts the legend rows, sizes LegendView and LegendScrollbar to fit the plot height,
    ''' optionally frames the legend, then draws only the rows from TopRowIndex onward that fit one
    ''' page. It records in LegendRow what each drawn row shows: a scale label when ProfileLabel is
    ''' False, or a profile when it is True. When bDispProfileYCoord is True, each profile row also
    ''' shows the profile's y value at the stored x position.
    ''' </summary>
    Private Sub DisplayLegend(ByVal bDispProfileYCoord As Boolean, ByVal mGraphics As Graphics)
        'This function draws the legend area depending on the property object m_Legend state.
        '
        ' bDispProfileYCoord = This dictates if the cursor position will affect the y-coordinate displayed on
        ' the legend area. True means it will and False means it will not.
        '
        'Comments:
        ' 1. Apply new framework. Done March 30th 2000.

        Dim bLowerColorDepth As Boolean
        Dim iColor As Integer
        Dim iRed, iGreen, iBlue As Integer
        Dim lmt As Integer
        Dim lblHeight As Integer
        Dim iYCord As Double
        Dim row As Integer
        Dim pid As Integer
        Dim bDrawScrollbar As Boolean
        Dim iOffset As Integer
        Dim legLeft, legTop, legWidth As Integer
        Dim legHeight As Integer
        Dim strLabel, strProfileYValue As String
        Dim iTemp, iNumDecimalPlaces As Integer
        Dim iXScaleIndex, iLegendRowIndex As Integer
        Dim LegendBackBrush As SolidBrush

        ' The brush is released in Finally, so it is disposed even when an Exit Sub below leaves
        ' early.
        LegendBackBrush = New SolidBrush(m_BackColor)

        Try

            'Determine if the current object backcolor is dark, regardless red, green or blue.
            iColor = ColorTranslator.ToOle(m_BackColor)
            ' ToOle packs the colour as 0x00BBGGRR, so the low byte holds red.
            iRed = (iColor And &HFF&)
            iGreen = (iColor And &HFF00&) / &H100 '256
            iBlue = (iColor And &HFF0000) / &H10000 '65536
            ' A background is treated as dark only when red, green and blue are all 120 or less;
            ' the flag then switches the frame to light gray.
            If iBlue <= 120 And iGreen <= 120 And iRed <= 120 Then
                bLowerColorDepth = True
            Else
                bLowerColorDepth = False
            End If
            ' lmt is the last Y scale index; with m_NumYScales = 0 it is −1 and both scale loops
            ' run zero times.
            lmt = m_NumYScales - 1

            bDrawScrollbar = False

            lblHeight = LegendFont.Height

            'Determine the number of rows needed to display all the scales, profiles and pen color for each
            gstrErrLastAction = "Determine Height"
            ' The total is one row per non-empty scale label (only when YScaleVisible is set) plus
            ' one per profile whose DisplayInLegend is True. For example, 2 labelled scales with 3
            ' and 2 profiles, one of them hidden, give 2 + 5 − 1 = 6 rows.
            NumLegendRows = 0
            If m_Legend.YScaleVisible Then
                For row = 0 To lmt
                    If m_YAxis(row).Scale.Label <> "" Then
                        'Count one more row for Y Scale's text.
                        NumLegendRows = NumLegendRows + 1
                    End If
                Next row
            End If
            'Add up number of profiles for each scale
            For row = 0 To lmt
                ' All profiles of the scale are added first, and each hidden one is then taken
                ' back off.
                NumLegendRows = NumLegendRows + LegendDisplay(row).NumProfile
                For pid = 0 To LegendDisplay(row).NumProfile - 1
                    iTemp = LegendDisplay(row).Profile(pid).ProfileNum 'index of profile in profile collection
                    If Not m_Profile(iTemp).DisplayInLegend Then
                        NumLegendRows = NumLegendRows - 1
                    End If
                Next pid
            Next row

            ' The page starts as every row and is cut down below only when the rows do not fit.
            NumLegendRowsPerPage = NumLegendRows

            If NumLegendRows > 0 Then
                gstrErrLastAction = "Adjust legend height, rows = " & NumLegendRows
                ' The legend is one font height per row. For example, 6 rows at 15 pixels gives a
                ' height of 90.
                LegendView.Height = lblHeight * NumLegendRows
                ' A first picture with no height means there is nothing to fit the legend against,
                ' so the routine stops without drawing.
                If GraphPicture(FirstYStackIndex).Height <= 0 Then
                    Exit Sub
                End If
                If m_YStacking Then
                    'iTemp is the height of all the YStacks.
                    iTemp = GraphPicture(LastYStackIndex).Top - GraphPicture(FirstYStackIndex).Top + GraphPicture(LastYStackIndex).Height
                    If iTemp <= 0 Then
                        Exit Sub
                    End If
                    If LegendView.Height > iTemp Then
                        ' The height is rounded down to whole rows that fit. For example, a span
                        ' of 100 with 15-pixel rows gives 90, which is 6 rows per page, and the
                        ' scrollbar is turned on.
                        LegendView.Height = lblHeight * (iTemp \ lblHeight)
                        NumLegendRowsPerPage = LegendView.Height \ lblHeight
                        ' A span shorter than one row gives zero rows per page, and the legend is
                        ' not drawn.
                        If NumLegendRowsPerPage <= 0 Then
                            Exit Sub
                        End If
                        bDrawScrollbar = True
                    End If
                Else
                    If LegendView.Height > GraphPicture(0).Height Then
                        LegendView.Height = lblHeight * (GraphPicture(0).Height \ lblHeight)
                        NumLegendRowsPerPage = LegendView.Height \ lblHeight
                        If NumLegendRowsPerPage <= 0 Then
                            Exit Sub
                        End If
                        bDrawScrollbar = True
                    End If
                End If

                ' The scrollbar runs over every row, and LargeChange equals the page size, so one
                ' page step moves by a full page. A TopRowIndex outside Minimum to Maximum makes
                ' the Value setter throw, and that error lands in the Catch below.
                With LegendScrollbar
                    .Height = LegendView.Height - 1
                    .Minimum = 0
                    .Maximum = NumLegendRows - 1
                    .SmallChange = 1
                    .LargeChange = NumLegendRowsPerPage
                    .Value = TopRowIndex
                End With

                If m_Legend.BorderVisible Then
                    legLeft = LegendView.Left
                    legTop = LegendView.Top
                    If bDrawScrollbar Then
                        ' When the scrollbar is shown, the frame is widened by the scrollbar's
                        ' width so it encloses the scrollbar too.
                        legWidth = LegendView.Width + LegendScrollbar.Width
                    Else
                        legWidth = LegendView.Width
                    End If
                    legHeight = LegendView.Height

                    With gMyRectangle
                        .X = legLeft
                        .Y = legTop
                        .Width = legWidth
                        .Height = legHeight
                    End With
                    ' A light gray frame is used on dark backgrounds and black on all others.
                    If bLowerColorDepth Then
                        gMyPen.Color() = Color.LightGray
                    Else
                        gMyPen.Color() = Color.Black
                    End If
                    gMyPen.Width() = 1
                    gMyPen.DashStyle = DashStyle.Solid
                    gGraphics.DrawRectangle(gMyPen, gMyRectangle)
                End If

                If bDrawScrollbar Then
                    LegendScrollbar.Visible = True
                Else
                    LegendScrollbar.Visible = False
                End If

                'Displaying the contents of LegendDisplay (Determine by row's number)

                With gMyStringFormat
                    .Alignment = StringAlignment.Near
                    .LineAlignment = StringAlignment.Near
                End With

                ' The cursor is reset to the top-left of LegendView; each drawn row moves legTop
                ' down by one font height.
                legLeft = LegendView.Left
                legTop = LegendView.Top
                legHeight = lblHeight
                legWidth = LegendView.Width
                gstrErrLastAction = "Display contents of LegendDisplay"
                ' iOffset counts every logical row, drawn or not, while iLegendRowIndex counts
                ' only the rows drawn on this page.
                iOffset = 0
                iLegendRowIndex = 0

                For row = 0 To lmt

                    strLabel = m_YAxis(row).Scale.Label
                    If m_Legend.YScaleVisible And strLabel <> "" Then
                        ' Only rows with TopRowIndex ≤ iOffset < TopRowIndex +
                        ' NumLegendRowsPerPage are drawn. For example, with TopRowIndex 4 and a
                        ' page of 6, rows 4 to 9 are drawn and rows 0 to 3 are only counted.
                        If iOffset >= TopRowIndex And iOffset < (TopRowIndex + NumLegendRowsPerPage) Then
                            'a multiline string label would crash the legend so, to avoid it, here replace a carriage return
                            '+line feed with a space before drawing it into the legend
                            If InStr(strLabel, vbCrLf) > 0 Then
                                ' Replacing CRLF with a space keeps the label on the single line
                                ' its row allows.
                                strLabel = Replace(strLabel, vbCrLf, " ")
                            End If
                            With gMyRectangle
                                .X = legLeft
                                .Y = legTop
                                .Width = legWidth + 1
                                .Height = legHeight
                            End With
                            gMySolidBrush.Color() = m_YAxis(row).Scale.LabelColor
                            gGraphics.DrawString(strLabel, LegendFont, gMySolidBrush, gMyRectangle, gMyStringFormat)
                            'Record the output to the LegendRow() array. This will contain text only output.
                            With LegendRow(iLegendRowIndex)
                                ' For a scale row, Num holds the scale index, while for a profile
                                ' row it holds the profile index, so a reader of LegendRow must
                                ' check ProfileLabel first.
                                .ProfileLabel = False
                                .Num = row
                            End With
                            iLegendRowIndex = iLegendRowIndex + 1
                            legLeft = LegendView.Left
                            legTop = legTop + lblHeight
                            legHeight = lblHeight
                            legWidth = LegendView.Width
                        End If
                        ' The counter advances even when the row is off the page, so that the page
                        ' window stays aligned with the logical row order.
                        iOffset = iOffset + 1
                    End If
                    For pid = 0 To LegendDisplay(row).NumProfile - 1
                        iTemp = LegendDisplay(row).Profile(pid).ProfileNum 'index of profile in profile collection
                        strLabel = " " & LegendDisplay(row).Profile(pid).Label
                        ' Hidden profiles neither take a row nor advance iOffset, which matches
                        ' the subtraction made while counting.
                        If m_Profile(iTemp).DisplayInLegend Then
                            If iOffset >= TopRowIndex And iOffset < (TopRowIndex + NumLegendRowsPerPage) Then
                                'Add the Profile line and marker code to the DrawLine procedure and call it here
                                gstrErrLastAction = "Profile (" & iTemp & ") line/marker"
                                ' The line or marker sample fills the image column at the row's
                                ' top and height before the label is drawn to its right.
                                DrawLegendProfile(iTemp, legTop, legHeight)

                                gstrErrLastAction = "Profile (" & iTemp & ") Label"
                                ' The label starts after the image column and uses the scale's
                                ' label colour, so all profiles of one scale share a colour.
                                legLeft = LegendView.Left + cLEGENDIMAGEWIDTH
                                legWidth = LegendView.Width - cLEGENDIMAGEWIDTH
                                With gMyRectangle
                                    .X = legLeft
                                    .Y = legTop
                                    .Width = legWidth + 1
                                    .Height = legHeight
                                End With
                                gMySolidBrush.Color() = m_YAxis(row).Scale.LabelColor
                                gGraphics.DrawString(strLabel, LegendFont, gMySolidBrush, gMyRectangle, gMyStringFormat)

                                If bDispProfileYCoord Then
                                    'MUST CALCULATE OUT THE Y-VALUE BASED ON LAST STORED X-VALUE.
                                    gstrErrLastAction = "Profile (" & iTemp & ") y-coordinate"
                                    ' The value is right-aligned in a LegendProfValWidth-wide
                                    ' strip at the legend's right edge, so it can overlap the end
                                    ' of a long label.
                                    legLeft = LegendView.Left + LegendView.Width - LegendProfValWidth
                                    legWidth = LegendProfValWidth

                                    With gMyRectangle
                                        .X = legLeft
                                        .Y = legTop + 1
                                        .Width = legWidth
                                        .Height = legHeight - 1
                                    End With
                                    With gMyStringFormat
                                        .Alignment = StringAlignment.Far
                                        .LineAlignment = StringAlignment.Far
                                    End With

                                    iXScaleIndex = m_Profile(iTemp).XScale
                                    ' For a log X scale, XValForProfile holds the base-10
                                    ' exponent, so it is raised back. For example, a stored 2
                                    ' gives x = 100.
                                    If XLogScale(iXScaleIndex) Then
                                        strProfileYValue = ProfileYValue(iTemp, 10 ^ XValForProfile(iXScaleIndex))
                                    Else
                                        strProfileYValue = ProfileYValue(iTemp, XValForProfile(iXScaleIndex))
                                    End If
                                    With m_YAxis(row).Scale
                                        ' An empty string from ProfileYValue means there is no
                                        ' value; the strip is then drawn with empty text.
                                        If strProfileYValue = "" Then
                                            strLabel = ""
                                        Else
                                            iYCord = CDbl(strProfileYValue)
                                            ' Date/time scales treat the number as an OLE
                                            ' Automation date, and all other scales use numeric
                                            ' formatting.
                                            If .FormatStyle = FormatStyles.fsDateTime Then
                                                strLabel = " " & Format(DateTime.FromOADate(iYCord), .DateTimeFormat)
                                            ElseIf .NumericFormat = cNUMERICAUTOFORMAT Then
                                                ' Auto format asks CalcNumDec for the decimal
                                                ' places. The FormatNumber arguments keep a leading
                                                ' zero, show negatives with a minus sign rather than
                                                ' parentheses, and group digits.
                                                iNumDecimalPlaces = CalcNumDec(iYCord, typYScale(row))
                                                strLabel = " " & FormatNumber(iYCord, iNumDecimalPlaces, Microsoft.VisualBasic.TriState.True, Microsoft.VisualBasic.TriState.False, Microsoft.VisualBasic.TriState.True)
                                            Else
                                                strLabel = " " & Format(iYCord, .NumericFormat)
                                            End If
                                        End If
                                    End With
                                    ' The value text goes to the passed mGraphics, while every
                                    ' other item in this routine goes to gGraphics, so the caller
                                    ' decides which surface receives the value.
                                    mGraphics.DrawString(strLabel, LegendFont, gMySolidBrush, gMyRectangle, gMyStringFormat)
                                End If 'bDispProfileYCoord

                                'Record the output to the LegendRow() array. This will contain profile only output.
                                With gMyStringFormat
                                    ' Near alignment is restored because the value strip switched
                                    ' the shared format to Far, and the next label expects Near.
                                    .Alignment = StringAlignment.Near
                                    .LineAlignment = StringAlignment.Near
                                End With
                                legLeft = LegendView.Left
                                legTop = legTop + lblHeight
                                legHeight = lblHeight
                                legWidth = LegendView.Width
                                With LegendRow(iLegendRowIndex)
                                    .ProfileLabel = True
                                    .Num = iTemp
                                End With
                                iLegendRowIndex = iLegendRowIndex + 1
                            End If
                            ' This advances past a displayed profile row whether or not it fell on
                            ' the page.
                            iOffset = iOffset + 1
                        End If 'm_Profile(iTemp).DisplayInLegend
                    Next pid
                Next row
            End If

        Catch exp As Exception
            m_LogEvent.ErrHandling("DisplayLegend", exp.Message, gstrErrLastAction, gbPrevErrEncountered)

            If Not gbPrevErrEncountered Then
                gbPrevErrEncountered = True
            End If
        Finally
            ' The brush is disposed here on every path: normal end, early Exit Sub, or exception.
            LegendBackBrush.Dispose()
        End Try
    End Sub

End Class
