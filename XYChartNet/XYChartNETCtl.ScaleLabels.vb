' Measures and draws the scale labelling of the chart control: it sizes each y-scale area from its
' widest tick text, draws the horizontal and rotated axis titles, paints toolbar hover feedback
' and tooltips, and forwards crosshair drawing. The two width routines, one for linear and one for
' logarithmic scales, read tick layout already stored in typYScale(iScale).Results. They format
' candidate values through FormatTickValue, measure them with gScaleGraphics and write
' YScaleNLabel(iScale).Width, so they need those results first and must finish before
' DisplayYLabel reads that area. Both also raise the shared LegendProfValWidth. The drawing
' routines reuse the shared gMyStringFormat, gMyRectangle, gMySolidBrush and gMyPen, overwriting
' whatever settings earlier calls left in them.
Option Strict On

Imports System.Drawing.Drawing2D
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports System.Windows.Forms.Design

Partial Public Class XYChartNETCtl
    Inherits UserControl

#Region "CONSTANTS"
    ''' <summary>
    ''' Value of tNumericFormat that means automatic number formatting; only in that mode do the
    ''' width routines append ".0" to a whole-number tick text for which CalcNumDec reports
    ''' decimals.
    ''' </summary>
    Private Const cNUMERICAUTOFORMAT As String = "(Auto)"
#End Region

    '*******************************************************************
    'FUNCTION: CalcYScaleWidthLinear
    'CREATION: 07/15/04
    '*******************************************************************
    Private Sub CalcYScaleWidthLinear(ByVal iScale As Integer)

        ' Sets YScaleNLabel(iScale).Width for a linear y scale. It formats every major tick value
        ' plus the scroll minimum and maximum, and keeps the text that measures widest in the
        ' scale font. It then adds room for the vertical title and compares the result with the
        ' horizontal title's width. Nothing changes while the scale is frozen, and a non-zero
        ' dScaleWidth replaces the measured width.
        Dim WidthWTitle As Integer
        Dim WidthWoTitle As Integer
        Dim LineNum As Integer
        Dim profFont As Font
        Dim retWidth As Integer
        Dim i As Integer
        Dim tickString As String
        Dim widestString As String = ""
        Dim profWidth As Integer = 0
        Dim maxProfWidth As Integer = 0

        Try
            'linear yscale
            With typYScale(iScale)
                If Not .Properties.bFreezeScale Then '***skip if the scale is frozen
                    'get the values getting plotted
                    retWidth = 8
                    profFont = .Properties.ScaleFont
                    ' Tick i sits at dMin + dScale * i, so with dMin 0, dScale 2.5 and five major
                    ' ticks the candidates are 0, 2.5, 5, 7.5 and 10.
                    For i = 0 To .Results.xNumMajorTicks - 1
                        tickString = FormatTickValue((.Results.dMin + (.Results.dScale * i)), typYScale(iScale))
                        ' Padding the text before measuring reserves room for one more digit than
                        ' the current format shows. Texts in exponent notation are measured as
                        ' they are. Texts already holding the decimal separator get one more "0",
                        ' and whole-number texts get ".0" only in auto format when CalcNumDec
                        ' reports decimals. For example, "2.5" is measured as "2.50".
                        If InStr(tickString, "E-") > 0 Or InStr(tickString, "E+") > 0 Then
                        ElseIf InStr(tickString, strDecimalSeparator) > 0 Then
                            'this is a number (that contains the number decimal separator)
                            tickString = tickString & "0"
                        ElseIf typYScale(iScale).Properties.tNumericFormat = cNUMERICAUTOFORMAT AndAlso CalcNumDec(CDbl(tickString), typYScale(iScale)) > 0 Then
                            tickString = tickString & ".0"
                        End If
                        ' CInt rounds each measured width to whole pixels. The comparison is
                        ' strict, so among equally wide texts the first one found is kept.
                        profWidth = CInt(gScaleGraphics.MeasureString(tickString, profFont).Width)
                        'get the longest string
                        If profWidth > maxProfWidth Then
                            widestString = tickString
                            maxProfWidth = CInt(gScaleGraphics.MeasureString(widestString, profFont).Width)
                        End If

                    Next

                    'look at the min and max values
                    tickString = FormatTickValue(.Properties.dMinScroll, typYScale(iScale))
                    ' The scroll limits go through the same padding and comparison as the ticks,
                    ' since their formatted text can differ from every tick text.
                    If InStr(tickString, "E-") > 0 Or InStr(tickString, "E+") > 0 Then
                    ElseIf InStr(tickString, strDecimalSeparator) > 0 Then
                        'this is a number (that contains the number decimal separator)
                        tickString = tickString & "0"
                    ElseIf typYScale(iScale).Properties.tNumericFormat = cNUMERICAUTOFORMAT AndAlso CalcNumDec(CDbl(tickString), typYScale(iScale)) > 0 Then
                        tickString = tickString & ".0"
                    End If

                    profWidth = CInt(gScaleGraphics.MeasureString(tickString, profFont).Width)
                    'get the longest string
                    If profWidth > maxProfWidth Then
                        widestString = tickString
                        maxProfWidth = CInt(gScaleGraphics.MeasureString(widestString, profFont).Width)
                    End If

                    tickString = FormatTickValue(.Properties.dMaxScroll, typYScale(iScale))
                    ' The scroll maximum follows the same padding rules as the minimum.
                    If InStr(tickString, "E-") > 0 Or InStr(tickString, "E+") > 0 Then
                    ElseIf InStr(tickString, strDecimalSeparator) > 0 Then
                        'this is a number (that contains the number decimal separator)
                        tickString = tickString & "0"
                    ElseIf typYScale(iScale).Properties.tNumericFormat = cNUMERICAUTOFORMAT AndAlso CalcNumDec(CDbl(tickString), typYScale(iScale)) > 0 Then
                        tickString = tickString & ".0"
                    End If

                    profWidth = CInt(gScaleGraphics.MeasureString(tickString, profFont).Width)
                    'get the longest string
                    If profWidth > maxProfWidth Then
                        widestString = tickString
                    End If


                    ' The widest string is measured again at the end, because the branch just
                    ' above updates widestString but not maxProfWidth.
                    profWidth = CInt(gScaleGraphics.MeasureString(widestString, profFont).Width)
                    ' The widest text is measured again in LegendFont. LegendProfValWidth only
                    ' grows here, so across calls for several scales it keeps the largest such
                    ' width seen.
                    maxProfWidth = CInt(gScaleGraphics.MeasureString(widestString, LegendFont).Width)
                    If LegendProfValWidth < maxProfWidth Then
                        LegendProfValWidth = maxProfWidth
                    End If

                    ' A dScaleWidth of zero means the width is measured; any other value is
                    ' converted with CInt and used directly.
                    If .Properties.dScaleWidth = 0 Then
                        WidthWoTitle = profWidth

                        'It is time to determine if the y-scale label should be 
                        'displayed vertically and add the width to the 

                        LineNum = 0
                        ' LineNum counts the vertical title's lines: 0 when it is empty, 2 when it
                        ' contains a CrLf, otherwise 1. Three or more lines are still counted as
                        ' 2. Because that title is drawn rotated, its line height adds to the
                        ' area's width rather than its height.
                        If .Properties.LabelVertical.LabelText <> "" Then
                            LineNum = 1
                            If InStr(.Properties.LabelVertical.LabelText, vbCrLf) > 0 Then LineNum = 2
                        End If
                        WidthWoTitle = WidthWoTitle + (.Properties.LabelVertical.LabelFont.Height * LineNum) 'add the height
                        ' The horizontal title is drawn across the same area, so the area needs at
                        ' least its full width; the larger of the two candidates wins before the
                        ' margin is added.
                        WidthWTitle = CInt(gGraphics.MeasureString(.Properties.Label.LabelText, .Properties.Label.LabelFont).Width) 'width of the yscale label

                        'if the title of the y-scale is displayed
                        'vertically, then account for that when 
                        'assigning a width to the y-scale
                        If WidthWoTitle > WidthWTitle Then
                            retWidth = retWidth + WidthWoTitle
                        Else
                            retWidth = retWidth + WidthWTitle
                        End If

                        ' DisplayYLabel later centres the horizontal title across this width and
                        ' places the rotated title against one of its edges.
                        YScaleNLabel(iScale).Width = retWidth
                    Else
                        YScaleNLabel(iScale).Width = CInt(.Properties.dScaleWidth) 'take the scale width from the properties
                    End If
                End If
            End With
        Catch ex As Exception
            ' gbPrevErrEncountered is passed before it is set, so the first logged error is
            ' reported with False and every later one with True; nothing here clears the flag.
            m_LogEvent.ErrHandling("CalcYScaleWidthLinear", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If gbPrevErrEncountered = False Then gbPrevErrEncountered = True
        End Try
    End Sub

    '*******************************************************************
    'FUNCTION: CalcYScaleWidthLog
    '*******************************************************************
    Private Sub CalcYScaleWidthLog(ByVal iScale As Integer)
        ' Sets YScaleNLabel(iScale).Width for a logarithmic y scale. Major ticks lie at
        ' 10^(dLogMin + dLogScale * j), and each one between the scroll limits is formatted and
        ' measured. When one major step is tall enough on screen, the minor ticks inside it are
        ' measured too. Unlike the linear routine, no padding is added to the texts. The widest
        ' text then goes through the same title and margin rule as in the linear case.
        Dim WidthWoTitle As Integer
        Dim WidthWTitle As Integer

        Dim MajorTick As Double
        Dim LastMajorTick As Double
        Dim MinorTick As Double
        Dim LogMinMajor As Double
        Dim ActualMinMinor As Double
        Dim MaxMinor As Double
        Dim MinMinor As Double
        Dim Min As Double
        Dim Max As Double
        Dim MajNum As Integer
        Dim LogMinor As Double
        Dim LogMajor As Double
        Dim MinorScale As Double
        Dim LineNum As Integer

        Dim j As Integer
        Dim jFirst As Integer
        Dim jLast As Integer
        Dim profFont As Font
        Dim retWidth As Integer
        Dim tickString As String
        Dim widestString As String = ""
        Dim profWidth As Integer = 0
        Dim maxProfWidth As Integer = 0
        Dim dHeightOfEachTick As Double

        Try
            'log yscale
            With typYScale(iScale)
                If Not .Properties.bFreezeScale Then '***skip if the scale is frozen
                    ' The scroll limits decide which major ticks count, while dMax and dMin bound
                    ' the minor-tick ranges below.
                    Min = .Properties.dMinScroll
                    Max = .Properties.dMaxScroll
                    LastMajorTick = typYScale(iScale).Properties.dMax
                    ActualMinMinor = typYScale(iScale).Properties.dMin


                    MajNum = typYScale(iScale).Results.xNumMajorTicks
                    LogMinMajor = typYScale(iScale).Results.dLogMin
                    LogMajor = typYScale(iScale).Results.dLogScale
                    MinorScale = typYScale(iScale).Results.dScale

                    'get the values getting plotted
                    retWidth = 8
                    profFont = typYScale(iScale).Properties.ScaleFont

                    'get the range of major ticks
                    jFirst = CInt(-1 + (Math.Log10(Min) - LogMinMajor) / LogMajor)
                    ' jFirst starts one major step before the step holding Min, and jLast extends
                    ' past the last computed major tick by however many whole steps Max lies
                    ' beyond dLogMax. Example: dLogMin 0, dLogScale 1, Min 1, Max 1000, dLogMax 3
                    ' and four major ticks give jFirst -1 and jLast 4. The loop tries 0.1 to
                    ' 10000, and only 1, 10, 100 and 1000 pass the range test. A Min of zero or
                    ' less makes Log10 non-finite and CInt throws, which ends in the Catch.
                    jLast = CInt(MajNum + Fix((Math.Log10(Max) - typYScale(iScale).Results.dLogMax) / LogMajor))

                    'get the height of each tick
                    dHeightOfEachTick = (((YScaleNLabel(iScale).Height - (2 * typYScale(iScale).Properties.xScaleOffset)) + typYScale(iScale).Properties.xLabelOffset) * LogMajor) / (typYScale(iScale).Results.dLogAbsMax - typYScale(iScale).Results.dLogAbsMin)


                    ' dHeightOfEachTick is the pixel height of one major step: the usable height
                    ' times dLogScale, over the whole log range. Example: height 400, xScaleOffset
                    ' 10, xLabelOffset 20, log range 4 and dLogScale 1 give 100 pixels, above the
                    ' 65-pixel threshold, so minor texts are measured. A range of 8 would give 50,
                    ' and only major texts would count.
                    For j = jFirst To jLast
                        MajorTick = 10 ^ (LogMinMajor + (LogMajor * j))
                        ' jFirst and jLast can produce values outside the scroll range; those
                        ' ticks are skipped.
                        If MajorTick >= Min And MajorTick <= Max Then
                            tickString = FormatTickValue(MajorTick, typYScale(iScale))
                            profWidth = CInt(gScaleGraphics.MeasureString(tickString, profFont).Width)
                            'get the longest string
                            If profWidth > maxProfWidth Then
                                widestString = tickString
                                maxProfWidth = CInt(gScaleGraphics.MeasureString(widestString, profFont).Width)
                            End If
                        End If
                        'need to check the minor ticks
                        If j < MajNum And dHeightOfEachTick > 65 Then
                            ' For j = 0 the step just below the first major tick is covered as
                            ' well. Example with dLogMin 0, dLogScale 1 and dScale 1: the range is
                            ' 0.1 to 1 with step 0.1. MaxMinor drops to 0.9, so the major tick 1
                            ' is not measured here. MinMinor starts at 0.2, or, when dMin is 0.5,
                            ' jumps four steps from 0.1 to 0.5.
                            If j = 0 Then
                                'get the number just below LogMinMajor
                                MinMinor = 10 ^ (LogMinMajor - LogMajor)
                                MaxMinor = 10 ^ LogMinMajor
                                MinorTick = MinorScale * 10 ^ (j - LogMajor)

                                ' The lower bound cMINMINORSCALE keeps the Double For loop below
                                ' from running with a step smaller than that constant.
                                If MinorTick < cMINMINORSCALE Then MinorTick = cMINMINORSCALE

                                ' When the next major value exceeds dMax, the minor range stops at
                                ' dMax; otherwise it stops one step short of that major tick,
                                ' which the outer loop measures itself.
                                If MaxMinor > LastMajorTick Then
                                    MaxMinor = LastMajorTick
                                Else
                                    MaxMinor = MaxMinor - MinorTick
                                End If

                                ' The jump is (dMin - MinMinor) / MinorTick rounded to whole steps
                                ' by FormatNumber with no decimals, so minor ticks start on the
                                ' step grid near dMin. When that rounds to zero, the start moves
                                ' up one step instead, which skips the major tick itself.
                                If MinMinor < ActualMinMinor And Not (CDbl(FormatNumber(((ActualMinMinor - MinMinor) / MinorTick), 0)) * MinorTick = 0) Then
                                    MinMinor = MinMinor + (CDbl(FormatNumber(((ActualMinMinor - MinMinor) / MinorTick), 0)) * MinorTick)
                                Else
                                    MinMinor = MinMinor + MinorTick
                                End If

                                For LogMinor = MinMinor To MaxMinor Step MinorTick
                                    tickString = FormatTickValue(LogMinor, typYScale(iScale))
                                    profWidth = CInt(gScaleGraphics.MeasureString(tickString, profFont).Width)
                                    'get the longest string
                                    If profWidth > maxProfWidth Then
                                        widestString = tickString
                                        maxProfWidth = CInt(gScaleGraphics.MeasureString(widestString, profFont).Width)
                                    End If
                                Next
                            End If
                            ' For each qualifying j, the minor range runs from this major tick to
                            ' the next one. Example with dLogMin 0, dLogScale 1 and dScale 1: at j
                            ' = 1 it is 10 to 100 with step 10, trimmed to 20 through 90.
                            MinMinor = 10 ^ (LogMinMajor + (j * LogMajor))
                            MaxMinor = 10 ^ (LogMinMajor + ((j + 1) * LogMajor))

                            '***with the new scaling routine, this following effective if statement has been changed from .Results.xNumMajorTicks <=1 to .Results.xNumMajorTicks <=2
                            If typYScale(iScale).Results.xNumMajorTicks <= 2 And j >= 1 Then
                                MinorTick = MinorScale
                            Else
                                MinorTick = MinorScale * 10 ^ (j * LogMajor)

                            End If

                            If MinorTick < cMINMINORSCALE Then MinorTick = cMINMINORSCALE

                            ' The tolerance of 1% of a step absorbs rounding in the power
                            ' computations. A next major tick that equals dMax apart from rounding
                            ' therefore takes the stop-one-step-short branch.
                            If MaxMinor > LastMajorTick + (MinorTick * 0.01) Then
                                MaxMinor = LastMajorTick
                            Else
                                MaxMinor = MaxMinor - MinorTick
                            End If

                            If MinMinor < ActualMinMinor And Not (CDbl(FormatNumber(((ActualMinMinor - MinMinor) / MinorTick), 0)) * MinorTick = 0) Then
                                MinMinor = MinMinor + (CDbl(FormatNumber(((ActualMinMinor - MinMinor) / MinorTick), 0)) * MinorTick)
                            Else
                                MinMinor = MinMinor + MinorTick
                            End If
                            For LogMinor = MinMinor To MaxMinor Step MinorTick
                                tickString = FormatTickValue(LogMinor, typYScale(iScale))
                                profWidth = CInt(gScaleGraphics.MeasureString(tickString, profFont).Width)
                                'get the longest string
                                If profWidth > maxProfWidth Then
                                    widestString = tickString
                                    maxProfWidth = CInt(gScaleGraphics.MeasureString(widestString, profFont).Width)
                                End If

                            Next
                        End If
                    Next

                    ' The final measurement, the legend-width update and the title rule repeat the
                    ' linear routine's steps.
                    profWidth = CInt(gScaleGraphics.MeasureString(widestString, profFont).Width)
                    maxProfWidth = CInt(gScaleGraphics.MeasureString(widestString, LegendFont).Width)
                    If LegendProfValWidth < maxProfWidth Then
                        LegendProfValWidth = maxProfWidth
                    End If

                    If .Properties.dScaleWidth = 0 Then
                        WidthWoTitle = profWidth

                        'It is time to determine if the y-scale label should be 
                        'displayed vertically and add the width to the 

                        LineNum = 0
                        If .Properties.LabelVertical.LabelText <> "" Then
                            LineNum = 1
                            If InStr(.Properties.LabelVertical.LabelText, vbCrLf) > 0 Then LineNum = 2
                        End If
                        WidthWoTitle = WidthWoTitle + (.Properties.LabelVertical.LabelFont.Height * LineNum) 'add the height
                        ' Same title comparison as the linear routine, with the horizontal title
                        ' measured on gScaleGraphics.
                        WidthWTitle = CInt(gScaleGraphics.MeasureString(.Properties.Label.LabelText, .Properties.Label.LabelFont).Width) 'width of the yscale label

                        'if the title of the y-scale is displayed
                        'vertically, then account for that when 
                        'assigning a width to the y-scale
                        If WidthWoTitle > WidthWTitle Then
                            retWidth = retWidth + WidthWoTitle
                        Else
                            retWidth = retWidth + WidthWTitle
                        End If

                        YScaleNLabel(iScale).Width = retWidth
                    Else
                        YScaleNLabel(iScale).Width = CInt(.Properties.dScaleWidth)
                    End If
                End If
            End With
        Catch ex As Exception
            m_LogEvent.ErrHandling("CalcYScaleWidthLog", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If gbPrevErrEncountered = False Then gbPrevErrEncountered = True
        End Try
    End Sub

    '*******************************************************************
    'FUNCTION: DisplayXLabel
    '      
    'This function displays the x-axis label of the xscale
    'CREATION: 07/20/04
    '*******************************************************************
    Private Sub DisplayXLabel(ByVal iScale As Integer)
        ' Draws the x-scale title on gGraphics, centred horizontally within XScaleNLabel(iScale)
        ' and sized from gScaleGraphics measurements; nothing is drawn when the title text is
        ' empty.
        Dim LLeft As Integer
        Dim LTop As Integer
        Dim sizLabel As SizeF
        Dim LabelHeight As Integer
        Dim LabelWidth As Integer
        Dim LineNum As Integer
        Dim GradientMode As LinearGradientMode
        Dim LabelLGBrush As LinearGradientBrush

        Try
            'display the x-axis label of the xscale
            With gMyStringFormat
                ' gMyStringFormat is shared, so its alignment is set on every call;
                ' DisplayToolbarHover, for one, leaves it centred vertically.
                .Alignment = StringAlignment.Center 'center the scale values below the scale tick marks
                .LineAlignment = StringAlignment.Near
            End With

            With typXScale(iScale)
                If .Properties.Label.LabelText <> "" Then
                    gstrErrLastAction = "Set area"
                    'display the x-axis label of the xscale
                    LineNum = 1

                    If InStr(.Properties.Label.LabelText, vbCrLf) > 0 Then LineNum = 2 'there are 2 lines to display

                    sizLabel = gScaleGraphics.MeasureString(.Properties.Label.LabelText, .Properties.Label.LabelFont)
                    ' CInt can round the measured width down, and the extra pixel keeps the text
                    ' inside the layout rectangle.
                    LabelWidth = CInt(sizLabel.Width) + 1 'allocate enough horizontal space to support the text 
                    ' The height is the font height times LineNum, so a title containing a CrLf
                    ' gets room for two lines.
                    LabelHeight = .Properties.Label.LabelFont.Height * LineNum 'allocate enough vertical space to support the text

                    ' Example: area Left 50, Width 400 and title width 101 give 50 + 200 - 50.5 =
                    ' 199.5, which CInt rounds to 200.
                    LLeft = CInt(XScaleNLabel(iScale).Left + (XScaleNLabel(iScale).Width / 2) - (LabelWidth / 2)) 'center the x-axis label 
                    ' With bAlignRightTop set, the title sits against the area's bottom edge,
                    ' otherwise against its top edge. Example: Top 300, Height 40 and a two-line
                    ' title in a 15 px font give a top of 310.
                    If typXScale(iScale).Properties.bAlignRightTop Then 'asign it to bottom or top
                        LTop = XScaleNLabel(iScale).Top + XScaleNLabel(iScale).Height - LabelHeight
                    Else
                        LTop = XScaleNLabel(iScale).Top

                    End If

                    gMyRectangle.X = LLeft
                    gMyRectangle.Y = LTop
                    gMyRectangle.Width = LabelWidth
                    gMyRectangle.Height = LabelHeight

                    gstrErrLastAction = "Draw label"
                    ' A custom gradient builds a LinearGradientBrush over the title rectangle and
                    ' disposes it after this one draw. An Orientation outside the four cases
                    ' leaves GradientMode at its default, Horizontal. Otherwise the shared solid
                    ' brush is recoloured, and it keeps that colour for later users.
                    If m_XAxis(iScale).Scale.LabelGradient.GradientOption = GradientOptions.goCustom Then
                        With m_XAxis(iScale).Scale.LabelGradient
                            Select Case .Orientation
                                Case OrientationOptions.ooVertical
                                    GradientMode = LinearGradientMode.Vertical
                                Case OrientationOptions.ooHorizontal
                                    GradientMode = LinearGradientMode.Horizontal
                                Case OrientationOptions.ooForwardDiagonal
                                    GradientMode = LinearGradientMode.ForwardDiagonal
                                Case OrientationOptions.ooBackwardDiagonal
                                    GradientMode = LinearGradientMode.BackwardDiagonal
                            End Select
                            LabelLGBrush = New LinearGradientBrush(gMyRectangle, .StartColor, .EndColor, GradientMode)
                        End With
                        gGraphics.DrawString(.Properties.Label.LabelText, .Properties.Label.LabelFont, LabelLGBrush, gMyRectangle, gMyStringFormat)
                        LabelLGBrush.Dispose()
                    Else
                        gMySolidBrush.Color = .Properties.Label.LabelColor
                        gGraphics.DrawString(.Properties.Label.LabelText, .Properties.Label.LabelFont, gMySolidBrush, gMyRectangle, gMyStringFormat)
                    End If
                End If
            End With
        Catch ex As Exception
            m_LogEvent.ErrHandling("DisplayXLabel", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If gbPrevErrEncountered = False Then gbPrevErrEncountered = True
        End Try
    End Sub

    '*******************************************************************
    'FUNCTION: DisplayYLabel
    'CREATION: 07/15/04
    '*******************************************************************
    Private Sub DisplayYLabel(ByVal iScale As Integer)
        ' Draws the y scale's horizontal title at the top of YScaleNLabel(iScale), centred across
        ' the width set by the CalcYScaleWidth routines. It then draws the vertical title rotated
        ' to read bottom to top along the side of the area. Each title is skipped when its text is
        ' empty.
        Dim LLeft As Integer
        Dim LTop As Integer
        Dim sizLabel As SizeF
        Dim LabelOffset As Integer
        Dim LabelHeight As Integer
        Dim LabelWidth As Integer
        Dim LineNum As Integer
        Dim GradientMode As LinearGradientMode
        Dim LabelLGBrush As LinearGradientBrush


        Try
            'display the y-axis label of the yscale
            With gMyStringFormat
                .Alignment = StringAlignment.Center 'center the scale values below the scale tick marks
                .LineAlignment = StringAlignment.Near
            End With

            'first display/process the regular label
            With typYScale(iScale)
                If .Properties.Label.LabelText <> "" Then
                    gstrErrLastAction = "Set area"
                    'display the y-axis label of the yscale
                    LineNum = 1
                    If InStr(.Properties.Label.LabelText, vbCrLf) > 0 Then LineNum = 2 'there are 2 lines to display

                    sizLabel = gScaleGraphics.MeasureString(.Properties.Label.LabelText, .Properties.Label.LabelFont)
                    LabelWidth = CInt(sizLabel.Width) + 1 'allocate enough horizontal space to support the text 
                    LabelHeight = .Properties.Label.LabelFont.Height * LineNum 'allocate enough vertical space to support the text

                    ' The horizontal title always sits at the area's top edge.
                    LLeft = CInt(YScaleNLabel(iScale).Left + (YScaleNLabel(iScale).Width / 2) - (LabelWidth / 2)) 'center the y-axis label
                    LTop = YScaleNLabel(iScale).Top

                    gMyRectangle.X = LLeft
                    gMyRectangle.Y = LTop
                    gMyRectangle.Width = LabelWidth
                    gMyRectangle.Height = LabelHeight

                    gstrErrLastAction = "Draw label"
                    If m_YAxis(iScale).Scale.LabelGradient.GradientOption = GradientOptions.goCustom Then
                        With m_YAxis(iScale).Scale.LabelGradient
                            Select Case .Orientation
                                Case OrientationOptions.ooVertical
                                    GradientMode = LinearGradientMode.Vertical
                                Case OrientationOptions.ooHorizontal
                                    GradientMode = LinearGradientMode.Horizontal
                                Case OrientationOptions.ooForwardDiagonal
                                    GradientMode = LinearGradientMode.ForwardDiagonal
                                Case OrientationOptions.ooBackwardDiagonal
                                    GradientMode = LinearGradientMode.BackwardDiagonal
                            End Select
                            LabelLGBrush = New LinearGradientBrush(gMyRectangle, .StartColor, .EndColor, GradientMode)
                        End With
                        gGraphics.DrawString(.Properties.Label.LabelText, .Properties.Label.LabelFont, LabelLGBrush, gMyRectangle, gMyStringFormat)
                        LabelLGBrush.Dispose()
                    Else
                        gMySolidBrush.Color = .Properties.Label.LabelColor
                        gGraphics.DrawString(.Properties.Label.LabelText, .Properties.Label.LabelFont, gMySolidBrush, gMyRectangle, gMyStringFormat)
                    End If
                End If

                'now process the vert label
                If .Properties.LabelVertical.LabelText <> "" Then
                    gstrErrLastAction = "Set vertical label"
                    LineNum = 1
                    If InStr(.Properties.LabelVertical.LabelText, vbCrLf) > 0 Then LineNum = 2 'there are 2 lines to display
                    sizLabel = gScaleGraphics.MeasureString(.Properties.LabelVertical.LabelText, .Properties.LabelVertical.LabelFont)
                    LabelWidth = CInt(sizLabel.Width) + 1
                    LabelHeight = .Properties.LabelVertical.LabelFont.Height * LineNum

                    ' The rectangle is built at the origin because the translation and rotation
                    ' below place it on the chart.
                    LabelOffset = typYScale(iScale).Properties.xLabelOffset
                    gMyRectangle.X = 0
                    gMyRectangle.Y = 0
                    gMyRectangle.Width = LabelWidth
                    gMyRectangle.Height = LabelHeight
                    LLeft = YScaleNLabel(iScale).Left
                    ' After rotation the title occupies LabelHeight pixels across, so a right-hand
                    ' scale shifts it by Width - LabelHeight to rest against the right edge.
                    ' Example: width 60 and a 15 px title give an offset of 45.
                    If m_YAxis(iScale).Scale.Position = ScalePositionOptions.spRightOrTop Then
                        LLeft = LLeft + (YScaleNLabel(iScale).Width - LabelHeight)
                    End If
                    'to rotate the vertical label
                    gGraphics.TranslateTransform(LLeft, CSng(YScaleNLabel(iScale).Top + LabelOffset + ((YScaleNLabel(iScale).Height - LabelOffset) / 2) + (LabelWidth / 2)))
                    ' Rotating by -90 degrees makes the rectangle's width run upward from the
                    ' translated point and its height run right, so the text reads bottom to top.
                    ' The translated y is the middle of the area below xLabelOffset plus half the
                    ' title width, which centres the title there. Example: Top 0, offset 20,
                    ' Height 420 and title width 100 give 270, so the text spans 170 to 270 around
                    ' the middle at 220.
                    gGraphics.RotateTransform(-90)

                    gstrErrLastAction = "Draw vertical label"

                    If m_YAxis(iScale).Scale.LabelVerticalGradient.GradientOption = GradientOptions.goCustom Then
                        With m_YAxis(iScale).Scale.LabelVerticalGradient
                            Select Case .Orientation
                                Case OrientationOptions.ooVertical
                                    GradientMode = LinearGradientMode.Vertical
                                Case OrientationOptions.ooHorizontal
                                    GradientMode = LinearGradientMode.Horizontal
                                Case OrientationOptions.ooForwardDiagonal
                                    GradientMode = LinearGradientMode.ForwardDiagonal
                                Case OrientationOptions.ooBackwardDiagonal
                                    GradientMode = LinearGradientMode.BackwardDiagonal
                            End Select
                            LabelLGBrush = New LinearGradientBrush(gMyRectangle, .StartColor, .EndColor, GradientMode)
                        End With
                        gGraphics.DrawString(.Properties.LabelVertical.LabelText, .Properties.LabelVertical.LabelFont, LabelLGBrush, gMyRectangle, gMyStringFormat)
                        LabelLGBrush.Dispose()
                    Else
                        gMySolidBrush.Color = .Properties.LabelVertical.LabelColor
                        gGraphics.DrawString(.Properties.LabelVertical.LabelText, .Properties.LabelVertical.LabelFont, gMySolidBrush, gMyRectangle, gMyStringFormat)
                    End If
                    ' ResetTransform clears both transforms so later drawing on gGraphics uses
                    ' plain coordinates; it also drops any transform that was in place before this
                    ' routine.
                    gGraphics.ResetTransform()
                End If

            End With
        Catch ex As Exception
            m_LogEvent.ErrHandling("DisplayYLabel", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If gbPrevErrEncountered = False Then gbPrevErrEncountered = True
        End Try
    End Sub

    '*******************************************************************
    'FUNCTION: DisplayToolbarHover
    'CREATION: 07/20/04
    '*******************************************************************
    Private Sub DisplayToolbarHover(ByVal mainCtrl As PaintEventArgs)
        ' Paints feedback for the toolbar button under the mouse on the paint event's Graphics. It
        ' draws either a one-time redraw after mouse-down, or a border and, while hovering, a
        ' tooltip box. ToolbarButtonIndex chooses which button's text, state and image are used,
        ' and ToolbarPosIndex gives the button's slot along the toolbar.
        Dim ToolTipText As String = ""
        Dim Pressed As Boolean = False
        Dim Enabled As Boolean = True
        Dim bToolPressable As Boolean = False
        Dim ToolbarButtonImage As Image = Nothing
        Dim ToolbarLeft, ToolbarLeft2, ToolbarTop, ToolbarTop2, ToolTipW As Integer
        Dim Red, Gre, Blu, lngColor As Integer
        'get the settings of the hovered toolbar button
        With m_Toolbar.Buttons
            ' Only crosshairs, zoom in/out, zoom out all and pan carry a pressed state, and only
            ' pan can be disabled; the other buttons keep Pressed False and Enabled True.
            Select Case ToolbarButtonIndex
                Case TOOLBAR_CROSSHAIRS_INDEX
                    ToolTipText = .CrosshairsToolTipText
                    Pressed = .CrosshairsPressed
                    bToolPressable = True
                    ToolbarButtonImage = gCrosshairs
                Case TOOLBAR_ZOOMINOUT_INDEX
                    ToolTipText = .ZoomInOutToolTipText
                    Pressed = .ZoomInOutPressed
                    bToolPressable = True
                    ToolbarButtonImage = gZoom
                Case TOOLBAR_ZOOMOUTALL_INDEX
                    ToolTipText = .ZoomOutAllToolTipText
                    Pressed = .ZoomOutAllPressed
                    bToolPressable = True
                    ToolbarButtonImage = gZoomOutAll
                Case TOOLBAR_PAN_INDEX
                    ToolTipText = .PanToolTipText
                    Pressed = .PanPressed
                    bToolPressable = True
                    Enabled = .PanEnabled
                    ToolbarButtonImage = gPan
                Case TOOLBAR_SAVEIMAGE_INDEX
                    ToolTipText = .SaveImageToolTipText
                    ToolbarButtonImage = gSaveImage
                Case TOOLBAR_EXPORTDATA_INDEX
                    ToolTipText = .ExportDataToolTipText
                    ToolbarButtonImage = gExportData
                Case TOOLBAR_PAGESETUP_INDEX
                    ToolTipText = .PageSetupToolTipText
                    ToolbarButtonImage = gPageSetup
                Case TOOLBAR_PRINTPREVIEW_INDEX
                    ToolTipText = .PrintPreviewToolTipText
                    ToolbarButtonImage = gPrintPreview
                Case TOOLBAR_PRINTCHART_INDEX
                    ToolTipText = .PrintToolTipText
                    ToolbarButtonImage = gPrintChart
            End Select
        End With

        ' The tooltip width is needed before placement because a right-docked toolbar puts the
        ' tooltip to its left.
        ToolTipW = CInt(gScaleGraphics.MeasureString(ToolTipText, gTooltipFont).Width)

        'since the tooltip text can be longer than the toolbar buttons, it is important to have a variable to store the left coordinates of the toolbar buttons 
        With m_Toolbar
            ' The button slot is TOOLBAR_BUTTON_WIDTH or TOOLBAR_BUTTON_HEIGHT times
            ' ToolbarPosIndex from the toolbar's edge. The tooltip goes on the side away from the
            ' dock edge: below, above, right or left. Example: a right dock at Left 500 with 80 px
            ' text starts the box at 411; the box is 86 wide and ends 3 px before the toolbar.
            Select Case .Dock
                Case PositionOptions.poTop
                    ToolbarTop = .Top
                    ToolbarLeft = .Left + (TOOLBAR_BUTTON_WIDTH * ToolbarPosIndex)
                    ToolbarLeft2 = ToolbarLeft
                    ToolbarTop2 = ToolbarTop + .Height + 6
                Case PositionOptions.poBottom
                    ToolbarTop = .Top
                    ToolbarLeft = .Left + (TOOLBAR_BUTTON_WIDTH * ToolbarPosIndex)
                    ToolbarLeft2 = ToolbarLeft
                    ToolbarTop2 = .Top - gTooltipFont.Height - 3 - 6
                Case PositionOptions.poLeft
                    ToolbarTop = .Top + (TOOLBAR_BUTTON_HEIGHT * ToolbarPosIndex)
                    ToolbarLeft = .Left
                    ToolbarLeft2 = ToolbarLeft + .Width + 3
                    ToolbarTop2 = ToolbarTop
                Case PositionOptions.poRight
                    ToolbarTop = .Top + (TOOLBAR_BUTTON_HEIGHT * ToolbarPosIndex)
                    ToolbarLeft = .Left
                    ToolbarLeft2 = ToolbarLeft - ToolTipW - 3 - 6
                    ToolbarTop2 = ToolbarTop
            End Select
        End With

        'get the rgb color of the toolbar so that we know what color to make the 
        'button border so that it shows up well.
        lngColor = ColorTranslator.ToOle(m_Toolbar.BackColor)
        ' ToOle packs the colour as 0x00BBGGRR, so the low byte holds red. All three channels
        ' must be at most 120 for a white border. Example: back colour (100, 100, 100) gives white,
        ' (200, 100, 100) gives black.
        Red = lngColor And &HFF
        ' Masking and then dividing by 256 or 65536 brings green and blue down to the 0 to 255
        ' range.
        Gre = CInt(CDbl(lngColor And &HFF00) / 256)
        Blu = CInt(CDbl(lngColor And &HFF0000) / 65536)

        ' A disabled button gets no border, press effect or tooltip, though the hovered flag below
        ' is still set.
        If Enabled Then
            With gMyPen
                If Blu <= 120 And Gre <= 120 And Red <= 120 Then
                    .Color = Color.White
                Else
                    .Color = Color.Black
                End If
                .Width = 1
                .DashStyle = DashStyle.Solid
            End With

            ' The border is a 22 by 22 square starting one pixel inside the button slot.
            gMyRectangle.X = ToolbarLeft + 1
            gMyRectangle.Y = ToolbarTop + 1
            gMyRectangle.Width = 22
            gMyRectangle.Height = 22

            ' The mouse-down flag is cleared so a press is drawn only once. The face is filled
            ' with the toolbar colour, erasing the hover border, and the image is redrawn at
            ' TOOLBAR_BUTTON_PAD when pressed, or one pixel right and down otherwise.
            If bInToolbarMouseDown Then
                bInToolbarMouseDown = False
                gMySolidBrush.Color = m_Toolbar.BackColor
                mainCtrl.Graphics.FillRectangle(gMySolidBrush, gMyRectangle)
                If Pressed Then
                    mainCtrl.Graphics.DrawImage(ToolbarButtonImage, (ToolbarLeft + TOOLBAR_BUTTON_PAD), (ToolbarTop + TOOLBAR_BUTTON_PAD))
                Else
                    mainCtrl.Graphics.DrawImage(ToolbarButtonImage, (ToolbarLeft + TOOLBAR_BUTTON_PAD + 1), (ToolbarTop + TOOLBAR_BUTTON_PAD + 1))
                End If
            Else
                mainCtrl.Graphics.DrawRectangle(gMyPen, gMyRectangle)

                If bInToolbarHover Then
                    gMyRectangle.X = ToolbarLeft2
                    gMyRectangle.Y = ToolbarTop2
                    gMyRectangle.Width = ToolTipW + 6 'add a 3 pixel margin on each side
                    gMyRectangle.Height = gTooltipFont.Height + 6
                    With gMyStringFormat
                        .Alignment = StringAlignment.Center
                        .LineAlignment = StringAlignment.Center
                    End With

                    gMySolidBrush.Color = Color.LightYellow
                    mainCtrl.Graphics.FillRectangle(gMySolidBrush, gMyRectangle)
                    ' gMyPen stays Gray after this call; the next hover sets its colour again
                    ' before drawing.
                    gMyPen.Color = Color.Gray
                    mainCtrl.Graphics.DrawRectangle(gMyPen, gMyRectangle)
                    gMySolidBrush.Color = Color.Black
                    mainCtrl.Graphics.DrawString(ToolTipText, gTooltipFont, gMySolidBrush, gMyRectangle, gMyStringFormat)

                End If
            End If
        End If
        ' Set on every call, whatever the button state.
        bInToolbarHovered = True
    End Sub

    '*******************************************************************
    'FUNCTION: DisplayCrosshairsNCoords
    '      
    'It displays the crosshairs and x and y values of the current coordinate
    'CREATION: 07/20/04
    '*******************************************************************
    Private Sub DisplayCrosshairsNCoords(ByVal x As Double, ByVal y As Double, ByVal YIndex As Integer, ByVal mainCtrl As PaintEventArgs)
        ' Forwards the paint event's Graphics to the overload that takes a Graphics; any exception
        ' is logged with the same first-error flag handling as the other routines.
        Try
            DisplayCrosshairsNCoords(x, y, YIndex, mainCtrl.Graphics)
        Catch ex As Exception
            m_LogEvent.ErrHandling("DisplayCrosshairsNCoords", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If gbPrevErrEncountered = False Then gbPrevErrEncountered = True
        End Try
    End Sub

End Class
