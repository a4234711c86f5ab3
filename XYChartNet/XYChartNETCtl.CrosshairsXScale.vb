Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D

Partial Public Class XYChartNETCtl
    Inherits System.Windows.Forms.UserControl

    ' variables of the various controls
#Region "Variables"
    'Constants for tickmark display
    Private Const cMINMINORSCALE As Double = 1.0E-13

    ' global error state variables

    'Scale screen positions

    'variables for populating the X- and Y-crosshair values

    ' the following variables are used to calculate and format the scale values
    ' for the crosshair coordinates (x and y values)
#End Region

#Region "Private Methods called within this UserControl"
    '     <summary>
    '     Controls the display of the crosshairs and its corresponding coordinates
    ' 	as well as the actual plotting of the profile data in the y vs x mode.
    '     </summary>
    '     <param name="x">X value of the crosshair</param>
    '     <param name="y">Y value of the crosshair</param>
    '     <param name="YIndex">Index of the y-stacked graph that is expanded</param>
    '     <param name="mGraphics">Graphics object of the window in which the
    '     crosshair and its corresponding coordinates are created/erased</param>
    Private Sub DisplayCrosshairsNCoords(ByVal x As Double, ByVal y As Double, ByVal YIndex As Integer, ByVal mGraphics As System.Drawing.Graphics)
        ' variables used to store crosshair coordinates (x and y values)
        ' and display crosshair coordinate information
        Dim BackColor As Color
        Dim XCrossHairHeight As Integer
        Dim XCrossHairWidth As Integer
        Dim XCrossHairLeft As Integer
        Dim XCrossHairTop As Integer
        Dim YCrossHairHeight As Integer
        Dim YCrossHairWidth As Integer
        Dim YCrossHairLeft As Integer
        Dim YCrossHairTop As Integer
        Dim iXIndex As Integer
        Dim iYIndex As Integer
        Dim xScaleLastIndex As Integer
        Dim yScaleLastIndex As Integer
        Dim XScale() As String 'Stores the X scale values
        Dim YScale() As String 'Stores the Y scale values
        Dim YValForProfile() As Double

        ' various loop variables
        Dim k As Integer
        Dim yStack As Integer
        Dim iYScaleStart As Integer
        Dim iYScaleEnd As Integer
        Dim YStart As Integer
        Dim YEnd As Integer
        Dim NumLabelLines As Integer
        Dim YScaleWidth As Integer
        Dim CoordsTop As Integer
        Dim CoordsHeight As Integer
        Dim CoordsWidth As Integer
        Dim YScaleLeft As Integer

        Try
            ' Cleared so an error before the first step is not logged under a stale step name from
            ' an earlier call.
            gstrErrLastAction = ""

            ' With zero scales the last index is -1 and the loops below run zero times.
            xScaleLastIndex = m_NumXScales - 1
            yScaleLastIndex = m_NumYScales - 1

            ReDim XScale(xScaleLastIndex)
            ReDim YScale(yScaleLastIndex)
            ReDim YValForProfile(yScaleLastIndex)

            For iXIndex = 0 To xScaleLastIndex

                ' initialize values
                ' used for calculating scale values
                MinX(iXIndex) = typXScale(iXIndex).Results.dAbsMin
                MaxX(iXIndex) = typXScale(iXIndex).Results.dAbsMax
                MinLogX(iXIndex) = typXScale(iXIndex).Results.dLogAbsMin
                MaxLogX(iXIndex) = typXScale(iXIndex).Results.dLogAbsMax

            Next iXIndex

            For iXIndex = 0 To xScaleLastIndex
                ' calculate x coordinate value
                gstrErrLastAction = "update X coordinate"
                With m_XAxis(iXIndex).Scale

                    ' determine x values for profile
                    If XLogScale(iXIndex) Then
                        If .Invert Then
                            ' With Invert the left edge of the scale maps to the maximum. Example:
                            ' gScaleLeft 50, gScaleWidth 400, x 150 gives a fraction of 0.25, so a
                            ' log range of 0 to 3 yields an exponent of 2.25.
                            XValForProfile(iXIndex) = (-(x - gScaleLeft) / gScaleWidth) * (MaxLogX(iXIndex) - MinLogX(iXIndex)) + MaxLogX(iXIndex)

                        Else
                            ' Log scales store and interpolate the exponent, not the value.
                            ' Example: MinLogX 0, MaxLogX 3, fraction 0.5 gives 1.5, which is
                            ' formatted below as 10 ^ 1.5, about 31.62.
                            XValForProfile(iXIndex) = (((x - gScaleLeft) / gScaleWidth) * (MaxLogX(iXIndex) - MinLogX(iXIndex))) + MinLogX(iXIndex)

                        End If
                        ' CalcNumDec is given the real value 10 ^ exponent, not the exponent
                        ' itself.
                        NumDecimalsX(iXIndex) = CalcNumDec(10 ^ XValForProfile(iXIndex), typXScale(iXIndex))
                    Else
                        If .Invert Then
                            ' Linear, inverted. Example: gScaleLeft 50, gScaleWidth 400, x 150,
                            ' MinX 0, MaxX 100 gives 100 - 0.25 * 100 = 75.
                            XValForProfile(iXIndex) = ((-(x - gScaleLeft) / gScaleWidth) * (MaxX(iXIndex) - MinX(iXIndex))) + MaxX(iXIndex)

                        Else
                            ' Linear, not inverted. The same example gives 0 + 0.25 * 100 = 25.
                            XValForProfile(iXIndex) = (((x - gScaleLeft) / gScaleWidth) * (MaxX(iXIndex) - MinX(iXIndex))) + MinX(iXIndex)

                        End If
                        ' determine the number of significant decimals
                        NumDecimalsX(iXIndex) = CalcNumDec(XValForProfile(iXIndex), typXScale(iXIndex))

                    End If

                    ' Only X scale 0 feeds XCrossHairValue. A NaN there, for example 0 / 0 from a
                    ' zero gScaleWidth with x at gScaleLeft, leaves the method before anything is
                    ' drawn.
                    If iXIndex = 0 Then
                        If Double.IsNaN(XValForProfile(0)) Then
                            Exit Sub
                        Else
                            XCrossHairValue = XValForProfile(0)
                        End If
                    End If


                    If .FormatStyle = FormatStyles.fsDateTime Then
                        ' The value is treated as an OLE Automation date. Date.FromOADate throws
                        ' on values outside its valid range, and that exception ends in the Catch
                        ' below.
                        XScale(iXIndex) = Format(Date.FromOADate(XValForProfile(iXIndex)), .DateTimeFormat)
                    ElseIf XLogScale(iXIndex) Then
                        If .NumericFormat = cNUMERICAUTOFORMAT Then
                            ' The TriState arguments mean: leading zero on, parentheses for
                            ' negatives off, digit grouping on.
                            XScale(iXIndex) = FormatNumber(10 ^ XValForProfile(iXIndex), NumDecimalsX(iXIndex), TriState.True, TriState.False, TriState.True)
                        Else
                            XScale(iXIndex) = Format(10 ^ (XValForProfile(iXIndex)), .NumericFormat)
                        End If
                    Else
                        If .NumericFormat = cNUMERICAUTOFORMAT Then
                            XScale(iXIndex) = FormatNumber(XValForProfile(iXIndex), NumDecimalsX(iXIndex), TriState.True, TriState.False, TriState.True)
                        Else
                            XScale(iXIndex) = Format(XValForProfile(iXIndex), .NumericFormat)
                        End If
                    End If
                End With

                ' Pads the text with one space on each side. The padded string is the one that is
                ' measured and drawn.
                XScale(iXIndex) = " " & XScale(iXIndex) & " "

            Next iXIndex

            For iYIndex = 0 To yScaleLastIndex

                MinY(iYIndex) = typYScale(iYIndex).Results.dAbsMin
                MaxY(iYIndex) = typYScale(iYIndex).Results.dAbsMax
                MinLogY(iYIndex) = typYScale(iYIndex).Results.dLogAbsMin
                MaxLogY(iYIndex) = typYScale(iYIndex).Results.dLogAbsMax

            Next iYIndex

            For iYIndex = 0 To yScaleLastIndex

                ' update y coordinate
                gstrErrLastAction = "update Y coordinate (" & iYIndex & ")"

                k = 0
                ' k picks the stacked graph that owns this Y scale, so its own top and height are
                ' used. Without stacking every Y scale uses graph 0.
                If m_YStacking Then k = ArrYScalesYStack(iYIndex)

                With m_YAxis(iYIndex).Scale
                    If YLogScale(iYIndex) Then
                        If .Invert Then
                            YValForProfile(iYIndex) = (((y - gScaleTop(k)) / gScaleHeight(k)) * (MaxLogY(iYIndex) - MinLogY(iYIndex))) + MinLogY(iYIndex)
                        Else
                            ' Pixel Y grows downward, so without Invert the top of the graph maps
                            ' to the maximum. Example: gScaleTop 20, gScaleHeight 200, y 70, MinY
                            ' 0, MaxY 100 gives 100 - 0.25 * 100 = 75.
                            YValForProfile(iYIndex) = (((-(y - gScaleTop(k)) / gScaleHeight(k)) * (MaxLogY(iYIndex) - MinLogY(iYIndex))) + MaxLogY(iYIndex))
                        End If
                        NumDecimalsY(iYIndex) = CalcNumDec(10 ^ YValForProfile(iYIndex), typYScale(iYIndex))
                    Else
                        If .Invert Then
                            ' Inverted, the top maps to the minimum. The same example gives 25.
                            YValForProfile(iYIndex) = (((y - gScaleTop(k)) / gScaleHeight(k)) * (MaxY(iYIndex) - MinY(iYIndex))) + MinY(iYIndex)
                        Else
                            YValForProfile(iYIndex) = (((-(y - gScaleTop(k)) / gScaleHeight(k)) * (MaxY(iYIndex) - MinY(iYIndex))) + MaxY(iYIndex))
                        End If
                        NumDecimalsY(iYIndex) = CalcNumDec(YValForProfile(iYIndex), typYScale(iYIndex))
                    End If

                    If .FormatStyle = FormatStyles.fsDateTime Then
                        YScale(iYIndex) = Format(Date.FromOADate(YValForProfile(iYIndex)), .DateTimeFormat)
                    ElseIf YLogScale(iYIndex) Then
                        If .NumericFormat = cNUMERICAUTOFORMAT Then
                            YScale(iYIndex) = FormatNumber(10 ^ YValForProfile(iYIndex), NumDecimalsY(iYIndex), TriState.True, TriState.False, TriState.True)
                        Else
                            YScale(iYIndex) = Format(10 ^ YValForProfile(iYIndex), .NumericFormat)
                        End If
                    Else
                        If .NumericFormat = cNUMERICAUTOFORMAT Then
                            YScale(iYIndex) = FormatNumber(YValForProfile(iYIndex), NumDecimalsY(iYIndex), TriState.True, TriState.False, TriState.True)
                        Else
                            YScale(iYIndex) = Format(YValForProfile(iYIndex), .NumericFormat)
                        End If
                    End If
                End With

                ' Unlike X, this check runs after scale 0 has been formatted. A NaN here still
                ' exits before any crosshair or label is drawn.
                If iYIndex = 0 Then
                    If Double.IsNaN(YValForProfile(0)) Then
                        Exit Sub
                    Else
                        YCrossHairValue = YValForProfile(0)
                    End If
                End If
            Next iYIndex

            With m_CrossHairs
                ' update color and width of crosshairs (apply to vertical
                ' and horizontal crosshairs)
                gMyPen.Color = .Color
                gMyPen.Width = .Width
                ' gMyPen is a shared field, so colour, width and dash style are all set here
                ' before each use.
                gMyPen.DashStyle = DashStyle.Solid '318 added for win 98 systems (460.5888)
                BackColor = .CoordsBackcolor

                ' display vertical crosshair
                If .VerticalVisible Then
                    ' only display vertical crosshair
                    gstrErrLastAction = "vertical crosshair"

                    If m_YStacking Then
                        ' more than 1 graph involved
                        For k = FirstYStackIndex To LastYStackIndex

                            If m_YStack(k).Visible Then
                                YStart = GraphPicture(k).Top + gPlotBorderThickness
                                YEnd = YStart + gScaleHeight(k)

                                ' One segment per visible stacked graph, from its top plus the
                                ' border down gScaleHeight(k). Hidden graphs and the gaps between
                                ' graphs get no line.
                                mGraphics.DrawLine(gMyPen, CInt(x), YStart, CInt(x), YEnd)
                            End If

                        Next k
                    Else
                        ' only 1 graph involved
                        mGraphics.DrawLine(gMyPen, CInt(x), gScaleTop(0), CInt(x), gScaleTop(0) + gScaleHeight(0))

                    End If
                    If .CoordsVisible Then

                        ' display x coordinate values
                        For iXIndex = 0 To xScaleLastIndex

                            If m_XAxis(iXIndex).Scale.Visible Then
                                ' make a rectangle for the backcolor of the coordinates
                                With XScaleNLabel(iXIndex)
                                    CoordsTop = .Top
                                    CoordsHeight = .Height
                                End With

                                With typXScale(iXIndex)
                                    CoordsWidth = CInt(gScaleGraphics.MeasureString(XScale(iXIndex), typXScale(iXIndex).Properties.ScaleFont).Width)

                                    ' Centres the label horizontally on the vertical crosshair.
                                    XCrossHairLeft = CInt(x - CoordsWidth / 2.0#)
                                    If .Properties.bAlignRightTop Then
                                        ' Top-aligned labels sit 8 px below the label area's top.
                                        ' The others sit 6 px above its bottom edge.
                                        XCrossHairTop = (CoordsTop + 6) + 2
                                    Else
                                        XCrossHairTop = (CoordsTop + CoordsHeight) - (6 + typXScale(iXIndex).Properties.ScaleFont.Height)
                                    End If

                                    XCrossHairHeight = typXScale(iXIndex).Properties.ScaleFont.Height
                                    XCrossHairWidth = CoordsWidth

                                    ' display backcolor
                                    gMyRectangle.X = XCrossHairLeft
                                    gMyRectangle.Y = XCrossHairTop
                                    gMyRectangle.Width = XCrossHairWidth
                                    gMyRectangle.Height = XCrossHairHeight
                                    gMySolidBrush.Color = BackColor

                                    mGraphics.FillRectangle(gMySolidBrush, gMyRectangle)

                                    gMySolidBrush.Color = .Properties.ScaleColor
                                    ' display coordinates
                                    mGraphics.DrawString(XScale(iXIndex), .Properties.ScaleFont, gMySolidBrush, XCrossHairLeft, XCrossHairTop)
                                End With
                            End If
                        Next iXIndex

                    End If

                End If

                ' display horizontal crosshair
                If .HorizontalVisible Then
                    ' only display horizontal crosshair
                    gstrErrLastAction = "horizontal crosshair"

                    ' The horizontal line always spans the full scale width, whatever the
                    ' stacking.
                    mGraphics.DrawLine(gMyPen, gScaleLeft, CInt(y), gScaleLeft + gScaleWidth, CInt(y))

                    If .CoordsVisible Then

                        ' The YIndex parameter hides the field of the same name. With stacking,
                        ' only the Y scales of that one stack get value labels: NumYScales of
                        ' them, starting at ArrYStackYScaleStart.
                        If m_YStacking Then
                            ' more than 1 graph involved
                            yStack = YIndex
                            iYScaleStart = ArrYStackYScaleStart(yStack)
                            iYScaleEnd = iYScaleStart + m_YStack(yStack).NumYScales - 1

                        Else
                            ' only 1 graph involved
                            iYScaleStart = 0
                            iYScaleEnd = yScaleLastIndex

                        End If

                        For iYIndex = iYScaleStart To iYScaleEnd

                            If m_YAxis(iYIndex).Scale.Visible Then
                                ' calculate left position of crosshair values
                                With YScaleNLabel(iYIndex)
                                    YScaleLeft = .Left ' Distance from left of form to start of left edge of y scale
                                    YScaleWidth = .Width 'Width of y scale
                                End With

                                ' display y coordinate values
                                With typYScale(iYIndex)
                                    ' calculate width of string
                                    YCrossHairHeight = 0
                                    NumLabelLines = 0

                                    If .Properties.LabelVertical.LabelText <> "" Then
                                        NumLabelLines = 1
                                        If InStr(.Properties.LabelVertical.LabelText, vbCrLf) > 0 Then
                                            NumLabelLines = 2

                                        End If
                                        YCrossHairHeight = (.Properties.LabelVertical.LabelFont.Height * NumLabelLines) - 1
                                        ' 541 calculate the label height to arrive at the scale height
                                    End If

                                    YCrossHairHeight = typYScale(iYIndex).Properties.ScaleFont.Height
                                    ' Centres the label vertically on the horizontal crosshair.
                                    YCrossHairTop = CInt(y - YCrossHairHeight / 2.0#)

                                    YCrossHairWidth = CInt(gScaleGraphics.MeasureString(YScale(iYIndex), typYScale(iYIndex).Properties.ScaleFont).Width)

                                    ' The label is wider than the scale area less a 6 px margin.
                                    ' Its width is cut by 3 px. Right-aligned, it then ends 3 px
                                    ' inside the area's right edge; otherwise it ends 2 px past
                                    ' that edge.
                                    If YCrossHairWidth > YScaleWidth - 6 Then
                                        ' 541 too long then shift to inside of graph area
                                        YCrossHairWidth = CInt(gScaleGraphics.MeasureString(YScale(iYIndex), typYScale(iYIndex).Properties.ScaleFont).Width) - 3

                                        If .Properties.bAlignRightTop Then
                                            YCrossHairLeft = (YScaleLeft - YCrossHairWidth + YScaleWidth - 6) + 3
                                        Else
                                            YCrossHairLeft = YScaleLeft + 2 - YCrossHairWidth + YScaleWidth
                                        End If
                                    Else
                                        If .Properties.bAlignRightTop Then
                                            ' 541 align on outside of plot area
                                            YCrossHairLeft = (YScaleLeft + YScaleWidth) - (YCrossHairWidth + 6 + 1)
                                        Else
                                            YCrossHairLeft = (YScaleLeft + 6) + 2
                                        End If

                                    End If


                                    ' display backcolor
                                    gMyRectangle.X = YCrossHairLeft
                                    gMyRectangle.Y = YCrossHairTop
                                    gMyRectangle.Width = YCrossHairWidth
                                    gMyRectangle.Height = YCrossHairHeight
                                    gMySolidBrush.Color = BackColor

                                    mGraphics.FillRectangle(gMySolidBrush, gMyRectangle)

                                    gMySolidBrush.Color = .Properties.ScaleColor
                                    ' display coordinates
                                    mGraphics.DrawString(YScale(iYIndex), .Properties.ScaleFont, gMySolidBrush, YCrossHairLeft, YCrossHairTop)
                                End With
                            End If
                        Next iYIndex

                    End If
                End If

                ' display legend
                If m_Legend.Visible And .YCoordInLegend And .VerticalVisible Then
                    gstrErrLastAction = "DisplayLegend"
                    DisplayLegend(True, mGraphics)
                End If
            End With

        Catch ex As Exception
            m_LogEvent.ErrHandling("DisplayCrosshairsNCoords", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            ' Once set, the flag is never cleared in these methods, so ErrHandling receives True
            ' for every later error.
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True

        End Try
    End Sub

    '     <summary>
    '     Deactivates the crosshairs from a non-mouse down state.
    '     </summary>
    '     <remarks>when the y coordinate is shown in the legend, this procedure
    '     redraws the grids and plot and the legend.</remarks>
    Private Sub DisableCrosshairsNCoords(ByVal bDoCHUnSelect As Boolean)
        Try
            gstrErrLastAction = ""

            With m_CrossHairs
                ' 541.1a handles the y coordinate in the legend
                If .YCoordInLegend And .VerticalVisible And m_Legend.Visible Then
                    ' display legend
                    If bDoCHUnSelect Then
                        gstrErrLastAction = "RedrawGridsNPlot"
                        ' The plot is redrawn first and the legend afterwards, so the legend is
                        ' the last thing drawn.
                        RedrawGridsNPlot(RedrawGridNPlotOptions.optCrossHairsUnSelect)

                        If m_Legend.Visible Then
                            DisplayLegend(False, Nothing)
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            m_LogEvent.ErrHandling("DisableCrosshairsNCoords", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True

        End Try
    End Sub

    '     <summary>
    '     Calculates the Major Divisions of the X-axis
    '     </summary>
    '     <remarks>Determines the number of major ticks that can be
    '     shown on the x-axis without the labels crossing each other
    '     and sets the pixel positions of the scale.</remarks>
    Private Sub GenerateXLinearScale(ByVal iScale As Integer)
        Dim bAutoNumTic As Boolean
        Dim bInvert As Boolean
        Dim dPixelsPerStep As Double
        Dim dFirstTickOffset As Double
        Dim dUnitLeft As Double
        Dim ScaleUnit As Double
        Dim ScaleBeg As Double
        Dim xLineWidth As Integer
        Dim xLeft As Integer
        Dim xScaleWidth As Integer
        Dim xLabelWidth As Integer
        Dim xLabelLeft As Integer
        Dim MaxTTWidth As Integer
        Dim NumDecimals As Integer
        Dim SampleDecimals As Integer
        Dim xStringWidth As Integer
        Dim xNumMajDivs As Integer
        Dim i As Integer
        Dim xPixels As Integer
        Dim xDummyVal As String
        Dim ltxMin As String

        Try
            With typXScale(iScale)
                xLineWidth = CInt(m_XAxis(iScale).Grid.LineWidth)

                bInvert = m_XAxis(iScale).Scale.Invert

                ' Insets by half the grid line width using integer division. Example: LineWidth 3
                ' moves the left edge 1 px and narrows the width by 3.
                xLeft = gScaleLeft + xLineWidth \ 2
                xScaleWidth = gScaleWidth - xLineWidth

                xLabelWidth = XScaleNLabel(iScale).Width
                xLabelLeft = XScaleNLabel(iScale).Left

                'Calculate the scale width taking into account space for scale labels
                MaxTTWidth = xLabelWidth - (2 * .Properties.xScaleOffset)

                ' No room for ticks: Results and pixel positions are left as they were.
                If MaxTTWidth <= 0 Then Exit Sub

                'Calculate the maximum number of major ticks
                'possible given the size of the scale and the
                'scale labeling
                If .Properties.bDateTime Then
                    gstrErrLastAction = "Num major ticks - DateTime"
                    ' The longer of the formatted min and max, by character count, is the width
                    ' sample.
                    If Len(Format(Date.FromOADate(.Properties.dMax), .Properties.tDateTimeFormat)) > Len(Format(Date.FromOADate(.Properties.dMin), .Properties.tDateTimeFormat)) Then
                        xDummyVal = Format(Date.FromOADate(.Properties.dMax), .Properties.tDateTimeFormat)
                    Else
                        xDummyVal = Format(Date.FromOADate(.Properties.dMin), .Properties.tDateTimeFormat)
                    End If
                Else
                    gstrErrLastAction = "Num major ticks - Number"
                    ' Decimals come from the rounded log10 of a tenth of the range. Example: range
                    ' 1 gives -1, so SampleDecimals is 2; range 20 gives 0, so SampleDecimals is 1;
                    ' range 50 gives 1, so SampleDecimals is 0. A zero or negative range gives a
                    ' non-finite log that CInt rejects, ending in the Catch.
                    NumDecimals = CInt(System.Math.Log10((.Properties.dMax - .Properties.dMin) / 10.0#))
                    If NumDecimals > 0 Then
                        SampleDecimals = 0
                    Else
                        SampleDecimals = 1 - NumDecimals
                    End If

                    gstrErrLastAction = "Num major ticks - Format Number"
                    If .Properties.tNumericFormat = cNUMERICAUTOFORMAT Then
                        xDummyVal = FormatNumber(.Properties.dMax, SampleDecimals, TriState.True, TriState.False, TriState.True)
                    Else
                        xDummyVal = Format(.Properties.dMax, .Properties.tNumericFormat)
                    End If

                End If
                ' for BOOleans, etc: don't try for too many ticks
                If Not .Properties.bDateTime And (.Properties.tNumericFormat = "True/False" Or .Properties.tNumericFormat = "Yes/No" Or .Properties.tNumericFormat = "On/Off") Then
                    ' Boolean-style formats get a single division. With auto off, the scroll
                    ' bounds are passed to fnGraphScale below.
                    xNumMajDivs = 1
                    bAutoNumTic = False ' skip auto mode since invalid results were obtained
                Else
                    ' invoke automatic determination of number of major ticks
                    gstrErrLastAction = "Analog Display"
                    xPixels = CInt(gScaleGraphics.MeasureString(xDummyVal, .Properties.ScaleFont).Width)
                    ' Each tick needs the sample width plus dTickLabelSpacing times it as a gap,
                    ' less one tick. Example: 460 / (0.5 * 40 + 40) - 1 rounds to 7. At least 2
                    ' are used.
                    xNumMajDivs = CInt(MaxTTWidth / (.Properties.dTickLabelSpacing * xPixels + xPixels) - 1)

                    If xNumMajDivs < 2 Then xNumMajDivs = 2
                    bAutoNumTic = True

                End If

                'Calculate scaling factor
                gstrErrLastAction = "Set Results"
                If bAutoNumTic Then
                    typXScale(iScale).Results = fnGraphScale(.Properties.bLog, .Properties.bDateTime, .Properties.bFreezeScale, typXScale(iScale).Results.dScale, .Properties.dMin, .Properties.dMax, .Properties.dScaleInterval, xNumMajDivs, m_XAxis(iScale).Scale.ScaleMode = ScaleModes.smManual)
                Else
                    typXScale(iScale).Results = fnGraphScale(.Properties.bLog, .Properties.bDateTime, .Properties.bFreezeScale, typXScale(iScale).Results.dScale, .Properties.dMinScroll, .Properties.dMaxScroll, .Properties.dScaleInterval, xNumMajDivs, m_XAxis(iScale).Scale.ScaleMode = ScaleModes.smManual)
                End If

                ' Results from fnGraphScale are kept, but pixel positions are not updated.
                If typXScale(iScale).Results.xNumMajorTicks < 1 Then Exit Sub

                'Number of pixels per unit is the total length of the
                'axis, divided by the total axis units
                dPixelsPerStep = MaxTTWidth * typXScale(iScale).Results.dScale / (typXScale(iScale).Results.dAbsMax - typXScale(iScale).Results.dAbsMin)

                'Find pixel in the X direction of minumum X unit
                dUnitLeft = typXScale(iScale).Results.dMin - typXScale(iScale).Results.dAbsMin

                xNumMajDivs = typXScale(iScale).Results.xNumMajorTicks
                ScaleUnit = typXScale(iScale).Results.dScale
                ScaleBeg = typXScale(iScale).Results.dMin

                gstrErrLastAction = "CalcXScaleHeight"
                CalcXScaleHeight(iScale)

                gstrErrLastAction = "Set properties"
                ' adjust the label spacing if necessary
                If .Properties.dScaleWidth = 0 And Not .Properties.bFreezeScale Then
                    ltxMin = ""
                    For i = 0 To xNumMajDivs - 1
                        xDummyVal = FormatTickValue(ScaleBeg + ScaleUnit * i, typXScale(iScale))
                        xLabelWidth = CInt(gScaleGraphics.MeasureString(xDummyVal, .Properties.ScaleFont).Width)
                        xStringWidth = CInt(gScaleGraphics.MeasureString(ltxMin, .Properties.ScaleFont).Width)
                        If xLabelWidth > xStringWidth Then ltxMin = xDummyVal
                    Next

                    xDummyVal = FormatTickValue(.Properties.dMinScroll, typXScale(iScale))
                    xLabelWidth = CInt(gScaleGraphics.MeasureString(xDummyVal, .Properties.ScaleFont).Width)
                    xStringWidth = CInt(gScaleGraphics.MeasureString(ltxMin, .Properties.ScaleFont).Width)
                    If xLabelWidth > xStringWidth Then ltxMin = xDummyVal

                    xDummyVal = FormatTickValue(.Properties.dMaxScroll, typXScale(iScale))
                    xLabelWidth = CInt(gScaleGraphics.MeasureString(xDummyVal, .Properties.ScaleFont).Width)
                    xStringWidth = CInt(gScaleGraphics.MeasureString(ltxMin, .Properties.ScaleFont).Width)
                    If xLabelWidth > xStringWidth Then ltxMin = xDummyVal

                    'Minimum label width is the widest label
                    xLabelWidth = CInt(gScaleGraphics.MeasureString(ltxMin, .Properties.ScaleFont).Width)

                    'The scale offset is half the maximum label width
                    .Properties.xScaleOffset = CInt(1.05 * xLabelWidth / 2.0#)

                    'Recalculate the scale width taking into account space for scale labels
                    xPixels = .Properties.xScaleOffset
                    With XScaleNLabel(iScale)
                        ' MaxTTWidth keeps the value from the old offset, so the tick span stays
                        ' the same while the label area grows by the new offset on each side.
                        .Width = MaxTTWidth + (2 * xPixels)
                        .Left = xLeft - xPixels
                        xLabelLeft = .Left
                        xLabelWidth = .Width
                    End With

                End If

                ' determine the left side of the scale line starts at pixel position dUnitLeft when looking from left to right
                ' by subtracting half of the scale offset. It is re-increased by this same amount when the MinPosPixels is calculated.
                dFirstTickOffset = .Properties.xScaleOffset + dUnitLeft / ScaleUnit * dPixelsPerStep

                'Set the scaling factor
                typXScale(iScale).Results.dScalePixels = dPixelsPerStep

                'Update min and max properties
                If bInvert Then
                    ' 541 origin of scale to the left
                    typXScale(iScale).Results.dMaxPosPixels = xLabelLeft + xLabelWidth - dFirstTickOffset
                    ' Inverted scales are laid out from the label area's right edge leftwards.
                    typXScale(iScale).Results.dMinPosPixels = typXScale(iScale).Results.dMaxPosPixels - typXScale(iScale).Results.xNumMajorTicks * typXScale(iScale).Results.dScalePixels
                Else
                    ' 541 origin of scale to the right
                    typXScale(iScale).Results.dMinPosPixels = xLabelLeft + dFirstTickOffset
                    typXScale(iScale).Results.dMaxPosPixels = typXScale(iScale).Results.dMinPosPixels + typXScale(iScale).Results.xNumMajorTicks * typXScale(iScale).Results.dScalePixels
                End If

            End With

        Catch ex As Exception
            m_LogEvent.ErrHandling("GenerateXLinearScale", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True

        End Try
    End Sub

    '     <summary>
    '     Calculates the spacing of the X log scale.
    '     </summary>
    '     <remarks>Determines the number of major ticks that can be
    '     shown on the x-axis without the labels crossing each other
    '     and sets the pixel positions of the scale.</remarks>
    Private Sub GenerateXLogScale(ByVal iScale As Integer)
        Dim bInvert As Boolean
        Dim dPixelsPerStep As Double
        Dim dFirstTickOffset As Double
        Dim dUnitLeft As Double
        Dim xLineWidth As Integer
        Dim xLeft As Integer
        Dim xScaleWidth As Integer
        Dim xLabelWidth As Integer
        Dim xLabelLeft As Integer
        Dim MaxTTWidth As Integer
        Dim ltxMax As String
        Dim ltxMin As String
        Dim ltxStr As String
        Dim xNumMajDivs As Integer
        Dim i As Integer
        Dim MajorTickVal As Double
        Dim TickVal As Double
        Dim MinorTickVal1 As Double
        Dim MinorTickVal2 As Double
        Dim ScaleUnit As Double
        Dim ScaleBeg As Double
        Dim ScaleEnd As Double
        Dim xPixels As Integer
        Dim StrLen1 As Integer
        Dim StrLen2 As Integer
        Dim SampleWidth As Double
        Dim iStart As Integer
        Dim iEnd As Integer

        Try
            With typXScale(iScale)
                xLineWidth = CInt(m_XAxis(iScale).Grid.LineWidth)
                bInvert = m_XAxis(iScale).Scale.Invert

                xLeft = gScaleLeft + xLineWidth \ 2
                xScaleWidth = gScaleWidth - xLineWidth

                xLabelWidth = XScaleNLabel(iScale).Width
                xLabelLeft = XScaleNLabel(iScale).Left

                'Calculate the scale width taking into account space for scale labels
                MaxTTWidth = xLabelWidth - (2 * .Properties.xScaleOffset)

                If MaxTTWidth <= 0 Then Exit Sub

                ' For ranges below 1, the samples are taken a third of the way in from each end.
                ' Example: 0.2 to 0.8 samples 0.6 and 0.4.
                If (.Properties.dMax - .Properties.dMin) < 1.0# Then
                    ltxMax = FormatTickValue(.Properties.dMax - (.Properties.dMax - .Properties.dMin) / 3, typXScale(iScale))
                    ltxMin = FormatTickValue(.Properties.dMin + (.Properties.dMax - .Properties.dMin) / 3, typXScale(iScale))
                Else
                    ltxMax = FormatTickValue(.Properties.dMax, typXScale(iScale))
                    ltxMin = FormatTickValue(.Properties.dMin, typXScale(iScale))
                End If

                'Calculate the maximum number of major ticks
                'possible given the size of the scale and the
                'scale labeling
                If Len(ltxMax) > Len(ltxMin) Then
                    ltxStr = ltxMax
                Else
                    ltxStr = ltxMin
                End If

                ' SampleWidth holds a whole-pixel width despite being a Double.
                SampleWidth = CInt(gScaleGraphics.MeasureString(ltxStr, .Properties.ScaleFont).Width)

                xNumMajDivs = CInt(MaxTTWidth / (.Properties.dTickLabelSpacing * SampleWidth + SampleWidth) - 1)
                If xNumMajDivs < 2 Then xNumMajDivs = 2

                'Calculate scaling factor
                gstrErrLastAction = "Set Results"
                ' The current dLogScale is passed, and dMin/dMax are always used, with no Boolean
                ' special case here.
                typXScale(iScale).Results = fnGraphScale(.Properties.bLog, .Properties.bDateTime, .Properties.bFreezeScale, typXScale(iScale).Results.dLogScale, .Properties.dMin, .Properties.dMax, .Properties.dScaleInterval, xNumMajDivs, m_XAxis(iScale).Scale.ScaleMode = ScaleModes.smManual)

                If typXScale(iScale).Results.xNumMajorTicks < 1 Then Exit Sub

                ' Pixels per major step, in log10 units. Example: 460 px, dLogScale 1, log range 0
                ' to 4 gives 115.
                dPixelsPerStep = MaxTTWidth * typXScale(iScale).Results.dLogScale / (typXScale(iScale).Results.dLogAbsMax - typXScale(iScale).Results.dLogAbsMin)

                'Find pixel in the X direction of minumum X unit
                ' 541.1a
                dUnitLeft = typXScale(iScale).Results.dLogMin - typXScale(iScale).Results.dLogAbsMin

                xNumMajDivs = typXScale(iScale).Results.xNumMajorTicks
                ScaleUnit = typXScale(iScale).Results.dScale
                MajorTickVal = typXScale(iScale).Results.dLogScale
                ScaleBeg = typXScale(iScale).Results.dLogMin
                ScaleEnd = typXScale(iScale).Results.dLogMax

                gstrErrLastAction = "CalcXScaleHeight"
                CalcXScaleHeight(iScale)

                gstrErrLastAction = "Set properties"
                ' adjust the label spacing if necessary
                If .Properties.dScaleWidth = 0 And Not .Properties.bFreezeScale Then
                    ltxMin = ""
                    ' Example: dMinScroll 1, ScaleBeg 0, step 1 gives iStart -1. dMaxScroll 1000,
                    ' ScaleEnd 4, 4 divisions gives iEnd 4 + Fix(-1) = 3. A non-positive scroll
                    ' bound makes Log10 non-finite and CInt throws.
                    iStart = CInt(-1.0# + (Math.Log10(.Properties.dMinScroll) - ScaleBeg) / MajorTickVal)
                    iEnd = CInt(xNumMajDivs + Fix((Math.Log10(.Properties.dMaxScroll) - ScaleEnd) / MajorTickVal))

                    For i = iStart To iEnd
                        TickVal = 10 ^ (ScaleBeg + MajorTickVal * i)
                        ' Only ticks inside the scroll window are measured. In the example, 0.1 is
                        ' skipped and 1 to 1000 are measured.
                        If TickVal >= .Properties.dMinScroll And TickVal <= .Properties.dMaxScroll Then
                            ltxMax = FormatTickValue(TickVal, typXScale(iScale))
                            StrLen1 = CInt(gScaleGraphics.MeasureString(ltxMax, .Properties.ScaleFont).Width)
                            StrLen2 = CInt(gScaleGraphics.MeasureString(ltxMin, .Properties.ScaleFont).Width)
                            If StrLen1 > StrLen2 Then ltxMin = ltxMax
                        End If
                        ' With few majors and over 65 px per step, a minor value is also measured.
                        ' Example: ScaleBeg 0, step 1, i 2, dScale 2 gives 100 + 200 = 300. If it
                        ' falls outside the scroll window, the previous text is measured again.
                        If xNumMajDivs < 3 And dPixelsPerStep > 65 Then
                            MinorTickVal1 = (10 ^ (ScaleBeg + i * MajorTickVal))
                            MinorTickVal2 = (ScaleUnit * 10 ^ (i * MajorTickVal))
                            ' Floors the minor increment at 1e-13.
                            If MinorTickVal2 < cMINMINORSCALE Then MinorTickVal2 = cMINMINORSCALE
                            If MinorTickVal1 + MinorTickVal2 >= .Properties.dMinScroll And MinorTickVal1 + MinorTickVal2 <= .Properties.dMaxScroll Then
                                ltxMax = FormatTickValue(MinorTickVal1 + MinorTickVal2, typXScale(iScale))
                            End If
                            ' For i below -1 one character is appended, so the sample measures one
                            ' glyph wider.
                            If i < -1 Then ltxMax = ltxMax & "A"
                            StrLen1 = CInt(gScaleGraphics.MeasureString(ltxMax, .Properties.ScaleFont).Width)
                            StrLen2 = CInt(gScaleGraphics.MeasureString(ltxMin, .Properties.ScaleFont).Width)
                            If StrLen1 > StrLen2 Then ltxMin = ltxMax
                        End If
                    Next

                    'Minimum label width is the widest label
                    xLabelWidth = CInt(gScaleGraphics.MeasureString(ltxMin, .Properties.ScaleFont).Width)

                    'The scale offset is half the maximum label width
                    .Properties.xScaleOffset = CInt(1.05 * xLabelWidth / 2.0#)

                    'Recalculate the scale width taking into account space for scale labels
                    xPixels = .Properties.xScaleOffset
                    With XScaleNLabel(iScale)
                        .Width = MaxTTWidth + (2 * xPixels)
                        .Left = xLeft - xPixels
                        xLabelLeft = .Left
                        xLabelWidth = .Width
                    End With

                End If

                ' determine the left side of the scale line starts at pixel position dUnitLeft when looking from left to right
                ' by subtracting half of the scale offset. It is re-increased by this same amount when the MinPosPixels is calculated.
                dFirstTickOffset = .Properties.xScaleOffset + dUnitLeft / MajorTickVal * dPixelsPerStep

                'Set the scaling factor
                typXScale(iScale).Results.dScalePixels = dPixelsPerStep

                'Update min and max properties
                If bInvert Then
                    ' 541 origin of scale to the left
                    typXScale(iScale).Results.dMaxPosPixels = xLabelLeft + xLabelWidth - dFirstTickOffset
                    typXScale(iScale).Results.dMinPosPixels = typXScale(iScale).Results.dMaxPosPixels - typXScale(iScale).Results.xNumMajorTicks * typXScale(iScale).Results.dScalePixels
                Else
                    ' 541 origin of scale to the right
                    typXScale(iScale).Results.dMinPosPixels = xLabelLeft + dFirstTickOffset
                    typXScale(iScale).Results.dMaxPosPixels = typXScale(iScale).Results.dMinPosPixels + typXScale(iScale).Results.xNumMajorTicks * typXScale(iScale).Results.dScalePixels
                End If
            End With

        Catch ex As Exception
            m_LogEvent.ErrHandling("GenerateXLogScale", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True

        End Try
    End Sub

    ' Determines which type of scale to use for the X axis and calls the
    ' corresponding subroutine to calculate the scale.
    Private Sub GenerateXScale(ByVal iScale As Integer)
        ' Both branches read and update typXScale(iScale).Results and XScaleNLabel(iScale).
        If typXScale(iScale).Properties.bLog Then
            GenerateXLogScale(iScale)
        Else
            GenerateXLinearScale(iScale)
        End If
    End Sub
#End Region

End Class
