''' <summary>
''' Holds the shared clsSendPacket that the server's handlers use to send replies.
''' </summary>
Module modOutGoing
    Public Packets As New clsSendPacket
End Module
