''' <summary>
''' The program's start: loads the device description, finds the port and rate where the device
''' answers, then lets the user tick the processes to plot.
''' </summary>
Public Module Start

    ''' <summary>
    ''' The data file, shipped in the program's folder. Its lines are "SlaveID=n",
    ''' "ExportEnabled=True|False" and one "Process=name;register;colour" a process; lines
    ''' starting with # are notes.
    ''' </summary>
    Public Const DEVICE_FILE As String = "LabSoftView.txt"

    Public ActDevice As Device
    Public ActViewMdl As ViewMdl

    Sub Main()
        Application.EnableVisualStyles()
        LoadDevice(IO.Path.Combine(Application.StartupPath, DEVICE_FILE))

        Dim scan As New DlgCOMScan
        scan.Comm = New Modbus
        ' Cancel, or no port where the device answers, ends the program.
        If scan.ShowDialog() <> DialogResult.OK Then Exit Sub

        Dim choice As FormCheck = NewFormCheck()
        If choice.ShowDialog() <> DialogResult.OK Then Exit Sub
        KeepChecked(choice)

        ' The ticked processes are polled at the port and rate the scan found, and plotted live.
        scan.Comm.StartPolling(scan.Com, scan.Baudrate)
        Application.Run(NewFormPlot(scan.Comm))
    End Sub

    Public Sub LoadDevice(ByVal fileName As String)
        ActDevice = New Device
        ActViewMdl = New ViewMdl
        For Each line As String In IO.File.ReadAllLines(fileName)
            If line.Trim = "" OrElse line.StartsWith("#") Then Continue For
            Dim pair() As String = line.Split("="c)
            Select Case pair(0).Trim
                Case "SlaveID"
                    ActDevice.SlaveID = CByte(pair(1))
                Case "ExportEnabled"
                    ActViewMdl.ExportEnabled = CBool(pair(1))
                Case "Process"
                    Dim fields() As String = pair(1).Split(";"c)
                    Dim proc As New Process
                    proc.Name = fields(0).Trim
                    proc.Register = CInt(fields(1))
                    proc.LineColor = Color.FromName(fields(2).Trim)
                    ActDevice.Processes.Add(proc)
                Case Else
                    Throw New FormatException(fileName & ": " & line)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' One ticked box a process, named after it. The designer's CheckBox1 is the first, and the
    ''' others go below it.
    ''' </summary>
    Public Function NewFormCheck() As FormCheck
        Dim choice As New FormCheck
        ReDim choice.Check(ActDevice.Processes.Count - 1)
        For i As Integer = 0 To ActDevice.Processes.Count - 1
            If i = 0 Then
                choice.Check(i) = choice.CheckBox1
            Else
                choice.Check(i) = New CheckBox
                choice.Check(i).AutoSize = True
                choice.Check(i).Location = New Point(choice.CheckBox1.Left, choice.CheckBox1.Top + i * 23)
                choice.Controls.Add(choice.Check(i))
            End If
            choice.Check(i).Text = CType(ActDevice.Processes(i), Process).Name
            choice.Check(i).Checked = True
        Next
        Return choice
    End Function

    ''' <summary>
    ''' The live plot: every SAMPLE_TIME second(s) one row read by comm goes to the plot while it is
    ''' Running. Closing the plot stops the polling.
    ''' </summary>
    Public Function NewFormPlot(ByVal comm As Modbus) As FormPlot
        Dim plot As New FormPlot
        Dim sampler As New Timer
        sampler.Interval = FormPlot.SAMPLE_TIME * 1000
        AddHandler sampler.Tick, Sub() If plot.Running Then plot.AddData(comm.ReadRow())
        AddHandler plot.Load, Sub() sampler.Start()
        AddHandler plot.FormClosed, Sub()
                                        sampler.Dispose()
                                        comm.StopPolling()
                                    End Sub
        Return plot
    End Function

    ''' <summary>
    ''' Leaves in ActDevice.Processes only the ticked processes, the ones to plot.
    ''' </summary>
    Public Sub KeepChecked(ByVal choice As FormCheck)
        For i As Integer = choice.Check.Length - 1 To 0 Step -1
            If Not choice.Check(i).Checked Then ActDevice.Processes.RemoveAt(i)
        Next
    End Sub

End Module
