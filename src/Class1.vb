''' <summary>
''' The local connection string, set by call_connection or call_server and read by every job, and
''' the program's settings file (fileupload.exe.config, made from app.config), which holds the
''' database logins and the passwords so that none is written in the code; and the close of a
''' routine's connections in its Finally.
''' </summary>
Module Class1
    Public strconnection As String
    Private ReadOnly settings_file As System.Configuration.Configuration = System.Configuration.ConfigurationManager.OpenExeConfiguration(GetType(Class1).Assembly.Location)
    Private ReadOnly connection_settings As System.Configuration.ConnectionStringSettingsCollection = settings_file.ConnectionStrings.ConnectionStrings
    Private ReadOnly app_settings As System.Configuration.KeyValueConfigurationCollection = settings_file.AppSettings.Settings

    ''' <summary>The connection string of that name in the settings file.</summary>
    Function connection_setting(name As String) As String
        Return connection_settings(name).ConnectionString
    End Function

    ''' <summary>The value of that key in the settings file's appSettings.</summary>
    Function setting(key As String) As String
        Return app_settings(key).Value
    End Function

    ''' <summary>Disposes each connection a routine opened; one still Nothing is passed over.</summary>
    Sub dispose_connections(ParamArray connections() As SqlClient.SqlConnection)
        For Each opened In connections
            If opened IsNot Nothing Then opened.Dispose()
        Next
    End Sub
End Module
