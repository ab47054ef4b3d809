' Stand-in for the car-PC front end's plug-in types (namespace centrafuse.Plugins), written from
' their callers in src/USBRadio.vb. The real front end hands its own assembly to the plug-in.
Namespace centrafuse.Plugins

    Public Enum RADIO_DIRECTION
        BACKWARD
        FORWARD
    End Enum

    Public Enum RADIO_TUNE_BAND
        FM
    End Enum

    Public Interface ICFRadio
        ReadOnly Property RadioDevice() As String
        Function InitializeRadio() As Boolean
        Function ResumeRadio(ByVal currentFreq As Integer) As Boolean
        Sub StandbyRadio(ByVal currentFreq As Integer)
        Sub ShutdownRadio()
        Function TuneFreq(ByVal Freq As Integer) As Integer
        Function SeekFreq(ByVal searchDirection As RADIO_DIRECTION, ByVal currentFreq As Integer) As Integer
        Function SetTuneBand(ByVal Band As RADIO_TUNE_BAND) As Boolean
        Sub Mute()
        Sub UnMute()
        Function GetStation() As Integer
        Function GetRDSInformation() As String
        Function StereoLock() As Boolean
        Function StereoLockSupport() As Boolean
    End Interface

    Public Class CFTools
        ''' <summary>Shows the plug-in's error on standard error.</summary>
        Public Shared Sub writeError(ByVal message As String, ByVal stackTrace As String)
            Console.Error.WriteLine("writeError: " & message & Environment.NewLine & stackTrace)
        End Sub
    End Class

End Namespace
