Imports System.Windows.Forms
Imports LabSoftView
Imports Protocollo
Imports Xunit

' LabSoftView's start through the pieces Sub Main joins: the data file, the Modbus
' probe, the port scan and the check-box dialog. The device stand-in answers as the data file's
' slave at 9600 8N1 on a COMn link of its own in the working folder.
Public Class StartTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so this constructor reloads
    ''' Start.ActDevice from the data file in the output folder every time. That matters because the
    ''' FormCheck test removes a process from it through KeepChecked.
    ''' </summary>
    Public Sub New()
        Start.LoadDevice(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Start.DEVICE_FILE))
    End Sub

    ''' <summary>
    ''' Launches the device process on COMn at 9600 8N1, answering with the slave ID of the loaded
    ''' device. Each test gives it a different port number.
    ''' </summary>
    Private Shared Function StartDevice(ByVal port As Integer) As Diagnostics.Process
        Return ProtocolLineTests.StartDevice(port, "9600 8N1", Start.ActDevice.SlaveID)
    End Function

    <Fact>
    Public Sub AutoBaudRateAnswersOkNoReplyOrPortError()
        Dim device As Diagnostics.Process = StartDevice(21)
        Try
            Dim comm As New Modbus
            ' Only the matching rate gets a reply. At 19200 the port opens but the device stays
            ' silent, and COM22 has no device link, so it cannot open at all.
            Assert.Equal(Modbus.TestResult.OK, comm.AutoBaudRate(21, ProtocolSettings.ProtocolBaudrate.BR_9600))
            Assert.Equal(Modbus.TestResult.No_Reply, comm.AutoBaudRate(21, ProtocolSettings.ProtocolBaudrate.BR_19200))
            Assert.Equal(Modbus.TestResult.Port_Error, comm.AutoBaudRate(22, ProtocolSettings.ProtocolBaudrate.BR_9600))
        Finally
            ' Waiting for the exit after Kill lets the device's end of the link close before the
            ' next test opens its own.
            device.Kill()
            device.WaitForExit()
        End Try
    End Sub

    <Fact>
    Public Sub ScanSkipsClosedPortsTriesNextRatesStopsOnTheDeviceElseCancels()
        Dim device As Diagnostics.Process = StartDevice(24)
        Try
            ' COM23 cannot open; COM24 is tried from 2400 up and answers at 9600.
            Dim scan As New DlgCOMScan
            scan.Comm = New Modbus
            scan.Com = 23
            Assert.Equal(DialogResult.OK, scan.ShowDialog())
            Assert.Equal(24, scan.Com)
            Assert.Equal(ProtocolSettings.ProtocolBaudrate.BR_9600, scan.Baudrate)
        Finally
            device.Kill()
            device.WaitForExit()
        End Try

        ' With the device gone, starting the scan at COM31 finds nothing, and the dialog ends with
        ' Cancel instead of OK.
        Dim empty As New DlgCOMScan
        empty.Comm = New Modbus
        empty.Com = 31
        Assert.Equal(DialogResult.Cancel, empty.ShowDialog())
    End Sub

    <Fact>
    Public Sub FormCheckReturnsOkWithTheBoxesStatesOrCancel()
        ' Remembers the name of the process at index 1, the one whose box the Shown handler
        ' unchecks.
        Dim dropped As String = CType(Start.ActDevice.Processes(1), LabSoftView.Process).Name
        Dim choice As FormCheck = Start.NewFormCheck()
        ' Shown is raised after ShowDialog has started its modal loop, so the click here closes
        ' the dialog without a user.
        AddHandler choice.Shown, Sub()
                                     choice.Check(1).Checked = False
                                     choice.AcceptButton.PerformClick()
                                 End Sub
        Assert.Equal(DialogResult.OK, choice.ShowDialog())
        ' Three boxes, one per process in the device file, in the same order as Processes.
        Assert.Equal({True, False, True}, Array.ConvertAll(choice.Check, Function(box) box.Checked))
        ' KeepChecked drops each process whose box is unchecked, leaving two of the three and none
        ' with the remembered name.
        Start.KeepChecked(choice)
        Assert.Equal(2, Start.ActDevice.Processes.Count)
        Assert.DoesNotContain(dropped, Array.ConvertAll(Start.ActDevice.Processes.ToArray, Function(proc) CType(proc, LabSoftView.Process).Name))

        Dim cancelled As FormCheck = Start.NewFormCheck()
        AddHandler cancelled.Shown, Sub() cancelled.CancelButton.PerformClick()
        Assert.Equal(DialogResult.Cancel, cancelled.ShowDialog())
    End Sub

    ''' <summary>
    ''' Keeps the message loop running while the test waits, so the form's timers and polling
    ''' callbacks still fire. The sleep stops the loop from spinning at full speed.
    ''' </summary>
    Private Shared Sub Pump(ByVal ms As Integer)
        Dim stopAt As Date = Now.AddMilliseconds(ms)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While Now < stopAt
    End Sub

    ''' <summary>
    ''' A chart row counts as sampled when its first column, the date/time, is above zero. Rows not
    ''' yet filled stay at 0.
    ''' </summary>
    Private Shared Function SampledRows(ByVal plot As FormPlot) As List(Of Integer)
        Dim data(,) As Double = plot.XyChart.ChartData
        Return Enumerable.Range(0, data.GetLength(0)).Where(Function(r) data(r, 0) > 0).ToList()
    End Function

    <Fact>
    Public Sub PlotTakesTheDevicesRowsWhileRunningWithGapsWhileOffLine()
        Dim device As Diagnostics.Process = StartDevice(25)
        Dim comm As New Modbus
        comm.StartPolling(25, ProtocolSettings.ProtocolBaudrate.BR_9600)
        Dim plot As FormPlot = Start.NewFormPlot(comm)
        Try
            plot.Show()
            Pump(3500)
            Dim rows As List(Of Integer) = SampledRows(plot)
            ' The range allows for timing jitter in the number of samples taken in 3.5 s.
            Assert.InRange(rows.Count, 2, 4)
            ' The Y range covers the values seen, padded by at least 1.
            Dim data(,) As Double = plot.XyChart.ChartData
            ' Y values sit in columns 1, 3 and 5 (2*i+1), one per series. The X value of each
            ' series sits in the column before.
            Dim seen As IEnumerable(Of Double) = rows.SelectMany(Function(r) Enumerable.Range(0, 3).Select(Function(i) data(r, 2 * i + 1)))
            ' Padding is 1% of the span, but never less than 1. For example, values from 20 to 120
            ' give max(1, 1) = 1, and values from 0 to 500 give 5.
            Dim pad As Double = Math.Max((seen.Max - seen.Min) * 0.01, 1)
            Assert.Equal(seen.Min - pad, plot.XyChart.YAxis(0).Scale.ScaleManualMin)
            Assert.Equal(seen.Max + pad, plot.XyChart.YAxis(0).Scale.ScaleManualMax)

            ' STOP: no more rows, and the analysis tools show; START hides them again.
            plot.BttnStartStop.PerformClick()
            Assert.False(plot.Running)
            Assert.True(plot.XyChart.Toolbar.Buttons.ZoomVisible)
            ' The row count is taken right after STOP and must not grow during the next 2.5 s of
            ' pumping.
            Dim stopped As Integer = SampledRows(plot).Count
            Pump(2500)
            Assert.Equal(stopped, SampledRows(plot).Count)
            plot.BttnStartStop.PerformClick()
            Assert.True(plot.Running)
            Assert.False(plot.XyChart.Toolbar.Buttons.ZoomVisible)

            ' A device that falls silent (stopped, its line still there) goes off-line after
            ' OffLineTime_sec (10 s): its values become gaps.
            Diagnostics.Process.Start("kill", "-STOP " & device.Id).WaitForExit()
            Pump(12000)
            ' Column 1 of the comm row holds the first value, now marked FormPlot.NULL_VALUE.
            Assert.Equal(FormPlot.NULL_VALUE, comm.ReadRow()(0, 1))
            data = plot.XyChart.ChartData
            ' On the chart, the gap shows as 0.0 in the first value column of the last sampled
            ' row.
            Assert.Equal(0.0, data(SampledRows(plot).Last, 1))
        Finally
            plot.Close()
            device.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub PlotExportWritesHeaderAndOneTabSeparatedRowASample()
        Dim device As Diagnostics.Process = StartDevice(26)
        Dim comm As New Modbus
        comm.StartPolling(26, ProtocolSettings.ProtocolBaudrate.BR_9600)
        Dim plot As FormPlot = Start.NewFormPlot(comm)
        ' A GUID in the name keeps runs from writing to the same temp file.
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "plot" & Guid.NewGuid().ToString("N") & ".txt")
        Try
            plot.Show()
            Pump(2500)
            ' Stopping before the export fixes the sample count that the line count is checked
            ' against.
            plot.BttnStartStop.PerformClick()
            Dim samples As Integer = SampledRows(plot).Count
            ' The save dialog is answered with the file name, as a user would.
            plot.SavePlot.FileName = file
            ' A WinForms timer ticks on the UI thread, so it runs inside the save dialog's modal
            ' loop. It stops itself before clicking, so it answers only once.
            Dim answer As New Timer With {.Interval = 1000}
            AddHandler answer.Tick, Sub()
                                        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                            If f IsNot plot AndAlso f.Modal Then answer.Stop() : f.AcceptButton.PerformClick()
                                        Next
                                    End Sub
            answer.Start()
            ' The chart's export button.
            GetType(XYChartNet.XYChartNETCtl).GetMethod("ToolBarButtonClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(plot.XyChart, {5})
            Dim lines() As String = IO.File.ReadAllLines(file)
            ' The header ends with a tab after the last name.
            Assert.Equal("Date/Time" & vbTab & "Temperature" & vbTab & "Pressure" & vbTab & "Level" & vbTab, lines(0))
            ' One header line plus one line for each sampled row.
            Assert.Equal(samples + 1, lines.Length)
            ' Split gives five parts, the same count that the header's four tab-ended names give.
            Assert.Equal(5, lines(1).Split(CChar(vbTab)).Length)
        Finally
            plot.Close()
            device.Kill()
            ' Deleting in Finally removes the temp file even when an assert fails.
            IO.File.Delete(file)
        End Try
    End Sub

End Class
