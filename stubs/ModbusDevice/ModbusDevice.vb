' Stand-in for the Modbus RTU slave device and its cable, for the tests and for running the program
' without hardware. It makes a pseudo-terminal, links it as PORT (e.g. COM3) in FOLDER, and answers
' function 03 (read) and 16 (write multiple) for its own slave ID from a bank of 65536 holding
' registers, each starting at its own address as a 16-bit word; registers 0 to 3 are measured values that change
' with time. It stays silent for other IDs, bad CRCs, and while the line's rate, data bits, parity
' or stop bits differ from its own. The port must be opened with stubs/serialshim.c preloaded.
' Usage: mono ModbusDevice.exe PORT FOLDER ID RATE FORMAT, e.g. COM3 . 1 57600 8N1
Imports System.Runtime.InteropServices

Module ModbusDevice

    <DllImport("libc")> Function posix_openpt(ByVal flags As Integer) As Integer
    End Function
    <DllImport("libc")> Function grantpt(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Function unlockpt(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Function ptsname(ByVal fd As Integer) As IntPtr
    End Function
    <DllImport("libc", EntryPoint:="open")> Function open_(ByVal path As String, ByVal flags As Integer) As Integer
    End Function
    <DllImport("libc")> Function symlink(ByVal target As String, ByVal link As String) As Integer
    End Function
    <DllImport("libc")> Function tcgetattr(ByVal fd As Integer, ByVal termios As Byte()) As Integer
    End Function
    <DllImport("libc")> Function poll(ByVal fds As Integer(), ByVal nfds As ULong, ByVal timeout As Integer) As Integer
    End Function
    <DllImport("libc", EntryPoint:="read")> Function read_(ByVal fd As Integer, ByVal buf As Byte(), ByVal count As IntPtr) As IntPtr
    End Function
    <DllImport("libc", EntryPoint:="write")> Function write_(ByVal fd As Integer, ByVal buf As Byte(), ByVal count As IntPtr) As IntPtr
    End Function

    Const O_RDWR As Integer = 2
    Const O_NOCTTY As Integer = &H100

    Dim m_Regs(65535) As Short
    Dim m_Start As Date = Now

    Sub Main(ByVal args As String())
        Dim id As Integer = CInt(args(2))
        Dim line As String = args(3) & " " & args(4).ToUpper
        Dim master As Integer = posix_openpt(O_RDWR Or O_NOCTTY)
        If master < 0 OrElse grantpt(master) <> 0 OrElse unlockpt(master) <> 0 Then Throw New Exception("No pseudo-terminal")
        Dim slave As String = Marshal.PtrToStringAnsi(ptsname(master))
        ' The slave side stays open here, so reading the master never fails while no program has the port open.
        open_(slave, O_RDWR Or O_NOCTTY)
        Dim link As String = IO.Path.Combine(args(1), args(0))
        IO.File.Delete(link)
        If symlink(slave, link) <> 0 Then Throw New Exception("Cannot link " & link)
        For i As Integer = 0 To m_Regs.Length - 1
            m_Regs(i) = BitConverter.ToInt16(BitConverter.GetBytes(i), 0)
        Next
        Console.WriteLine("ready " & link & " -> " & slave)

        Dim frame As New List(Of Byte)
        Dim buf(511) As Byte
        Dim fds As Integer() = {master, 1} ' struct pollfd: fd, events = POLLIN
        While True
            fds(1) = 1
            If poll(fds, 1, 5) > 0 Then
                Dim n As Integer = read_(master, buf, New IntPtr(buf.Length)).ToInt32
                frame.AddRange(buf.Take(n))
            ElseIf frame.Count > 0 Then
                ' A silence ends the frame.
                Dim reply As Byte() = Answer(frame.ToArray, id, line = LineSettings(master))
                If reply IsNot Nothing Then write_(master, reply, New IntPtr(reply.Length))
                frame.Clear()
            End If
        End While
    End Sub

    ''' <summary>
    ''' The line as the port set it, e.g. "19200 8E1": rate from cflag's CBAUD (a custom rate is B38400 with
    ''' the divisor of a 115200 base in c_cc[18]), data bits and parity from c_cc[17] (see serialshim.c),
    ''' odd parity and stop bits from cflag.
    ''' </summary>
    Function LineSettings(ByVal fd As Integer) As String
        Dim t(63) As Byte
        tcgetattr(fd, t)
        Dim cflag As Integer = BitConverter.ToInt32(t, 8)
        Dim rate As Integer
        Select Case cflag And &H100F
            Case 11 : rate = 2400
            Case 12 : rate = 4800
            Case 13 : rate = 9600
            Case 14 : rate = 19200
            Case 15 : rate = If(t(35) > 0, 115200 \ t(35), 38400)
            Case &H1001 : rate = 57600
            Case &H1002 : rate = 115200
            Case &H1003 : rate = 230400
            Case &H1004 : rate = 460800
            Case &H1007 : rate = 921600
        End Select
        Dim parity As String = "N"
        If (t(34) And &H10) <> 0 Then parity = CStr(IIf((cflag And &H200) <> 0, "O", "E"))
        Return rate & " " & (5 + (t(34) And 3)) & parity & CStr(IIf((cflag And &H40) <> 0, 2, 1))
    End Function

    ''' <summary>
    ''' The reply to a request, or Nothing to stay silent.
    ''' </summary>
    Function Answer(ByVal req As Byte(), ByVal id As Integer, ByVal lineMatches As Boolean) As Byte()
        If Not lineMatches OrElse req.Length < 8 OrElse req(0) <> id Then Return Nothing
        If Crc(req, req.Length - 2) <> req(req.Length - 2) + 256 * req(req.Length - 1) Then Return Nothing
        Dim addr As Integer = req(2) * 256 + req(3)
        Dim count As Integer = req(4) * 256 + req(5)
        If count < 1 OrElse count > 125 OrElse addr + count > m_Regs.Length Then Return Nothing
        Dim reply As New List(Of Byte)(New Byte() {req(0), req(1)})
        Select Case req(1)
            Case 3
                If req.Length <> 8 Then Return Nothing
                Dim t As Double = (Now - m_Start).TotalSeconds
                For i As Integer = 0 To 3
                    m_Regs(i) = CShort(1000 + 500 * Math.Sin(t / (i + 1)))
                Next
                reply.Add(CByte(count * 2))
                For i As Integer = addr To addr + count - 1
                    reply.Add(CByte((m_Regs(i) >> 8) And &HFF))
                    reply.Add(CByte(m_Regs(i) And &HFF))
                Next
            Case 16
                If req.Length <> 9 + count * 2 OrElse req(6) <> count * 2 Then Return Nothing
                For i As Integer = 0 To count - 1
                    m_Regs(addr + i) = BitConverter.ToInt16(New Byte() {req(8 + i * 2), req(7 + i * 2)}, 0)
                Next
                For i As Integer = 2 To 5
                    reply.Add(req(i))
                Next
            Case Else
                Return Nothing
        End Select
        Dim c As Integer = Crc(reply.ToArray, reply.Count)
        reply.Add(CByte(c And &HFF))
        reply.Add(CByte(c >> 8))
        Return reply.ToArray
    End Function

    ''' <summary>
    ''' Modbus CRC-16 of the first n bytes.
    ''' </summary>
    Function Crc(ByVal data As Byte(), ByVal n As Integer) As Integer
        Dim c As Integer = &HFFFF
        For i As Integer = 0 To n - 1
            c = c Xor data(i)
            For j As Integer = 0 To 7
                c = CInt(IIf((c And 1) <> 0, (c >> 1) Xor &HA001, c >> 1))
            Next
        Next
        Return c
    End Function

End Module
