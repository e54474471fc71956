''' <summary>
''' Holds the latest 60 send and receive rates in two fixed arrays, oldest first and newest at index
''' 59.
''' </summary>
Public Module NetworkStatsStore
    Private Const BufferSize As Integer = 60
    Public ReadOnly SendBuffer(BufferSize - 1) As Long
    Public ReadOnly RecvBuffer(BufferSize - 1) As Long

    Public Sub AddData(sendRate As Long, recvRate As Long)
        ' Shifting each entry left one slot drops the sample at index 0, freeing the last slot.
        For i As Integer = 0 To BufferSize - 2
            SendBuffer(i) = SendBuffer(i + 1)
            RecvBuffer(i) = RecvBuffer(i + 1)
        Next
        SendBuffer(BufferSize - 1) = sendRate
        RecvBuffer(BufferSize - 1) = recvRate
    End Sub
End Module
