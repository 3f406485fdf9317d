' Stand-in for the Windows Script Host's WScript.Network object, which can't be had here (no COM).
' It is compiled into the program, so CreateObject("WScript.Network") finds it by its ProgId.
' SetDefaultPrinter makes the named CUPS queue the default printer, and fails for an unknown one.
<System.Runtime.InteropServices.ProgId("WScript.Network")>
Public Class WScriptNetwork
    Public Sub SetDefaultPrinter(printerName As String)
        Dim lpadmin = Process.Start(New ProcessStartInfo("lpadmin", "-d """ & printerName & """") With {.UseShellExecute = False, .RedirectStandardError = True})
        Dim errorText = lpadmin.StandardError.ReadToEnd()
        lpadmin.WaitForExit()
        If lpadmin.ExitCode <> 0 Then Throw New ArgumentException(errorText)
    End Sub
End Class
