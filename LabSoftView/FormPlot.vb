Public Class FormPlot
    Public Const NULL_VALUE As Double = 1.79E+308
    Public Const NUM_SAMPLES As Integer = 5000
    ''' <summary>
    ''' Running starts True, so SetToolbar in Load hides the analysis tools and labels the button
    ''' STOP.
    ''' </summary>
    Public Running As Boolean = True
    Public Const SAMPLE_TIME As Integer = 1
    Dim startTime As Date
    Dim maxStoredValue As Double
    Dim minStoredValue As Double

    Private Sub FormPlot_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sLogFName As String
        Dim sLoCTRLName As String
        Dim loYScale As XYChartNet.XYChartNETCtl.YSCALEPROP
        Dim loXScale As XYChartNet.XYChartNETCtl.XSCALEPROP
        Dim loLine As XYChartNet.XYChartNETCtl.C_Line
        Dim loYScaleProp As XYChartNet.XYChartNETCtl.C_YScale
        Dim loXScaleProp As XYChartNet.XYChartNETCtl.C_Scale
        Dim loCrosshairsProp As XYChartNet.XYChartNETCtl.C_Crosshairs

        ' Sentinels ensure the first non-null value in AddData replaces both extremes.
        maxStoredValue = Double.MinValue
        minStoredValue = Double.MaxValue
        startTime = Now()

        With XyChart
            ' Number of profiles.
            .NumProfiles = ActDevice.Processes.Count
            ' Number of scales.
            .NumXScales = 1
            .NumYScales = 1

            '  Set up event logging.
            .LogEvent.Enable = True
            sLogFName = .LogEvent.FormName
            sLoCTRLName = .LogEvent.CTRLInstName
            .LogEvent.FormName = "FORM_Plot"
            ' Chart Title.
            .Title.Label = "Started " & startTime
            .Title.Color = Color.Black

            .Trend.Enable = True
            .Trend.DisplayLength = 60

            ' A custom export button makes the control raise ExportDataButtonSelected, which is
            ' handled below to write the tab-separated file.
            If ActViewMdl.ExportEnabled Then
                .Toolbar.Buttons.ExportDataDelimiter = ";"
                .Toolbar.Buttons.ExportDataToolTipText = My.Resources.Messages.ExportDataToFile
                .OverrideExportDataButton = True
            Else
                .OverrideExportDataButton = False
            End If

            .Legend.Visible = True
            .Legend.BorderVisible = False
            .Legend.YScaleVisible = False

            ' Set the backcolor of the control to be drawn; outside the plotting area.
            .BackColor = Color.White
            ' Make the plot background (actual plot area interior) transparent.
            .Plot.Transparent = True
            ' Hide the border around the actual plot area.
            .Plot.Border.LineOption = XYChartNet.XYChartNETCtl.LineOptions.loNone

            SetToolbar()
            SetToolTips()

            loYScale = .YAxis(0)
            With loYScale
                ' Configure the y-scale.
                loLine = .Grid
                loLine.LineOption = XYChartNet.XYChartNETCtl.LineOptions.loCustom
                loLine.LineStyle = XYChartNet.XYChartNETCtl.StyleOptions.soDot
                loLine.LineColor = Color.Green

                'Note use of object variable to reference the Yscale's property 
                'of type C_YScale 
                '
                loYScaleProp = .Scale
                With loYScaleProp
                    ' The Visible property is used to determine whether or not to display the 
                    ' y-scale.
                    .Visible = True
                    ' Set the y-scale properties. Manual scaling.
                    .ScaleMode = XYChartNet.XYChartNETCtl.ScaleModes.smManual


                    .ScaleManualMax = 100.0
                    .ScaleManualMin = 0
                    ' Define the y-scale's label.
                    .Label = ""
                    ' Define the color of the y-scale's label.
                    .LabelColor = Color.Black
                    ' Define the color of the y-scale's section of shortened ticks.
                    .TicksColor = Color.Black
                End With
            End With

            ' --------------------------------------------------------------------------------
            ' Next section of code handles setting some properties of the x-scale. 
            ' --------------------------------------------------------------------------------

            loXScale = .XAxis(0)

            With loXScale
                ' Configure the x-scale grid: line type, style and color.
                loLine = .Grid
                loLine.LineOption = XYChartNet.XYChartNETCtl.LineOptions.loCustom
                loLine.LineStyle = XYChartNet.XYChartNETCtl.StyleOptions.soDot
                loLine.LineColor = Color.Green

                ' Note use of object variable to reference the properties of the x-scale
                ' of type C_Scale.
                loXScaleProp = .Scale
                With loXScaleProp

                    ' Set the x-scale properties. Manual scaling.
                    .ScaleMode = XYChartNet.XYChartNETCtl.ScaleModes.smManual
                    ' X values are OLE Automation dates (days as a Double). ExportData turns
                    ' column 0 back into a Date with FromOADate.
                    .ScaleManualMin = startTime.ToOADate()
                    .ScaleManualMax = startTime.AddSeconds(60).ToOADate()
                    .FormatStyle = XYChartNet.XYChartNETCtl.FormatStyles.fsDateTime
                    .DateTimeFormat = "HH.mm.ss"
                    ' Define the x-scale's label.
                    .Label = "Time (s)"
                    ' Define the color of the x-scale's section of shortened ticks.
                    .TicksColor = Color.Black
                End With
            End With

            ' --------------------------------------------------------------------------------
            ' --------------------------------------------------------------------------------
            ' Next section operates on the chart profiles. It sets the properties of the 
            ' profiles or plot lines.

            For indexProfile As Integer = 0 To ActDevice.Processes.Count - 1
                With .Profile(indexProfile)
                    ' Reference the appropriate y-scale.
                    .YScale = 0
                    ' Use the profile's descriptive name as its Label.
                    .Label = CType(ActDevice.Processes(indexProfile), Process).Name
                    .LineOption = XYChartNet.XYChartNETCtl.LineOptions.loCustom
                    .LineWidth = XYChartNet.XYChartNETCtl.WidthOptions.woFourPoint
                    .LineStyle = XYChartNet.XYChartNETCtl.StyleOptions.soSolid
                    .LineColor = CType(ActDevice.Processes(indexProfile), Process).LineColor
                    .MarkerOption = XYChartNet.XYChartNETCtl.LineOptions.loNone
                    ' Each profile holds at most NUM_SAMPLES points.
                    .NumSamples = NUM_SAMPLES

                End With
            Next

            ' Data is cleared after the profiles are configured, so the chart starts empty.
            .ClearChartData()

            ' --------------------------------------------------------------------------------
            ' --------------------------------------------------------------------------------
            ' The last section configures the Crosshairs within the chart.
            loCrosshairsProp = .Crosshairs

            loCrosshairsProp.Color = Color.Green
            loCrosshairsProp.Width = XYChartNet.XYChartNETCtl.WidthOptions.woFivePoint
            loCrosshairsProp.HorizontalVisible = False
            loCrosshairsProp.YCoordInLegend = True
            loCrosshairsProp.CoordsBackcolor = Color.Green

            .Refresh()
        End With
    End Sub

    Private Sub BttnStartStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BttnStartStop.Click
        ' The button toggles Running. SetToolbar then shows or hides the tools and relabels the
        ' button to match.
        If Running = True Then
            Running = False
            SetToolbar()
            XyChart.Refresh()
        Else
            Running = True
            SetToolbar()
            XyChart.Refresh()
        End If
    End Sub

    Private Sub SetToolTips()
        With XyChart.Toolbar.Buttons
            .CrosshairsToolTipText = My.Resources.Messages.Crosshairs
            .ExportDataToolTipText = My.Resources.Messages.ExportDataToFile
            .PageSetupToolTipText = My.Resources.Messages.PageSetup
            .PanToolTipText = My.Resources.Messages.Pan
            .PrintPreviewToolTipText = My.Resources.Messages.Preview
            .PrintToolTipText = My.Resources.Messages.Print
            .SaveImageToolTipText = My.Resources.Messages.SaveImage
            .ZoomInOutToolTipText = My.Resources.Messages.ZoomInOut
            .ZoomOutAllToolTipText = My.Resources.Messages.ZoomOutAll
        End With

    End Sub

    Private Sub SetToolbar()
        Dim loToolbar As XYChartNet.XYChartNETCtl.C_Toolbar
        Dim loToolbarButtons As XYChartNet.XYChartNETCtl.C_ToolbarButton

        loToolbar = XyChart.Toolbar
        loToolbar.Visible = True
        loToolbar.BackColor = System.Drawing.Color.LightSteelBlue
        loToolbar.Dock = XYChartNet.XYChartNETCtl.PositionOptions.poTop

        loToolbarButtons = loToolbar.Buttons
        ' Zoom, pan, crosshairs, print, save and export are offered only while the plot is paused.
        loToolbarButtons.CrosshairsVisible = Not Running
        loToolbarButtons.ExportDataVisible = Not Running
        loToolbarButtons.PageSetupVisible = Not Running
        loToolbarButtons.PanVisible = Not Running
        loToolbarButtons.PrintVisible = Not Running
        loToolbarButtons.PrintPreviewVisible = Not Running
        loToolbarButtons.SaveImageVisible = Not Running
        loToolbarButtons.ZoomVisible = Not Running

        If Running Then
            BttnStartStop.BackColor = Color.Red
            BttnStartStop.Text = My.Resources.Messages.STOP_
        Else
            BttnStartStop.BackColor = Color.Lime
            BttnStartStop.Text = My.Resources.Messages.START
        End If
    End Sub

    Private Sub ExportData()
        Dim plotData(,) As Double = XyChart.ChartData
        Dim outFile As New System.IO.StreamWriter(SavePlot.FileName)
        ' Every header field and every data field ends with a tab, so the header and data rows
        ' line up column for column.
        Dim theLine As String = "Date/Time" + vbTab
        Dim tmpLine As String = ""

        For i1 = 0 To XyChart.NumProfiles - 1
            theLine = theLine + XyChart.Profile(i1).Label + vbTab
        Next

        outFile.WriteLine(theLine)

        ' ChartData uses the layout AddData feeds in: the time in column 0 and profile i's value
        ' in column 2*i+1.
        For i2 = 0 To UBound(plotData)
            ' Rows with a time of 0 or less are skipped, so only rows that hold a timestamp are
            ' written.
            If plotData(i2, 0) > 0 Then
                Dim thetime As Date = Date.FromOADate(plotData(i2, 0))
                tmpLine = thetime.ToString + vbTab
                For i3 = 0 To XyChart.NumProfiles - 1
                    ' The value is written with three decimals and at least one integer digit, so
                    ' 3.14159 becomes "3.142".
                    tmpLine = tmpLine + String.Format("{0:####0.000}", plotData(i2, i3 * 2 + 1)) + vbTab
                Next
                outFile.WriteLine(tmpLine)
            End If
        Next
        outFile.Close()
    End Sub

    Public Sub AddData(ByVal data(,) As Double)
        ' Row 0 holds one reading. Column 0 is the time, and profile i's value sits in column
        ' 2*i+1. With 3 profiles the upper bound is 5, and 5 \ 2 = 2, so i runs from 0 to 2.
        For i As Integer = 0 To data.GetUpperBound(1) \ 2
            ' NULL_VALUE marks a missing reading. It is left out of the extremes so the Y axis
            ' does not stretch to it.
            If data(0, i * 2 + 1) <> NULL_VALUE Then
                If data(0, i * 2 + 1) > maxStoredValue Then
                    maxStoredValue = data(0, i * 2 + 1)
                End If
                If data(0, i * 2 + 1) < minStoredValue Then
                    minStoredValue = data(0, i * 2 + 1)
                End If
            End If
        Next
        ' Until a non-null value arrives, the extremes keep their starting sentinels from Load, the
        ' range is negative and the Y axis keeps the range it was given in Load.
        Dim rangeValue As Double = maxStoredValue - minStoredValue
        ' The X axis starts at the plot's start time until NUM_SAMPLES seconds (5000) have passed.
        ' After that the left edge slides so only the last 5000 seconds are shown.
        If startTime > Now().AddSeconds(-NUM_SAMPLES) Then
            XyChart.XAxis(0).Scale.ScaleManualMin = startTime.ToOADate
        Else
            XyChart.XAxis(0).Scale.ScaleManualMin = Now().AddSeconds(-NUM_SAMPLES).ToOADate
        End If

        ' The right edge stays 60 seconds ahead of now, leaving empty space for incoming readings.
        XyChart.XAxis(0).Scale.ScaleManualMax = Now().AddSeconds(60).ToOADate
        ' The Y axis covers every value seen since the form loaded, padded by 1% of the range but
        ' never less than 1. With a minimum of 20 and a maximum of 80, the padding is 1 (0.6 is
        ' below 1), so the axis spans 19 to 81. A range of 500 gives a padding of 5.
        If rangeValue >= 0 Then
            XyChart.YAxis(0).Scale.ScaleManualMin = minStoredValue - (Math.Max((rangeValue * 0.01), 1))
            XyChart.YAxis(0).Scale.ScaleManualMax = maxStoredValue + (Math.Max((rangeValue * 0.01), 1))
        End If
        XyChart.Trend.AddData(1, data, XYChartNet.XYChartNETCtl.AppendOpts.aoAppendToEnd)
        XyChart.Refresh()
    End Sub

    Private Sub XYChart_ExportDataButtonSelected() Handles XyChart.ExportDataButtonSelected
        ' This tells the control that this handler performs the export.
        XyChart.OverrideExportDataButton = True
        SavePlot.Filter = "Text (*.txt)|*.txt"
        SavePlot.CheckFileExists = False

        If SavePlot.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            ExportData()
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub
End Class
