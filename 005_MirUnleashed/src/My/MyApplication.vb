Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' Fires on any change, including when the network comes back. e.IsAvailable is not
        ''' checked, so the warning shows either way.
        ''' </summary>
        Private Sub MyApplication_NetworkAvailabilityChanged(ByVal sender As Object, ByVal e As Devices.NetworkAvailableEventArgs) Handles Me.NetworkAvailabilityChanged
            MsgBox("Please check your internet connection.", MsgBoxStyle.Exclamation)
            Global.MirUnleashed.Variables.Running = False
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
