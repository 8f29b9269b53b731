' At startup, copies the first two command-line arguments into the shared download URL and save
' path, and cancels startup when fewer than two are given.
Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            ' the download URL and the save location are passed in from the commandline
            If IsNothing(e.CommandLine) Then
                e.Cancel = True
                System.Windows.Forms.Application.Exit()
                Exit Sub
            End If
            ' Any arguments after the second are ignored; cancelling here means the main form is
            ' never shown.
            If e.CommandLine.Count < 2 Then
                e.Cancel = True
                System.Windows.Forms.Application.Exit()
                Exit Sub
            End If
            Global.PriteLio.Module1.DownloadURL = e.CommandLine(0)
            Global.PriteLio.Module1.SaveDownloadLocation = e.CommandLine(1)
        End Sub

    End Class

End Namespace
