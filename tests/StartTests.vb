Imports System.Windows.Forms
Imports LabSoftView
Imports Protocollo
Imports Xunit

' LabSoftView's start (jobs L1, L2) through the pieces Sub Main joins: the data file, the Modbus
' probe, the port scan and the check-box dialog. The device stand-in answers as the data file's
' slave at 9600 8N1 on a COMn link of its own in the working folder.
Public Class StartTests

    Public Sub New()
        Start.LoadDevice(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Start.DEVICE_FILE))
    End Sub

    Private Shared Function StartDevice(ByVal port As Integer) As Diagnostics.Process
        Dim device As Diagnostics.Process = Diagnostics.Process.Start(New ProcessStartInfo("mono", "ModbusDevice.exe COM" & port & " . " & Start.ActDevice.SlaveID & " 9600 8N1") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory})
        device.StandardOutput.ReadLine() ' "ready" once the link is made
        Return device
    End Function

    <Fact>
    Public Sub AutoBaudRateAnswersOkNoReplyOrPortError()
        Dim device As Diagnostics.Process = StartDevice(21)
        Try
            Dim comm As New Modbus
            Assert.Equal(Modbus.TestResult.OK, comm.AutoBaudRate(21, ProtocolSettings.ProtocolBaudrate.BR_9600))
            Assert.Equal(Modbus.TestResult.No_Reply, comm.AutoBaudRate(21, ProtocolSettings.ProtocolBaudrate.BR_19200))
            Assert.Equal(Modbus.TestResult.Port_Error, comm.AutoBaudRate(22, ProtocolSettings.ProtocolBaudrate.BR_9600))
            ' The port was left closed: it opens again.
            Assert.Equal(Modbus.TestResult.OK, comm.AutoBaudRate(21, ProtocolSettings.ProtocolBaudrate.BR_9600))
        Finally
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

        Dim empty As New DlgCOMScan
        empty.Comm = New Modbus
        empty.Com = 31
        Assert.Equal(DialogResult.Cancel, empty.ShowDialog())
    End Sub

    <Fact>
    Public Sub FormCheckReturnsOkWithTheBoxesStatesOrCancel()
        Dim dropped As String = CType(Start.ActDevice.Processes(1), LabSoftView.Process).Name
        Dim choice As FormCheck = Start.NewFormCheck()
        AddHandler choice.Shown, Sub()
                                     choice.Check(1).Checked = False
                                     choice.AcceptButton.PerformClick()
                                 End Sub
        Assert.Equal(DialogResult.OK, choice.ShowDialog())
        Assert.Equal({True, False, True}, Array.ConvertAll(choice.Check, Function(box) box.Checked))
        Start.KeepChecked(choice)
        Assert.Equal(2, Start.ActDevice.Processes.Count)
        Assert.DoesNotContain(dropped, Array.ConvertAll(Start.ActDevice.Processes.ToArray, Function(proc) CType(proc, LabSoftView.Process).Name))

        Dim cancelled As FormCheck = Start.NewFormCheck()
        AddHandler cancelled.Shown, Sub() cancelled.CancelButton.PerformClick()
        Assert.Equal(DialogResult.Cancel, cancelled.ShowDialog())
    End Sub

End Class
