#Region "Microsoft VB Options"
Option Strict On
Option Explicit On
Imports System.Math
Imports Microsoft.Win32
Imports System.EventArgs
Imports System.Drawing.Printing
Imports Microsoft.VisualBasic.Strings
Imports Microsoft.VisualBasic.Information
Imports System.ComponentModel.LicenseProviderAttribute
#End Region
Partial Public Class XYChartNETCtl
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Draws the grid for the graph at iGraphIndex. With Y stacking, iGraphIndex picks both the
    ''' stack's picture area and its block of Y scales; without stacking, picture area 0 and every Y
    ''' scale are used. Every call draws all X scales.
    ''' </summary>
    Private Sub DrawGrids(ByVal iGraphIndex As Integer)
        ' ********************************************************************************
        ' *
        ' *  Draw horizontal and/or vertical lines on chart
        ' *
        ' *          iGraphIndex - Index of current graph
        ' *
        ' ********************************************************************************
        Try
            ' moveto holds a major line's pixel, lineto a minor line's pixel, and firstminor and
            ' useminor the first and last minor values in data units.
            Dim moveto, lineto, firstminor As Double
            Dim dMax, dMin, dScale, dMaxY, dMinY, dLogMinY, dLogScaleY, dScaleY, dScalePixelsY, dZPixels As Double
            Dim iCY As Double 'loop counter for minor ticks
            Dim dLeftX, dRightX, dTopY, dBottomY, dMajorTicksY As Integer
            Dim iInterval, iLastX, iLastY, iX, iY, iCX As Integer
            Dim YScaleCtr As Integer
            Dim invert As Boolean
            Dim lColorMajor As Color
            Dim lLineWidthMajor, iLineStyleMajor, lVisibleMajor As Integer
            Dim useminor As Double
            Dim bVisibleX, bVisibleY As Boolean
            Dim iStart, iEnd As Integer
            ' Index of the last X and Y scale; with no scales these are -1 and the scale loops
            ' below make no passes.
            iLastX = m_NumXScales - 1
            iLastY = m_NumYScales - 1
            ' And binds tighter than Or, so this reads (stacking and this stack visible) or not
            ' stacking; a hidden stack takes the Else branch and draws nothing.
            If m_YStacking And m_YStack(iGraphIndex).Visible Or Not m_YStacking Then ' if we are chopping the plot up into bars
            Else
                Exit Sub
            End If
            'RAISE EVENT - GRID LINES DRAWN
            If iGraphIndex = 0 Then
                ' Fires only while drawing graph 0 and before any grid line, so anything a handler
                ' paints on gGraphics ends up beneath the grid.
                RaiseEvent DrawGridLines(gGraphics)
            End If
            gstrErrLastAction = "Draw default grid line"
            ' Thin solid black pen, used only for the edge lines drawn below when the plot border
            ' is off.
            With gMyPen
                .Color = Color.Black
                .Width = 1
                .DashStyle = Drawing2D.DashStyle.Solid
            End With
            bVisibleX = True
            bVisibleY = True
            If m_YStacking Then  'if we stack y-axes, then we need to take that into consideration
                bVisibleX = True
                bVisibleY = True
                YScaleCtr = iGraphIndex
                ' With no plot border, a left edge line and a bottom edge line stand in for it.
                ' Each is skipped as soon as any scale on that axis has a custom grid; in the
                ' stacked case only this stack's Y scales are checked.
                If m_Plot.Border.LineOption = LineOptions.loNone Then
                    For iX = 0 To iLastX
                        If m_XAxis(iX).Grid.LineOption = LineOptions.loCustom Then
                            bVisibleX = False
                        End If
                    Next
                    If bVisibleX = True Then
                        ' Left edge of this stack's picture area, from top to bottom.
                        gGraphics.DrawLine(gMyPen, GraphPicture(YScaleCtr).Left, GraphPicture(YScaleCtr).Top, GraphPicture(YScaleCtr).Left, GraphPicture(YScaleCtr).Top + GraphPicture(YScaleCtr).Height)
                    End If

                    ' A stack's Y scales are a contiguous block starting at ArrYStackYScaleStart;
                    ' e.g. start 3 with 2 scales checks scales 3 and 4.
                    iStart = ArrYStackYScaleStart(iGraphIndex)
                    iEnd = iStart + m_YStack(iGraphIndex).NumYScales - 1


                    For iY = iStart To iEnd
                        If m_YAxis(iY).Grid.LineOption = LineOptions.loCustom Then
                            bVisibleY = False
                        End If
                    Next
                    If bVisibleY = True Then
                        ' Bottom edge of this stack's picture area, from left to right.
                        gGraphics.DrawLine(gMyPen, GraphPicture(YScaleCtr).Left, GraphPicture(YScaleCtr).Top + GraphPicture(YScaleCtr).Height, GraphPicture(YScaleCtr).Left + GraphPicture(YScaleCtr).Width, GraphPicture(YScaleCtr).Top + GraphPicture(YScaleCtr).Height)
                    End If

                End If
            Else
                ' Unstacked charts have a single picture area at index 0, and every Y scale is
                ' checked.
                YScaleCtr = 0
                If m_Plot.Border.LineOption = LineOptions.loNone Then
                    For iX = 0 To iLastX
                        If m_XAxis(iX).Grid.LineOption = LineOptions.loCustom Then
                            bVisibleX = False
                        End If
                    Next
                    If bVisibleX = True Then
                        gGraphics.DrawLine(gMyPen, GraphPicture(YScaleCtr).Left, GraphPicture(YScaleCtr).Top, GraphPicture(YScaleCtr).Left, GraphPicture(YScaleCtr).Top + GraphPicture(YScaleCtr).Height)
                    End If

                    For iY = 0 To iLastY
                        If m_YAxis(iY).Grid.LineOption = LineOptions.loCustom Then
                            bVisibleY = False
                        End If
                    Next
                    If bVisibleY = True Then
                        gGraphics.DrawLine(gMyPen, GraphPicture(YScaleCtr).Left, GraphPicture(YScaleCtr).Top + GraphPicture(YScaleCtr).Height, GraphPicture(YScaleCtr).Left + GraphPicture(YScaleCtr).Width, GraphPicture(YScaleCtr).Top + GraphPicture(YScaleCtr).Height)
                    End If
                End If
            End If
            ' Plot rectangle in pixels: dRightX holds the width and dBottomY the height, so the
            ' right edge is dLeftX + dRightX and the bottom edge dTopY + dBottomY. Every grid line
            ' below spans this full rectangle.
            dLeftX = gScaleLeft
            dRightX = gScaleWidth
            dTopY = gScaleTop(iGraphIndex)
            dBottomY = gScaleHeight(iGraphIndex)
            'VERTICAL LINES RENDER
            gstrErrLastAction = "Draw Grid - Vertical"
            ' Scales are walked from last to first, so scale 0 is painted last and its lines end
            ' up on top where lines of several scales coincide.
            For iX = iLastX To 0 Step -1 'load x-scale properties
                'Note: Loading what we need right away seems to facilitate speed
                With m_XAxis(iX)
                    invert = .Scale.Invert
                    With .Grid
                        ' Grid settings are read into locals first; only loCustom switches a
                        ' scale's grid on.
                        lVisibleMajor = CType(.LineOption, Integer)
                        lLineWidthMajor = CType(.LineWidth, Integer)
                        iLineStyleMajor = CType(.LineStyle, Integer)
                        lColorMajor = .LineColor
                    End With
                End With
                ' Scales with any line option other than custom draw no grid.
                If lVisibleMajor = LineOptions.loCustom Then
                    With gMyPen 'pen dimensions
                        .Color = lColorMajor
                        .Width = CType(lLineWidthMajor, Single)
                        ' A style value that matches no case leaves the dash style of the previous
                        ' scale, or the default solid.
                        Select Case iLineStyleMajor
                            Case StyleOptions.soSolid
                                .DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
                            Case StyleOptions.soDash
                                .DashStyle = System.Drawing.Drawing2D.DashStyle.Dash
                            Case StyleOptions.soDot
                                .DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
                            Case StyleOptions.soDashDot
                                .DashStyle = System.Drawing.Drawing2D.DashStyle.DashDot
                            Case StyleOptions.soDashDotDot
                                .DashStyle = System.Drawing.Drawing2D.DashStyle.DashDotDot
                        End Select
                    End With
                    With typXScale(iX)
                        dMax = .Properties.dMax
                        dMin = .Properties.dMin
                        dMajorTicksY = .Results.xNumMajorTicks
                        dLogMinY = .Results.dLogMin
                        dLogScaleY = .Results.dLogScale
                        dScale = .Results.dScale
                        If invert Then
                            dZPixels = .Results.dMaxPosPixels
                        Else
                            dZPixels = .Results.dMinPosPixels
                        End If
                        dScalePixelsY = .Results.dScalePixels
                    End With
                    If XLogScale(iX) Then 'this x-scale is logarithmically scaled
                        gstrErrLastAction = "LogScale ticks for XScale " & CStr(iX)
                        For iCX = 0 To dMajorTicksY - 1

                            If invert Then
                                ' Major line iCX lies iCX spacings from the origin, stepping left
                                ' when inverted and right otherwise; e.g. origin 50, spacing 100
                                ' and iCX 2 give 250, or -150 when inverted, which the range test
                                ' then drops.
                                moveto = dZPixels - (dScalePixelsY * iCX)
                            Else
                                moveto = dZPixels + (dScalePixelsY * iCX)
                            End If
                            ' Lines are kept from one pixel left of the plot through its right
                            ' edge; anything else is off the plot and skipped.
                            If moveto >= (dLeftX - 1) And moveto <= (dLeftX + dRightX) Then
                                'determine if it is inside the max/min properties of the XScale
                                Select Case moveto
                                    ' Select Case compares moveto exactly with the edge values, so
                                    ' only whole-pixel positions on an edge are nudged. On the
                                    ' right edge a line of width w moves left by w \ 2 + 1 so it
                                    ' stays inside; e.g. width 3 at edge 500 is drawn at 498.
                                    Case dLeftX + dRightX 'line falls on the right edge of plot area - lie it over on its side
                                        gGraphics.DrawLine(gMyPen, CInt(moveto - (lLineWidthMajor \ 2) - 1), CInt(dTopY), CInt(moveto - (lLineWidthMajor \ 2) - 1), CInt(dTopY + dBottomY))
                                    Case dLeftX 'line falls on the left edge of plot area - lie it over on its side
                                        ' On the left edge the line moves right by half its width;
                                        ' e.g. width 4 at 40 is drawn at 42.
                                        gGraphics.DrawLine(gMyPen, CInt(moveto + (lLineWidthMajor \ 2)), CInt(dTopY), CInt(moveto + (lLineWidthMajor \ 2)), CInt(dTopY + dBottomY))
                                    Case dLeftX - 1 'line is to the left of the left edge of the plot area
                                        ' One pixel outside the left edge it moves right by half
                                        ' its width plus one, landing where the left-edge case
                                        ' would: width 4 at 39 is drawn at 42.
                                        gGraphics.DrawLine(gMyPen, CInt(moveto + (lLineWidthMajor \ 2) + 1), CInt(dTopY), CInt(moveto + (lLineWidthMajor \ 2) + 1), CInt(dTopY + dBottomY))
                                    Case Else 'line is inside the plot area
                                        ' Fractional positions end up here, and CInt rounds them
                                        ' to the nearest pixel, with halves going to even.
                                        gGraphics.DrawLine(gMyPen, CInt(moveto), CInt(dTopY), CInt(moveto), CInt(dTopY + dBottomY))
                                End Select
                            End If
                            'now, draw X MINOR vertical lines
                            If iCX <= dMajorTicksY And dScalePixelsY > 65 Then
                                iInterval = iX
                                ' Minor lines appear only when major lines are more than 65 pixels
                                ' apart. On the first major line the interval before it,
                                ' 10^(dLogMinY - dLogScaleY) up to 10^dLogMinY, is filled as well,
                                ' so minors also reach toward the plot edge.
                                If iCX = 0 Then
                                    dMinY = (10 ^ (dLogMinY - dLogScaleY))
                                    dMaxY = (10 ^ dLogMinY)
                                    ' With iCX 0 this is dScale * 10^-dLogScaleY; e.g. dScale 1
                                    ' and dLogScaleY 1 give a step of 0.1 over 0.1 to 1. The step
                                    ' is never allowed below cMINMINORSCALE.
                                    dScaleY = dScale * (10 ^ (iCX - dLogScaleY))
                                    If dScaleY < cMINMINORSCALE Then dScaleY = cMINMINORSCALE
                                    ' Minor values stop one step short of the next major value, or
                                    ' at dMax when the interval reaches past it.
                                    If dMaxY > dMax Then useminor = dMax Else useminor = dMaxY - dScaleY
                                    ' When the interval starts below dMin, the first minor is
                                    ' moved forward by a whole number of steps, rounded by
                                    ' FormatNumber to 0 decimals, so it lands near dMin. If that
                                    ' rounds to zero steps, the usual dMinY + dScaleY is used;
                                    ' e.g. dMinY 10, dMin 34 and step 10 give 2.4, which rounds to
                                    ' 2, so minors start at 30.
                                    If dMinY < dMin And Not (CDbl(FormatNumber((dMin - dMinY) / dScaleY, 0, TriState.True, TriState.False, TriState.True)) * dScaleY = 0) Then
                                        firstminor = dMinY + (CDbl(FormatNumber((dMin - dMinY) / dScaleY, 0, TriState.True, TriState.False, TriState.True)) * dScaleY)
                                    Else
                                        firstminor = dMinY + dScaleY
                                    End If
                                    ' A For loop with a Double step runs while iCY stays at or
                                    ' below useminor, and not at all when firstminor is already
                                    ' past it.
                                    For iCY = firstminor To useminor Step dScaleY
                                        If invert Then
                                            ' The position is the value's log fraction across the
                                            ' interval times the spacing, counted from one spacing
                                            ' before the major line, so value dMaxY lands beside
                                            ' the major line itself.
                                            lineto = (moveto - 1) + dScalePixelsY - (dScalePixelsY * (((Log10(iCY) - Log10(dMinY)) / (Log10(dMaxY) - Log10(dMinY)))))
                                        Else
                                            lineto = 1 + (moveto - dScalePixelsY) + (dScalePixelsY * ((Log10(iCY) - Log10(dMinY)) / (Log10(dMaxY) - Log10(dMinY))))
                                        End If
                                        ' Minor lines must lie on the plot itself, with no
                                        ' one-pixel slack; on the right edge they move one pixel
                                        ' left.
                                        If lineto >= (dLeftX) And lineto <= (dLeftX) + (dRightX) Then
                                            If lineto = dLeftX + dRightX Then
                                                gGraphics.DrawLine(gMyPen, CInt(lineto - 1), CInt(dTopY), CInt(lineto - 1), CInt(dTopY + dBottomY))
                                            Else
                                                gGraphics.DrawLine(gMyPen, CInt(lineto), CInt(dTopY), CInt(lineto), CInt(dTopY + dBottomY))
                                            End If
                                        End If
                                    Next
                                End If
                                ' The interval after major line iCX runs from 10^(dLogMinY +
                                ' iCX*dLogScaleY) to the next major value; e.g. dLogMinY 0,
                                ' dLogScaleY 1 and iCX 1 give 10 to 100.
                                dMinY = (10 ^ (dLogMinY + (iCX * dLogScaleY)))
                                dMaxY = (10 ^ (dLogMinY + ((iCX + 1) * dLogScaleY)))
                                ' With at most two major lines, intervals after the first keep the
                                ' base step dScale. Otherwise the step grows with the interval;
                                ' e.g. dScale 1 and iCX 1 give 10, so minors fall at 20, 30 up to
                                ' 90 when dMin is at most 10 and dMax at least 100.
                                If dMajorTicksY <= 2 And iCX >= 1 Then
                                    dScaleY = dScale
                                Else
                                    dScaleY = dScale * (10 ^ (iCX * dLogScaleY))
                                End If
                                If dScaleY < cMINMINORSCALE Then dScaleY = cMINMINORSCALE
                                If dMaxY > dMax Then useminor = dMax Else useminor = dMaxY - dScaleY
                                'determines where to draw the first minor tick of X - it is next to the major tick
                                If dMinY < dMin And Not (CDbl(FormatNumber((dMin - dMinY) / dScaleY, 0, TriState.True, TriState.False, TriState.True)) * dScaleY = 0) Then
                                    firstminor = dMinY + (CDbl(FormatNumber((dMin - dMinY) / dScaleY, 0, TriState.True, TriState.False, TriState.True)) * dScaleY)
                                Else
                                    firstminor = dMinY + dScaleY
                                End If
                                For iCY = firstminor To useminor Step dScaleY 'draw the minor ticks for the current major tick
                                    If invert Then
                                        ' The offset from the major line is spacing * (log10 v -
                                        ' log10 dMinY) / (log10 dMaxY - log10 dMinY). E.g. v 20 in
                                        ' 10 to 100 gives 0.301, so with spacing 100 and moveto
                                        ' 200 the line falls at 1 + 200 + 30.1 = 231.1, or to the
                                        ' left of the major line when inverted.
                                        lineto = (moveto - 1) - (dScalePixelsY * (((Log10(iCY) - Log10(dMinY)) / (Log10(dMaxY) - Log10(dMinY)))))
                                    Else
                                        lineto = 1 + (moveto) + (dScalePixelsY * (((Log10(iCY) - Log10(dMinY)) / (Log10(dMaxY) - Log10(dMinY)))))
                                    End If
                                    If lineto >= (dLeftX) And lineto <= (dLeftX) + (dRightX) Then
                                        If lineto = dLeftX + dRightX Then 'brought the lineto's back one more pixel to the left to fix drawing artifacts
                                            gGraphics.DrawLine(gMyPen, CInt(lineto - 1), CInt(dTopY), CInt(lineto - 1), CInt(dTopY + dBottomY))
                                        Else
                                            gGraphics.DrawLine(gMyPen, CInt(lineto), CInt(dTopY), CInt(lineto), CInt(dTopY + dBottomY))
                                        End If
                                    End If

                                Next
                            End If
                        Next
                    Else 'it is regular anything else
                        ' Linear scales draw major lines only, with the same positioning and edge
                        ' nudging as the log branch.
                        gstrErrLastAction = "LinearScale ticks for XScale " & CStr(iX)
                        For iCX = 0 To dMajorTicksY - 1

                            If invert Then
                                moveto = dZPixels - (dScalePixelsY * iCX)
                            Else
                                moveto = dZPixels + (dScalePixelsY * iCX)
                            End If
                            If moveto >= (dLeftX - 1) And moveto <= (dLeftX + dRightX) Then
                                'determine if it is inside the max/min properties of the XScale
                                Select Case moveto
                                    Case dLeftX + dRightX 'line falls on the right edge of plot area - lie it over on its side
                                        gGraphics.DrawLine(gMyPen, CInt(moveto - (lLineWidthMajor \ 2) - 1), CInt(dTopY), CInt(moveto - (lLineWidthMajor \ 2) - 1), CInt(dTopY + dBottomY))
                                    Case dLeftX 'line falls on the left edge of plot area - lie it over on its side
                                        gGraphics.DrawLine(gMyPen, CInt(moveto + (lLineWidthMajor \ 2)), CInt(dTopY), CInt(moveto + (lLineWidthMajor \ 2)), CInt(dTopY + dBottomY))
                                    Case dLeftX - 1 'line is to the left of the left edge of the plot area
                                        gGraphics.DrawLine(gMyPen, CInt(moveto + (lLineWidthMajor \ 2) + 1), CInt(dTopY), CInt(moveto + (lLineWidthMajor \ 2) + 1), CInt(dTopY + dBottomY))
                                    Case Else 'line is inside the plot area
                                        gGraphics.DrawLine(gMyPen, CInt(moveto), CInt(dTopY), CInt(moveto), CInt(dTopY + dBottomY))
                                End Select
                            End If
                        Next
                    End If
                End If
            Next 'next x scale
            gstrErrLastAction = "Draw Grid - Horizontal"
            ' Without stacking every Y scale is drawn on the one plot; with stacking only this
            ' stack's block is drawn.
            iStart = 0
            iEnd = iLastY
            If m_YStacking Then
                iStart = ArrYStackYScaleStart(iGraphIndex)
                iEnd = iStart + m_YStack(iGraphIndex).NumYScales - 1
            End If
            ' Walked last to first, so the lowest-numbered scale in the block is painted on top.
            For iY = iEnd To iStart Step -1 'each graph is drawn here
                With m_YAxis(iY)
                    invert = .Scale.Invert
                    With .Grid
                        lVisibleMajor = CType(.LineOption, Integer)
                        lLineWidthMajor = CType(.LineWidth, Integer)
                        iLineStyleMajor = CType(.LineStyle, Integer)
                        lColorMajor = .LineColor
                    End With
                End With
                If lVisibleMajor = LineOptions.loCustom Then
                    With gMyPen 'pen dimensions
                        .Color = lColorMajor
                        .Width = CType(lLineWidthMajor, Single)
                        Select Case iLineStyleMajor
                            Case StyleOptions.soSolid
                                .DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
                            Case StyleOptions.soDash
                                .DashStyle = System.Drawing.Drawing2D.DashStyle.Dash
                            Case StyleOptions.soDot
                                .DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
                            Case StyleOptions.soDashDot
                                .DashStyle = System.Drawing.Drawing2D.DashStyle.DashDot
                            Case StyleOptions.soDashDotDot
                                .DashStyle = System.Drawing.Drawing2D.DashStyle.DashDotDot
                        End Select
                    End With
                    ' Same origin and spacing rules as the X scales: dMaxPosPixels when inverted,
                    ' dMinPosPixels otherwise.
                    With typYScale(iY)
                        dMax = .Properties.dMax
                        dMin = .Properties.dMin
                        dMajorTicksY = .Results.xNumMajorTicks
                        dLogMinY = .Results.dLogMin
                        dLogScaleY = .Results.dLogScale
                        dScale = .Results.dScale
                        dScalePixelsY = .Results.dScalePixels
                        If invert Then
                            dZPixels = .Results.dMaxPosPixels
                        Else
                            dZPixels = .Results.dMinPosPixels
                        End If
                    End With
                    If YLogScale(iY) Then 'this y-scale is logarithmically scaled
                        gstrErrLastAction = "LogScale ticks for YScale " & CStr(iY)
                        For iCX = 0 To dMajorTicksY - 1

                            If invert Then
                                ' Screen Y grows downward, so a normal Y scale steps up by
                                ' subtracting the spacing and an inverted one steps down, the
                                ' reverse of the X branch.
                                moveto = dZPixels + (dScalePixelsY * iCX)
                            Else
                                moveto = dZPixels - (dScalePixelsY * iCX)
                            End If
                            ' Kept from one pixel above the plot through its bottom edge; the edge
                            ' cases mirror the X branch, moving the line up or down by half the
                            ' pen width instead of left or right.
                            If moveto >= (dTopY - 1) And moveto <= (dTopY + dBottomY) Then
                                Select Case moveto
                                    Case dTopY + dBottomY 'line falls on the bottom edge of plot area - lie it over on its side
                                        gGraphics.DrawLine(gMyPen, CInt(dLeftX), CInt(moveto - (lLineWidthMajor \ 2) - 1), CInt(dLeftX + dRightX), CInt(moveto - (lLineWidthMajor \ 2) - 1))
                                    Case dTopY 'line falls on the top edge of plot area - lie it over on its side
                                        gGraphics.DrawLine(gMyPen, CInt(dLeftX), CInt(moveto + (lLineWidthMajor \ 2)), CInt(dLeftX + dRightX), CInt(moveto + (lLineWidthMajor \ 2)))
                                    Case dTopY - 1 'line is above the top edge of the plot area
                                        gGraphics.DrawLine(gMyPen, CInt(dLeftX), CInt(moveto + (lLineWidthMajor \ 2) + 1), CInt(dLeftX + dRightX), CInt(moveto + (lLineWidthMajor \ 2) + 1))
                                    Case Else 'line is inside the plot area
                                        gGraphics.DrawLine(gMyPen, CInt(dLeftX), CInt(moveto), CInt(dLeftX + dRightX), CInt(moveto))
                                End Select
                            End If
                            'now, draw Y MINOR horizontal lines
                            If iCX <= dMajorTicksY And dScalePixelsY > 65 Then
                                'major tick
                                If iCX = 0 Then
                                    gstrErrLastAction = "First major tick for YScale " & CStr(iY)
                                    ' The interval before the first major value, which on screen
                                    ' lies one spacing below that line (above it when inverted).
                                    dMinY = (10 ^ (dLogMinY - dLogScaleY))
                                    dMaxY = (10 ^ dLogMinY)
                                    dScaleY = dScale * (10 ^ (iCX - dLogScaleY))
                                    If dScaleY < cMINMINORSCALE Then dScaleY = cMINMINORSCALE
                                    If dMaxY > dMax Then useminor = dMax Else useminor = dMaxY - dScaleY
                                    If dMinY < dMin And Not (CDbl(FormatNumber((dMin - dMinY) / dScaleY, 0, TriState.True, TriState.False, TriState.True)) * dScaleY = 0) Then
                                        firstminor = dMinY + (CDbl(FormatNumber((dMin - dMinY) / dScaleY, 0, TriState.True, TriState.False, TriState.True)) * dScaleY)
                                    Else
                                        firstminor = dMinY + dScaleY
                                    End If
                                    For iCY = firstminor To useminor Step dScaleY
                                        If invert Then
                                            ' Unlike X minors, Y minors accept the one-pixel slack
                                            ' above the plot and get the same edge nudging as
                                            ' major lines, sized by the major line width because
                                            ' the pen is shared.
                                            lineto = (moveto - 1) - dScalePixelsY + (dScalePixelsY * (((Log10(iCY) - Log10(dMinY)) / (Log10(dMaxY) - Log10(dMinY)))))
                                        Else
                                            lineto = 1 + (moveto + dScalePixelsY) - (dScalePixelsY * (((Log10(iCY) - Log10(dMinY)) / (Log10(dMaxY) - Log10(dMinY)))))
                                        End If
                                        If lineto >= dTopY - 1 And lineto <= (dTopY + dBottomY) Then
                                            Select Case lineto
                                                Case dTopY + dBottomY
                                                    gGraphics.DrawLine(gMyPen, CInt(dLeftX), CInt(lineto - (lLineWidthMajor \ 2) - 1), CInt(dLeftX + dRightX), CInt(lineto - (lLineWidthMajor \ 2) - 1))
                                                Case dTopY
                                                    gGraphics.DrawLine(gMyPen, CInt(dLeftX), CInt(lineto + (lLineWidthMajor \ 2)), CInt(dLeftX + dRightX), CInt(lineto + (lLineWidthMajor \ 2)))
                                                Case dTopY - 1
                                                    gGraphics.DrawLine(gMyPen, CInt(dLeftX), CInt(lineto + (lLineWidthMajor \ 2) + 1), CInt(dLeftX + dRightX), CInt(lineto + (lLineWidthMajor \ 2) + 1))
                                                Case Else
                                                    gGraphics.DrawLine(gMyPen, CInt(dLeftX), CInt(lineto), CInt(dLeftX + dRightX), CInt(lineto))
                                            End Select
                                        End If
                                    Next
                                End If
                                'then draw the rest of the minor ticks
                                gstrErrLastAction = "Determine Minor Scale for YScale " & CStr(iY)
                                ' The interval after major line iCX, with its step, end and first
                                ' minor chosen exactly as in the X branch.
                                dMinY = (10 ^ (dLogMinY + (iCX * dLogScaleY)))
                                dMaxY = (10 ^ (dLogMinY + ((iCX + 1) * dLogScaleY)))
                                If dMajorTicksY <= 2 And iCX >= 1 Then
                                    dScaleY = dScale
                                Else
                                    dScaleY = dScale * (10 ^ (iCX * dLogScaleY))
                                End If
                                If dScaleY < cMINMINORSCALE Then dScaleY = cMINMINORSCALE
                                If dMaxY > dMax Then useminor = dMax Else useminor = dMaxY - dScaleY
                                'determines where to draw the first minor tick of Y - it is next to the major tick
                                If dMinY < dMin And Not (CDbl(FormatNumber((dMin - dMinY) / dScaleY, 0, TriState.True, TriState.False, TriState.True)) * dScaleY = 0) Then
                                    firstminor = dMinY + (CDbl(FormatNumber((dMin - dMinY) / dScaleY, 0, TriState.True, TriState.False, TriState.True)) * dScaleY)
                                Else
                                    firstminor = dMinY + dScaleY
                                End If
                                For iCY = firstminor To useminor Step dScaleY 'draw the minor ticks for the current major tick
                                    If invert Then
                                        ' Minors rise from the major line, or fall when inverted,
                                        ' by the log fraction of the spacing; e.g. v 20 in 10 to
                                        ' 100 with spacing 100 and moveto 400 gives 1 + 400 - 30.1
                                        ' = 370.9.
                                        lineto = (moveto - 1) + (dScalePixelsY * (((Log10(iCY) - Log10(dMinY)) / (Log10(dMaxY) - Log10(dMinY)))))
                                    Else
                                        lineto = 1 + (moveto) - (dScalePixelsY * (((Log10(iCY) - Log10(dMinY)) / (Log10(dMaxY) - Log10(dMinY)))))
                                    End If
                                    If lineto >= dTopY - 1 And lineto <= (dTopY + dBottomY) Then
                                        Select Case lineto
                                            Case dTopY + dBottomY
                                                gGraphics.DrawLine(gMyPen, CInt(dLeftX), CInt(lineto - (lLineWidthMajor \ 2) - 1), CInt(dLeftX + dRightX), CInt(lineto - (lLineWidthMajor \ 2) - 1))
                                            Case dTopY
                                                gGraphics.DrawLine(gMyPen, CInt(dLeftX), CInt(lineto + (lLineWidthMajor \ 2)), CInt(dLeftX + dRightX), CInt(lineto + (lLineWidthMajor \ 2)))
                                            Case dTopY - 1
                                                gGraphics.DrawLine(gMyPen, CInt(dLeftX), CInt(lineto + (lLineWidthMajor \ 2) + 1), CInt(dLeftX + dRightX), CInt(lineto + (lLineWidthMajor \ 2) + 1))
                                            Case Else
                                                gGraphics.DrawLine(gMyPen, CInt(dLeftX), CInt(lineto), CInt(dLeftX + dRightX), CInt(lineto))
                                        End Select
                                    End If
                                Next
                            End If
                        Next
                    Else 'it is regular anything else
                        gstrErrLastAction = "LinearScale ticks for YScale " & CStr(iY)
                        ' Linear Y scales draw major lines only, stepping and edge-nudging as in
                        ' the log branch.
                        For iCX = 0 To dMajorTicksY - 1
                            If invert Then
                                moveto = dZPixels + (dScalePixelsY * iCX)
                            Else
                                moveto = dZPixels - (dScalePixelsY * iCX)
                            End If
                            If moveto >= (dTopY - 1) And moveto <= (dTopY + dBottomY) Then
                                Select Case moveto
                                    Case dTopY + dBottomY
                                        gGraphics.DrawLine(gMyPen, CInt(dLeftX), CInt(moveto - (lLineWidthMajor \ 2) - 1), CInt(dLeftX + dRightX), CInt(moveto - (lLineWidthMajor \ 2) - 1))
                                    Case dTopY
                                        gGraphics.DrawLine(gMyPen, CInt(dLeftX), CInt(moveto + (lLineWidthMajor \ 2)), CInt(dLeftX + dRightX), CInt(moveto + (lLineWidthMajor \ 2)))
                                    Case dTopY - 1
                                        gGraphics.DrawLine(gMyPen, CInt(dLeftX), CInt(moveto + (lLineWidthMajor \ 2) + 1), CInt(dLeftX + dRightX), CInt(moveto + (lLineWidthMajor \ 2) + 1))
                                    Case Else
                                        gGraphics.DrawLine(gMyPen, CInt(dLeftX), CInt(moveto), CInt(dLeftX + dRightX), CInt(moveto))
                                End Select
                            End If
                        Next 'next major horizontal line
                    End If
                End If
            Next 'next y-scale
        Catch ex As Exception
            ' Any exception ends grid drawing for this graph, and gstrErrLastAction names the step
            ' that failed. The flag is set only after the handler call, so on the first failure
            ' the handler receives False.
            m_LogEvent.ErrHandling("DrawGrids", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub
End Class
