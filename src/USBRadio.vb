' Drives an FM tuner by building 24-entry bit frames and passing them, with port and pin settings,
' to WriteLPT, and controls sound through mMixer. InitializeRadio must run first. It fills the
' shared tuning, port and mixer fields from config.xml, opens the mixer, enables the USB device
' through an external tool and subscribes to power events. TuneFreq, ResumeRadio and UnMute send a
' tuning frame. Mute, StandbyRadio and suspend send RadioOff's frame instead, and ShutdownRadio
' undoes initialization.
Imports centrafuse.Plugins
Imports Microsoft.Win32
Imports System.Xml
Imports System.Reflection

Public Class USBRadio
    Implements ICFRadio

#Region "Plugin API Functions"

    ''' <summary>
    ''' Always returns an empty string, so no RDS text is read.
    ''' </summary>
    Public Function GetRDSInformation() As String Implements centrafuse.Plugins.ICFRadio.GetRDSInformation
        Try
            Return ""
        Catch ex As Exception
            centrafuse.Plugins.CFTools.writeError(ex.Message, ex.StackTrace)
        End Try
        Return Nothing
    End Function

    Public Function GetStation() As Integer Implements centrafuse.Plugins.ICFRadio.GetStation
        'Return default if no stations on radio
        Dim StationNumber As Integer = -1

        Return StationNumber
    End Function

    Public Function InitializeRadio() As Boolean Implements centrafuse.Plugins.ICFRadio.InitializeRadio
        Dim Success As Boolean = False
        Try

            ' The config path is the folder of this assembly's first module plus config.xml, found
            ' by cutting at the last backslash.
            Dim m As [Module] = System.Reflection.Assembly.GetExecutingAssembly().GetModules()(0)
            Dim s As String = m.FullyQualifiedName
            s = s.Substring(0, s.LastIndexOf("\")) & "\config.xml"

            configxml = New XmlDocument
            configxml.Load(s)

            ' Each node must exist, because a missing one makes InnerText throw; the catch logs
            ' it, the later steps are skipped and the method returns False. Text goes into numeric
            ' fields by implicit conversion, so non-numeric text also fails here.
            LPT = configxml.SelectSingleNode("/APPCONFIG/TUNER/LPT").InnerText
            LptCE = CInt(configxml.SelectSingleNode("/APPCONFIG/TUNER/LPTCE").InnerText)
            LptData = CInt(configxml.SelectSingleNode("/APPCONFIG/TUNER/LPTDATA").InnerText)
            LptCL = CInt(configxml.SelectSingleNode("/APPCONFIG/TUNER/LPTCL").InnerText)
            Adjust = configxml.SelectSingleNode("/APPCONFIG/TUNER/ADJUST").InnerText
            StepNet = configxml.SelectSingleNode("/APPCONFIG/TUNER/STEPNET").InnerText
            Delay = configxml.SelectSingleNode("/APPCONFIG/TUNER/DELAYBIT").InnerText
            SoundCard = configxml.SelectSingleNode("/APPCONFIG/SOUND/CARD").InnerText
            Mixer = configxml.SelectSingleNode("/APPCONFIG/SOUND/MIXER").InnerText
            MixerVolume = configxml.SelectSingleNode("/APPCONFIG/SOUND/VOLUME").InnerText

            ' Maps the step size to the three bits placed at frame entries 20-22. For example,
            ' StepNet 25 gives R0=0, R1=1, R2=0, and any value outside the six listed gives all
            ' zeros.
            Select Case StepNet
                Case 1
                    R0 = 1
                    R1 = 1
                    R2 = 0
                Case 5
                    R0 = 1
                    R1 = 1
                    R2 = 1
                Case 9
                    R0 = 1
                    R1 = 0
                    R2 = 1
                Case 10
                    R0 = 1
                    R1 = 0
                    R2 = 0
                Case 25
                    R0 = 0
                    R1 = 1
                    R2 = 0
                Case 50
                    R0 = 0
                    R1 = 0
                    R2 = 1
                Case Else
                    R0 = 0
                    R1 = 0
                    R2 = 0
            End Select

            ' The handler is attached last, so a failure while opening the mixer or enabling the
            ' device leaves no subscription and Success stays False.
            mMixer.OpenMixer(SoundCard)

            OnOffUsb(True)

            ' The handler is added only once the radio has started. ShutdownRadio removes it.
            AddHandler SystemEvents.PowerModeChanged, AddressOf PowerModeChanged
            Success = True
        Catch ex As Exception
            centrafuse.Plugins.CFTools.writeError(ex.Message, ex.StackTrace)
        End Try
        Return Success
    End Function

    Public Sub Mute() Implements centrafuse.Plugins.ICFRadio.Mute
        Try
            RadioOff()
        Catch ex As Exception
            centrafuse.Plugins.CFTools.writeError(ex.Message, ex.StackTrace)
        End Try
    End Sub

    Public ReadOnly Property RadioDevice() As String Implements centrafuse.Plugins.ICFRadio.RadioDevice
        Get
            Return "FMAvto"
        End Get
    End Property

    Public Function ResumeRadio(ByVal currentFreq As Integer) As Boolean Implements centrafuse.Plugins.ICFRadio.ResumeRadio
        Try

            ' Entries 0-13 hold the divider digits and 14-19 are fixed flags, with 18 set for
            ' tuning and 17 set in RadioOff. Entries 20-22 hold the step bits and 23 is always 1.
            Dim A(23) As Short
            Dim Divider As Integer
            Dim DividerBits As String
            Dim BitIndex As Short

            CurFreq = currentFreq
            ' Integer / Integer divides as Double, and the assignment rounds to an Integer. With
            ' Adjust 0, StepNet 10 and currentFreq 9000, Divider is (0 + 90000) / 10 = 9000.
            Divider = (Adjust + currentFreq * 10) / StepNet
            DividerBits = Bin(Divider, 14)

            ' Reads the Bin string from its end: BitIndex 0 takes character 14 and BitIndex 13
            ' takes character 1. Each character must be a digit for CInt.
            For BitIndex = 0 To 14 - 1 Step 1
                A(BitIndex) = CInt(Mid(DividerBits, 14 - BitIndex, 1))
            Next
            A(14) = 0
            A(15) = 0
            A(16) = 0
            A(17) = 0
            A(18) = 1
            A(19) = 0
            A(20) = R0
            A(21) = R1
            A(22) = R2
            A(23) = 1
            WriteLPT(A, LPT, Delay, LptCE, LptData, LptCL)
            ' Gives back the volume that StandbyRadio zeroed.
            mMixer.Volume(Mixer) = MixerVolume
            Return True
        Catch ex As Exception
            centrafuse.Plugins.CFTools.writeError(ex.Message, ex.StackTrace)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' No scan is performed: either direction returns currentFreq unchanged, and any other
    ''' direction value falls through to -1.
    ''' </summary>
    Public Function SeekFreq(ByVal searchDirection As centrafuse.Plugins.RADIO_DIRECTION, ByVal currentFreq As Integer) As Integer Implements centrafuse.Plugins.ICFRadio.SeekFreq
        Try
            Select Case searchDirection
                Case centrafuse.Plugins.RADIO_DIRECTION.BACKWARD
                    Return currentFreq
                Case centrafuse.Plugins.RADIO_DIRECTION.FORWARD
                    Return currentFreq
            End Select
        Catch ex As Exception
            centrafuse.Plugins.CFTools.writeError(ex.Message, ex.StackTrace)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Always returns False and leaves the band unchanged.
    ''' </summary>
    Public Function SetTuneBand(ByVal Band As centrafuse.Plugins.RADIO_TUNE_BAND) As Boolean Implements centrafuse.Plugins.ICFRadio.SetTuneBand
        Dim Success As Boolean = False

        Return Success
    End Function

    ''' <summary>
    ''' Unsubscribes first so no power event re-enables the device during teardown, then sends the
    ''' off frame, closes the mixer and disables the device.
    ''' </summary>
    Public Sub ShutdownRadio() Implements centrafuse.Plugins.ICFRadio.ShutdownRadio
        Try
            RemoveHandler SystemEvents.PowerModeChanged, AddressOf PowerModeChanged
            RadioOff()
            mMixer.CloseMixer()

            OnOffUsb(False)
        Catch ex As Exception
            centrafuse.Plugins.CFTools.writeError(ex.Message, ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the same frame as TuneFreq but uses a fixed divider from Adjust + 87000 and sets
    ''' entry 17 in place of 18. CurFreq is left unchanged, so UnMute can retune afterwards.
    ''' </summary>
    Public Sub RadioOff()
        Try
            Dim A(23) As Short
            Dim Divider As Integer
            Dim DividerBits As String
            Dim BitIndex As Short

            Divider = (Adjust + 87.0 * 1000) / StepNet
            DividerBits = Bin(Divider, 14)
            For BitIndex = 0 To 14 - 1 Step 1
                A(BitIndex) = CInt(Mid(DividerBits, 14 - BitIndex, 1))
            Next
            A(14) = 0
            A(15) = 0
            A(16) = 0
            A(17) = 1
            A(18) = 0
            A(19) = 0
            A(20) = R0
            A(21) = R1
            A(22) = R2
            A(23) = 1
            WriteLPT(A, LPT, Delay, LptCE, LptData, LptCL)
        Catch ex As Exception
            centrafuse.Plugins.CFTools.writeError(ex.Message, ex.StackTrace)
        End Try
    End Sub

    Public Sub StandbyRadio(ByVal currentFreq As Integer) Implements centrafuse.Plugins.ICFRadio.StandbyRadio
        Try
            RadioOff()
            ' Volume stays zero until ResumeRadio writes MixerVolume back; UnMute retunes but does
            ' not restore it.
            mMixer.Volume(Mixer) = 0
        Catch ex As Exception
            centrafuse.Plugins.CFTools.writeError(ex.Message, ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Always reports a stereo lock without reading anything from the device.
    ''' </summary>
    Public Function StereoLock() As Boolean Implements centrafuse.Plugins.ICFRadio.StereoLock
        Try

            Return True

        Catch ex As Exception
            centrafuse.Plugins.CFTools.writeError(ex.Message, ex.StackTrace)
        End Try
        Return False
    End Function

    Public Function StereoLockSupport() As Boolean Implements centrafuse.Plugins.ICFRadio.StereoLockSupport

        Return True
    End Function

    ''' <summary>
    ''' Sends the same frame as ResumeRadio but without the volume restore. Returns Freq on success
    ''' even though the divider was rounded, and -1 if any step throws.
    ''' </summary>
    Public Function TuneFreq(ByVal Freq As Integer) As Integer Implements centrafuse.Plugins.ICFRadio.TuneFreq
        Try
            Dim A(23) As Short
            Dim Divider As Integer
            Dim DividerBits As String
            Dim BitIndex As Short

            ' CurFreq is stored before the frame is sent, so a failed write still changes the
            ' frequency that UnMute and power resume use.
            CurFreq = Freq
            Divider = (Adjust + Freq * 10) / StepNet
            DividerBits = Bin(Divider, 14)
            For BitIndex = 0 To 14 - 1 Step 1
                A(BitIndex) = CInt(Mid(DividerBits, 14 - BitIndex, 1))
            Next
            A(14) = 0
            A(15) = 0
            A(16) = 0
            A(17) = 0
            A(18) = 1
            A(19) = 0
            A(20) = R0
            A(21) = R1
            A(22) = R2
            A(23) = 1
            WriteLPT(A, LPT, Delay, LptCE, LptData, LptCL)
            Return Freq
        Catch ex As Exception
            centrafuse.Plugins.CFTools.writeError(ex.Message, ex.StackTrace)
        End Try
        Return -1
    End Function

    Public Sub UnMute() Implements centrafuse.Plugins.ICFRadio.UnMute
        Try
            ' CurFreq is a Single and is converted to Integer here; before any tune it is 0.
            TuneFreq(CurFreq)
        Catch ex As Exception
            centrafuse.Plugins.CFTools.writeError(ex.Message, ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the external tool in the assembly's folder, hidden, to enable or disable devices
    ''' matching the USB pattern, and blocks until it exits. Start failures are not caught here and
    ''' reach the caller's catch.
    ''' </summary>
    Private Sub OnOffUsb(ByVal OnOff As Boolean)
        Dim m As [Module] = System.Reflection.Assembly.GetExecutingAssembly().GetModules()(0)
        Dim path As String = m.FullyQualifiedName
        path = path.Substring(0, path.LastIndexOf("\"))
        procDE = New Process
        procDE.StartInfo.FileName = path & "\devcon.exe"
        procDE.StartInfo.WorkingDirectory = path
        If OnOff = True Then
            procDE.StartInfo.Arguments = "enable USB\Vid_16c0*"
        Else
            procDE.StartInfo.Arguments = "disable USB\Vid_16c0*"
        End If
        ' Makes Exited fire, which runs procDE_Disposed and sets procDE to Nothing.
        procDE.EnableRaisingEvents = True
        procDE.StartInfo.CreateNoWindow = True
        procDE.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        ' A local keeps the process, as the Exited handler may clear procDE before WaitForExit.
        Dim usbTool As Process = procDE
        usbTool.Start()
        usbTool.WaitForExit()
    End Sub

    Private Sub PowerModeChanged(ByVal Sender As Object, ByVal e As PowerModeChangedEventArgs)
        Try
            ' On resume the device is enabled before retuning to CurFreq, and on suspend the off
            ' frame is sent before the device is disabled. Other modes are ignored.
            Select Case e.Mode
                Case Microsoft.Win32.PowerModes.Resume
                    'Resume activity here.
                    OnOffUsb(True)
                    TuneFreq(CurFreq)
                Case Microsoft.Win32.PowerModes.Suspend
                    'Suspend activity here.
                    RadioOff()
                    OnOffUsb(False)
            End Select
        Catch ex As Exception
            centrafuse.Plugins.CFTools.writeError(ex.Message, ex.StackTrace)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Port and pin settings from the TUNER section, passed to WriteLPT as read, together with
    ''' Delay.
    ''' </summary>
    Private LPT As Integer
    Private LptCE, LptData, LptCL As Short
    ''' <summary>
    ''' Offset added before dividing by StepNet, the step size that also selects R0-R2.
    ''' </summary>
    Private Adjust As Integer
    Private StepNet As Integer
    Private Delay As Integer
    Private SoundCard As Integer
    Private Mixer As Integer
    Private MixerVolume As Integer
    Private R0, R1, R2 As Short
    ''' <summary>
    ''' Last requested frequency, kept for UnMute and power resume.
    ''' </summary>
    Private CurFreq As Single
    Public WithEvents procDE As System.Diagnostics.Process
    Private configxml As XmlDocument

    ''' <summary>
    ''' Handles both Disposed and Exited, so a finished tool process is not kept in procDE.
    ''' </summary>
    Private Sub procDE_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles procDE.Disposed, procDE.Exited
        procDE = Nothing
    End Sub

End Class
