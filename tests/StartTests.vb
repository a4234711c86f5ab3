Imports System.Windows.Forms
Imports LabSoftView
Imports Xunit

' LabSoftView's start (jobs L1, L2) through the pieces Sub Main joins: the data file, the Modbus
' probe, the port scan and the check-box dialog.
Public Class StartTests

    Public Sub New()
        Start.LoadDevice(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Start.DEVICE_FILE))
    End Sub

    <Fact>
    Public Sub ScanWithNoDeviceEndsWithCancel()
        Dim scan As New DlgCOMScan
        scan.Comm = New Modbus
        scan.Com = 31
        Assert.Equal(DialogResult.Cancel, scan.ShowDialog())
    End Sub

    <Fact>
    Public Sub FormCheckReturnsOkWithTheBoxesStatesOrCancel()
        Dim dropped As String = CType(Start.ActDevice.Processes(1), Process).Name
        Dim choice As FormCheck = Start.NewFormCheck()
        AddHandler choice.Shown, Sub()
                                     choice.Check(1).Checked = False
                                     choice.AcceptButton.PerformClick()
                                 End Sub
        Assert.Equal(DialogResult.OK, choice.ShowDialog())
        Assert.Equal({True, False, True}, Array.ConvertAll(choice.Check, Function(box) box.Checked))
        Start.KeepChecked(choice)
        Assert.Equal(2, Start.ActDevice.Processes.Count)
        Assert.DoesNotContain(dropped, Array.ConvertAll(Start.ActDevice.Processes.ToArray, Function(proc) CType(proc, Process).Name))

        Dim cancelled As FormCheck = Start.NewFormCheck()
        AddHandler cancelled.Shown, Sub() cancelled.CancelButton.PerformClick()
        Assert.Equal(DialogResult.Cancel, cancelled.ShowDialog())
    End Sub

End Class
