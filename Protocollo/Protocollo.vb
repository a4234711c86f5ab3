''' <summary>
''' Runs a serial master on a background thread that cycles through a shared task list, sends each
''' task's request packet and waits for a fixed-length reply; ProtocolException is the exception
''' type declared alongside it. Callers add and enable tasks, then call StartProtocol, and the loop
''' thread pulls work through NextTask, which alternates an optional priority task with round-robin
''' normal tasks from NextNormalTask. Each task goes from Ready to Request in SendRequest, and
''' WaitReply turns the reply, a timeout or a rejected reply into Done, Wait, Retry or Abort.
''' Failures update attempt counts, lost-packet counters and a per-slave off-line bitmap, and a good
''' reply puts the slave back on line. The task list is shared between caller threads and the loop
''' thread, and the add, remove, clear and scan paths lock on it.
''' </summary>
Public Class ProtocolException
    Inherits ApplicationException

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByVal Message As String, ByVal InnerException As Exception)
        MyBase.New(Message, InnerException)
    End Sub

End Class
Public Class Protocol

    ''/// <summary>
    ''/// Pause interval (in microseconds) inside Protocoll loop
    ''/// </summary>
    Const uSecPause As Integer = 500

    '' /// <summary>
    '' /// Description of last error occured
    '' /// </summary>
    Public ErrorMessage As String = ""

    '' /// <summary>
    '' /// Thread for comunication with slaves by Modbus protocol
    '' /// </summary>
    Private m_ProtocolLoop As Threading.Thread

    '' /// <summary>
    '' /// Procotol and communication settings
    '' /// </summary>
    Private m_Settings As ProtocolSettings

    ''' <summary>
    ''' Replaced by a new SerialPort object whenever the Settings property is assigned, so no
    ''' reference to the old port should be kept.
    ''' </summary>
    Private WithEvents m_CommPort As IO.Ports.SerialPort

    '' /// <summary>
    '' /// Array of pending task for Modbus communication
    '' /// </summary>
    Private m_Tasks As New ArrayList


    '' /// <summary>
    '' /// Pending tasks array index for 'Tasks' array
    '' /// </summary>
    Private m_TaskIndex As Integer


    ''' <summary>
    ''' Task the loop thread is serving; Nothing makes the loop fetch a new one, and TaskName and
    ''' SlaveID read it from other threads.
    ''' </summary>
    Private m_CurrentTask As Task = Nothing

    ''' <summary>
    ''' Task that NextTask serves in turn with the normal tasks; it must be in m_Tasks when set
    ''' through SetPriorityTask(Task), and removal or ClearTasks resets it to Nothing.
    ''' </summary>
    Private m_PriorityTask As Task = Nothing

    ''' <summary>
    ''' Set once NextTask has handed out a normal task in place of the priority task, so the next
    ''' call goes back to the priority task and the two alternate.
    ''' </summary>
    Private m_PriorityService As Boolean = False

    ''' <summary>
    ''' Off-line bitmap of 8 words of 32 bits, 256 bits in all: slave n uses bit n Mod 32 of word n
    ''' \ 32, e.g. slave 37 is bit 5 of word 1.
    ''' </summary>
    Private m_OffLineSlaves(7) As UInt32 ' {1 .. 254} bits

    '' /// <summary>
    '' /// Slave "tick number" vectors
    '' /// </summary>
    Private m_SlaveTicks(255) As Long ' {1 .. 254}

    '' /// <summary>
    '' /// Vector for count lost packets
    '' /// </summary>
    Private m_LostPacketCounter(255) As Integer ' {1 .. 254}

    '' /// <summary>
    '' /// Ask to protocoll to stop OffLineSlave communication 
    '' /// </summary>
    Private m_StopOffLineSlaves As Boolean = False

    '' /// <summary>
    '' /// Answer type received
    '' /// </summary>
    Private Enum Reply
        ''' <summary>
        ''' A reply was read and GetData accepted it.
        ''' </summary>
        Done
        ''' <summary>
        ''' Not enough bytes yet and the receive timeout has not run out.
        ''' </summary>
        Wait
        ''' <summary>
        ''' The reply failed or timed out and attempts remain, so the same task is sent again.
        ''' </summary>
        Retry
        ''' <summary>
        ''' Attempts are used up; the loop moves on and the slave's lost-packet counter goes up.
        ''' </summary>
        Abort
    End Enum

    Public Sub New()
        ' Defaults to port 1 (COM1), 8 data bits with no parity and one stop bit, 57600 baud, RTU
        ' frames and master mode.
        m_Settings = New ProtocolSettings(1, ProtocolSettings.ProtocolFormat.F_8_N_1, ProtocolSettings.ProtocolBaudrate.BR_57600, _
          ProtocolSettings.ProtocolFrameType.RTU, ProtocolSettings.ProtocolMode.Master, 100, 0)
        m_CommPort = New IO.Ports.SerialPort
        ' Only configures the port; it is opened by StartProtocol.
        SetComm(m_Settings.CommPort, m_Settings.Baudrate, m_Settings.Format)
        For i As Integer = 0 To m_LostPacketCounter.Length - 1 Step 1
            m_LostPacketCounter(i) = 0
        Next
    End Sub

    ''' <summary>
    ''' Uses the given settings object as is and configures, but does not open, a port from it.
    ''' </summary>
    Public Sub New(ByVal prSettings As ProtocolSettings)
        m_Settings = prSettings
        m_CommPort = New IO.Ports.SerialPort
        SetComm(m_Settings.CommPort, m_Settings.Baudrate, m_Settings.Format)
        For i As Integer = 0 To m_LostPacketCounter.Length - 1 Step 1
            m_LostPacketCounter(i) = 0
        Next
    End Sub

    Public Property Settings() As ProtocolSettings
        Get
            Return m_Settings
        End Get
        Set(ByVal Value As ProtocolSettings)
            ' An open port is closed by StopProtocol and the protocol started again on a new port
            ' object built from the new settings; a closed one is opened by the next StartProtocol.
            Dim wasOpen As Boolean = m_CommPort.IsOpen
            If wasOpen Then StopProtocol()
            m_Settings = Value
            m_CommPort = New IO.Ports.SerialPort
            SetComm(m_Settings.CommPort, m_Settings.Baudrate, m_Settings.Format)
            If wasOpen Then StartProtocol()
        End Set
    End Property

    ''' <summary>
    ''' Maps the settings enums onto the SerialPort: port 3 becomes "COM3", and F_7_E_2 gives 7 data
    ''' bits, even parity and two stop bits. An unknown baud rate falls back to 57600 and an unknown
    ''' format to 8-N-1.
    ''' </summary>
    Private Sub SetComm(ByVal port As Integer, ByVal baudrate As ProtocolSettings.ProtocolBaudrate, ByVal format As ProtocolSettings.ProtocolFormat)
        m_CommPort.PortName = "COM" + port.ToString
        Select Case baudrate
            Case ProtocolSettings.ProtocolBaudrate.BR_2400 : m_CommPort.BaudRate = 2400 : Exit Select
            Case ProtocolSettings.ProtocolBaudrate.BR_4800 : m_CommPort.BaudRate = 4800 : Exit Select
            Case ProtocolSettings.ProtocolBaudrate.BR_9600 : m_CommPort.BaudRate = 9600 : Exit Select
            Case ProtocolSettings.ProtocolBaudrate.BR_19200 : m_CommPort.BaudRate = 19200 : Exit Select
            Case ProtocolSettings.ProtocolBaudrate.BR_28800 : m_CommPort.BaudRate = 28800 : Exit Select
            Case ProtocolSettings.ProtocolBaudrate.BR_38400 : m_CommPort.BaudRate = 38400 : Exit Select
            Case ProtocolSettings.ProtocolBaudrate.BR_57600 : m_CommPort.BaudRate = 57600 : Exit Select
            Case ProtocolSettings.ProtocolBaudrate.BR_115200 : m_CommPort.BaudRate = 115200 : Exit Select
            Case ProtocolSettings.ProtocolBaudrate.BR_230400 : m_CommPort.BaudRate = 230400 : Exit Select
            Case ProtocolSettings.ProtocolBaudrate.BR_460800 : m_CommPort.BaudRate = 460800 : Exit Select
            Case ProtocolSettings.ProtocolBaudrate.BR_921600 : m_CommPort.BaudRate = 921600 : Exit Select
            Case Else : m_CommPort.BaudRate = 57600 : Exit Select
        End Select

        Select Case format
            Case ProtocolSettings.ProtocolFormat.F_7_E_1
                m_CommPort.DataBits = 7
                m_CommPort.Parity = IO.Ports.Parity.Even
                m_CommPort.StopBits = IO.Ports.StopBits.One
                Exit Select
            Case ProtocolSettings.ProtocolFormat.F_7_E_2
                m_CommPort.DataBits = 7
                m_CommPort.Parity = IO.Ports.Parity.Even
                m_CommPort.StopBits = IO.Ports.StopBits.Two
                Exit Select
            Case ProtocolSettings.ProtocolFormat.F_7_N_1
                m_CommPort.DataBits = 7
                m_CommPort.Parity = IO.Ports.Parity.None
                m_CommPort.StopBits = IO.Ports.StopBits.One
                Exit Select
            Case ProtocolSettings.ProtocolFormat.F_7_N_2
                m_CommPort.DataBits = 7
                m_CommPort.Parity = IO.Ports.Parity.None
                m_CommPort.StopBits = IO.Ports.StopBits.Two
                Exit Select
            Case ProtocolSettings.ProtocolFormat.F_7_O_1
                m_CommPort.DataBits = 7
                m_CommPort.Parity = IO.Ports.Parity.Odd
                m_CommPort.StopBits = IO.Ports.StopBits.One
                Exit Select
            Case ProtocolSettings.ProtocolFormat.F_7_O_2
                m_CommPort.DataBits = 7
                m_CommPort.Parity = IO.Ports.Parity.Odd
                m_CommPort.StopBits = IO.Ports.StopBits.Two
                Exit Select
            Case ProtocolSettings.ProtocolFormat.F_8_E_1
                m_CommPort.DataBits = 8
                m_CommPort.Parity = IO.Ports.Parity.Even
                m_CommPort.StopBits = IO.Ports.StopBits.One
                Exit Select
            Case ProtocolSettings.ProtocolFormat.F_8_E_2
                m_CommPort.DataBits = 8
                m_CommPort.Parity = IO.Ports.Parity.Even
                m_CommPort.StopBits = IO.Ports.StopBits.Two
                Exit Select
            Case ProtocolSettings.ProtocolFormat.F_8_N_1
                m_CommPort.DataBits = 8
                m_CommPort.Parity = IO.Ports.Parity.None
                m_CommPort.StopBits = IO.Ports.StopBits.One
                Exit Select
            Case ProtocolSettings.ProtocolFormat.F_8_N_2
                m_CommPort.DataBits = 8
                m_CommPort.Parity = IO.Ports.Parity.None
                m_CommPort.StopBits = IO.Ports.StopBits.Two
                Exit Select
            Case ProtocolSettings.ProtocolFormat.F_8_O_1
                m_CommPort.DataBits = 8
                m_CommPort.Parity = IO.Ports.Parity.Odd
                m_CommPort.StopBits = IO.Ports.StopBits.One
                Exit Select
            Case ProtocolSettings.ProtocolFormat.F_8_O_2
                m_CommPort.DataBits = 8
                m_CommPort.Parity = IO.Ports.Parity.Odd
                m_CommPort.StopBits = IO.Ports.StopBits.Two
                Exit Select
            Case Else
                m_CommPort.DataBits = 8
                m_CommPort.Parity = IO.Ports.Parity.None
                m_CommPort.StopBits = IO.Ports.StopBits.One
                Exit Select
        End Select
    End Sub

    ''' <summary>
    ''' State machine run by the background thread: with no current task it sleeps 1 ms and asks
    ''' NextTask; a Ready task is sent and becomes Request; a Request task is polled through
    ''' WaitReply until it finishes, is retried or is given up. The loop has no exit and ends only
    ''' when StopProtocol aborts the thread.
    ''' </summary>
    Private Sub ProtocolLoop()

        While True


            If m_CurrentTask Is Nothing Then
                Threading.Thread.Sleep(1)
                ' NextTask may return Nothing when nothing is due, in which case the loop keeps
                ' polling at about 1 ms intervals.
                m_CurrentTask = NextTask()
                Continue While
            End If

            Select Case m_CurrentTask.Status

                Case Task.TaskStatus.Ready

                    SendRequest(m_CurrentTask) ' ok
                    Threading.Thread.Sleep(1)

                    Exit Select

                Case Task.TaskStatus.Request
                    Select Case WaitReply(m_CurrentTask)

                        ' After success or abort, one-shot tasks are disabled before the next task
                        ' is picked so NextNormalTask does not select them again.
                        Case Reply.Done, Reply.Abort
                            DisableRWOnce()
                            m_CurrentTask = NextTask()

                        Case Reply.Retry
                            ' Back to Ready makes the next pass resend the same packet; Attempts
                            ' is not reset here.
                            m_CurrentTask.Status = Task.TaskStatus.Ready

                        Case Reply.Wait
                            Threading.Thread.Sleep(1)
                    End Select

                    Exit Select

            End Select
        End While

    End Sub

    ''' <summary>
    ''' Converts a difference of Stopwatch timestamps to milliseconds: with a frequency of
    ''' 10,000,000 ticks per second, a difference of 5,000,000 gives 500.
    ''' </summary>
    Private Function ElapsedTime(ByVal secRead As Long, ByVal firstRead As Long) As Long

        Return CLng(1000 * (secRead - firstRead) / Stopwatch.Frequency)

    End Function

    ''' <summary>
    ''' True only once strictly more than MinTime_ms has passed since the task's last request, which
    ''' spaces out repeated polls of the same task.
    ''' </summary>
    Private Function ElMinTime(ByVal thisTask As Task) As Boolean

        Dim elapsed_ms As Long = CLng(1000 * (Stopwatch.GetTimestamp() - thisTask.LastReqTime) / Stopwatch.Frequency)
        Return elapsed_ms > thisTask.MinTime_ms
    End Function

    ''' <summary>
    ''' ReadOnce and WriteOnce tasks are disabled after one completed or abandoned exchange, which
    ''' is what lets Accomplished report them as done; re-enabling them runs them again.
    ''' </summary>
    Private Sub DisableRWOnce()
        If m_CurrentTask Is Nothing Then Exit Sub

        If m_CurrentTask.Type = Task.TaskType.ReadOnce_Regs OrElse m_CurrentTask.Type = Task.TaskType.WriteOnce_Regs Then _
          m_CurrentTask.Enabled = False

    End Sub

    '' /// <summary>
    '' /// 'Returns next task to execute from priority, on-line slaves or off-line slaves
    '' /// </summary>
    Private Function NextTask() As Task


        ' With no usable priority task, selection is plain round-robin.
        If m_PriorityTask Is Nothing OrElse Not m_PriorityTask.Enabled Then
            '          //
            '      //    Get normal task
            '      //    
            NextTask = NextNormalTask()

        ElseIf m_PriorityService Then ' already service priority task

            ' Me(...) is the default IsOffLine property; the priority task is skipped in its turn
            ' only when off-line slaves are being stopped and its slave is off-line.
            If Not m_StopOffLineSlaves OrElse Not Me(m_PriorityTask.ID) Then

                m_PriorityService = False
                m_PriorityTask.Status = Task.TaskStatus.Ready
                Return m_PriorityTask ' go back to priority task

            End If

            ' Priority slave is off-line and off-line slaves are stopped, so normal tasks keep
            ' being served and the priority task is returned only when none is due.
            m_PriorityService = True
            NextTask = NextNormalTask()
            If NextTask Is Nothing Then

                m_PriorityTask.Status = Task.TaskStatus.Ready
                Return m_PriorityTask ' go back to priority task
            Else
                Return NextTask

            End If
        Else ' service priority task

            ' First turn after the priority task: serve one normal task, or fall back to the
            ' priority task when none is due.
            m_PriorityService = True
            NextTask = NextNormalTask()
            If NextTask Is Nothing Then
                m_PriorityTask.Status = Task.TaskStatus.Ready
                Return m_PriorityTask ' go back to priority task All off-line
            Else
                Return NextTask

            End If
        End If

    End Function

    ''' <summary>
    ''' Scans the list once, starting after m_TaskIndex and wrapping to 0, and returns the first
    ''' enabled task that is past its minimum interval, marked Ready; the priority task and, when
    ''' requested, tasks of off-line slaves are skipped. Returns Nothing when none qualifies. With 3
    ''' tasks and m_TaskIndex 1, it visits 2, 0, 1 and stops.
    ''' </summary>
    Private Function NextNormalTask() As Task
        Dim index As Integer = m_TaskIndex
        Dim tempTask As Task

        ' The caller's thread adds and removes tasks under the same lock.
        SyncLock m_Tasks

            If m_Tasks.Count = 0 Then Return Nothing

            ' An index outside the list (-1 after StartProtocol, or past the end after removals)
            ' counts as the last element, so the scan below still stops after one round.
            If index < 0 OrElse index >= m_Tasks.Count Then index = m_Tasks.Count - 1

            Do

                ' m_TaskIndex advances even for skipped tasks, so the next call resumes after the
                ' last position looked at, not after the last task returned.
                m_TaskIndex = CInt(IIf(m_TaskIndex < m_Tasks.Count - 1, m_TaskIndex + 1, 0))

                tempTask = CType(m_Tasks(m_TaskIndex), Task)

                If tempTask Is m_PriorityTask Then
                    tempTask = Nothing
                    Continue Do

                ElseIf m_StopOffLineSlaves AndAlso Me(tempTask.ID) Then
                    tempTask = Nothing
                    Continue Do
                ElseIf tempTask.Enabled AndAlso ElMinTime(tempTask) Then

                    tempTask.Status = Task.TaskStatus.Ready
                    Exit Do

                Else

                    ' Clearing here makes a scan that ends on an ineligible task return Nothing.
                    tempTask = Nothing

                End If

            Loop While m_TaskIndex <> index

        End SyncLock
        Return tempTask

    End Function

    '' /// <summary>
    '' /// Send request to slave
    '' /// </summary>
    Private Sub SendRequest(ByVal m_CurrentTask As Task)

        Try
            Select Case m_CurrentTask.Type
                Case Task.TaskType.Read_Regs, Task.TaskType.ReadOnce_Regs
                    m_CommPort.Write(m_CurrentTask.ReadPacket, 0, m_CurrentTask.ReadPacket.Length)
                    Exit Select

                Case Task.TaskType.Write_Regs, Task.TaskType.WriteOnce_Regs
                    m_CommPort.Write(m_CurrentTask.WritePacket, 0, m_CurrentTask.WritePacket.Length)
                    Exit Select

                Case Task.TaskType.ReadWrite_Regs
                    m_CommPort.Write(m_CurrentTask.ReadWritePacket, 0, m_CurrentTask.ReadWritePacket.Length)
                    Exit Select

            End Select
        Catch
        Finally

            m_CurrentTask.Status = Task.TaskStatus.Request
            ' This timestamp is the start for the receive timeout in WaitReply and for the minimum
            ' interval in ElMinTime.
            m_CurrentTask.LastReqTime = Stopwatch.GetTimestamp()
        End Try

    End Sub

    ''' <summary>
    ''' Polled repeatedly while a task is in Request: a reply is only read once at least ReplyLenght
    ''' bytes are buffered, which must fit in the 256-byte buffer. Bytes beyond that length are
    ''' discarded so they cannot prefix the next reply.
    ''' </summary>
    Private Function WaitReply(ByVal m_CurrentTask As Task) As Reply
        Dim replyBuff(255) As Byte

        If m_CommPort.BytesToRead >= m_CurrentTask.ReplyLenght Then


            m_CommPort.Read(replyBuff, 0, m_CurrentTask.ReplyLenght)

            m_CommPort.DiscardInBuffer() ' flush IO buffer

            ' A good reply clears the attempt count, restarts the slave's off-line timer and
            ' clears its off-line bit.
            If m_CurrentTask.GetData(replyBuff) Then


                m_CurrentTask.Attempts = 0

                ResetOffLineTimer(m_CurrentTask.ID)

                SetOnLine(m_CurrentTask.ID)

                Return Reply.Done

            End If

            '          //
            '      //    CRC error
            '      //

            ErrorMessage = "CRC error "
            ' Lists all 256 buffer bytes, including the zeros past the reply length.
            For i As Integer = 0 To replyBuff.Length - 1 Step 1

                ErrorMessage += replyBuff(i).ToString + " "
            Next

            ' Shares the retry rule with the timeout branch below.
            If UpdateAttempts(m_CurrentTask) Then

                Return Reply.Retry

            Else

                If m_LostPacketCounter(m_CurrentTask.ID) < Integer.MaxValue Then m_LostPacketCounter(m_CurrentTask.ID) += 1

                Return Reply.Abort

            End If

        ElseIf ElapsedTime(Stopwatch.GetTimestamp, m_CurrentTask.LastReqTime) < m_Settings.RcvTimeout_ms Then
            '          //
            '      //    Not all bytes or reply error
            '      //    
            Return Reply.Wait

        Else
            '          //
            '      //    Timeout
            '      //    
            ErrorMessage = "Timeout error, " + m_CommPort.BytesToRead.ToString + " bytes received"

            If UpdateAttempts(m_CurrentTask) Then

                Return Reply.Retry

            Else

                If m_LostPacketCounter(m_CurrentTask.ID) < Integer.MaxValue Then m_LostPacketCounter(m_CurrentTask.ID) += 1

                Return Reply.Abort

            End If
        End If

    End Function

    ''' <summary>
    ''' Counts one more failed attempt and returns True while the count is below Settings.Attempts:
    ''' with 3 attempts, failures 1 and 2 retry and failure 3 aborts. The count is cleared only by a
    ''' good reply, so after an abort the next failure of the same task aborts at once.
    ''' </summary>
    Private Function UpdateAttempts(ByVal m_CurrentTask As Task) As Boolean
        m_CurrentTask.Attempts += 1

        ' Integer division turns milliseconds into whole seconds (2999 ms gives 2), and a slave is
        ' marked off-line once it has had no good reply for OffLineTime_sec.
        If (ElapsedTime(Stopwatch.GetTimestamp, m_SlaveTicks(m_CurrentTask.ID)) \ 1000) >= m_Settings.OffLineTime_sec Then SetOffLine(m_CurrentTask.ID)

        If m_CurrentTask.Attempts < m_Settings.Attempts Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Sets the slave's bit using the layout of m_OffLineSlaves; an ID outside 1..254 marks every
    ''' slave off-line first.
    ''' </summary>
    Private Sub SetOffLine(ByVal slaveID As Integer)
        Dim vI As Integer
        Dim vB As Integer
        '       //
        '   //    Set bit to true
        '   //      
        If slaveID < 1 Or slaveID > 254 Then m_OffLineSlaves = New UInt32() {UInt32.MaxValue, UInt32.MaxValue, UInt32.MaxValue, UInt32.MaxValue, UInt32.MaxValue, UInt32.MaxValue, UInt32.MaxValue, UInt32.MaxValue}

        ' Int floors the quotient, so IDs 0..31 use word 0 and 224..255 use word 7.
        vI = CInt(Int(slaveID / 32))
        vB = slaveID Mod 32
        m_OffLineSlaves(vI) = (m_OffLineSlaves(vI) Or (1UI << vB))

    End Sub

    ''' <summary>
    ''' Clears the slave's bit; an ID outside 1..254 marks every slave on-line first.
    ''' </summary>
    Private Sub SetOnLine(ByVal slaveID As Integer)
        Dim vI As Integer
        Dim vB As Integer

        '      //
        '  //    Reset bit
        '  //     
        If slaveID < 1 Or slaveID > 254 Then m_OffLineSlaves = New UInt32() {0, 0, 0, 0, 0, 0, 0, 0}

        vI = CInt(Int(slaveID / 32))
        vB = slaveID Mod 32
        m_OffLineSlaves(vI) = m_OffLineSlaves(vI) And (Not (1UI << vB))

    End Sub

    ''' <summary>
    ''' Default property, so Me(id) in the selection code reads it; IDs outside 1..254 always read
    ''' as on-line.
    ''' </summary>
    Default Public ReadOnly Property IsOffLine(ByVal slaveID As Integer) As Boolean
        Get
            Dim vI As Integer
            Dim vB As Integer
            '      //
            '  //    Return true if request is off-line
            '  //    false otherwise
            '  //   
            If slaveID < 1 Or slaveID > 254 Then Return False

            vI = CInt(Int(slaveID / 32))

            vB = slaveID Mod 32

            Return (m_OffLineSlaves(vI) And (1UI << vB)) <> 0
        End Get
    End Property

    ''' <summary>
    ''' When True, tasks whose slave is off-line are skipped by NextNormalTask, and the priority
    ''' task yields its turn to normal tasks while its slave is off-line.
    ''' </summary>
    Public Property StopOffLineSlaves() As Boolean
        Get
            Return m_StopOffLineSlaves
        End Get
        Set(ByVal Value As Boolean)
            '      //
            '  //    Ask to protocoll to stop OffLineSlave communication 
            '  //   
            m_StopOffLineSlaves = Value

        End Set
    End Property

    ''' <summary>
    ''' Called on every good reply and by StartProtocol; UpdateAttempts measures off-line time from
    ''' this timestamp.
    ''' </summary>
    Private Sub ResetOffLineTimer(ByVal slaveID As Integer)
        '      //
        '  //    Reset slave timer
        '  // 
        m_SlaveTicks(slaveID) = Stopwatch.GetTimestamp()

    End Sub

    ''' <summary>
    ''' False before the first StartProtocol and after the thread has ended.
    ''' </summary>
    Public ReadOnly Property IsAlive() As Boolean
        Get
            '      //
            '  //    Return thread is alive
            '  //
            If m_ProtocolLoop Is Nothing Then Return False

            Return m_ProtocolLoop.IsAlive
        End Get
    End Property

    ''' <summary>
    ''' Reports Unstarted until StartProtocol has created the thread.
    ''' </summary>
    Public ReadOnly Property ProtocolThreadState() As Threading.ThreadState
        Get
            '      //
            '  //    Return thread state instance
            '  //
            If m_ProtocolLoop Is Nothing Then Return Threading.ThreadState.Unstarted

            Return m_ProtocolLoop.ThreadState
        End Get
    End Property

    ''' <summary>
    ''' Sums the per-slave counters over all 256 entries.
    ''' </summary>
    Public ReadOnly Property LostPacketCounter() As Integer
        Get
            '      //
            '  // 	Return total lost packet counter
            '   //
            Dim PacketCounter As Integer = 0

            Dim i As Integer
            For i = 0 To m_LostPacketCounter.Length - 1 Step 1
                PacketCounter += m_LostPacketCounter(i)
            Next
            Return PacketCounter

        End Get
    End Property

    ''' <summary>
    ''' Indexed directly by slave ID, so it accepts 0..255.
    ''' </summary>
    Public ReadOnly Property LostPacketCounter(ByVal slaveID As Integer) As Integer
        Get
            '      //
            '  // 	Return indexed lost packet counter
            '   //
            Return m_LostPacketCounter(slaveID)

        End Get
    End Property

    '' /// <summary>
    '' /// Add new task
    '' /// </summary>
    Public Sub AddTask(ByVal task As Task)
        ' Locks the same object as NextNormalTask, so a task is never added in the middle of a
        ' scan.
        SyncLock m_Tasks
            m_Tasks.Add(task)
        End SyncLock

    End Sub

    '' /// <summary>
    '' /// Remove task at index 'index'
    '' /// </summary>
    Public Sub RemoveTask(ByVal index As Integer)
        ' An index outside the list is ignored.
        If (index >= 0 AndAlso index < m_Tasks.Count) Then

            SyncLock m_Tasks
                ' A removed task is no longer served as the priority task either.
                If m_Tasks(index) Is m_PriorityTask Then m_PriorityTask = Nothing
                m_Tasks.RemoveAt(index)
            End SyncLock
        End If

    End Sub

    '' /// <summary>
    '' /// Remove task 'task';
    '' /// </summary>
    Public Sub RemoveTask(ByVal task As Task)
        ' A task not in the list is ignored.
        If (m_Tasks.Contains(task)) Then

            SyncLock m_Tasks
                If task Is m_PriorityTask Then m_PriorityTask = Nothing
                m_Tasks.Remove(task)
            End SyncLock
        End If

    End Sub

    '' /// <summary>
    '' /// Remove all tasks
    '' /// </summary>
    Public Sub ClearTasks()
        ' Clearing the priority task as well keeps NextTask from serving a task that is no longer
        ' in the list.
        SyncLock m_Tasks
            m_PriorityTask = Nothing
            m_Tasks.Clear()
        End SyncLock

    End Sub

    '' /// <summary>
    '' /// Enable all tasks
    '' /// </summary>
    Public Sub EnableAllTasks()
        ' Also re-arms ReadOnce and WriteOnce tasks that DisableRWOnce switched off.
        Dim i As Integer
        For i = 0 To m_Tasks.Count - 1 Step 1
            CType(m_Tasks(i), Task).Enabled = True

        Next

    End Sub

    '' /// <summary>
    '' /// Disable all tasks
    '' /// </summary>
    Public Sub DisableAllTasks()
        Dim i As Integer
        For i = 0 To m_Tasks.Count - 1 Step 1
            CType(m_Tasks(i), Task).Enabled = False
        Next

    End Sub

    '' /// <summary>
    '' /// Enable tasks 'tasks'
    '' /// </summary>
    Public Sub EnableTasks(ByVal ParamArray tasks As Task())
        If tasks Is Nothing Then Exit Sub

        Dim i As Integer
        For i = 0 To tasks.Length - 1 Step 1
            tasks(i).Enabled = True
        Next

    End Sub

    '' /// <summary>
    '' /// Disable tasks 'tasks'
    '' /// </summary>
    Public Sub DisableTasks(ByVal ParamArray tasks As Task())
        If tasks Is Nothing Then Exit Sub

        Dim i As Integer
        For i = 0 To tasks.Length - 1 Step 1
            tasks(i).Enabled = False
        Next

    End Sub

    '' /// <summary>
    '' /// Enable tasks indexed by 'numArgs'
    '' /// </summary>
    Public Sub EnableTasks(ByVal ParamArray numArgs As Integer())
        If numArgs Is Nothing Then Exit Sub

        Dim i As Integer
        For i = 0 To numArgs.Length - 1 Step 1
            If numArgs(i) < 0 OrElse numArgs(i) >= m_Tasks.Count Then Continue For

            CType(m_Tasks(numArgs(i)), Task).Enabled = True

        Next

    End Sub

    '' /// <summary>
    '' /// Disable tasks indexed by 'numArgs'
    '' /// </summary>
    Public Sub DisableTasks(ByVal ParamArray numArgs As Integer())
        If numArgs Is Nothing Then Exit Sub


        Dim i As Integer
        For i = 0 To numArgs.Length - 1 Step 1
            If numArgs(i) < 0 OrElse numArgs(i) >= m_Tasks.Count Then Continue For

            CType(m_Tasks(numArgs(i)), Task).Enabled = False

        Next

    End Sub

    '' /// <summary>
    '' /// Enable tasks indexed by 'strArgs'
    '' /// </summary>
    Public Sub EnableTasks(ByVal ParamArray strArgs As String())
        If strArgs Is Nothing Then Exit Sub

        Dim i As Integer
        Dim j As Integer
        For i = 0 To strArgs.Length - 1 Step 1
            For j = 0 To m_Tasks.Count - 1 Step 1
                Dim tsk As Task = CType(m_Tasks(j), Task)
                If tsk.Label.Equals(strArgs(i)) Then
                    tsk.Enabled = True
                    Exit For
                End If
            Next
        Next

    End Sub

    '' /// <summary>
    '' /// Disable tasks indexed by 'strArgs'
    '' /// </summary>
    Public Sub DisableTasks(ByVal ParamArray strArgs As String())
        If strArgs Is Nothing Then Exit Sub

        Dim i As Integer
        Dim j As Integer
        For i = 0 To strArgs.Length - 1 Step 1
            For j = 0 To m_Tasks.Count - 1 Step 1
                Dim tsk As Task = CType(m_Tasks(j), Task)
                If tsk.Label.Equals(strArgs(i)) Then
                    tsk.Enabled = False
                    Exit For
                End If
            Next
        Next


    End Sub

    '' /// <summary>
    '' /// Set 'task' high priority
    '' /// </summary>
    Public Sub SetPriorityTask(ByVal task As Task)
        If task Is Nothing Then

            m_PriorityTask = Nothing

        ElseIf m_Tasks.Contains(task) Then

            m_PriorityTask = task

        End If

    End Sub

    '' /// <summary>
    '' /// Set task 'taskName' high priority
    '' /// </summary>
    Public Sub SetPriorityTask(ByVal taskName As String)
        Dim j As Integer
        For j = 0 To m_Tasks.Count - 1 Step 1
            Dim tsk As Task = CType(m_Tasks(j), Task)
            If tsk.Label.Equals(taskName) Then
                m_PriorityTask = tsk
                Exit Sub
            End If
        Next
    End Sub

    '' /// <summary>
    '' /// Reset normal priority
    '' /// </summary>
    Public Sub ResetPriorityTask()
        '      //
        '  //    Reset high priority task
        '  //
        m_PriorityTask = Nothing

    End Sub

    '' /// <summary>
    '' /// Start ProtocollLoop thread in background
    '' /// </summary>
    Public Sub StartProtocol()
        m_CommPort.Open()

        m_CommPort.DiscardInBuffer()

        ' -1 makes NextNormalTask begin its first scan at position 0.
        m_TaskIndex = -1

        Dim i As Integer
        For i = 0 To m_Tasks.Count - 1 Step 1
            Dim tsk As Task = CType(m_Tasks(i), Task)
            '        //
            '    //    Set slaves on-line for start protocol loop
            '    //
            tsk.Status = Task.TaskStatus.Ready

            ResetOffLineTimer(tsk.ID)

        Next


        m_ProtocolLoop = New Threading.Thread(AddressOf ProtocolLoop)
        m_ProtocolLoop.Priority = Threading.ThreadPriority.Highest


        ' A background thread does not keep the process running when the application exits.
        m_ProtocolLoop.IsBackground = True


        m_ProtocolLoop.Start()

    End Sub

    '' /// <summary>
    '' /// Stop ProtocollLoop thread in background
    '' /// </summary>
    Public Sub StopProtocol()
        '      //
        '  //    Stop protocol thread
        '  // 
        If m_ProtocolLoop IsNot Nothing Then m_ProtocolLoop.Abort()

        Threading.Thread.Sleep(m_Settings.RcvTimeout_ms)

        m_CommPort.Close()

    End Sub

    ''' <summary>
    ''' True when no task in the list is enabled, which an empty list also satisfies; one-shot tasks
    ''' count once DisableRWOnce has switched them off.
    ''' </summary>
    Public ReadOnly Property Accomplished() As Boolean
        Get
            '      //
            '  //    Return true if all tasks have been executed
            '  //    
            Dim i As Integer
            For i = 0 To m_Tasks.Count - 1 Step 1
                If CType(m_Tasks(i), Task).Enabled Then Return False
            Next

            Return True

        End Get
    End Property

    ''' <summary>
    ''' Same check limited to the given tasks; an empty argument list returns True.
    ''' </summary>
    Public ReadOnly Property Accomplished(ByVal ParamArray tasks As Task()) As Boolean
        Get
            '      //
            '  //    Return true if all tasks have been executed
            '  //    
            Dim i As Integer
            For i = 0 To tasks.Length - 1 Step 1
                If tasks(i).Enabled Then Return False
            Next
            Return True


        End Get
    End Property

    ''' <summary>
    ''' Empty string while the loop has no current task.
    ''' </summary>
    Public ReadOnly Property TaskName() As String
        Get
            '   //
            '  //    Return description of current request Task
            '  //
            If m_CurrentTask Is Nothing Then Return ""

            Return m_CurrentTask.Label
        End Get

    End Property

    ''' <summary>
    ''' Returns -1 while the loop has no current task.
    ''' </summary>
    Public ReadOnly Property SlaveID() As Integer
        Get
            '   //
            '  //    Return slave ID of current Task
            '  //
            If m_CurrentTask Is Nothing Then Return -1

            Return m_CurrentTask.ID

        End Get
    End Property

End Class
