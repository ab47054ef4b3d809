/* Stand-in for winmm.dll's mixer: one mixer device with the speakers destination and seven source
   lines, each with a volume control and a mute control of its own ID and range. It records opens,
   closes and each value set as "mixerSetControlDetails control value". */
#include <string.h>
#include "record.h"

#define MMSYSERR_BADDEVICEID 2
#define MMSYSERR_INVALHANDLE 5
#define MMSYSERR_INVALFLAG 10
#define MIXERR_INVALLINE 1024
#define MIXERR_INVALCONTROL 1025
#define CONTROLTYPE_VOLUME 0x50030001
#define CONTROLTYPE_MUTE 0x20010002
#define HANDLE 0x6D78

/* The leading fields of the caller's MIXERLINE, MIXERLINECONTROLS and MIXERCONTROLDETAILS. */
typedef struct { int cbStruct, dwDestination, dwSource, dwLineID, fdwLine, dwUser, dwComponentType; } MIXERLINE;
typedef struct { int cbStruct, dwLineID, dwControl, cControls, cbmxctrl; void *pamxctrl; } MIXERLINECONTROLS;
typedef struct { int cbStruct, dwControlID, cChannels, item, cbDetails; int *paDetails; } MIXERCONTROLDETAILS;
typedef struct {
    int cbStruct, dwControlID, dwControlType, fdwControl, cMultipleItems;
    char szShortName[16], szName[64];
    int lMinimum, lMaximum, reserved[11];
} MIXERCONTROL;

/* Speakers, then the line, microphone, synthesizer, CD, wave, telephone and undefined sources,
   in the plug-in's VOL_CONTROL order. Line i has volume control 2i+1, ranging 0 to 65535, and mute
   control 2i+2, ranging 0 to 1. */
static const int componentTypes[] = { 4, 0x1002, 0x1003, 0x1004, 0x1005, 0x1008, 0x1006, 0x1000 };
#define LINES 8
static int opened;

int mixerGetNumDevs(void)
{
    return 1;
}

int mixerOpen(int *handle, int device, int callback, int instance, int flags)
{
    if (device != 0)
        return MMSYSERR_BADDEVICEID;
    opened = 1;
    *handle = HANDLE;
    record("mixerOpen %d", device);
    return 0;
}

int mixerClose(int handle)
{
    if (!opened || handle != HANDLE)
        return MMSYSERR_INVALHANDLE;
    opened = 0;
    record("mixerClose");
    return 0;
}

int mixerGetLineInfoA(int handle, MIXERLINE *line, int flags)
{
    int i;
    if (!opened || handle != HANDLE)
        return MMSYSERR_INVALHANDLE;
    if (flags != 3) /* MIXER_GETLINEINFOF_COMPONENTTYPE */
        return MMSYSERR_INVALFLAG;
    for (i = 0; i < LINES; i++)
        if (componentTypes[i] == line->dwComponentType) {
            line->dwLineID = i;
            return 0;
        }
    return MIXERR_INVALLINE;
}

int mixerGetLineControlsA(int handle, MIXERLINECONTROLS *controls, int flags)
{
    MIXERCONTROL *control = controls->pamxctrl;
    int line = controls->dwLineID, mute = controls->dwControl == CONTROLTYPE_MUTE;
    if (!opened || handle != HANDLE)
        return MMSYSERR_INVALHANDLE;
    if (flags != 2) /* MIXER_GETLINECONTROLSF_ONEBYTYPE */
        return MMSYSERR_INVALFLAG;
    if (line < 0 || line >= LINES)
        return MIXERR_INVALLINE;
    if (!mute && controls->dwControl != CONTROLTYPE_VOLUME)
        return MIXERR_INVALCONTROL;
    memset(control, 0, sizeof *control);
    control->cbStruct = sizeof *control;
    control->dwControlID = 2 * line + 1 + mute;
    control->dwControlType = controls->dwControl;
    control->lMaximum = mute ? 1 : 65535;
    return 0;
}

int mixerSetControlDetails(int handle, MIXERCONTROLDETAILS *details, int flags)
{
    int id = details->dwControlID;
    if (!opened || handle != HANDLE)
        return MMSYSERR_INVALHANDLE;
    if (flags != 0) /* MIXER_SETCONTROLDETAILSF_VALUE */
        return MMSYSERR_INVALFLAG;
    if (id < 1 || id > 2 * LINES)
        return MIXERR_INVALCONTROL;
    record("mixerSetControlDetails %d %d", id, *details->paDetails);
    return 0;
}
