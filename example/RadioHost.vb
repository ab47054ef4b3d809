' The front end's part: loads the plug-in from its folder as a Windows front end does, creates the
' class that implements ICFRadio, and makes the calls named on the command line in order.
Public Module RadioHost

    ''' <summary>
    ''' Frequencies are given in units of 10 kHz, so the argument for 101.50 MHz is 10150.
    ''' </summary>
    Private Const Usage As String = "usage: RadioHost.exe (init | tune F | resume F | seek up|down F | band | mute | unmute | standby F | off | shutdown | device | station | rds | stereolock | stereosupport)...   F in 10 kHz: 10150 is 101.50 MHz"

    ''' <summary>
    ''' Loads folder\RadioRadio.dll by that absolute path, as on Windows, and creates the class in it
    ''' that implements ICFRadio.
    ''' </summary>
    Public Function LoadRadio(ByVal folder As String) As ICFRadio
        ' The plug-in is loaded by its absolute path built from the given folder, and the
        ' separator is a hard-coded backslash.
        Dim plugin As Assembly = Assembly.LoadFrom(IO.Path.GetFullPath(folder) & "\RadioRadio.dll")
        ' The first type in the assembly that implements ICFRadio is the one created, using its
        ' parameterless constructor.
        For Each candidate As Type In plugin.GetTypes()
            If GetType(ICFRadio).IsAssignableFrom(candidate) Then Return Activator.CreateInstance(candidate)
        Next
        Throw New TypeLoadException("RadioRadio.dll holds no ICFRadio class")
    End Function

    ''' <summary>
    ''' Returns 2 when there are no arguments or a word is bad, and 0 once every word has run.
    ''' Exceptions other than ArgumentException propagate.
    ''' </summary>
    Function Main(ByVal args() As String) As Integer
        If args.Length = 0 Then
            Console.Error.WriteLine(Usage)
            Return 2
        End If
        Dim radio As ICFRadio = LoadRadio(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "plugin"))
        ' A queue lets a command take the words that follow it as operands. For example, "seek up
        ' 10150" becomes one SeekFreq(FORWARD, 10150) call.
        Dim words As New Queue(Of String)(args)
        Try
            Do While words.Count > 0
                Dim word As String = words.Dequeue()
                Dim freq As Integer
                Select Case word
                    Case "init" : Show("InitializeRadio()", radio.InitializeRadio())
                    Case "tune" : freq = TakeFreq(words) : Show("TuneFreq(" & freq & ")", radio.TuneFreq(freq))
                    Case "resume" : freq = TakeFreq(words) : Show("ResumeRadio(" & freq & ")", radio.ResumeRadio(freq))
                    Case "seek"
                        ' A missing direction becomes "", which fails the check below and is
                        ' reported as incomplete.
                        Dim direction As String = If(words.Count > 0, words.Dequeue(), "")
                        If direction <> "up" AndAlso direction <> "down" Then Throw New ArgumentException(direction)
                        freq = TakeFreq(words)
                        Show("SeekFreq(" & direction & ", " & freq & ")", radio.SeekFreq(If(direction = "up", RADIO_DIRECTION.FORWARD, RADIO_DIRECTION.BACKWARD), freq))
                    Case "band" : Show("SetTuneBand(FM)", radio.SetTuneBand(RADIO_TUNE_BAND.FM))
                    Case "mute" : radio.Mute() : Show("Mute()", "done")
                    Case "unmute" : radio.UnMute() : Show("UnMute()", "done")
                    Case "standby" : freq = TakeFreq(words) : radio.StandbyRadio(freq) : Show("StandbyRadio(" & freq & ")", "done")
                    ' ICFRadio declares no RadioOff, so this call is late-bound on the object and
                    ' resolved at run time.
                    Case "off" : CObj(radio).RadioOff() : Show("RadioOff()", "done")
                    Case "shutdown" : radio.ShutdownRadio() : Show("ShutdownRadio()", "done")
                    Case "device" : Show("RadioDevice", radio.RadioDevice)
                    Case "station" : Show("GetStation()", radio.GetStation())
                    Case "rds" : Show("GetRDSInformation()", """" & radio.GetRDSInformation() & """")
                    Case "stereolock" : Show("StereoLock()", radio.StereoLock())
                    Case "stereosupport" : Show("StereoLockSupport()", radio.StereoLockSupport())
                    Case Else : Throw New ArgumentException(word)
                End Select
            Loop
        Catch ex As ArgumentException
            ' The message is the offending word or the missing-frequency text. Calls made before
            ' that word have already run and printed.
            Console.Error.WriteLine("unknown or incomplete: " & ex.Message)
            Console.Error.WriteLine(Usage)
            Return 2
        End Try
        Return 0
    End Function

    Private Function TakeFreq(ByVal words As Queue(Of String)) As Integer
        Dim freq As Integer
        ' Peek leaves a non-numeric word in the queue, but the call throws anyway, so "tune abc"
        ' stops the run.
        If words.Count = 0 OrElse Not Integer.TryParse(words.Peek(), freq) Then Throw New ArgumentException("a frequency is missing")
        words.Dequeue()
        Return freq
    End Function

    Private Sub Show(ByVal called As String, ByVal result As Object)
        ' Prints one line per call, with Boolean results shown as True or False.
        Console.WriteLine(called & " -> " & result.ToString())
    End Sub

End Module
