Public Class Application

    ' Application-level events, such as Startup, Exit, and DispatcherUnhandledException
    ' can be handled in this file.
    Private Sub Application_Startup(ByVal sender As Object, ByVal e As System.Windows.StartupEventArgs)

        If Not e.Args Is Nothing AndAlso e.Args.Length > 0 Then
            ' Windows may append a value to the switch, as in "/c:1234", so only the first two
            ' characters are compared.
            Select Case e.Args(0).ToLower.Substring(0, 2)
                Case "/s"
                    'Full Screen
                    Dim Screensaver As New Window1
                    Screensaver.Show()
                Case "/c"
                    'Configuration
                    Dim Screensaverconfig As New Window2
                    Screensaverconfig.Show()
                ' Any other switch, including the preview switch, ends the application without
                ' opening a window.
                Case Else
                    'Don't Load
                    Application.Current.Shutdown()
            End Select
        Else
            ' With no arguments the full-screen clock is shown.
            Dim Screensaver As New Window1
            Screensaver.Show()
        End If

    End Sub
End Class
