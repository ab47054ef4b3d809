' Controls the volume and mute settings of a Windows sound mixer through the winmm mixer API.
' OpenMixer opens one device, stores its handle in hMixerHandle and looks up one volume and one
' mute control for each of eight line types, caching each description in uMixerControls. The
' Volume and Mute properties then read or write a cached control by slot, converting between a
' 0–100 percentage and the control's own range through GetControlValue and SetControlValue.
' OpenMixer must run first; CloseMixer releases the handle and resets it to 0, which the other
' members treat as "no mixer open".
Imports System.Runtime.InteropServices

Module mMixer

    ''' <summary>
    ''' Receives a device's capabilities from mixerGetDevCaps; EnumSndDevices reads only szPname
    ''' from it.
    ''' </summary>
    Public Structure MIXERCAPS
        <FieldOffset(0)> _
            Dim wMid As Short

        <FieldOffset(2)> _
            Dim wPid As Short

        <FieldOffset(4)> _
            Dim vDriverVersion As Integer

        <FieldOffset(8), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAXPNAMELEN)> _
            Dim szPname As String

        <FieldOffset(40)> _
            Dim fdwSupport As Integer

        <FieldOffset(44)> _
            Dim cDestinations As Integer
    End Structure

    ''' <summary>
    ''' Describes one mixer control as returned by mixerGetLineControls. dwControlID addresses the
    ''' control in later get and set calls, and lMinimum and lMaximum give the range used for
    ''' percentage scaling. The declared layout ends at 108 + 11 × 4 = 152 bytes, the buffer size
    ''' GetMixerControl allocates for one control.
    ''' </summary>
    Public Structure MIXERCONTROL
        <FieldOffset(0)> _
            Dim cbStruct As Integer

        <FieldOffset(4)> _
            Dim dwControlID As Integer

        <FieldOffset(8)> _
            Dim dwControlType As Integer

        <FieldOffset(12)> _
            Dim fdwControl As Integer

        <FieldOffset(16)> _
            Dim cMultipleItems As Integer

        <FieldOffset(20), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MIXER_SHORT_NAME_CHARS)> _
            Dim szShortName As String

        <FieldOffset(36), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MIXER_LONG_NAME_CHARS)> _
            Dim szName As String

        <FieldOffset(100)> _
            Dim lMinimum As Integer

        <FieldOffset(104)> _
            Dim lMaximum As Integer

        <FieldOffset(108), MarshalAs(UnmanagedType.ByValArray, SizeConst:=11, ArraySubType:=UnmanagedType.AsAny)> _
            Dim reserved() As Integer
    End Structure

    ''' <summary>
    ''' Request block for mixerGetControlDetails and mixerSetControlDetails; paDetails points to an
    ''' unmanaged buffer of cbDetails bytes holding the value.
    ''' </summary>
    Private Structure MIXERCONTROLDETAILS
        Dim cbStruct As Integer
        Dim dwControlID As Integer
        Dim cChannels As Integer
        Dim item As Integer
        Dim cbDetails As Integer
        Dim paDetails As IntPtr
    End Structure

    ''' <summary>
    ''' Holds the single 4-byte value exchanged with a control.
    ''' </summary>
    Private Structure MIXERCONTROLDETAILS_UNSIGNED
        <FieldOffset(0)> _
            Dim dwValue As Integer
    End Structure

    ''' <summary>
    ''' Filled by mixerGetLineInfoA when a line is looked up by component type; GetMixerControl uses
    ''' only the dwLineID that comes back.
    ''' </summary>
    Private Structure MIXERLINE
        <FieldOffset(0)> _
            Dim cbStruct As Integer

        <FieldOffset(4)> _
            Dim dwDestination As Integer

        <FieldOffset(8)> _
            Dim dwSource As Integer

        <FieldOffset(12)> _
            Dim dwLineID As Integer

        <FieldOffset(16)> _
            Dim fdwLine As Integer

        <FieldOffset(20)> _
            Dim dwUser As Integer

        <FieldOffset(24)> _
            Dim dwComponentType As Integer

        <FieldOffset(28)> _
            Dim cChannels As Integer

        <FieldOffset(32)> _
            Dim cConnections As Integer

        <FieldOffset(36)> _
            Dim cControls As Integer

        <FieldOffset(40), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MIXER_SHORT_NAME_CHARS)> _
            Dim szShortName As String

        <FieldOffset(56), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MIXER_LONG_NAME_CHARS)> _
            Dim szName As String

        <FieldOffset(120)> _
            Dim dwType As Integer

        <FieldOffset(124)> _
            Dim dwDeviceID As Integer

        <FieldOffset(128)> _
            Dim wMid As Integer

        <FieldOffset(132)> _
            Dim wPid As Integer

        <FieldOffset(136)> _
            Dim vDriverVersion As Integer

        <FieldOffset(168), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAXPNAMELEN)> _
            Dim szPname As String
    End Structure

    ''' <summary>
    ''' Request block for mixerGetLineControls; pamxctrl points to a buffer of cbmxctrl bytes that
    ''' receives the control description.
    ''' </summary>
    Private Structure MIXERLINECONTROLS
        Dim cbStruct As Integer
        Dim dwLineID As Integer
        Dim dwControl As Integer
        Dim cControls As Integer
        Dim cbmxctrl As Integer
        Dim pamxctrl As IntPtr
    End Structure

    Private Const MIXER_SETCONTROLDETAILSF_VALUE As Integer = &H0&
    Private Const MIXER_GETCONTROLDETAILSF_VALUE As Integer = &H0&
    Private Const MIXERLINE_COMPONENTTYPE_DST_SPEAKERS As Integer = 4
    Private Const MIXERLINE_COMPONENTTYPE_SRC_UNDEFINED As Integer = &H1000&
    Private Const MIXERLINE_COMPONENTTYPE_SRC_LINE As Integer = &H1002&
    Private Const MIXERLINE_COMPONENTTYPE_SRC_MICROPHONE As Integer = &H1003&
    Private Const MIXERLINE_COMPONENTTYPE_SRC_SYNTHESIZER As Integer = &H1004&
    Private Const MIXERLINE_COMPONENTTYPE_SRC_COMPACTDISC As Integer = &H1005&
    Private Const MIXERLINE_COMPONENTTYPE_SRC_TELEPHONE As Integer = &H1006&
    Private Const MIXERLINE_COMPONENTTYPE_SRC_WAVEOUT As Integer = &H1008&
    Private Const MIXER_GETLINEINFOF_COMPONENTTYPE As Integer = &H3&
    Private Const MIXERCONTROL_CONTROLTYPE_VOLUME As Integer = &H50030001
    Private Const MIXERCONTROL_CONTROLTYPE_MUTE As Integer = &H20010002
    Private Const MIXER_GETLINECONTROLSF_ONEBYTYPE As Integer = &H2&
    Private Const MMSYSERR_NOERROR As Integer = 0
    Private Const MAXPNAMELEN As Integer = 32
    Private Const MIXER_LONG_NAME_CHARS As Integer = 64
    Private Const MIXER_SHORT_NAME_CHARS As Integer = 16
    ''' <summary>
    ''' Makes GlobalAlloc zero the buffer, so GetControlValue's buffer starts at 0 before the driver
    ''' writes into it.
    ''' </summary>
    Private Const GMEM_ZEROINIT As Integer = &H40&

    Private Declare Function mixerGetNumDevs Lib "winmm.dll" Alias "mixerGetNumDevs" () As Integer
    Private Declare Function mixerGetDevCaps Lib "winmm.dll" Alias "mixerGetDevCapsA" (ByVal uMxId As Integer, ByRef pmxcaps As MIXERCAPS, ByVal cbmxcaps As Integer) As Integer
    Private Declare Function mixerOpen Lib "winmm.dll" (ByRef phmx As Integer, ByVal uMxId As Integer, ByVal dwCallback As Integer, ByVal dwInstance As Integer, ByVal fdwOpen As Integer) As Integer
    Private Declare Function mixerClose Lib "winmm.dll" (ByVal hmx As Integer) As Integer
    Private Declare Function mixerGetLineInfoA Lib "winmm.dll" (ByVal hmxobj As Integer, ByRef pmxl As MIXERLINE, ByVal fdwInfo As Integer) As Integer
    Private Declare Function mixerGetLineControls Lib "winmm.dll" Alias "mixerGetLineControlsA" (ByVal hmxobj As Integer, ByRef pmxlc As MIXERLINECONTROLS, ByVal fdwControls As Integer) As Integer
    Private Declare Function mixerGetControlDetails Lib "winmm.dll" Alias "mixerGetControlDetailsA" (ByVal hmxobj As Integer, ByRef pmxcd As MIXERCONTROLDETAILS, ByVal fdwDetails As Integer) As Integer
    Private Declare Function mixerSetControlDetails Lib "winmm.dll" (ByVal hmxobj As Integer, ByRef pmxcd As MIXERCONTROLDETAILS, ByVal fdwDetails As Integer) As Integer

    Private Declare Sub CopyStructFromPtr Lib "kernel32" Alias "RtlMoveMemory" (ByRef [struct] As Object, ByVal ptr As Integer, ByVal cb As Integer)
    Private Declare Sub CopyPtrFromStruct Lib "kernel32" Alias "RtlMoveMemory" (ByVal ptr As Integer, ByRef [struct] As Object, ByVal cb As Integer)
    Private Declare Function GlobalAlloc Lib "kernel32" (ByVal wFlags As Integer, ByVal dwBytes As Integer) As Integer
    Private Declare Function GlobalLock Lib "kernel32" (ByVal hMem As Integer) As Integer
    Private Declare Function GlobalFree Lib "kernel32" (ByVal hMem As Integer) As Integer

    ''' <summary>
    ''' Sixteen slots: VOL_CONTROL indexes 0–7 and MUTE_CONTROL indexes 8–15, so the two enums
    ''' together cover every slot once.
    ''' </summary>
    Public uMixerControls(15) As MIXERCONTROL
    ''' <summary>
    ''' Shared by every member; 0 means no mixer is open.
    ''' </summary>
    Private hMixerHandle As Integer

    ''' <summary>
    ''' Returns False without opening anything when MixerNumber is out of range or mixerOpen fails.
    ''' Whether each control lookup succeeds is not checked; a slot whose lookup fails keeps the
    ''' limits it already had, zero unless an earlier open filled it.
    ''' </summary>
    Public Function OpenMixer(ByVal MixerNumber As Integer) As Boolean

        ' Valid numbers run from 0 to the device count minus one; with 2 devices only 0 and 1
        ' pass.
        If MixerNumber < 0 Or MixerNumber > mixerGetNumDevs - 1 Then Exit Function

        If mixerOpen(hMixerHandle, MixerNumber, 0, 0, 0) <> MMSYSERR_NOERROR Then Exit Function

        GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_DST_SPEAKERS, MIXERCONTROL_CONTROLTYPE_VOLUME, uMixerControls(VOL_CONTROL.SPEAKER))
        GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_SRC_LINE, MIXERCONTROL_CONTROLTYPE_VOLUME, uMixerControls(VOL_CONTROL.LINEIN))
        GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_SRC_MICROPHONE, MIXERCONTROL_CONTROLTYPE_VOLUME, uMixerControls(VOL_CONTROL.MICROPHONE))
        GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_SRC_SYNTHESIZER, MIXERCONTROL_CONTROLTYPE_VOLUME, uMixerControls(VOL_CONTROL.SYNTHESIZER))
        GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_SRC_COMPACTDISC, MIXERCONTROL_CONTROLTYPE_VOLUME, uMixerControls(VOL_CONTROL.COMPACTDISC))
        GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_SRC_WAVEOUT, MIXERCONTROL_CONTROLTYPE_VOLUME, uMixerControls(VOL_CONTROL.WAVEOUT))
        GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_SRC_TELEPHONE, MIXERCONTROL_CONTROLTYPE_VOLUME, uMixerControls(VOL_CONTROL.TELEPHONE))
        GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_SRC_UNDEFINED, MIXERCONTROL_CONTROLTYPE_VOLUME, uMixerControls(VOL_CONTROL.UNDEFINED))

        GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_DST_SPEAKERS, MIXERCONTROL_CONTROLTYPE_MUTE, uMixerControls(MUTE_CONTROL.SPEAKER_MUTE))
        GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_SRC_LINE, MIXERCONTROL_CONTROLTYPE_MUTE, uMixerControls(MUTE_CONTROL.LINEIN_MUTE))
        GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_SRC_MICROPHONE, MIXERCONTROL_CONTROLTYPE_MUTE, uMixerControls(MUTE_CONTROL.MICROPHONE_MUTE))
        GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_SRC_SYNTHESIZER, MIXERCONTROL_CONTROLTYPE_MUTE, uMixerControls(MUTE_CONTROL.SYNTHESIZER_MUTE))
        GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_SRC_COMPACTDISC, MIXERCONTROL_CONTROLTYPE_MUTE, uMixerControls(MUTE_CONTROL.COMPACTDISC_MUTE))
        GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_SRC_WAVEOUT, MIXERCONTROL_CONTROLTYPE_MUTE, uMixerControls(MUTE_CONTROL.WAVEOUT_MUTE))
        GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_SRC_TELEPHONE, MIXERCONTROL_CONTROLTYPE_MUTE, uMixerControls(MUTE_CONTROL.TELEPHONE_MUTE))
        GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_SRC_UNDEFINED, MIXERCONTROL_CONTROLTYPE_MUTE, uMixerControls(MUTE_CONTROL.UNDEFINED_MUTE))

        ' Success depends only on having a handle, not on how many controls were found.
        OpenMixer = (hMixerHandle <> 0)
    End Function

    ''' <summary>
    ''' Returns whether mixerClose succeeded, but the handle is reset to 0 either way, so
    ''' IsMixerOpened reports False afterwards.
    ''' </summary>
    Public Function CloseMixer() As Boolean
        CloseMixer = (mixerClose(hMixerHandle) = MMSYSERR_NOERROR)
        hMixerHandle = 0
    End Function

    Public ReadOnly Property IsMixerOpened() As Boolean
        Get
            IsMixerOpened = (hMixerHandle <> 0)
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing while no mixer is open, since the getter exits before assigning.
    ''' </summary>
    Public ReadOnly Property MixerVolName(ByVal Control As VOL_CONTROL) As String
        Get
            If hMixerHandle = 0 Then Exit Property
            MixerVolName = uMixerControls(Control).szName
        End Get
    End Property

    Public ReadOnly Property MixerMuteName(ByVal Control As MUTE_CONTROL) As String
        Get
            ' MUTE_CONTROL values convert straight to slot numbers 8–15, so the shared lookup
            ' reads the mute control's own name.
            MixerMuteName = MixerVolName(Control)
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes go through the cached control in the slot; with no mixer open the getter
    ''' returns 0 through GetControlValue's guard.
    ''' </summary>
    Public Property Volume(ByVal Control As VOL_CONTROL) As Integer

        Get
            Volume = GetControlValue(hMixerHandle, uMixerControls(Control))
        End Get

        Set(ByVal Value As Integer)
            SetControlValue(hMixerHandle, uMixerControls(Control), Value)
        End Set
    End Property

    Public Property Mute(ByVal Control As MUTE_CONTROL) As Boolean

        Get
            Mute = (GetControlValue(hMixerHandle, uMixerControls(Control)) <> 0)
        End Get

        Set(ByVal Value As Boolean)
            ' CInt(True) is -1, so True gives 100 percent, the control's maximum; False stays 0.
            SetControlValue(hMixerHandle, uMixerControls(Control), System.Math.Abs(CInt(Value)) * 100)
        End Set
    End Property

    ''' <summary>
    ''' Returns the highest device index, or -1 when there are none; 3 devices give 2 and a
    ''' three-element array of names. With no devices strDevices is not redimensioned and the loop
    ''' does not run.
    ''' </summary>
    Public Function EnumSndDevices(ByRef strDevices() As String) As Short

        Dim I As Short
        Dim uMixCaps As MIXERCAPS

        EnumSndDevices = CShort(mixerGetNumDevs()) - 1
        If EnumSndDevices <> -1 Then ReDim strDevices(EnumSndDevices)

        For I = 0 To EnumSndDevices
            mixerGetDevCaps(I, uMixCaps, 52)
            strDevices(I) = uMixCaps.szPname
        Next

    End Function

    ''' <summary>
    ''' Finds the line of the given component type, then asks for its one control of the given type
    ''' and copies that control into mxc. Returns True only when both API calls succeed.
    ''' </summary>
    Private Function GetMixerControl(ByVal hmixer As Integer, ByVal componentType As Integer, ByVal ctrlType As Integer, ByRef mxc As MIXERCONTROL) As Boolean

        Dim rc As Integer
        Dim mxlc As MIXERLINECONTROLS
        Dim mxl As MIXERLINE
        Dim cb As Integer

        mxlc = New MIXERLINECONTROLS()
        mxl = New MIXERLINE()

        ' getting the component first
        mxl.cbStruct = Marshal.SizeOf(mxl)
        ' With MIXER_GETLINEINFOF_COMPONENTTYPE the driver selects the line by this field and
        ' fills in its dwLineID.
        mxl.dwComponentType = componentType
        rc = mixerGetLineInfoA(hmixer, mxl, MIXER_GETLINEINFOF_COMPONENTTYPE)
        If MMSYSERR_NOERROR = rc Then

            ' prepare receive data structure
            cb = 152

            'allocate some memory to fit the struct and get its pointer
            mxlc.pamxctrl = Marshal.AllocCoTaskMem(cb)

            'initialize the data structures (just setting the size and IDs)
            mxlc.cbStruct = Marshal.SizeOf(mxlc)
            ' Links the control query to the line just found, so the control belongs to that line.
            mxlc.dwLineID = mxl.dwLineID
            ' With MIXER_GETLINECONTROLSF_ONEBYTYPE, dwControl carries the control type to match,
            ' and exactly one control is requested.
            mxlc.dwControl = ctrlType
            mxlc.cControls = 1
            mxlc.cbmxctrl = cb
            mxc.cbStruct = cb

            'here we actually get the interface data
            rc = mixerGetLineControls(hmixer, mxlc, MIXER_GETLINECONTROLSF_ONEBYTYPE)
            If MMSYSERR_NOERROR = rc Then
                'if everything's ok, return true with the data
                GetMixerControl = True
                ' Copies the description out of the unmanaged buffer before it is freed below.
                mxc = Marshal.PtrToStructure(mxlc.pamxctrl, GetType(MIXERCONTROL))
            Else
                ' initialization possibly failed
                GetMixerControl = False
            End If
        End If

        ' Runs on both paths; when the line lookup fails, pamxctrl was never allocated and is
        ' still a zero pointer.
        Marshal.FreeCoTaskMem(mxlc.pamxctrl)

    End Function

    ''' <summary>
    ''' Writes the percentage as a single value covering every channel, through a short-lived
    ''' unmanaged buffer, and returns whether mixerSetControlDetails succeeded.
    ''' </summary>
    Private Function SetControlValue(ByVal hmixer As Integer, ByVal mxc As MIXERCONTROL, ByVal volume As Integer) As Boolean
        Dim mxcd As MIXERCONTROLDETAILS
        mxcd = New MIXERCONTROLDETAILS()
        Dim rc As Integer
        Dim vol As MIXERCONTROLDETAILS_UNSIGNED
        vol = New MIXERCONTROLDETAILS_UNSIGNED()

        mxcd.item = 0 ' 0 = Master volume
        mxcd.dwControlID = mxc.dwControlID
        mxcd.cbStruct = Marshal.SizeOf(mxcd)
        mxcd.cbDetails = Marshal.SizeOf(vol)
        ' One channel means one value for all channels. The next line scales the percentage by
        ' the control's lMaximum: 50 of 65535 gives 32767.5, rounded to 32768.
        mxcd.cChannels = 1

        ' set the volume
        vol.dwValue = volume / 100 * mxc.lMaximum
        ' The API takes the value by pointer, so it is copied into unmanaged memory first.
        mxcd.paDetails = Marshal.AllocCoTaskMem(Marshal.SizeOf(GetType(MIXERCONTROLDETAILS_UNSIGNED)))
        Marshal.StructureToPtr(vol, mxcd.paDetails, False)
        rc = mixerSetControlDetails(hmixer, mxcd, MIXER_SETCONTROLDETAILSF_VALUE)
        ' Freed as soon as the call returns; the buffer is not used again.
        Marshal.FreeCoTaskMem(mxcd.paDetails)
        If MMSYSERR_NOERROR = rc Then
            SetControlValue = True
        Else
            SetControlValue = False
        End If

    End Function

    ''' <summary>
    ''' Returns the control's current value as a percentage, or 0 when no mixer is open or the slot
    ''' holds no control.
    ''' </summary>
    Private Function GetControlValue(ByVal hMixer As Integer, ByRef mxc As MIXERCONTROL) As Integer
        Dim mxcd As MIXERCONTROLDETAILS
        Dim vol As MIXERCONTROLDETAILS_UNSIGNED
        vol = New MIXERCONTROLDETAILS_UNSIGNED()
        Dim nvol As Integer
        Dim pmem As Integer

        ' A slot that was never filled has both limits at 0, and this guard keeps the division
        ' below from dividing by zero.
        If hMixerHandle = 0 Or mxc.lMaximum = mxc.lMinimum Then Exit Function

        mxcd.item = mxc.cMultipleItems
        mxcd.dwControlID = mxc.dwControlID
        mxcd.cbStruct = Marshal.SizeOf(mxcd)
        mxcd.cbDetails = 4

        ' Four zeroed bytes hold the value, and GlobalLock turns the handle into the address
        ' passed in paDetails.
        pmem = GlobalAlloc(GMEM_ZEROINIT, 4)
        mxcd.paDetails = GlobalLock(pmem)
        mxcd.cChannels = 1

        ' The return code is not checked; if the call writes nothing, the zeroed buffer reads back
        ' as 0.
        mixerGetControlDetails(hMixer, mxcd, MIXER_GETCONTROLDETAILSF_VALUE)

        vol = Marshal.PtrToStructure(mxcd.paDetails, GetType(MIXERCONTROLDETAILS_UNSIGNED))
        ' Scales the raw value by the control's range: 32768 over a range of 0 to 65535 gives
        ' 50.0008, stored as 50.
        nvol = Math.Abs(vol.dwValue * 100 / (mxc.lMaximum - mxc.lMinimum))
        GetControlValue = nvol

        ' Released here because nothing else holds the buffer once the value has been copied out.
        GlobalFree(pmem)
    End Function

    ''' <summary>
    ''' Slot numbers in uMixerControls for the mute controls, following the eight volume slots.
    ''' </summary>
    Public Enum MUTE_CONTROL
        SPEAKER_MUTE = 8
        LINEIN_MUTE = 9
        MICROPHONE_MUTE = 10
        SYNTHESIZER_MUTE = 11
        COMPACTDISC_MUTE = 12
        WAVEOUT_MUTE = 13
        TELEPHONE_MUTE = 14
        UNDEFINED_MUTE = 15
    End Enum

    ''' <summary>
    ''' Slot numbers in uMixerControls for the volume controls; OpenMixer fills each from the
    ''' matching component type.
    ''' </summary>
    Public Enum VOL_CONTROL
        UNDEFINED = 7
        TELEPHONE = 6
        WAVEOUT = 5
        COMPACTDISC = 4
        SYNTHESIZER = 3
        MICROPHONE = 2
        LINEIN = 1
        SPEAKER = 0
    End Enum

End Module
