''' <summary>
''' Shares the download URL and save path between startup and the form.
''' </summary>
Module Module1
    Public DownloadURL As String
    Public SaveDownloadLocation As String
End Module
