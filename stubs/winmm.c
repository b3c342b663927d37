/* Stand-in for winmm.dll's midiOut functions (compatibility mode): two output devices and the
   mapper (device -1); prints every short message it is sent instead of playing it. Handles are
   pointer-sized, as HMIDIOUT is. */
#include <stdint.h>
#include <string.h>
#include "midilog.h"

#define DEVICES 2
#define HANDLE_BASE 100

static const char *names[DEVICES + 1] = { "Microsoft MIDI Mapper", "Microsoft GS Wavetable Synth", "Stand-in MIDI Port 2" };
static int opened = -2;

static int valid(int id) { return id >= -1 && id < DEVICES; }

int midiOutGetNumDevs(void) { return DEVICES; }

/* MIDIOUTCAPSA: wMid, wPid, vDriverVersion, then the name (32 chars) from byte 8. */
int midiOutGetDevCapsA(int id, unsigned char *caps, int size)
{
    if (!valid(id)) return 2; /* MMSYSERR_BADDEVICEID */
    memset(caps, 0, size);
    if (size > 8) strncpy((char *)caps + 8, names[id + 1], size - 9 < 31 ? size - 9 : 31);
    return 0;
}

int midiOutOpen(intptr_t *handle, int id, int callback, int instance, int flags)
{
    if (!valid(id)) return 2;
    opened = id;
    *handle = HANDLE_BASE + id;
    midi_print("[winmm %ld ms] opened %s\n", midilog_ms(), names[id + 1]);
    return 0;
}

int midiOutShortMsg(intptr_t handle, int message)
{
    if (handle - HANDLE_BASE != opened) return 5; /* MMSYSERR_INVALHANDLE */
    midilog("winmm", names[opened + 1], message & 0xFF, (message >> 8) & 0xFF, (message >> 16) & 0xFF);
    return 0;
}

int midiOutClose(intptr_t handle)
{
    if (handle - HANDLE_BASE != opened) return 5;
    opened = -2;
    return 0;
}
