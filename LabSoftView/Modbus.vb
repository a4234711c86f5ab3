''' <summary>
''' The program's link to ActDevice: Modbus RTU through Protocollo.Protocol, 8N1, with the
''' device's slave ID.
''' </summary>
Public Class Modbus

    ''' <summary>
    ''' The link that polls the plotted processes, and each one's register as last read.
    ''' </summary>
    Private m_Link As Protocol
    Private m_Registers()() As Short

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

    ''' <summary>
    ''' Polls every process of ActDevice, one read task each, at COMcom and baudrate, 8N1.
    ''' </summary>
    Public Sub StartPolling(ByVal com As Integer, ByVal baudrate As ProtocolSettings.ProtocolBaudrate)
        m_Link = New Protocol(New ProtocolSettings(com, ProtocolSettings.ProtocolFormat.F_8_N_1, baudrate))
        ReDim m_Registers(ActDevice.Processes.Count - 1)
        For i As Integer = 0 To ActDevice.Processes.Count - 1
            ReDim m_Registers(i)(0)
            Dim reader As New Protocollo.Task(ActDevice.SlaveID, Protocollo.Task.TaskType.Read_Regs, CType(ActDevice.Processes(i), Process).Register, m_Registers(i))
            reader.Enabled = True
            m_Link.AddTask(reader)
        Next
        m_Link.StartProtocol()
    End Sub

    Public Sub StopPolling()
        m_Link.StopProtocol()
    End Sub

    ''' <summary>
    ''' One row for FormPlot.AddData: the time as an OLE date in column 0 and each 2i, process i's
    ''' value in 2i+1, FormPlot.NULL_VALUE while the device is off-line.
    ''' </summary>
    Public Function ReadRow() As Double(,)
        Dim row(0, 2 * ActDevice.Processes.Count - 1) As Double
        Dim time As Double = Now.ToOADate()
        ' Asked once, so that a row is either all values or all gaps.
        Dim offLine As Boolean = m_Link.IsOffLine(ActDevice.SlaveID)
        For i As Integer = 0 To ActDevice.Processes.Count - 1
            row(0, 2 * i) = time
            If offLine Then
                row(0, 2 * i + 1) = FormPlot.NULL_VALUE
            Else
                row(0, 2 * i + 1) = m_Registers(i)(0)
            End If
        Next
        Return row
    End Function

End Class
