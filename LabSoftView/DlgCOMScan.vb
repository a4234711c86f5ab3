' Probes serial ports from the starting COM number up to COM32, trying each baud rate from the
' current one upward, until a Modbus auto-baud test answers OK. Comm must be assigned before the
' form loads, since each timer tick calls it. Load shows the first port and rate and starts the
' timer. Each tick tests one pair, then either advances or stops with OK or Cancel, leaving Com
' and Baudrate on the last pair tried.
Imports Protocollo
Public Class DlgCOMScan

    Public Comm As Modbus
    Public Com As Integer = 1
    Public Baudrate As ProtocolSettings.ProtocolBaudrate = ProtocolSettings.ProtocolBaudrate.BR_2400


#Region "comandi pulsanti"


    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub


    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

#End Region


    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer.Tick
        LblPortScanning.Text = "COM" & Com & "   baudrate: " & Baudrate.ToString.Replace("BR_", "")
        Dim test As Modbus.TestResult = Comm.AutoBaudRate(Com, Baudrate)
        ' No_Reply moves to the next baud rate on the same port, while any other non-OK result
        ' skips the remaining rates and moves straight to the next port.
        If test = Modbus.TestResult.OK Then
            Timer.Enabled = False
            ' On a modally shown form, setting DialogResult closes it.
            DialogResult = Windows.Forms.DialogResult.OK
        ElseIf test = Modbus.TestResult.No_Reply Then
            If Not NextStep() Then
                Timer.Enabled = False
                DialogResult = Windows.Forms.DialogResult.Cancel
            End If
        ElseIf Not NextCom() Then
            Timer.Enabled = False
            DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Function NextCom() As Boolean

        ' COM32 is the last port scanned, so False here ends the scan with Cancel.
        If Com >= 32 Then Return False
        Baudrate = ProtocolSettings.ProtocolBaudrate.BR_2400
        Com += 1
        Return True

    End Function

    Private Function NextStep() As Boolean

        ' Baud rates advance one enum value at a time up to BR_921600. For example, after
        ' BR_921600 on COM3 the next step is COM4 at BR_2400.
        If Baudrate = ProtocolSettings.ProtocolBaudrate.BR_921600 Then
            If Com >= 32 Then Return False
            Baudrate = ProtocolSettings.ProtocolBaudrate.BR_2400
            Com += 1

        Else
            Baudrate += 1
        End If
        Return True
    End Function

    Private Sub DlgCOMScan_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        LblPortScanning.Text = "COM" & Com & "   baudrate: " & Baudrate.ToString.Replace("BR_", "")
        Timer.Enabled = True


    End Sub
End Class
