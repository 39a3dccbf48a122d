Imports Game_Server
Imports Xunit

Public Class EnterTests
    Public Sub New()
        GameHost.Start()
    End Sub

    <Fact>
    Public Sub StartLoadsTheWorldAndAnswersTheStatusPort()
        Assert.Contains("[Server] Npcs Loaded.", LogLines(Window.lstLog))
        Assert.True(Maps.Contains("0"))
        Assert.Equal(1, MonsterList.Count)
        Using Status As New Net.Sockets.TcpClient("127.0.0.1", 25000)
            Dim Buffer(15) As Byte
            Dim Count As Integer = Status.GetStream().Read(Buffer, 0, 16)
            Assert.Equal(CStr(UserCount), Text.Encoding.ASCII.GetString(Buffer, 0, Count))
        End Using
    End Sub
End Class
