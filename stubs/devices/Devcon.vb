' Stand-in for devcon.exe, the Windows device console: switches no device and records its
' arguments as "devcon ..." to the file that RADIO_STANDIN_LOG names.
Module Devcon

    Sub Main(ByVal args() As String)
        Dim log As String = Environment.GetEnvironmentVariable("RADIO_STANDIN_LOG")
        If log <> "" Then IO.File.AppendAllText(log, "devcon " & String.Join(" ", args) & vbLf)
    End Sub

End Module
