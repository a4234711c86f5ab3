Imports Protocollo
Imports Xunit

' Frame building and reply decoding of Protocollo.Task, with no port involved.
Public Class TaskPacketTests

    <Fact>
    Public Sub ReadPacketIsFunction03WithCrc()
        Dim regs(1) As Short
        ' The frame holds slave 1 and function 3, then the start address &H10A split high byte
        ' first, then the register count taken from the length of regs (2), then the CRC.
        Dim t As New Task(1, Task.TaskType.Read_Regs, &H10A, regs)
        Assert.Equal(New Byte() {&H1, &H3, &H1, &HA, &H0, &H2, &HE5, &HF5}, t.ReadPacket())
    End Sub

    <Fact>
    Public Sub WritePacketIsFunction16WithRegistersHighByteFirst()
        Dim regs() As Short = {5, -2}
        Dim t As New Task(1, Task.TaskType.Write_Regs, &H10A, regs)
        ' Function 16 adds a byte count of 4 (two registers of two bytes each), then each Short
        ' high byte first. So 5 becomes 00 05 and -2 becomes FF FE.
        Assert.Equal(New Byte() {&H1, &H10, &H1, &HA, &H0, &H2, &H4, &H0, &H5, &HFF, &HFE, &HAE, &H31}, t.WritePacket())
    End Sub

    <Fact>
    Public Sub GetDataDecodesReadReplyIntoCallersArrayAndRejectsBadCrc()
        Dim regs(1) As Short
        Dim t As New Task(1, Task.TaskType.Read_Regs, &H10A, regs)
        ' This reply differs from the next one only in its last CRC byte. GetData returns False
        ' and leaves regs untouched.
        Assert.False(t.GetData(New Byte() {&H1, &H3, &H4, &H0, &H7, &HFF, &HFE, &H8B, &H83}))
        Assert.Equal(New Short() {0, 0}, regs)
        Assert.True(t.GetData(New Byte() {&H1, &H3, &H4, &H0, &H7, &HFF, &HFE, &H8B, &H82}))
        ' The data bytes 00 07 and FF FE are read as signed Shorts and written into the same array
        ' that was passed to the constructor.
        Assert.Equal(New Short() {7, -2}, regs)
    End Sub

    <Fact>
    Public Sub ReadWriteWritesWhenLocalValueChangedElseReadsBack()
        Dim regs() As Short = {9}
        Dim t As New Task(1, Task.TaskType.ReadWrite_Regs, 5, regs)
        ' The reference starts at 0, so a local 9 is written.
        Assert.Equal(New Byte() {&H1, &H10, &H0, &H5, &H0, &H1, &H2, &H0, &H9, &H66, &H3}, t.ReadWritePacket())
        ' The accepted reply echoes function 16, the address and the register count, with no data.
        Assert.True(t.GetData(New Byte() {&H1, &H10, &H0, &H5, &H0, &H1, &H11, &HC8}))
        ' Unchanged since then: the register is read back and the device's value taken.
        Assert.Equal(New Byte() {&H1, &H3, &H0, &H5, &H0, &H1, &H94, &HB}, t.ReadWritePacket())
        Assert.True(t.GetData(New Byte() {&H1, &H3, &H2, &H0, &H4, &HB9, &H87}))
        Assert.Equal(CShort(4), regs(0))
    End Sub

End Class
