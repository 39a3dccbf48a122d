Imports System.IO
Imports Xunit

' The client as its start command runs it: its own process under this test's X display, the
' StartUp form's Launch pressed with xdotool, the game window's loop reaching the login server.
Public Class StartTests
    Public Sub New()
        ClientHost.Start()
    End Sub

    Private Shared Function Run(ByVal Command As String, ByVal Arguments As String) As String
        Dim Info As New ProcessStartInfo(Command, Arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using Child As Process = Process.Start(Info)
            Dim Output As String = Child.StandardOutput.ReadToEnd()
            Child.WaitForExit()
            Return Output.Trim()
        End Using
    End Function

    <Fact>
    Public Sub LaunchOpensTheGameWindowWhichTakesTheLogin()
        NewAccount("starter1", "secret1")
        Socket.Disconnect()
        WaitFor(Function() LoginConnections().Count = 0)
        Dim Folder As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "005_MirUnleashed", "src", "bin", "Debug"))
        Dim Info As New ProcessStartInfo("mono", "MirUnleashed.exe") With {.WorkingDirectory = Folder, .UseShellExecute = False}
        Info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using Client As Process = Process.Start(Info)
            Try
                Dim Window As String = Run("timeout", "30 xdotool search --sync --name ""MIR Unleashed""").Split(CChar(vbLf))(0)
                Threading.Thread.Sleep(1000)
                Assert.False(Client.HasExited)
                ' Launch, with Windowed Mode chosen as the form starts.
                Run("xdotool", "mousemove --window " & Window & " 510 43 click 1")
                WaitFor(Function() LoginConnections().Count = 1 AndAlso LoginConnections()(0).CanLogin)
                Assert.True(LoginConnections()(0).CanLogin)
                ' The game window shows, and the ID, Tab, password and Return typed into it log in.
                Dim Game As String = Run("timeout", "30 xdotool search --sync --onlyvisible --name ^MirGame$").Split(CChar(vbLf))(0)
                Run("xdotool", "windowfocus --sync " & Game)
                Run("xdotool", "type --delay 30 starter1")
                Run("xdotool", "key Tab")
                Run("xdotool", "type --delay 30 secret1")
                Run("xdotool", "key Return")
                WaitFor(Function() AccountRows("SELECT Certification FROM TBL_Account WHERE Username = @Value", "starter1")(0) <> "")
                Assert.NotEqual("", AccountRows("SELECT Certification FROM TBL_Account WHERE Username = @Value", "starter1")(0))
            Finally
                Client.Kill()
            End Try
        End Using
        WaitFor(Function() LoginConnections().Count = 0)
    End Sub
End Class
