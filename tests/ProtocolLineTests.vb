Imports System.Runtime.InteropServices
Imports Protocollo
Imports Xunit

' Protocol as a caller uses it, on a real pseudo-terminal: each test starts the device stand-in
' (stubs/ModbusDevice, slave 1 unless said) on a COMn link of its own in the working folder.
Public Class ProtocolLineTests

    ''' <summary>
    ''' The device on COMn at the given line settings, and a Protocol on COMn (57600 8N1, 50 ms
    ''' receive timeout).
    ''' </summary>
    Private Class Bench
        Implements IDisposable
        Public Device As Process
        Public Prot As Protocol

        Public Sub New(ByVal port As Integer, ByVal line As String, Optional ByVal id As Integer = 1)
            Device = StartDevice(port, line, id)
            ' Uses the same port number as the device, with a 50 ms receive timeout.
            Prot = New Protocol(New ProtocolSettings(port, rcvTimeout_ms:=50))
        End Sub

        Public Function Add(ByVal id As Byte, ByVal type As Task.TaskType, ByVal address As Integer, ByVal regs As Short(), Optional ByVal minTime As Integer = 0, Optional ByVal label As String = "") As Task
            ' Tasks are enabled before they are added, so they are polled as soon as StartProtocol
            ' runs. regs is the caller's own array, which the protocol fills on a read and sends
            ' from on a write.
            Dim t As New Task(id, type, address, regs, minTime, label)
            t.Enabled = True
            Prot.AddTask(t)
            Return t
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ' StopProtocol is called only while the protocol is alive, since some tests stop it
            ' themselves.
            If Prot.IsAlive Then Prot.StopProtocol()
            Device.Kill()
            Device.WaitForExit()
        End Sub
    End Class

    ''' <summary>
    ''' The device stand-in as slave id on COMn at the given line settings, once its link is made.
    ''' </summary>
    Friend Shared Function StartDevice(ByVal port As Integer, ByVal line As String, ByVal id As Integer) As Process
        ' Arguments are the port name, the folder ".", the slave id and the line settings such as
        ' "57600 8N1". The process runs under mono in the test's base folder.
        Dim device As Process = Process.Start(New ProcessStartInfo("mono", "ModbusDevice.exe COM" & port & " . " & id & " " & line) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory})
        ' This blocking read is the sync point: no Protocol opens the port before the device has
        ' made the link.
        device.StandardOutput.ReadLine() ' "ready" once the link is made
        Return device
    End Function

    Private Shared Function WaitFor(ByVal cond As Func(Of Boolean), Optional ByVal ms As Integer = 2000) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew()
        ' Polls every millisecond. A condition that is already true returns at once; after ms
        ' milliseconds the result is False.
        While Not cond()
            If sw.ElapsedMilliseconds > ms Then Return False
            Threading.Thread.Sleep(1)
        End While
        Return True
    End Function

    ''' <summary>
    ''' True when the task goes on the line again within ms.
    ''' </summary>
    Private Shared Function Sent(ByVal t As Task, Optional ByVal ms As Integer = 200) As Boolean
        ' LastReqTime counts in Stopwatch ticks, as P1's division by Stopwatch.Frequency shows. A
        ' changed stamp means a new request went out.
        Dim last As Long = t.LastReqTime
        Return WaitFor(Function() t.LastReqTime <> last, ms)
    End Function

    <DllImport("libc")> Private Shared Function readlink(ByVal path As String, ByVal buf As Byte(), ByVal size As IntPtr) As IntPtr
    End Function

    Private Shared Function LinkTarget(ByVal path As String) As String
        Dim buf(255) As Byte
        ' readlink returns the byte count, or -1 on error, which Max turns into an empty string.
        ' The target has no NUL terminator, so the returned count sets its length.
        Dim n As Integer = readlink(path, buf, New IntPtr(buf.Length)).ToInt32
        Return Text.Encoding.ASCII.GetString(buf, 0, Math.Max(n, 0))
    End Function

    ''' <summary>
    ''' True when this process holds COMn's pseudo-terminal open.
    ''' </summary>
    Private Shared Function PortOpenHere(ByVal port As Integer) As Boolean
        ' COMn in the base folder is a link to a pseudo-terminal. Each entry in /proc/self/fd
        ' links to what that descriptor has open, so a matching target means this process holds
        ' the terminal.
        Dim pts As String = LinkTarget(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "COM" & port))
        Return IO.Directory.GetFiles("/proc/self/fd").Any(Function(fd) LinkTarget(fd) = pts)
    End Function

    <Fact>
    Public Sub P1_ReadTasksFillCallersArrayRoundRobinNoMoreOftenThanMinTime()
        Using b As New Bench(11, "57600 8N1")
            Dim plain() As Short = {-1, -1, -1}
            Dim other(1) As Short
            ' Register values read back equal their addresses, as the expected arrays show:
            ' address 100 gives 100, 101, 102.
            Dim fast As Task = b.Add(1, Task.TaskType.Read_Regs, 100, plain)
            Dim slow As Task = b.Add(1, Task.TaskType.Read_Regs, 50, other, 300)
            b.Prot.StartProtocol()
            Dim stamps As New List(Of Long)
            Dim fastStamps As New List(Of Long)
            Dim sw As Stopwatch = Stopwatch.StartNew()
            While sw.ElapsedMilliseconds < 1000
                ' Records each new request stamp of the slow task; 0 means it has not been sent
                ' yet.
                If slow.LastReqTime <> 0 AndAlso (stamps.Count = 0 OrElse stamps.Last <> slow.LastReqTime) Then stamps.Add(slow.LastReqTime)
                If fastStamps.Count = 0 OrElse fastStamps.Last <> fast.LastReqTime Then fastStamps.Add(fast.LastReqTime)
                Threading.Thread.Sleep(1)
            End While
            Assert.Equal(New Short() {100, 101, 102}, plain)
            Assert.Equal(New Short() {50, 51}, other)
            ' Over 1000 ms with a 300 ms minimum, requests can fall at about 0, 300, 600 and 900
            ' ms, so there are 3 or 4.
            Assert.InRange(stamps.Count, 3, 4)
            For i As Integer = 1 To stamps.Count - 1
                ' The tick difference is converted to milliseconds; 299 leaves one millisecond for
                ' rounding.
                Assert.True((stamps(i) - stamps(i - 1)) * 1000.0 / Stopwatch.Frequency > 299)
            Next
            ' The task with no minTime goes out far more often, so minTime holds back only the
            ' slow task.
            Assert.True(fastStamps.Count > 20)
        End Using
    End Sub

    <Fact>
    Public Sub P2_WriteTasksReachDeviceAndOnceTasksDisableThemselves()
        Using b As New Bench(12, "57600 8N1")
            Dim back(1) As Short
            Dim once(0) As Short
            Dim w As Task = b.Add(1, Task.TaskType.Write_Regs, 200, New Short() {7, -2}, 50)
            Dim wOnce As Task = b.Add(1, Task.TaskType.WriteOnce_Regs, 300, New Short() {5})
            Dim rOnce As Task = b.Add(1, Task.TaskType.ReadOnce_Regs, 200, back)
            Dim rOnce2 As Task = b.Add(1, Task.TaskType.ReadOnce_Regs, 300, once)
            b.Prot.StartProtocol()
            ' Accomplished with tasks passed to it becomes True once those once-only tasks have
            ' been done.
            Assert.True(WaitFor(Function() b.Prot.Accomplished(wOnce, rOnce, rOnce2)))
            ' Reading back the values at address 200 proves that the repeating write reached the
            ' device.
            Assert.Equal(New Short() {7, -2}, back)
            Assert.Equal(New Short() {5}, once)
            Assert.True(w.Enabled)
            ' With no arguments, Accomplished stays False while the repeating write w is still
            ' enabled.
            Assert.False(b.Prot.Accomplished)
            Assert.True(Sent(w))
        End Using
    End Sub

    <Fact>
    Public Sub P3_ReadWriteReadsDeviceValueAndWritesLocalChange()
        Using b As New Bench(13, "57600 8N1")
            Dim local() As Short = {0}
            Dim seen(0) As Short
            b.Add(1, Task.TaskType.ReadWrite_Regs, 400, local, 100)
            b.Add(1, Task.TaskType.Read_Regs, 400, seen)
            Dim other As Task = b.Add(1, Task.TaskType.WriteOnce_Regs, 400, New Short() {77})
            ' Kept disabled so that 77 is not written before the read-write task has shown its
            ' first behaviour.
            other.Enabled = False
            b.Prot.StartProtocol()
            ' Unchanged locally: the device's value is read back.
            Assert.True(WaitFor(Function() local(0) = 400))
            ' Changed locally, right after a reply (the next exchange is 100 ms away): it is written.
            local(0) = 1234
            Assert.True(WaitFor(Function() seen(0) = 1234))
            ' Changed on the device: read back again.
            b.Prot.EnableTasks(other)
            Assert.True(WaitFor(Function() local(0) = 77))
        End Using
    End Sub

    <Fact>
    Public Sub P4_PriorityTaskIsServedBetweenNormalOnes()
        Using b As New Bench(14, "57600 8N1")
            b.Add(1, Task.TaskType.Read_Regs, 10, New Short(0) {}, 0, "A")
            b.Add(1, Task.TaskType.Read_Regs, 20, New Short(0) {}, 0, "B")
            ' The task returned by Add is in the normal list too, and it is also made the priority
            ' task.
            b.Prot.SetPriorityTask(b.Add(1, Task.TaskType.Read_Regs, 30, New Short(0) {}, 0, "P"))
            b.Prot.StartProtocol()
            ' Each exchange takes some ms, so sampling TaskName every 1 ms sees every one.
            Dim served As New List(Of String)
            Dim sw As Stopwatch = Stopwatch.StartNew()
            While served.Count < 13 AndAlso sw.ElapsedMilliseconds < 2000
                ' Records TaskName only when it changes, so each exchange adds one entry.
                If served.Count = 0 OrElse served.Last <> b.Prot.TaskName Then served.Add(b.Prot.TaskName)
                Threading.Thread.Sleep(1)
            End While
            ' The first sample may be taken before the loop starts or in the middle of a cycle, so
            ' it is dropped.
            served.RemoveAt(0)
            Dim i As Integer = served.IndexOf("P")
            ' "P" appears at index 0 or 1 and every second entry after that, as in P A P B P A.
            Assert.InRange(i, 0, 1)
            For j As Integer = i To served.Count - 1 Step 2
                Assert.Equal("P", served(j))
            Next
            Assert.Contains("A", served)
            Assert.Contains("B", served)
        End Using
    End Sub

    <Fact>
    Public Sub P5_SilentSlaveIsRetriedThenCountedAsLost()
        Using b As New Bench(15, "57600 8N1")
            b.Prot.Settings.Attempts = 3
            Dim good As Task = b.Add(1, Task.TaskType.Read_Regs, 10, New Short(0) {})
            Dim absent As Task = b.Add(2, Task.TaskType.Read_Regs, 10, New Short(0) {}, 1000)
            b.Prot.StartProtocol()
            Dim sw As Stopwatch = Stopwatch.StartNew()
            ' With an id, LostPacketCounter counts per slave; without one it gives the total.
            Assert.True(WaitFor(Function() b.Prot.LostPacketCounter(2) = 1))
            ' Three requests, each waiting the 50 ms receive timeout.
            Assert.True(sw.ElapsedMilliseconds >= 150)
            Assert.Equal(3, absent.Attempts)
            Assert.StartsWith("Timeout error", b.Prot.ErrorMessage)
            Assert.Equal(0, b.Prot.LostPacketCounter(1))
            Assert.Equal(1, b.Prot.LostPacketCounter)
            ' The good slave answers the first time, so its task records no extra attempts.
            Assert.Equal(0, good.Attempts)
        End Using
    End Sub

    <Fact>
    Public Sub P6_SilentSlaveGoesOffLineAndIsSkippedWhileStopOffLineSlaves()
        Using b As New Bench(16, "57600 8N1")
            b.Prot.Settings.OffLineTime_sec = 1
            Dim good As Task = b.Add(1, Task.TaskType.Read_Regs, 10, New Short(0) {})
            Dim absent As Task = b.Add(2, Task.TaskType.Read_Regs, 10, New Short(0) {}, 100)
            b.Prot.StartProtocol()
            Dim sw As Stopwatch = Stopwatch.StartNew()
            Assert.True(WaitFor(Function() b.Prot.LostPacketCounter(2) > 0))
            ' Prot(id) is False just after the first loss. It turns True only after about
            ' OffLineTime_sec, which is 1 second here, of silence.
            Assert.False(b.Prot(2))
            Assert.True(WaitFor(Function() b.Prot(2), 3000))
            Assert.True(sw.ElapsedMilliseconds >= 900)
            Assert.False(b.Prot(1))
            ' The 100 ms sleep lets any exchange under way end before stamps are compared.
            b.Prot.StopOffLineSlaves = True
            Threading.Thread.Sleep(100)
            ' While StopOffLineSlaves is set, the off-line slave's task is skipped and other
            ' slaves are still polled. Clearing the flag brings it back.
            Assert.False(Sent(absent, 300))
            Assert.True(Sent(good))
            b.Prot.StopOffLineSlaves = False
            Assert.True(Sent(absent))
        End Using
    End Sub

    <Fact>
    Public Sub P7_TasksAreDisabledAndEnabledByObjectIndexAndLabel()
        Using b As New Bench(17, "57600 8N1", 5)
            Dim a As Task = b.Add(5, Task.TaskType.Read_Regs, 10, New Short(0) {}, 0, "A")
            Dim bb As Task = b.Add(5, Task.TaskType.Read_Regs, 20, New Short(0) {}, 0, "B")
            Dim c As Task = b.Add(5, Task.TaskType.Read_Regs, 30, New Short(0) {}, 0, "C")
            b.Prot.StartProtocol()
            Assert.True(Sent(a) AndAlso Sent(bb) AndAlso Sent(c))
            ' Three forms of DisableTasks: by the task object, by the index in the order added (1
            ' is B), and by label.
            b.Prot.DisableTasks(a)
            b.Prot.DisableTasks(1)
            b.Prot.DisableTasks("C")
            ' Accomplished becomes True once no task is enabled.
            Assert.True(b.Prot.Accomplished)
            Threading.Thread.Sleep(50) ' the exchange under way ends
            Dim stamps As Func(Of Long()) = Function() New Long() {a.LastReqTime, bb.LastReqTime, c.LastReqTime}
            Dim before As Long() = stamps()
            Threading.Thread.Sleep(100)
            ' No stamp changes over 100 ms, so nothing is sent while every task is disabled.
            Assert.Equal(before, stamps())
            b.Prot.EnableTasks("B")
            Assert.True(Sent(bb))
            ' TaskName and SlaveID report the task served last and its slave id.
            Assert.Equal("B", b.Prot.TaskName)
            Assert.Equal(5, b.Prot.SlaveID)
            Threading.Thread.Sleep(50)
            Assert.Equal(before(0), a.LastReqTime)
            Assert.Equal(before(2), c.LastReqTime)
            ' Index 0 is task A, the first one added.
            b.Prot.EnableTasks(0)
            b.Prot.EnableTasks(c)
            Assert.True(Sent(a) AndAlso Sent(c))
        End Using
    End Sub

    <Fact>
    Public Sub P8_RateAndFormatReachTheLineAndProtocolStartsAndStops()
        Using b As New Bench(18, "460800 7E2")
            Dim regs() As Short = {-1}
            b.Add(1, Task.TaskType.Read_Regs, 10, regs)
            ' The protocol is not alive before StartProtocol.
            Assert.False(b.Prot.IsAlive)
            ' 28800 for 460800, then 8 data bits for 7: the device stays silent.
            For Each s As ProtocolSettings In {New ProtocolSettings(18, ProtocolSettings.ProtocolFormat.F_7_E_2, ProtocolSettings.ProtocolBaudrate.BR_28800, rcvTimeout_ms:=50),
                                               New ProtocolSettings(18, ProtocolSettings.ProtocolFormat.F_8_E_2, ProtocolSettings.ProtocolBaudrate.BR_460800, rcvTimeout_ms:=50)}
                ' Assigning Settings replaces the line settings. Each mismatch gives a lost packet
                ' and leaves regs untouched at -1.
                b.Prot.Settings = s
                Dim lost As Integer = b.Prot.LostPacketCounter
                b.Prot.StartProtocol()
                Assert.True(b.Prot.IsAlive)
                Assert.True(WaitFor(Function() b.Prot.LostPacketCounter > lost))
                b.Prot.StopProtocol()
                Assert.False(b.Prot.IsAlive)
                Assert.Equal(-1S, regs(0))
            Next
            ' Rate and format now match the device's, so the read succeeds and gives 10.
            b.Prot.Settings = New ProtocolSettings(18, ProtocolSettings.ProtocolFormat.F_7_E_2, ProtocolSettings.ProtocolBaudrate.BR_460800, rcvTimeout_ms:=50)
            b.Prot.StartProtocol()
            Assert.True(WaitFor(Function() regs(0) = 10))
        End Using
    End Sub

    <Fact>
    Public Sub P9_LoopServesAnEmptyOrClearedListALonePriorityTaskAndTasksAddedLater()
        Using b As New Bench(19, "57600 8N1")
            ' Started with no task.
            b.Prot.StartProtocol()
            Threading.Thread.Sleep(50)
            Assert.True(b.Prot.IsAlive)
            ' The only task, first disabled, is the priority task.
            Dim p As New Task(1, Task.TaskType.Read_Regs, 10, New Short(0) {}, 0, "P")
            b.Prot.AddTask(p)
            Threading.Thread.Sleep(50)
            ' Made the priority task after it was added, then enabled.
            b.Prot.SetPriorityTask(p)
            p.Enabled = True
            Assert.True(Sent(p, 1000))
            ' All tasks cleared while running, the priority task with them, then one added.
            b.Prot.ClearTasks()
            Threading.Thread.Sleep(50)
            Assert.True(b.Prot.IsAlive)
            Assert.True(Sent(b.Add(1, Task.TaskType.Read_Regs, 20, New Short(0) {})))
            ' p is no longer polled after ClearTasks.
            Assert.False(Sent(p, 300))
        End Using
    End Sub

    <Fact>
    Public Sub P10_ReadOfMoreThan100RegistersFillsTheFirst100OfCallersArray()
        Using b As New Bench(20, "57600 8N1")
            Dim regs(149) As Short
            b.Add(1, Task.TaskType.Read_Regs, 1000, regs)
            b.Prot.StartProtocol()
            ' Only registers 1000..1099 reach the caller's array, so regs(99) = 1099 and regs(100)
            ' keeps its 0.
            Assert.True(WaitFor(Function() regs(99) = 1099))
            Assert.Equal(1000S, regs(0))
            Assert.Equal(0S, regs(100))
        End Using
    End Sub

    <Fact>
    Public Sub P11_SettingsChangedWhileRunningCloseTheOldPortAndPollOnTheNewOne()
        Using b As New Bench(41, "57600 8N1")
            ' The second device runs on its own port at 19200 baud. It is killed in Finally, while
            ' the Bench disposes the first.
            Dim other As Process = StartDevice(42, "19200 8N1", 1)
            Try
                Dim regs() As Short = {-1}
                b.Add(1, Task.TaskType.Read_Regs, 10, regs)
                b.Prot.StartProtocol()
                Assert.True(WaitFor(Function() regs(0) = 10))
                Assert.True(PortOpenHere(41))
                ' Disabled first, so no exchange is under way when the settings change.
                b.Prot.DisableAllTasks()
                Threading.Thread.Sleep(50) ' the exchange under way ends
                ' Assigning Settings while the protocol runs closes port 41 and opens port 42 at
                ' once, as the next assertions check.
                b.Prot.Settings = New ProtocolSettings(42, ProtocolSettings.ProtocolFormat.F_8_N_1, ProtocolSettings.ProtocolBaudrate.BR_19200, rcvTimeout_ms:=50)
                Assert.False(PortOpenHere(41))
                Assert.True(PortOpenHere(42))
                regs(0) = -1
                b.Prot.EnableAllTasks()
                Assert.True(WaitFor(Function() regs(0) = 10))
                b.Prot.StopProtocol()
                ' StopProtocol closes the port that is open at the time.
                Assert.False(PortOpenHere(42))
            Finally
                other.Kill()
                other.WaitForExit()
            End Try
        End Using
    End Sub

End Class
