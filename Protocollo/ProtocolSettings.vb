''' <summary>
''' ProtocolSettings holds one serial link's settings: port number, frame type, master or slave
''' mode, timeouts and counters. Format and Baudrate are enum views over stored values: Format
''' splits into data bits, parity and stop bits, and Baudrate into a plain numeric rate. Each setter
''' converts an enum into stored values and each getter converts them back. Unknown values fall back
''' to 8-N-1 and 57600. The constructor sets Baudrate and Format through their properties so that
''' this conversion always runs.
''' </summary>
Public Class ProtocolSettings

    ''' <summary>
    ''' Members take ordinals 0 to 10 in declaration order, not the rates they name; for example,
    ''' BR_9600 is 2. The Baudrate setter turns the ordinal into the stored rate.
    ''' </summary>
    Public Enum ProtocolBaudrate As Integer
        BR_2400
        BR_4800
        BR_9600
        BR_19200
        BR_28800
        BR_38400
        BR_57600
        BR_115200
        BR_230400
        BR_460800
        BR_921600
    End Enum

    Public Enum ProtocolFrameType As Integer
        RTU
        ASCII
    End Enum

    Public Enum ProtocolMode As Integer
        Slave
        Master
    End Enum

    ''' <summary>
    ''' Each name reads as data bits, parity (N, O or E) and stop bits, as the Format setter spells
    ''' out. Values 0 to 11 follow declaration order, which differs from the order the getter tests
    ''' them in; this does not matter because each combination appears once.
    ''' </summary>
    Public Enum ProtocolFormat As Integer
        F_8_N_1
        F_8_O_1
        F_8_E_1
        F_7_N_1
        F_7_O_1
        F_7_E_1
        F_8_N_2
        F_8_O_2
        F_8_E_2
        F_7_N_2
        F_7_O_2
        F_7_E_2
    End Enum


    'Terminale utilizzato
    Private m_CommPort As Integer

    ''' <summary>
    ''' Stored as given, with no range check.
    ''' </summary>
    Public Property CommPort() As Integer
        Get
            Return m_CommPort
        End Get
        Set(ByVal value As Integer)
            m_CommPort = value
        End Set
    End Property

    Private m_FrameType As ProtocolFrameType

    Public Property FrameType() As ProtocolFrameType
        Get
            Return m_FrameType
        End Get
        Set(ByVal value As ProtocolFrameType)
            m_FrameType = value
        End Set
    End Property

    Private m_Mode As ProtocolMode

    Public Property Mode() As ProtocolMode
        Get
            Return m_Mode
        End Get
        Set(ByVal value As ProtocolMode)
            m_Mode = value
        End Set
    End Property

    ''' <summary>
    ''' These three fields have no property of their own; only Format reads or writes them, always
    ''' as a set. Before Format is first set, m_DataBit is 0, which matches no case in the getter.
    ''' </summary>
    Private m_DataBit As Integer

    Private m_Parity As System.IO.Ports.Parity

    Private m_StopBit As System.IO.Ports.StopBits

    Public Property Format() As ProtocolFormat
        Get
            ' The getter tests all twelve combinations in turn. Any other state, such as the
            ' initial zeroed fields, reports F_8_N_1 but leaves the fields as they are.
            If m_DataBit = 8 AndAlso m_Parity = System.IO.Ports.Parity.None AndAlso m_StopBit = System.IO.Ports.StopBits.One Then
                Return ProtocolFormat.F_8_N_1
            ElseIf m_DataBit = 8 AndAlso m_Parity = System.IO.Ports.Parity.None AndAlso m_StopBit = System.IO.Ports.StopBits.Two Then
                Return ProtocolFormat.F_8_N_2
            ElseIf m_DataBit = 8 AndAlso m_Parity = System.IO.Ports.Parity.Odd AndAlso m_StopBit = System.IO.Ports.StopBits.One Then
                Return ProtocolFormat.F_8_O_1
            ElseIf m_DataBit = 8 AndAlso m_Parity = System.IO.Ports.Parity.Odd AndAlso m_StopBit = System.IO.Ports.StopBits.Two Then
                Return ProtocolFormat.F_8_O_2
            ElseIf m_DataBit = 8 AndAlso m_Parity = System.IO.Ports.Parity.Even AndAlso m_StopBit = System.IO.Ports.StopBits.One Then
                Return ProtocolFormat.F_8_E_1
            ElseIf m_DataBit = 8 AndAlso m_Parity = System.IO.Ports.Parity.Even AndAlso m_StopBit = System.IO.Ports.StopBits.Two Then
                Return ProtocolFormat.F_8_E_2
            ElseIf m_DataBit = 7 AndAlso m_Parity = System.IO.Ports.Parity.None AndAlso m_StopBit = System.IO.Ports.StopBits.One Then
                Return ProtocolFormat.F_7_N_1
            ElseIf m_DataBit = 7 AndAlso m_Parity = System.IO.Ports.Parity.None AndAlso m_StopBit = System.IO.Ports.StopBits.Two Then
                Return ProtocolFormat.F_7_N_2
            ElseIf m_DataBit = 7 AndAlso m_Parity = System.IO.Ports.Parity.Odd AndAlso m_StopBit = System.IO.Ports.StopBits.One Then
                Return ProtocolFormat.F_7_O_1
            ElseIf m_DataBit = 7 AndAlso m_Parity = System.IO.Ports.Parity.Odd AndAlso m_StopBit = System.IO.Ports.StopBits.Two Then
                Return ProtocolFormat.F_7_O_2
            ElseIf m_DataBit = 7 AndAlso m_Parity = System.IO.Ports.Parity.Even AndAlso m_StopBit = System.IO.Ports.StopBits.One Then
                Return ProtocolFormat.F_7_E_1
            ElseIf m_DataBit = 7 AndAlso m_Parity = System.IO.Ports.Parity.Even AndAlso m_StopBit = System.IO.Ports.StopBits.Two Then
                Return ProtocolFormat.F_7_E_2
            Else
                Return ProtocolFormat.F_8_N_1
            End If
        End Get
        Set(ByVal value As ProtocolFormat)
            ' Each case writes all three fields together, so after any set they hold one of the
            ' twelve listed combinations. As a result, the getter returns what was set; for
            ' example, F_7_E_2 (11) stores 7, Even and Two, and reads back as F_7_E_2.
            Select Case value
                Case ProtocolFormat.F_8_N_1
                    m_DataBit = 8
                    m_Parity = System.IO.Ports.Parity.None
                    m_StopBit = System.IO.Ports.StopBits.One
                Case ProtocolFormat.F_8_N_2
                    m_DataBit = 8
                    m_Parity = System.IO.Ports.Parity.None
                    m_StopBit = System.IO.Ports.StopBits.Two
                Case ProtocolFormat.F_8_O_1
                    m_DataBit = 8
                    m_Parity = System.IO.Ports.Parity.Odd
                    m_StopBit = System.IO.Ports.StopBits.One
                Case ProtocolFormat.F_8_O_2
                    m_DataBit = 8
                    m_Parity = System.IO.Ports.Parity.Odd
                    m_StopBit = System.IO.Ports.StopBits.Two
                Case ProtocolFormat.F_8_E_1
                    m_DataBit = 8
                    m_Parity = System.IO.Ports.Parity.Even
                    m_StopBit = System.IO.Ports.StopBits.One
                Case ProtocolFormat.F_8_E_2
                    m_DataBit = 8
                    m_Parity = System.IO.Ports.Parity.Even
                    m_StopBit = System.IO.Ports.StopBits.Two
                Case ProtocolFormat.F_7_N_1
                    m_DataBit = 7
                    m_Parity = System.IO.Ports.Parity.None
                    m_StopBit = System.IO.Ports.StopBits.One
                Case ProtocolFormat.F_7_N_2
                    m_DataBit = 7
                    m_Parity = System.IO.Ports.Parity.None
                    m_StopBit = System.IO.Ports.StopBits.Two
                Case ProtocolFormat.F_7_O_1
                    m_DataBit = 7
                    m_Parity = System.IO.Ports.Parity.Odd
                    m_StopBit = System.IO.Ports.StopBits.One
                Case ProtocolFormat.F_7_O_2
                    m_DataBit = 7
                    m_Parity = System.IO.Ports.Parity.Odd
                    m_StopBit = System.IO.Ports.StopBits.Two
                Case ProtocolFormat.F_7_E_1
                    m_DataBit = 7
                    m_Parity = System.IO.Ports.Parity.Even
                    m_StopBit = System.IO.Ports.StopBits.One
                Case ProtocolFormat.F_7_E_2
                    m_DataBit = 7
                    m_Parity = System.IO.Ports.Parity.Even
                    m_StopBit = System.IO.Ports.StopBits.Two
                ' Reached only by an integer outside 0 to 11 cast to ProtocolFormat, such as 12.
                ' It stores 8-N-1, the same result as the constructor default.
                Case Else
                    m_DataBit = 8
                    m_Parity = System.IO.Ports.Parity.None
                    m_StopBit = System.IO.Ports.StopBits.One
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Holds the numeric rate, for example 115200, rather than the enum ordinal. Only the Baudrate
    ''' property converts between the two.
    ''' </summary>
    Private m_Baudrate As Integer

    Public Property Baudrate() As ProtocolBaudrate
        Get
            ' A rate not in the list reports BR_57600. The only such rate the setter cannot
            ' produce is the initial 0, which exists before the constructor calls the setter.
            Select Case m_Baudrate
                Case 2400
                    Return ProtocolBaudrate.BR_2400
                Case 4800
                    Return ProtocolBaudrate.BR_4800
                Case 9600
                    Return ProtocolBaudrate.BR_9600
                Case 19200
                    Return ProtocolBaudrate.BR_19200
                Case 28800
                    Return ProtocolBaudrate.BR_28800
                Case 38400
                    Return ProtocolBaudrate.BR_38400
                Case 57600
                    Return ProtocolBaudrate.BR_57600
                Case 115200
                    Return ProtocolBaudrate.BR_115200
                Case 230400
                    Return ProtocolBaudrate.BR_230400
                Case 460800
                    Return ProtocolBaudrate.BR_460800
                Case 921600
                    Return ProtocolBaudrate.BR_921600
                Case Else
                    Return ProtocolBaudrate.BR_57600
            End Select
        End Get
        Set(ByVal value As ProtocolBaudrate)
            ' For example, BR_921600 (ordinal 10) stores 921600. An out-of-range cast such as 11
            ' falls to Case Else and stores 57600, which the getter then reports as BR_57600.
            Select Case value
                Case ProtocolBaudrate.BR_2400
                    m_Baudrate = 2400
                Case ProtocolBaudrate.BR_4800
                    m_Baudrate = 4800
                Case ProtocolBaudrate.BR_9600
                    m_Baudrate = 9600
                Case ProtocolBaudrate.BR_19200
                    m_Baudrate = 19200
                Case ProtocolBaudrate.BR_28800
                    m_Baudrate = 28800
                Case ProtocolBaudrate.BR_38400
                    m_Baudrate = 38400
                Case ProtocolBaudrate.BR_57600
                    m_Baudrate = 57600
                Case ProtocolBaudrate.BR_115200
                    m_Baudrate = 115200
                Case ProtocolBaudrate.BR_230400
                    m_Baudrate = 230400
                Case ProtocolBaudrate.BR_460800
                    m_Baudrate = 460800
                Case ProtocolBaudrate.BR_921600
                    m_Baudrate = 921600
                Case Else
                    m_Baudrate = 57600
            End Select
        End Set
    End Property

    Private m_RcvTimeout_ms As Integer

    ''' <summary>
    ''' Stored as given, with no range or sign check.
    ''' </summary>
    Public Property RcvTimeout_ms() As Integer
        Get
            Return m_RcvTimeout_ms
        End Get
        Set(ByVal value As Integer)
            m_RcvTimeout_ms = value
        End Set
    End Property

    'Utilizzata se il modulo deve trasmettere ad un ricevitore lento
    Private m_TxTimeout_us As Integer

    ''' <summary>
    ''' Stored as given; the constructor default is 0.
    ''' </summary>
    Public Property TxTimeout_us() As Integer
        Get
            Return m_TxTimeout_us
        End Get
        Set(ByVal value As Integer)
            m_TxTimeout_us = value
        End Set
    End Property

    ''' <summary>
    ''' This class never changes Attempts or LostPackets apart from resetting them to 0 in the
    ''' constructor, so any counting is up to callers.
    ''' </summary>
    Private m_Attempts As Integer = 0

    Public Property Attempts() As Integer
        Get
            Return m_Attempts
        End Get
        Set(ByVal value As Integer)
            m_Attempts = value
        End Set
    End Property

    Private m_LostPackets As Integer = 0

    Public Property LostPackets() As Integer
        Get
            Return m_LostPackets
        End Get
        Set(ByVal value As Integer)
            m_LostPackets = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at 10 here and is set to 10 again in the constructor. It is not a constructor
    ''' parameter, so any other value must be set through the property after construction.
    ''' </summary>
    Private m_OffLineTime_sec As Integer = 10

    Public Property OffLineTime_sec() As Integer
        Get
            Return m_OffLineTime_sec
        End Get
        Set(ByVal value As Integer)
            m_OffLineTime_sec = value
        End Set
    End Property

    ''' <summary>
    ''' Only commPort is required. If the other arguments are left out, the link gets 8-N-1, 57600,
    ''' RTU, Master, a receive timeout of 100 and a transmit timeout of 0.
    ''' </summary>
    Public Sub New(ByVal commPort As Integer, Optional ByVal format As ProtocolFormat = ProtocolSettings.ProtocolFormat.F_8_N_1, _
                   Optional ByVal baudrate As ProtocolBaudrate = ProtocolSettings.ProtocolBaudrate.BR_57600, Optional ByVal frameType As ProtocolFrameType = ProtocolSettings.ProtocolFrameType.RTU, _
                   Optional ByVal mode As ProtocolMode = ProtocolSettings.ProtocolMode.Master, Optional ByVal rcvTimeout_ms As Integer = 100, Optional ByVal txTimeout_us As Integer = 0)

        m_CommPort = commPort
        ' Me. is needed because Visual Basic names ignore case, so the parameter baudrate hides
        ' the property Baudrate. Going through the property stores the real rate; writing the enum
        ' straight into m_Baudrate would store the ordinal, for example 6 instead of 57600.
        Me.Baudrate = baudrate
        ' Setting Format through the property is what fills m_DataBit, m_Parity and m_StopBit.
        ' Without it, they would stay at their zero defaults.
        Me.Format = format
        m_FrameType = frameType
        m_Mode = mode
        ' These three assignments repeat the field initializers, so a new instance always starts
        ' with zero counters and an offline time of 10.
        Me.Attempts = 0
        Me.LostPackets = 0
        Me.OffLineTime_sec = 10
        m_RcvTimeout_ms = rcvTimeout_ms
        m_TxTimeout_us = txTimeout_us

    End Sub

End Class
