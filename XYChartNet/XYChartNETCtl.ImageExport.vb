#Region "Imports statements"
Imports System.IO
Imports System.Reflection
Imports System.Security
Imports Microsoft.Win32
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Runtime.Serialization
#End Region

#Region " XY Chart NET "
Partial Public Class XYChartNETCtl
    Inherits System.Windows.Forms.UserControl

#Region " Methods "

#Region " Internal Methods "

#Region " Toolbar Button Dependent Methods "

    ''' <summary>
    ''' Sub displays dialog boxes to allows the user to select location to save chart image.
    ''' MS SaveDialogBox component is used to implement the display of the save dialog boxes. </summary>
    ''' <remarks></remarks>
    Private Sub SaveImageSelected()
        Try
            ' The image is captured before the dialog opens, so it reflects the chart as it was
            ' when the button was pressed.
            gstrErrLastAction = "CaptureChartImage"
            CaptureChartImage()
            gstrErrLastAction = "Init SaveFileDialog"
            With SaveFileDialog
                .Title = m_Toolbar.Buttons.SaveImageToolTipText
                .FileName = ""
                .InitialDirectory = System.Windows.Forms.Application.StartupPath
                .Filter = "Bitmap (*.bmp)|*.bmp" & _
                          "|Enhanced Windows Metafile (*.emf)|*.emf" & _
                          "|Exchangeable Image File (*.exif)|*.exif" & _
                          "|Graphics Interchange (*.gif)|*.gif" & _
                          "|JPEG (*.jpeg)|*.jpeg" & _
                          "|Portable Network Graphics (*.png)|*.png" & _
                          "|Tag Image File Format (*.tiff)|*.tiff" & _
                          "|Windows Metafile (*.wmf)|*.wmf"
                .FilterIndex = 1
                .DefaultExt = ""
                ' The dialog checks that the folder exists and asks before overwriting an existing
                ' file.
                .CheckPathExists = True
                .OverwritePrompt = True
            End With
            Dim mStream As Stream
            Dim lFilterIndex As Integer = 0
            Dim strFileName As String = ""
            If SaveFileDialog.ShowDialog(Me) = DialogResult.OK Then
                ' OpenFile creates the chosen file, which proves it can be written. The stream is
                ' closed at once so that Image.Save below can open the file again by name.
                mStream = SaveFileDialog.OpenFile
                If Not mStream Is Nothing Then
                    lFilterIndex = SaveFileDialog.FilterIndex
                    strFileName = SaveFileDialog.FileName
                    mStream.Close()
                End If
            End If
            SaveFileDialog.Dispose()

            gstrErrLastAction = "Case on filter"
            SaveChartImage(strFileName, lFilterIndex)
        Catch ex As Exception
            m_LogEvent.ErrHandling("SaveImageSelected", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            ' This records that an error has occurred, for the ErrHandling calls that follow.
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub

    ''' <summary>
    ''' Saves the captured chart image (gMemImage) to a file in the format of the save dialog's
    ''' filter entry; what follows the dialog in SaveImageSelected.</summary>
    ''' <param name="strFileName">The file chosen in the dialog.</param>
    ''' <param name="lFilterIndex">The dialog's FilterIndex; 0 saves nothing.</param>
    Private Sub SaveChartImage(ByVal strFileName As String, ByVal lFilterIndex As Integer)
        ' The order of these cases must match the order of entries in SaveImageSelected's Filter,
        ' because FilterIndex is 1-based. For example, index 6 is the sixth entry, PNG. Index
        ' 0 means the dialog was cancelled or OpenFile returned Nothing, so nothing is saved.
        Select Case lFilterIndex
            Case 0
            Case 1
                gMemImage.Save(strFileName, ImageFormat.Bmp)
            Case 2
                gMemImage.Save(strFileName, ImageFormat.Emf)
            Case 3
                gMemImage.Save(strFileName, ImageFormat.Exif)
            Case 4
                gMemImage.Save(strFileName, ImageFormat.Gif)
            Case 5
                gMemImage.Save(strFileName, ImageFormat.Jpeg)
            Case 6
                gMemImage.Save(strFileName, ImageFormat.Png)
            Case 7
                gMemImage.Save(strFileName, ImageFormat.Tiff)
            Case 8
                gMemImage.Save(strFileName, ImageFormat.Wmf)
        End Select
    End Sub

    ''' <summary>
    ''' Returns an image of the chart, which the caller can use to create a bmp file.</summary>
    ''' <returns>Returns a bitmap image of the chart stored in the bmp file.</returns>
    Public Function GetChartImage() As Bitmap
        Try
            ' This works on a clone so the crosshair and scrollbar drawings do not land in
            ' gBitmap, which is also used as the control's background. Each call replaces
            ' gMemImage with a new clone.
            gMemImage = gBitmap.Clone
            Dim g As Graphics
            g = Graphics.FromImage(gMemImage)
            If CrosshairsSelect Then
                DisplayCrosshairsNCoords(XCrossHair, YCrossHair, LastYIndex, g)
            End If
            ' The scrollbars are child controls, not part of gBitmap, so they are painted by hand
            ' to make them appear in the image.
            If Me.HScroll1.Visible Then
                DrawScrollBar(g, Me.HScroll1, True)
            End If
            For index As Integer = 0 To VScrollArray.Count - 1
                If Me.VScrollArray.Item(index).Visible Then
                    DrawScrollBar(g, Me.VScrollArray.Item(index), False)
                End If
            Next
            If Me.LegendScrollbar.Visible Then
                DrawScrollBar(g, Me.LegendScrollbar, False)
            End If
            g.Dispose()
            ' The returned bitmap is the gMemImage field itself. The next capture assigns
            ' gMemImage a new clone.
            Return gMemImage
        Catch ex As Exception
            m_LogEvent.ErrHandling("GetChartImage", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
            ' Nothing is returned when the image cannot be built.
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Create a memory bitmap, and write into it the picture of the chart.</summary>
    ''' <remarks></remarks>
    Private Sub CaptureChartImage()
        Try
            gMemImage = gBitmap.Clone
            Dim g As Graphics
            g = Graphics.FromImage(gMemImage)
            ' Crosshairs and their coordinates are drawn only while that tool is selected.
            If CrosshairsSelect Then
                DisplayCrosshairsNCoords(XCrossHair, YCrossHair, LastYIndex, g)
            End If
            If Me.HScroll1.Visible Then
                DrawScrollBar(g, Me.HScroll1, True)
            End If
            For index As Integer = 0 To VScrollArray.Count - 1
                If Me.VScrollArray.Item(index).Visible Then
                    DrawScrollBar(g, Me.VScrollArray.Item(index), False)
                End If
            Next
            If Me.LegendScrollbar.Visible Then
                DrawScrollBar(g, Me.LegendScrollbar, False)
            End If
            g.Dispose()
        Catch ex As Exception
            m_LogEvent.ErrHandling("CaptureChartImage", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub

    ''' <summary>
    ''' Subroutine prepares the environment to draw the scrollbar, then calls the subroutine that calculates the necessary parameters,
    ''' and finally calls the subroutine which in turn draws the scrollbar in the chart's display area and in the clipboard.</summary>
    ''' <param name="myGraphics">Graphics object of the device context.</param>
    ''' <param name="Source">Reference to the scrollbar.</param>
    ''' <param name="bHorizontal">Flags whether the scrollbar is horizontal.</param>
    ''' <remarks></remarks>
    Private Sub DrawScrollBar(ByRef myGraphics As Graphics, ByRef Source As Control, ByVal bHorizontal As Boolean)
        Try
            gMyRectangle.X = Source.Location.X
            gMyRectangle.Y = Source.Location.Y
            ' DrawRectangle covers Width + 1 by Height + 1 pixels, so 1 is subtracted to keep the
            ' frame inside the control's bounds.
            gMyRectangle.Width = Source.Width - 1
            gMyRectangle.Height = Source.Height - 1

            ' Draw frame around scrollbar

            With gMyPen
                ' gMyPen and gMySolidBrush are shared fields, so every use sets colour, width and
                ' dash style again rather than relying on earlier state.
                .Color = Color.LightGray
                .Width = 1.0F
                .DashStyle = DashStyle.Solid
            End With
            myGraphics.DrawRectangle(gMyPen, gMyRectangle)

            ' Fill up scrollbar area (excluding area that will be blocked by frame)

            gMyRectangle.X += 1
            gMyRectangle.Y += 1
            gMyRectangle.Width -= 1
            gMyRectangle.Height -= 1
            gMySolidBrush.Color = Color.FromArgb(&HEA, &HEA, &HEA) ' very light gray
            myGraphics.FillRectangle(gMySolidBrush, gMyRectangle)

            ' Draw left up arrow and right down arrow   

            Dim x1, y1 As Single     ' Left up arrow - top
            ' Across the bar, the arrow tips sit 7 px in. Along the bar, they are inset 4 px from
            ' each end.
            If bHorizontal Then
                x1 = gMyRectangle.X + 4
            Else
                x1 = gMyRectangle.X + 7
            End If
            Dim x2, y2 As Single     ' Right down arrow - top
            If bHorizontal Then
                x2 = gMyRectangle.X + gMyRectangle.Width - 4
            Else
                x2 = gMyRectangle.X + 7
            End If
            If bHorizontal Then
                y1 = gMyRectangle.Y + 7
            Else
                y1 = gMyRectangle.Y + 4
            End If
            If bHorizontal Then
                y2 = y1
            Else
                y2 = gMyRectangle.Y + gMyRectangle.Height - 4
            End If

            Dim LeftUpArrowPoints(3) As PointF
            Dim RightDownArrowPoints(3) As PointF
            Dim index As Integer = 0
            ' Left up arrow.
            LeftUpArrowPoints(index).X = x1
            LeftUpArrowPoints(index).Y = y1
            index += 1
            ' The three points form a triangle. On a horizontal bar it points left from the tip at
            ' x1. On a vertical bar it points up from the tip at y1.
            If bHorizontal Then
                LeftUpArrowPoints(index).X = x1 + 2.0!
                LeftUpArrowPoints(index).Y = y1 - 2.0!
            Else
                LeftUpArrowPoints(index).X = x1 - 2.0!
                LeftUpArrowPoints(index).Y = y1 + 2.0!
            End If
            index += 1
            If bHorizontal Then
                LeftUpArrowPoints(index).X = x1 + 2.0!
            Else
                LeftUpArrowPoints(index).X = x1 + 2.0!
            End If
            LeftUpArrowPoints(index).Y = y1 + 2.0!
            index = 0
            ' Right down arrow.
            RightDownArrowPoints(index).X = x2
            RightDownArrowPoints(index).Y = y2
            index += 1
            If bHorizontal Then
                RightDownArrowPoints(index).X = x2 - 2.0!
            Else
                RightDownArrowPoints(index).X = x2 - 2.0!
            End If
            RightDownArrowPoints(index).Y = y2 - 2.0!
            index += 1
            ' The mirror triangle points right on a horizontal bar and down on a vertical bar.
            If bHorizontal Then
                RightDownArrowPoints(index).X = x2 - 2.0!
                RightDownArrowPoints(index).Y = y2 + 2.0!
            Else
                RightDownArrowPoints(index).X = x2 + 2.0!
                RightDownArrowPoints(index).Y = y2 - 2.0!
            End If
            ' The last point repeats the first to close the polygon outline.
            LeftUpArrowPoints(3) = LeftUpArrowPoints(0)
            RightDownArrowPoints(3) = RightDownArrowPoints(0)

            With gMyPen
                .Color = Color.Black
                .Width = 1.0F
                .DashStyle = DashStyle.Solid
            End With

            gMySolidBrush.Color = Color.Black
            ' The fill is drawn before the outline so the outline stays visible on the edges.
            myGraphics.FillPolygon(gMySolidBrush, LeftUpArrowPoints)
            myGraphics.DrawPolygon(gMyPen, LeftUpArrowPoints)
            myGraphics.FillPolygon(gMySolidBrush, RightDownArrowPoints)
            myGraphics.DrawPolygon(gMyPen, RightDownArrowPoints)

            ' Select scrollbar type, cast it and calculate the parameters.

            Dim vScroll As VScrollBar             ' Reference to vertical scrollbar type
            Dim hScroll As HScrollBar             ' Reference to horizontal scrollbar type
            Dim MaxRange As Single                ' Integer cannot handle values in gigarange, so we use Single
            Dim ThumbMaxRange As Single
            Dim ThumbLength As Single
            Dim ThumbPosition As Single
            If bHorizontal Then
                hScroll = CType(Source, HScrollBar)
                With hScroll
                    ' The track length excludes the two 18 px arrow buttons.
                    MaxRange = .Width - 36.0!            ' Thumb's max. range is calculated without arrow button's length.
                    ' The thumb offset is the value's fraction of the range applied to the track,
                    ' plus the 18 px taken by one arrow button. For example, Width 200, Minimum 0,
                    ' Maximum 100, Value 50 gives MaxRange 164 and ThumbPosition 18 + 82 = 100.
                    ThumbPosition = 18 + Fix((.Value - .Minimum) / (.Maximum - .Minimum) * MaxRange)
                    ' The thumb length is LargeChange's share of the range applied to the track,
                    ' less 2 px. With LargeChange 10 in the same example this gives 16 - 2 = 14,
                    ' so the minimum of 15 below applies. The thumb is never longer than the
                    ' track.
                    ThumbLength = (Fix(.LargeChange / (.Maximum - .Minimum) * MaxRange)) - 2
                    If ThumbLength < 15 Then ThumbLength = 15
                    If ThumbLength > MaxRange Then ThumbLength = MaxRange
                End With
                gMyRectangle.X = hScroll.Location.X + ThumbPosition
                gMyRectangle.Y = hScroll.Location.Y
                gMyRectangle.Width = CInt(ThumbLength)
                gMyRectangle.Height = hScroll.Height - 1
            Else
                vScroll = CType(Source, VScrollBar)
                With vScroll
                    MaxRange = .Height - 36.0!       ' Thumb's max. range is calculated without arrow button's length.
                    ThumbPosition = 18 + Fix((.Value - .Minimum) / (.Maximum - .Minimum) * MaxRange)
                    ThumbLength = (Fix(.LargeChange / (.Maximum - .Minimum) * MaxRange)) - 2
                    If ThumbLength < 15 Then ThumbLength = 15
                    If ThumbLength > MaxRange Then ThumbLength = MaxRange
                End With
                gMyRectangle.X = vScroll.Location.X
                gMyRectangle.Y = vScroll.Location.Y + ThumbPosition
                gMyRectangle.Width = vScroll.Width - 1
                gMyRectangle.Height = CInt(ThumbLength)
            End If


            ' Now draw the thumb

            gMySolidBrush.Color = Color.LightGray
            myGraphics.FillRectangle(gMySolidBrush, gMyRectangle)
            With gMyPen
                .Color = Color.Gray
                .Width = 1.0F
                .DashStyle = DashStyle.Solid
            End With
            myGraphics.DrawRectangle(gMyPen, gMyRectangle)
        Catch ex As Exception
            m_LogEvent.ErrHandling("DrawHScrollBar", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub

    ''' <summary>
    ''' Sub passes the required parameters to the chart data exporting subroutine to save the data to the selected destination(s).
    ''' MS SaveDialogBox component is used to implement the display of the save dialog boxes.</summary>
    ''' <remarks>Sub clears clipboard before any data is transferred to it from the chart.</remarks>
    Private Sub ExportChartData()
        Try

            Dim mStream As Stream
            With m_Toolbar
                If .Buttons.ExportDataDestination = ExportDataOptions.edFile Then
                    gstrErrLastAction = "Init SaveFileDialog"
                    With SaveFileDialog
                        .Title = m_Toolbar.Buttons.ExportDataToolTipText
                        .InitialDirectory = System.Windows.Forms.Application.StartupPath
                        .Filter = "(*.txt)|*.txt"
                        .DefaultExt = "txt"
                        .CheckPathExists = True
                        .OverwritePrompt = True
                    End With
                    If SaveFileDialog.ShowDialog(Me) = DialogResult.OK Then
                        mStream = SaveFileDialog.OpenFile
                        ' The stream is closed before SaveChartDataToFile so that the file can be
                        ' opened again by name there.
                        If Not mStream Is Nothing Then
                            mStream.Close()
                            With .Buttons
                                SaveChartDataToFile(SaveFileDialog.FileName, .ExportDataDelimiter, .ExportDataVisibleProfilesOnly)
                            End With
                        End If
                    End If
                    SaveFileDialog.Dispose()
                Else
                    gstrErrLastAction = "Clipboard"
                    With .Buttons
                        SaveChartDataToClipboard(.ExportDataDelimiter, .ExportDataVisibleProfilesOnly)
                    End With
                End If
            End With
        Catch ex As Exception
            m_LogEvent.ErrHandling("ExportChartData", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub

    ''' <summary>
    ''' Subroutine updates, caches the toolbar image and displays it as the background image. </summary>
    ''' <remarks></remarks>
    Private Sub UpdateToolbarImage()
        Try
            ' The toolbar is drawn into gBitmap first, and only then is gBitmap shown as the
            ' background.
            DrawToolbar()
            Me.BackgroundImage = gBitmap
        Catch ex As Exception
            m_LogEvent.ErrHandling("UpdateToolbarImage", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub

#End Region

#Region " Chart Data Dependent Methods "

    ''' <summary>
    ''' Method returns an array of chart XY data after scaling each X and Y value by the X and Y scale factors respectively.X and Y scale
    ''' factors determine how each data value is derived. Original data values passed in through the function
    ''' LoadChartData are converted to the units displayed on the chart screen.</summary>
    ''' <returns>Array of of chart XY data values. Data in each Profile is stored as separate column.</returns>
    Private Function ChartDataAtScaleFactor() As Object
        Try
            gstrErrLastAction = "Determine greatest number of samples"
            Dim GreatestNum As Int64 = 0
            Dim Index As Int32
            Dim Profile As C_Profile
            ' This finds the longest profile, which sets the row count of the result.
            For Index = 0 To m_NumProfiles - 1
                Profile = m_Profile(Index)
                If GreatestNum < Profile.NumSamples Then GreatestNum = Profile.NumSamples
                Profile = Nothing
            Next
            ' The count is included so a log entry shows the size of the array being allocated.
            gstrErrLastAction = "Greatest number of samples - " & GreatestNum
            ' Each row is one sample. Column 2k holds the X values of profile k and column 2k+1
            ' its Y values. Profiles shorter than GreatestNum leave their trailing rows at 0. For
            ' example, profiles of 5 and 3 samples give a 5 x 4 array whose last two rows are 0 in
            ' columns 2 and 3. With no profiles both upper bounds are -1 and the array is empty.
            Dim mDoubleArrayData(GreatestNum - 1, 0 To (2 * m_NumProfiles - 1)) As Double
            gstrErrLastAction = "Get data for each Profile"
            For Index = 0 To m_NumProfiles - 1
                With m_Profile(Index)
                    Dim DataIndex As Int64
                    Dim NumSamples As Int64
                    NumSamples = .NumSamples
                    Dim xScaleFactor As Double = m_XAxis(.XScale).Scale.ScaleFactor
                    Dim yScaleFactor As Double = m_YAxis(.YScale).Scale.ScaleFactor
                    For DataIndex = 0 To NumSamples - 1
                        ' m_ChartData must line up with m_Profile by index, since the same index
                        ' reads both. Values are multiplied by the scale factor of the profile's
                        ' own X and Y axes, which converts them to the units shown on the chart.
                        mDoubleArrayData(DataIndex, Index * 2) = m_ChartData(Index).xData(DataIndex) * xScaleFactor
                        mDoubleArrayData(DataIndex, Index * 2 + 1) = m_ChartData(Index).yData(DataIndex) * yScaleFactor
                    Next
                End With
            Next
            Return mDoubleArrayData
        Catch Ex As Exception
            m_LogEvent.ErrHandling("ChartDataAtScaleFactor", Ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
            ' On error this returns the Integer 0 instead of an array, which is why the return
            ' type is Object. Callers must check the type before indexing.
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Function returns the coordinates values for the X and Y axes, at the requested position on the chart canvas
    ''' coverted to the unit values displayed on the chart.</summary>
    ''' <param name="posInPixels">Specifies the X or Y position for which the coordinate value is returned.</param>
    ''' <param name="getXPos">If True, the X coordinate is returned, otherwise Y coordinate is returned.</param>
    ''' <param name="axisNum">Specifies the X or Y axis</param>
    ''' <returns>String containing the X or Y coordinate value.</returns>
    Private Function PlotCoordValue(ByVal posInPixels As Double, ByVal getXPos As Boolean, _
    ByVal axisNum As Int32, ByVal bFormatValue As Boolean) As String

        Try
            Dim tempCoordValue As Double      ' temporary variable used for X or Y coordinate
            Dim tempAbsMax As Double          ' used to pass into CalcNumDec
            Dim tempAbsMin As Double          ' used to pass into CalcNumDec
            Dim NumDec As Integer             ' number of decimal places as calculated
            Dim mString As String = ""     ' the String returned
            gstrErrLastAction = ""
            ' If bFormatValue is False, the value is returned as a plain CStr string with no
            ' formatting.
            If getXPos Then     ' Get the X coordinate

                gstrErrLastAction = "get X coordinate for axis " & axisNum
                tempAbsMax = typXScale(axisNum).Results.dAbsMax
                tempAbsMin = typXScale(axisNum).Results.dAbsMin

                If XLogScale(axisNum) Then

                    ' On a log axis the position is interpolated between log10 of the limits, so
                    ' tempCoordValue holds an exponent and is raised to the power of 10 before
                    ' display. For example, min 1, max 1000, and a pixel halfway across gives 1.5,
                    ' which displays as about 31.6. Log10 of zero or a negative limit gives
                    ' -Infinity or NaN.
                    tempCoordValue = ((posInPixels - gScaleLeft) / gScaleWidth) * _
                    (System.Math.Log10(tempAbsMax) - System.Math.Log10(tempAbsMin)) + _
                    (System.Math.Log10(tempAbsMin))
                    NumDec = CalcNumDec(System.Math.Pow(10, tempCoordValue), typXScale(axisNum))
                Else
                    ' Linear mapping from pixel to axis value. For example, gScaleLeft 50,
                    ' gScaleWidth 400, min 0, max 100, and posInPixels 250 give 0.5 * 100 + 0 =
                    ' 50.
                    tempCoordValue = ((posInPixels - gScaleLeft) / gScaleWidth) * _
                    (tempAbsMax - tempAbsMin) + tempAbsMin
                    NumDec = CalcNumDec(tempCoordValue, typXScale(axisNum))
                End If

                gstrErrLastAction = "format X coordinate for axis " & axisNum
                With m_XAxis(axisNum).Scale
                    ' For date-time axes the value is treated as an OLE Automation date.
                    If .FormatStyle = FormatStyles.fsDateTime Then
                        mString = CStr(tempCoordValue)
                        If bFormatValue Then
                            mString = Format(System.DateTime.FromOADate(tempCoordValue), .DateTimeFormat)
                        End If
                    Else
                        If XLogScale(axisNum) Then   ' If this X axis is set to log scale

                            mString = CStr(System.Math.Pow(10, tempCoordValue))

                            If .NumericFormat = cNUMERICAUTOFORMAT Then

                                If bFormatValue Then
                                    ' The arguments are NumDec decimals, a leading zero, no
                                    ' parentheses for negatives, and digit grouping.
                                    mString = FormatNumber(System.Math.Pow(10, tempCoordValue), NumDec, TriState.True, TriState.False, TriState.True)
                                End If
                            Else
                                If bFormatValue Then
                                    mString = Format(System.Math.Pow(10, tempCoordValue), .NumericFormat)
                                End If
                            End If
                        Else
                            ' X axis is not set to log scale
                            mString = CStr(tempCoordValue)
                            ' NumericFormat is for x Scale
                            If .NumericFormat = cNUMERICAUTOFORMAT Then
                                If bFormatValue Then
                                    mString = FormatNumber(tempCoordValue, NumDec, TriState.True, TriState.False, TriState.True)
                                End If
                            Else
                                If bFormatValue Then
                                    mString = Format(tempCoordValue, .NumericFormat)
                                End If
                            End If
                        End If
                    End If
                End With
            Else          ' Get the Y coordinate
                gstrErrLastAction = "get Y coordinate for axis " & axisNum
                Dim scaleIndex As Int32 = 0    ' The vertical scale position (top, mid or bottom) in the Y scale stack
                ' With stacking, each Y axis has its own band, with its own top and height.
                ' Without stacking, every Y axis shares band 0.
                If m_YStacking Then scaleIndex = ArrYScalesYStack(axisNum)
                tempAbsMax = typYScale(axisNum).Results.dAbsMax
                tempAbsMin = typYScale(axisNum).Results.dAbsMin

                If YLogScale(axisNum) Then

                    ' Screen Y grows downward, so the offset from the scale top is negated and
                    ' added to the maximum. The top edge is tempAbsMax and the bottom edge is
                    ' tempAbsMin.
                    tempCoordValue = ((-(posInPixels - gScaleTop(scaleIndex)) / _
                    gScaleHeight(scaleIndex)) * (System.Math.Log10(tempAbsMax) - _
                    System.Math.Log10(tempAbsMin))) + _
                    System.Math.Log10(tempAbsMax)
                    NumDec = CalcNumDec(System.Math.Pow(10, tempCoordValue), typYScale(axisNum))
                Else
                    ' For example, gScaleTop 20, gScaleHeight 200, min 0, max 10, and posInPixels
                    ' 70 give -(50 / 200) * 10 + 10 = 7.5.
                    tempCoordValue = ((-(posInPixels - gScaleTop(scaleIndex)) / _
                    gScaleHeight(scaleIndex)) * (tempAbsMax - tempAbsMin)) + _
                    tempAbsMax
                    NumDec = CalcNumDec(tempCoordValue, typYScale(axisNum))

                End If

                gstrErrLastAction = "format Y coordinate for axis " & axisNum
                With m_YAxis(axisNum).Scale
                    If .FormatStyle = FormatStyles.fsDateTime Then
                        mString = CStr(tempCoordValue)
                        If bFormatValue Then
                            mString = Format(System.DateTime.FromOADate(tempCoordValue), .DateTimeFormat)

                        End If
                    Else
                        If YLogScale(axisNum) Then
                            ' This Y axis is set to log scale

                            mString = CStr(System.Math.Pow(10, tempCoordValue))
                            If .NumericFormat = cNUMERICAUTOFORMAT Then


                                If bFormatValue Then
                                    mString = FormatNumber(System.Math.Pow(10, tempCoordValue), NumDec, TriState.True, TriState.False, TriState.True)
                                End If
                            Else
                                If bFormatValue Then
                                    mString = Format(System.Math.Pow(10, tempCoordValue), .NumericFormat)
                                End If

                            End If
                        Else
                            ' This Y axis is not set to log scale
                            mString = CStr(tempCoordValue)
                            If .NumericFormat = cNUMERICAUTOFORMAT Then


                                If bFormatValue Then
                                    mString = FormatNumber(tempCoordValue, NumDec, TriState.True, TriState.False, TriState.True)
                                End If
                            Else
                                If bFormatValue Then
                                    mString = Format(tempCoordValue, .NumericFormat)
                                End If
                            End If
                        End If
                    End If
                End With
            End If
            Return mString
        Catch ex As System.Exception
            m_LogEvent.ErrHandling("PlotCoordValue", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
            ' On any error an empty string is returned, not a number.
            Return ""
        End Try

    End Function

#End Region

#End Region

#End Region

End Class
#End Region
