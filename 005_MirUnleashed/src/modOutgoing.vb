''' <summary>
''' Holds the single clsSendPacket instance that callers use to send requests.
''' </summary>
Module modOutgoing

    Public Packets As New clsSendPacket
End Module
