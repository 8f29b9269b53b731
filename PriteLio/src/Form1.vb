Public Class Form1

    Private WithEvents myWebClient As New System.Net.WebClient
    Private m_bAbort As Boolean = False            ' if the user cancels the download

    Private Sub Form1_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' download the specified file the URL as passed in from the commandline 
        Try
            Dim s As New System.IO.StreamReader(myWebClient.OpenRead(DownloadURL))
            If IsNothing(s) Then ' wait, stream is not open? what the??
                MessageBox.Show("Could not open URL: " & DownloadURL, "Download failed", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            Dim urlToDownload As String = s.ReadToEnd()
            s.Close()
            myWebClient.DownloadFileAsync(New Uri(urlToDownload), SaveDownloadLocation)
        Catch ex As Exception            ' we cannot download the specified file, sheriff, lets abort!
            MessageBox.Show("Downloading of update has failed. Please try again at a later time. " & ex.Message, "Download failed", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Application.Exit()
        End Try

    End Sub


    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' the user has decided he does not want to wait out the download
        m_bAbort = True
        myWebClient.CancelAsync()
        myWebClient.Dispose()
        MessageBox.Show(Me, "Update has been cancelled")
        Application.Exit()              ' quit the download completely
    End Sub

    
    Private Sub myWebClient_DownloadFileCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs) Handles myWebClient.DownloadFileCompleted
        ' once the download has finished, this event will be called
        myWebClient.Dispose()
        myWebClient = Nothing
        If (Not IsNothing(e.Error) And Not e.Cancelled) Or Not IO.File.Exists(SaveDownloadLocation) Then
            Application.Exit()
            Exit Sub
        End If

        ' at this point, the user must have not aborted the update but the download has completed
        ' it is much better to show a full process as GUI
        If (True = m_bAbort) Then
            Exit Sub
        End If

        Dim installProcess As New Process
        Dim installProcessStartInfo As New ProcessStartInfo
        ' which file did we download?
        If IO.Path.GetExtension(SaveDownloadLocation) = ".msi" Then
            ' at this point, we need to make sure that the licensing service is stopped, otherwise we have locked files in the target directory
            stopServiceIfRunning()
            SearchAndRemovePreviousVersionByGUID()
            installProcessStartInfo.Arguments = "/qb!"      ' at this point do not show the installer GUI because in this case, we know what we are doing here
        End If
        installProcessStartInfo.FileName = SaveDownloadLocation
        installProcess.StartInfo = installProcessStartInfo
        installProcess.Start()
        Application.Exit()
    End Sub
    Private Sub stopServiceIfRunning()
        ' is is potentially running   
        ' Make sure that the Nalpeiron service is stopped, otherwise we might encounter the situation that the files are locked
        Dim svc As New ServiceProcess.ServiceController("Nalpeiron Licensing Service")
        Dim bServiceHasStopped As Boolean = False
        Try
            If (Not IsNothing(svc)) Then
                If (svc.Status = ServiceProcess.ServiceControllerStatus.Running) Or svc.Status = ServiceProcess.ServiceControllerStatus.StartPending Then
                    svc.Stop()      ' at this point, the service may still be stopping, but there is usually enough delay to compensate for that
                End If
            End If
        Catch ex As Exception
            ' ignore
        End Try
    End Sub

    Function SearchAndRemovePreviousVersionByGUID() As Integer
        'Specify the Registry key.
        Dim rk As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\{D2D9EDDA-9CAC-41F5-B431-14962CAD955E}"
        Dim pwRegKey As Microsoft.Win32.RegistryKey
        'Open the registry key.
        pwRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(rk, False)
        If (IsNothing(pwRegKey)) Then
            Return 0        ' uninstall key with this GUID not found
        End If
        ' found it, check that the uninstaller is what we think it is
        Dim displayName As String = CStr(pwRegKey.GetValue("DisplayName", ""))
        If displayName = "Fenrotor Basketball" Then
            Dim uninstallGUID As String = pwRegKey.Name.Substring(pwRegKey.Name.LastIndexOf("\") + 1)       ' extract GUID
            Dim uninstallProcess As New Process
            Dim uninstallProcessInfo As New ProcessStartInfo
            uninstallProcessInfo.CreateNoWindow = True
            uninstallProcessInfo.FileName = "msiexec.exe"
            uninstallProcessInfo.Arguments = " /x" & uninstallGUID & " -qb!"        ' we need to meet the user at the desktop about this...
            uninstallProcessInfo.UseShellExecute = True

            uninstallProcess.StartInfo = uninstallProcessInfo
            uninstallProcess.Start()
            uninstallProcess.WaitForExit()
            Return uninstallProcess.ExitCode
        End If ' can't remove anything we are unsure about
        Return 0
    End Function


    Private Sub myWebClient_DownloadProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs) Handles myWebClient.DownloadProgressChanged
        lblPercent.Text = e.ProgressPercentage.ToString() + "%"
        If (e.ProgressPercentage > 100) Then            ' ugly thing is, sometimes the Webclient sends wrong percentages!
            ProgressBar1.Value = 100
        Else
            ProgressBar1.Value = e.ProgressPercentage
        End If
    End Sub

 
End Class
