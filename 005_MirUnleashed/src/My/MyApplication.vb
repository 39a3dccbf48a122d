Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' Fires on any change, including when the network comes back. e.IsNetworkAvailable is
        ''' checked, so the warning shows only when the network is lost.
        ''' </summary>
        Private Sub MyApplication_NetworkAvailabilityChanged(ByVal sender As Object, ByVal e As Devices.NetworkAvailableEventArgs) Handles Me.NetworkAvailabilityChanged
            If Not e.IsNetworkAvailable Then
                MsgBox("Please check your internet connection.", MsgBoxStyle.Exclamation)
                Global.MirUnleashed.Variables.Running = False
            End If
        End Sub

        Private Sub MyApplication_Shutdown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shutdown
            Global.MirUnleashed.Variables.Running = False
        End Sub

        ''' <summary>
        ''' Shows the full exception text, stack trace included, before clearing Running.
        ''' </summary>
        Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            MsgBox(e.Exception.ToString(), MsgBoxStyle.OkOnly)
            Global.MirUnleashed.Variables.Running = False
        End Sub

    End Class

End Namespace
