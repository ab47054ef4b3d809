' The tests share the stand-ins' records, so none may run beside another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test loads and creates the plug-in as the example (the front end's part) does, then reads
''' what the stand-ins recorded: the port writes decoded into 24-bit frames with the config's CE,
''' DATA and CL bits, the mixer's values, and devcon's arguments.
''' </summary>
Public Class RadioTests
    Implements IDisposable

    Private Shared ReadOnly Folder As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "plugin"))
    Private Shared ReadOnly ShippedConfig As String = File.ReadAllText(Path.Combine(Folder, "..", "..", "src", "config.xml"))
    Private Shared ReadOnly LogPath As String = Path.Combine(Path.GetTempPath(), "radio-standins.log")
    ' The R bits of STEPNET 50, the shipped config's step: R2 alone.
    Private Const ShippedRBits As Integer = &B100
    Private ReadOnly Config As New XmlDocument
    Private ReadOnly Radio As ICFRadio

    Public Sub New()
        Environment.SetEnvironmentVariable("RADIO_STANDIN_LOG", LogPath)
        Config.LoadXml(ShippedConfig)
        Config.Save(Path.Combine(Folder, "config.xml"))
        Clear()
        Radio = RadioHost.LoadRadio(Folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.WriteAllText(Path.Combine(Folder, "config.xml"), ShippedConfig)
    End Sub

    <Fact>
    Public Sub StartOpensTheMixerAndEnablesTheDevice()
        Assert.Equal("", ShownErrors(Sub() Assert.True(Radio.InitializeRadio())))
        Assert.Equal({"mixerOpen " & Setting("CARD"), Devcon("enable")}, Records())
    End Sub

    <Fact>
    Public Sub TuneSendsTheTuneFrame()
        Start()
        Assert.Equal(10150, Radio.TuneFreq(10150))
        Assert.Equal({TuneFrame(101500)}, Records())
    End Sub

    <Fact>
    Public Sub ResumeSendsTheTuneFrameAndRestoresTheVolume()
        Start()
        Assert.True(Radio.ResumeRadio(10150))
        Assert.Equal({TuneFrame(101500), MixerSet(Setting("VOLUME"))}, Records())
    End Sub

    <Fact>
    Public Sub MuteSendsTheOffFrameAndUnmuteTunesTheLastFrequencyAgain()
        Start()
        Radio.TuneFreq(9990)
        Clear()
        Radio.Mute()
        Radio.UnMute()
        Assert.Equal({OffFrame(), TuneFrame(99900)}, Records())
    End Sub

    <Fact>
    Public Sub StandbySendsTheOffFrameAndSilencesTheMixerChannel()
        Start()
        Radio.StandbyRadio(10150)
        Assert.Equal({OffFrame(), MixerSet(0)}, Records())
    End Sub

    <Fact>
    Public Sub ShutdownSendsTheOffFrameClosesTheMixerAndDisablesTheDevice()
        Start()
        Radio.ShutdownRadio()
        Assert.Equal({OffFrame(), "mixerClose", Devcon("disable")}, Records())
    End Sub

    ' Mono drops PowerModeChanged handlers, so the test calls the plug-in's own handler.
    <Fact>
    Public Sub SuspendSwitchesOffAndResumeTunesTheLastFrequencyAgain()
        Start()
        Radio.TuneFreq(10150)
        Clear()
        Dim handler As MethodInfo = Radio.GetType().GetMethod("PowerModeChanged", BindingFlags.NonPublic Or BindingFlags.Instance)
        handler.Invoke(Radio, {Nothing, New PowerModeChangedEventArgs(PowerModes.Suspend)})
        Assert.Equal({OffFrame(), Devcon("disable")}, Records())
        Clear()
        handler.Invoke(Radio, {Nothing, New PowerModeChangedEventArgs(PowerModes.Resume)})
        Assert.Equal({Devcon("enable"), TuneFrame(101500)}, Records())
        ' Where devcon can't be started, the handler shows the error and returns.
        Dim devconPath As String = Path.Combine(Folder, "devcon.exe")
        File.Move(devconPath, devconPath & ".off")
        Try
            Assert.NotEqual("", ShownErrors(Sub() handler.Invoke(Radio, {Nothing, New PowerModeChangedEventArgs(PowerModes.Suspend)})))
        Finally
            File.Move(devconPath & ".off", devconPath)
        End Try
    End Sub

    <Theory>
    <InlineData(1, 1, 1, 0)>
    <InlineData(5, 1, 1, 1)>
    <InlineData(9, 1, 0, 1)>
    <InlineData(10, 1, 0, 0)>
    <InlineData(25, 0, 1, 0)>
    <InlineData(50, 0, 0, 1)>
    <InlineData(20, 0, 0, 0)>
    Public Sub EachStepSendsItsRBits(ByVal stepNet As Integer, ByVal r0 As Integer, ByVal r1 As Integer, ByVal r2 As Integer)
        UseConfig("STEPNET", stepNet)
        Start()
        Radio.TuneFreq(10150)
        Assert.Equal({TuneFrame(101500, r0 Or r1 << 1 Or r2 << 2)}, Records())
    End Sub

    <Fact>
    Public Sub AConfigThatLacksANodeFailsTheStartAndLeavesTheDeviceOff()
        UseConfig("VOLUME", Nothing)
        Assert.NotEqual("", ShownErrors(Sub() Assert.False(Radio.InitializeRadio())))
        Assert.Empty(Records())
    End Sub

    <Fact>
    Public Sub AStepOfZeroSendsNoFrameAndShowsTheError()
        UseConfig("STEPNET", 0)
        Start()
        Assert.NotEqual("", ShownErrors(Sub() Radio.TuneFreq(10150)))
        Assert.Empty(Records())
    End Sub

    Private Sub Start()
        Assert.True(Radio.InitializeRadio())
        Clear()
    End Sub

    Private Sub Clear()
        File.WriteAllText(LogPath, "")
    End Sub

    Private Function Setting(ByVal name As String) As Integer
        Return CInt(Config.SelectSingleNode("//" & name).InnerText)
    End Function

    ''' <summary>Writes the config with the node name set to value, or without it for Nothing.</summary>
    Private Sub UseConfig(ByVal name As String, ByVal value As Object)
        Dim node As XmlNode = Config.SelectSingleNode("//" & name)
        If value Is Nothing Then node.ParentNode.RemoveChild(node) Else node.InnerText = value
        Config.Save(Path.Combine(Folder, "config.xml"))
    End Sub

    Private Function ShownErrors(ByVal action As Action) As String
        Dim shown As New StringWriter
        Dim standardError As TextWriter = Console.Error
        Console.SetError(shown)
        Try
            action()
        Finally
            Console.SetError(standardError)
        End Try
        Return shown.ToString()
    End Function

    ''' <summary>
    ''' What the stand-ins recorded since the last Clear; each run of port writes that clocks out a
    ''' frame stands as one "frame" line with its bits, bit 23 first.
    ''' </summary>
    Private Function Records() As List(Of String)
        Dim lines() As String = File.ReadAllLines(LogPath)
        Dim result As New List(Of String)
        Dim i As Integer = 0
        Do While i < lines.Length
            Dim frame As Integer = Decode(lines.Skip(i).Take(50).ToArray())
            If frame >= 0 Then
                result.Add(FrameRecord(frame))
                i += 50
            Else
                result.Add(lines(i))
                i += 1
            End If
        Loop
        Return result
    End Function

    ''' <summary>The frame that the 50 writes clock out, or -1 where they clock out none.</summary>
    Private Function Decode(ByVal writes() As String) As Integer
        If writes.Length < 50 Then Return -1
        Dim frame As Integer = 0
        For bit As Integer = 0 To 23
            Dim value As Integer
            Integer.TryParse(writes(1 + 2 * bit).Split(" "c).Last(), value)
            frame = frame Or (((value >> Setting("LPTDATA")) And 1) << bit)
        Next
        Return If(writes.SequenceEqual(Clock(frame)), frame, -1)
    End Function

    ''' <summary>
    ''' The writes to port LPT that clock frame out: all lines low; for each bit, CE high with the
    ''' bit on DATA while CL goes high, then low; all lines low.
    ''' </summary>
    Private Function Clock(ByVal frame As Integer) As List(Of String)
        Dim port As String = "Out32 " & Setting("LPT") & " "
        Dim writes As New List(Of String) From {port & 0}
        For bit As Integer = 0 To 23
            Dim lines As Integer = (1 << Setting("LPTCE")) Or (((frame >> bit) And 1) << Setting("LPTDATA"))
            writes.Add(port & (lines Or (1 << Setting("LPTCL"))))
            writes.Add(port & lines)
        Next
        writes.Add(port & 0)
        Return writes
    End Function

    Private Function FrameRecord(ByVal frame As Integer) As String
        Return "frame " & Convert.ToString(frame, 2).PadLeft(24, "0"c)
    End Function

    ''' <summary>Bits 0..13 the divider (ADJUST + kHz) / STEPNET, bit 18, the R bits at 20..22, bit 23.</summary>
    Private Function TuneFrame(ByVal kHz As Integer, Optional ByVal rBits As Integer = ShippedRBits) As String
        Return FrameRecord(Divider(kHz) Or 1 << 18 Or rBits << 20 Or 1 << 23)
    End Function

    ''' <summary>The divider of 87000 kHz, bit 17, the R bits at 20..22, bit 23.</summary>
    Private Function OffFrame() As String
        Return FrameRecord(Divider(87000) Or 1 << 17 Or ShippedRBits << 20 Or 1 << 23)
    End Function

    Private Function Divider(ByVal kHz As Integer) As Integer
        Return CInt((Setting("ADJUST") + kHz) / Setting("STEPNET")) And &H3FFF
    End Function

    ''' <summary>
    ''' The mixer stand-in's record of the MIXER channel set to percent of its range: it gives
    ''' VOL_CONTROL k the control ID 2k+1 and the range 0 to 65535.
    ''' </summary>
    Private Function MixerSet(ByVal percent As Integer) As String
        Dim channel As Integer = Setting("MIXER")
        Return "mixerSetControlDetails " & (2 * channel + 1) & " " & CInt(percent / 100 * 65535)
    End Function

    ' Mono splits devcon's argument string as a shell would, dropping the backslash of USB\Vid_16c0*.
    Private Function Devcon(ByVal action As String) As String
        Return "devcon " & action & " USBVid_16c0*"
    End Function

End Class
