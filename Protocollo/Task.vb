''' <summary>
''' One Modbus RTU transaction with one device: builds the request frame, checks the CRC of the
''' reply and decodes registers into the array passed to the constructor.
''' </summary>
Public Class Task

    'ID dei dispositivi connessi sulla rete (ID = 0 non deve essere utilizzato) (ID = 255 broadcasting)
    Private m_ID As Byte = 1
    'Nome assegnato al task
    Private m_Label As String = ""
    'Indica il tipo di task da svolgere
    Private m_Type As TaskType
    Public Property Type() As TaskType
        Get
            Return m_Type
        End Get
        Set(ByVal value As TaskType)
            m_Type = value
        End Set
    End Property
    'codici relativi alle funzioni Modbus implementate
    Public Const CODE_BITS_READING As Byte = &H1
    Public Const CODE_WORDS_READING As Byte = &H3
    Public Const CODE_SINGLE_BIT_WRITING As Byte = &H5
    Public Const CODE_SINGLE_WORD_WRITING As Byte = &H6
    Public Const CODE_MULTIPLE_BITS_WRITING As Byte = &HF
    Public Const CODE_MULTIPLE_WORDS_WRITING As Byte = &H10
    ''' <summary>
    ''' Reference value for ReadWrite_Regs, compared with the first register to choose between
    ''' reading and writing; it starts at 0.
    ''' </summary>
    Private m_CfrValue As Short
    'Nel pacchetto viene inviato sempre il primo indirizzo del blocco che vogliamo leggere o scrivere, ma in s_StartAddress possiamo specificare un altro indirizzo 
    Private m_StartAddress As Integer
    ''' <summary>
    ''' Keeps the start address exactly as passed to the constructor or the StartAddress setter,
    ''' sign included. The StartAddress getter returns this, while m_StartAddress holds its absolute
    ''' value, which is put in the frames.
    ''' </summary>
    Private s_StartAddress As Integer
    'Lunghezza dei dati ricevuti (in byte)
    Private m_ReplyLenght As Integer
    'Area di memoria da scrivere o di cui leggere... (non BIT ma WORD)
    Private m_SrcDestArea As Short()
    'Tempo minimo di ripetizione del task (in millisecondi)
    Private m_MinTime_ms As Integer
    Private m_LastReqTime As Long
    'Stabilisce se la task  abilitata o meno. Una task disabilitata non viene considerata, neppure provando
    Private m_Enabled As Boolean = False
    Private m_Attempts As Integer = 0
    Private m_Status As TaskStatus
    'usata per assegnare valori ID automatici
    Private Shared taskCount As Integer = 0

    Public Property ID() As Byte
        Get
            Return m_ID
        End Get
        Set(ByVal value As Byte)
            ' The Byte type already limits the value to 0..255, so it is stored unchanged.
            If value < 0 Then
                m_ID = 0
            ElseIf value > 255 Then
                m_ID = 255
            Else
                m_ID = value
            End If
        End Set
    End Property
    Public Property Label() As String
        Get
            Return m_Label
        End Get
        Set(ByVal value As String)
            m_Label = value
        End Set
    End Property
    ''' <summary>
    ''' ReadOnce_Regs and WriteOnce_Regs get the same reply length and decoding as Read_Regs and
    ''' Write_Regs in this class; ReadWrite_Regs uses only the first register.
    ''' </summary>
    Public Enum TaskType
        Read_Regs
        Write_Regs
        ReadWrite_Regs
        ReadOnce_Regs
        WriteOnce_Regs
    End Enum

    ' Legge il valore dell'indirizzo iniziale associato al task setta un nuovo valore all'indirizzo iniziale
    Public Property StartAddress() As Integer
        Get
            Return s_StartAddress
        End Get
        Set(ByVal value As Integer)
            ' Math.Abs throws OverflowException for Integer.MinValue.
            m_StartAddress = Math.Abs(value)
            s_StartAddress = value
        End Set
    End Property

    'Legge il valore del time out associato al task
    'setta un nuovo valore al time out
    Public Property MinTime_ms() As Integer
        Get
            Return m_MinTime_ms
        End Get
        Set(ByVal value As Integer)
            ' Math.Abs throws OverflowException for Integer.MinValue.
            m_MinTime_ms = Math.Abs(value)
        End Set
    End Property

    'Legge il valore dell'ultimo tempo associato al task
    'setta un nuovo valore dell'ultimo tempo associato al task
    'Indica l'ultimo tempo associato al task
    Public Property LastReqTime() As Long
        Get
            Return m_LastReqTime
        End Get
        Set(ByVal value As Long)
            m_LastReqTime = value
        End Set
    End Property
    'Verifica se l'evento associato al task  abilitato
    'abilita e disabilita un evento associato ad un task
    Public Property Enabled() As Boolean
        Get
            Return m_Enabled
        End Get
        Set(ByVal value As Boolean)
            m_Enabled = value
        End Set
    End Property

    'Legge lo stato in cui si trova il protocollo durante l'esecuzione di un task
    'modifica lo stato del proocollo durante l'esecuzione del task
    Public Property Status() As TaskStatus
        Get
            Return m_Status
        End Get
        Set(ByVal value As TaskStatus)
            m_Status = value
        End Set
    End Property
    'imposta stato del trasferimento dati in corso
    Public Enum TaskStatus
        Ready       'campo di trasmissione pronto a ricevere
        Request     'trasferimento in corso
    End Enum
    'direzione del trasferimento dati (interno)
    Private Enum TaskAction
        READ        'vengono letti dati
        WRITE       'vengono scritti dati
    End Enum
    'Conteggia quante sono le volte che un master invia una richiesta senza ricevere dato
    Public Property Attempts() As Integer
        Get
            Return m_Attempts
        End Get
        Set(ByVal value As Integer)
            m_Attempts = value
        End Set
    End Property

    'Lunghezza dei dati ricevuti  una propriet di sola lettura in modo che non sia possibile modificarla esternamente
    Public ReadOnly Property ReplyLenght() As Integer
        Get
            Return m_ReplyLenght
        End Get
    End Property

    ' Costruttore dell'oggetto Task;
    ' valore della label di default  "TASK_" e un valore dell'ID univoco (progressivo con l'esecuzione)
    Public Sub New(ByVal id As Byte, ByVal type As TaskType, ByVal startAddress As Integer, ByRef srcDestArea As Short(), Optional ByVal minTime As Integer = 100, Optional ByVal label As String = "")
        ' srcDestArea is kept by reference, so decoded registers land in the caller's array. It
        ' must not be Nothing for the read types, whose reply length is taken from it.
        m_ID = id
        m_SrcDestArea = srcDestArea
        m_Type = type
        'lunghezzza del pacchetto di risposta (n byte)
        Select Case type
            Case TaskType.Read_Regs, TaskType.ReadOnce_Regs
                'risposta a richiesta lettura 1 reg 06 04 01 0A 25 54 EB 37
                ' At most 100 registers are read, as ReadPacket asks.
                m_ReplyLenght = 5 + (Math.Min(m_SrcDestArea.Length, 100) * 2)
            ' The write reply echoes ID, function, start and count (2 bytes each) plus the CRC,
            ' which makes 8 bytes. ReadWrite_Regs stays at 0 here and is set by ReadWritePacket.
            Case TaskType.Write_Regs, TaskType.WriteOnce_Regs
                'risposta a richiesta scrittura multipla 06 04 01 0A 25 54 EB 37
                m_ReplyLenght = 8
        End Select
        m_StartAddress = Math.Abs(startAddress)
        s_StartAddress = startAddress
        m_MinTime_ms = minTime
        ' The counter is read before the increment, so the first unnamed task is "TASK_0".
        If label = "" Then
            m_Label = "TASK_" & taskCount
        Else
            m_Label = label
        End If
        ' Shared by all instances and incremented on every construction, named or not, so default
        ' labels can skip numbers.
        taskCount = taskCount + 1
    End Sub

    ' Calcola il codice di ridondanza ciclica CRC
    ' Restituisce la lunghezza del cliclo e il codice di ridondanza da unire al messaggio in uscita
    Private Function CalcolaCRC16(ByVal pacchettoWrite As Byte(), ByVal nByte As Integer) As Integer
        ' Modbus CRC-16: start at FFFF, then shift right and XOR with the reflected polynomial
        ' A001 whenever a 1 bit is shifted out. Only right shifts and XORs with values up to FFFF
        ' are applied, so the result stays within 0..FFFF. nByte must not exceed the array length.
        Dim crc As Integer
        Dim i, j As Integer

        'Carica registro CRC con FFFFh
        crc = &HFFFF
        ' Covers bytes 0..nByte-1, which is everything before the two CRC bytes of the frame.
        For i = 0 To nByte - 1
            'Esegue OR esclusivo tra primo carattere e byte basso del CRC.
            '(I 'nByte' caratteri sono contenuti nell'array 'pacchettoWrite')
            crc = crc Xor pacchettoWrite(i)
            For j = 0 To 7
                'Verifica stato bit 0
                'Se = 1 va ai passi 4 e 5
                If (crc And &H1) > 0 Then
                    'Esegue SHR sul registro CRC
                    crc = crc >> 1
                    'Esegue OR esclusivo tra registro CRC e A001 (esadecimale)
                    crc = crc Xor &HA001
                Else
                    '4. Esegue SHR sul registro CRC
                    crc = crc >> 1
                End If
                '5. Ripete passi 3 e 4 fino a un totale di 8 volte
            Next
            '6. Ripete passi 2-5 per ogni nuovo carattere
        Next
        'Al termine della trasmissione, da CRC inviare byte
        'meno significativo e successivamente quello pi significativo
        Return crc
    End Function

    'Legge un pacchetto da inviare come richiesta
    Public Function ReadPacket() As Byte()
        ' Function 03 request, always 8 bytes. For example, ID 1, start 010A and 2 registers give
        ' 01 03 01 0A 00 02, then CRC low and CRC high.
        Dim pacchetto(7) As Byte
        'lunghezza del pacchetto di RICHIESTA: 8 byte
        Dim crc As Integer

        'Dimensioni massime dell'array su cui eseguire l'operazione: 200 byte
        ' Only the count is capped at 100 registers, which also keeps it within byte 5, with a zero
        ' high byte; GetData fills the first 100 elements of the caller's array.

        'pacchetto per la richiesta di lettura di dati:
        'Address Function Start(hi) Start(lo) Count(hi) Count(lo) ...
        '...CRC(lo) CRC(hi)
        'ID del pacchetto
        pacchetto(0) = ID
        'Codice della funzione ( = 0x03 )
        pacchetto(1) = CODE_WORDS_READING
        'Indica  il byte pi significativo dell'indirizzo di inizio
        pacchetto(2) = CByte(m_StartAddress >> 8)
        'Indica l' indirizzo iniziale (meno significativo) del blocco il cui contenuto  richiesto. 
        pacchetto(3) = CByte(m_StartAddress And &HFF)
        'Parametro fisso a 0x00 in righe con parametro size < 0xFF
        pacchetto(4) = 0
        'Indica il numero, in byte, dei contenuti richiesti
        pacchetto(5) = CByte(Math.Min(m_SrcDestArea.Length, 100))
        'Pacchetto per i controlli errore (Cyclical Redundancy Check)
        crc = CalcolaCRC16(pacchetto, 6)
        'Invia prima byte meno significativo e poi quello pi significativo
        pacchetto(6) = CByte(crc And &HFF)
        ' The CRC never exceeds FFFF, so the shifted value fits in a byte.
        pacchetto(7) = CByte(crc >> 8)

        'Il packet  letto e pronto all'invio
        Return pacchetto
    End Function

    'Legge un pacchetto da inviare come risposta
    Public Function WritePacket() As Byte()
        'lunghezza del pacchetto di INVIO: 8+(2 BYTE x N REGISTRI)
        'nByteDati = numero di registri da inviare (max 100) 
        Dim nByteDati As Byte = CType(IIf(m_SrcDestArea.Length < 100, _
            m_SrcDestArea.Length, 100), Byte)
        'In fase di apertura del file va memorizzato il n max dei REGISTRI da inviare, per
        'evitare continue riallocazioni nel vettore
        Dim pacchettoWrite As Byte() = New Byte(8 + nByteDati * 2) {}
        ' The array above has upper bound 8 + 2n, so it holds 9 + 2n bytes: 7 header bytes, 2n
        ' data bytes and 2 CRC bytes. For example, 3 registers give 15 bytes. Registers beyond 100
        ' are left out without resizing the array.
        Dim crc As Integer

        'pacchetto per la risposta di scrittura:
        'Address Function Start(hi) Start(lo) Count(hi) Count(lo) CountLen ...
        '...Data CRC(lo) CRC(hi)
        'ID del pacchetto
        pacchettoWrite(0) = ID
        'Codice della funzione ( = 0x10 )
        pacchettoWrite(1) = CODE_MULTIPLE_WORDS_WRITING
        'Indica  il byte pi significativo dell'indirizzo di inizio
        pacchettoWrite(2) = CByte(m_StartAddress >> 8)
        'Indica l' indirizzo iniziale (meno significativo) del blocco il cui contenuto  richiesto. 
        pacchettoWrite(3) = CByte(m_StartAddress And &HFF)
        pacchettoWrite(4) = &H0
        'Indica il numero di registri da inviare
        pacchettoWrite(5) = nByteDati
        ' The byte count is twice the register count, at most 200, so it fits in a byte.
        pacchettoWrite(6) = CByte(nByteDati * 2)

        ' Each Short is sent high byte first. Widening it and masking with FFFF turns -2 into FF
        ' FE instead of overflowing CByte. With an empty array the loop does nothing and the frame
        ' is 9 bytes.
        For i As Integer = 0 To nByteDati - 1
            'Divide il valore del dato da inviare in byte pi e meno significativo
            pacchettoWrite(7 + i * 2) = CByte((m_SrcDestArea(i) And &HFFFF) >> 8)
            pacchettoWrite(8 + i * 2) = CByte(m_SrcDestArea(i) And &HFF)
        Next

        'Controllo parit CRC
        crc = CalcolaCRC16(pacchettoWrite, 7 + nByteDati * 2)
        ' The CRC goes right after the last data byte, low byte first, filling the last two slots.
        pacchettoWrite(7 + nByteDati * 2) = CByte(crc And &HFF)
        pacchettoWrite(8 + nByteDati * 2) = CByte(crc >> 8)

        'Il packet  pronto all'invio
        Return pacchettoWrite
    End Function

    ' Funzione che implementa la procedura di trasmissione e ricezione del dato
    Public Function ReadWritePacket() As Byte()
        ' Writes only when the first register differs from the reference value; otherwise it reads
        ' one register back. Only element 0 is used, so the array must not be empty. It sets
        ' m_ReplyLenght for GetData, so this call must come before GetData.
        Dim pacchetto As Byte()
        Dim crc As Integer

        'Se il valore di riferimento  uguale a quello in lettura non esegue nulla, 
        'altrimenti trasferisce un valore sulla periferica
        If m_CfrValue = m_SrcDestArea(0) Then

            ' 8-byte function 03 request for one register; the reply is 5 + 2 = 7 bytes.
            ReDim pacchetto(7)

            'lunghezza del pacchetto di RX: 7 byte
            m_ReplyLenght = 7

            'pacchetto per la richiesta di lettura di dati:
            'ID Function Start(hi) Start(lo) Count(hi) Count(lo) CRC(lo) CRC(hi)

            'ID del pacchetto
            pacchetto(0) = ID
            'Codice della funzione ( = 0x03 )
            pacchetto(1) = CODE_WORDS_READING
            'Indica  il byte pi significativo dell'indirizzo di inizio
            pacchetto(2) = CByte(m_StartAddress >> 8)
            'Indica l' indirizzo iniziale (meno significativo) del blocco il cui contenuto  richiesto. 
            pacchetto(3) = CByte(m_StartAddress And &HFF)
            pacchetto(4) = 0
            pacchetto(5) = 1
            'Pacchetto per i controlli errore (CRC)
            crc = CalcolaCRC16(pacchetto, 6)
            'Invia prima byte meno significativo e poi quello pi significativo 
            pacchetto(6) = CByte(crc And &HFF)
            pacchetto(7) = CByte(crc >> 8)

            'il packet  letto e pronto all'invio attraverso la seriale
        Else
            ' 11-byte function 10 frame: 7 header bytes, one register (2 bytes) and 2 CRC bytes.
            ReDim pacchetto(10)
            'lunghezza del pacchetto di TX: 8 byte
            m_ReplyLenght = 8

            'pacchetto per la risposta di scrittura:
            'ID Function Start(hi) Start(lo) Count(hi) Count(lo) CountLen ...
            '...Data(hi) Data(lo) CRC(lo) CRC(hi)

            'ID del pacchetto
            pacchetto(0) = ID
            'Codice della funzione ( = 0x10 )
            pacchetto(1) = CODE_MULTIPLE_WORDS_WRITING
            'Indica  il byte pi significativo dell'indirizzo di inizio
            pacchetto(2) = CByte(m_StartAddress >> 8)
            'Indica l' indirizzo iniziale (meno significativo) del blocco il cui contenuto  richiesto. 
            pacchetto(3) = CByte(m_StartAddress And &HFF)
            pacchetto(4) = 0
            ' Indica il numero di registri da inviare
            pacchetto(5) = 1
            pacchetto(6) = 2

            'Divide il valore del dato da inviare in byte pi e meno significativo
            pacchetto(7) = CByte((m_SrcDestArea(0) And &HFFFF) >> 8)
            pacchetto(8) = CByte(m_SrcDestArea(0) And &HFF)

            'Controllo parit CRC
            crc = CalcolaCRC16(pacchetto, 9)
            pacchetto(9) = CByte(crc And &HFF)
            pacchetto(10) = CByte(crc >> 8)

        End If

        Return pacchetto
    End Function

    'Utilizzata dal master per sapere se il dato ricevuto  valido
    Public Function GetData(ByVal data As Byte()) As Boolean
        ' data must hold at least m_ReplyLenght bytes; the CRC covers all but the last two. Any
        ' reply with a matching CRC returns True, including write replies, where nothing is
        ' decoded.
        Dim crc As Integer

        'Calcola CRC del pacchetto in entrata
        crc = CalcolaCRC16(data, m_ReplyLenght - 2)

        'Confronta il dato di controllo con quello trasmesso.
        If (crc And &HFF) = data(m_ReplyLenght - 2) AndAlso (crc >> 8) = data(m_ReplyLenght - 1) Then
            'Se il dato di controllo  corretto comincia la procedura di lettura
            If m_Type = TaskType.Read_Regs Or m_Type = TaskType.ReadOnce_Regs Then


                ' Registers start at offset 3, after ID, function and byte count, and the reply
                ' carries one register per array element, up to 100. The Short shift drops high
                ' bits without overflow, so bytes FF FE decode to -2.
                For i As Integer = 0 To Math.Min(m_SrcDestArea.Length, 100) - 1
                    'Unisce due byte in una word
                    m_SrcDestArea(i) = (CType(data(3 + i * 2), Short) << _
                        8) + data(4 + i * 2)
                Next

            ElseIf m_Type = TaskType.ReadWrite_Regs Then
                'Se i dati non sono corretti:
                'Verifica variazione del valore di riferimento e lo aggiorna se necessario
                If m_CfrValue = m_SrcDestArea(0) Then
                    ' The local value is unchanged since the last exchange, so the device value
                    ' becomes both the register and the reference.
                    m_SrcDestArea(0) = (CType(data(3), Short) << _
                        8) + data(4)
                    m_CfrValue = m_SrcDestArea(0)
                Else
                    ' The local value differs from the reference, so storing it as the new
                    ' reference makes the next ReadWritePacket read instead of write.
                    m_CfrValue = m_SrcDestArea(0)
                End If

            End If
            Return True
        Else
            Return False
        End If

    End Function

End Class
