''' <summary>
''' The program's link to ActDevice: Modbus RTU through Protocollo.Protocol, 8N1, with the
''' device's slave ID.
''' </summary>
Public Class Modbus

    Public Enum TestResult
        OK
        No_Reply
        Port_Error
    End Enum

    ''' <summary>
    ''' Reads the first process's register once at COMcom and baudrate. The port is closed again
    ''' before returning.
    ''' </summary>
    Public Function AutoBaudRate(ByVal com As Integer, ByVal baudrate As ProtocolSettings.ProtocolBaudrate) As TestResult
        Dim link As New Protocol(New ProtocolSettings(com, ProtocolSettings.ProtocolFormat.F_8_N_1, baudrate))
        Dim regs(0) As Short
        Dim probe As New Protocollo.Task(ActDevice.SlaveID, Protocollo.Task.TaskType.ReadOnce_Regs, CType(ActDevice.Processes(0), Process).Register, regs)

        probe.Enabled = True
        link.AddTask(probe)
        Try
            link.StartProtocol()
        Catch
            link.StopProtocol()
            Return TestResult.Port_Error
        End Try

        ' A ReadOnce task disables itself after a good reply or after its attempts run out; only
        ' the latter counts a lost packet.
        Do While Not link.Accomplished AndAlso link.IsAlive
            Threading.Thread.Sleep(1)
        Loop
        link.StopProtocol()

        If link.Accomplished AndAlso link.LostPacketCounter = 0 Then Return TestResult.OK
        Return TestResult.No_Reply
    End Function

End Class
