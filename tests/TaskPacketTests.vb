Imports Protocollo
Imports Xunit

' Reply decoding of Protocollo.Task, with no port involved: a reply with a bad CRC, which the
' device stand-in never sends, is refused.
Public Class TaskPacketTests

    <Fact>
    Public Sub GetDataDecodesReadReplyIntoCallersArrayAndRejectsBadCrc()
        Dim regs(1) As Short
        Dim t As New Task(1, Task.TaskType.Read_Regs, &H10A, regs)
        Assert.False(t.GetData(New Byte() {&H1, &H3, &H4, &H0, &H7, &HFF, &HFE, &H8B, &H83}))
        Assert.Equal(New Short() {0, 0}, regs)
        Assert.True(t.GetData(New Byte() {&H1, &H3, &H4, &H0, &H7, &HFF, &HFE, &H8B, &H82}))
        Assert.Equal(New Short() {7, -2}, regs)
    End Sub

End Class
