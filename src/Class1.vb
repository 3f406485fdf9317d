''' <summary>
''' The local connection string, set by call_connection or call_server and read by every job.
''' </summary>
Module Class1
    Public strconnection As String
End Module
