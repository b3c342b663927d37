/* Stand-in for dxmidi.dll (MIDI output through DirectMusic, a 32-bit Windows DLL): lists two
   output devices and prints every message it is sent instead of playing it. It answers
   useStandardGMSet as a GS synthesizer such as Microsoft Synthesizer does (0: the GS variation
   banks and drum kits are there). Mono maps the DLL's decorated names to these with dllentry. */
#include <string.h>
#include "midilog.h"

#define RECORD_SIZE 216
#define DEVICES 2

static const char *names[DEVICES] = { "Microsoft Synthesizer", "Stand-in MIDI Port 2" };
static int active = -1;

static void guid_of(int i, unsigned char *guid)
{
    for (int b = 0; b < 16; b++)
        guid[b] = (unsigned char)(0x10 * (i + 1) + b);
}

void Init(void) { active = -1; }

void Free(void) { active = -1; }

/* Fills one 216-byte record a device: a 16-byte GUID, then the name as UTF-16, zero-ended. */
int GetDeviceInfo(unsigned char *buffer)
{
    for (int i = 0; i < DEVICES; i++) {
        unsigned char *rec = buffer + i * RECORD_SIZE;
        memset(rec, 0, RECORD_SIZE);
        guid_of(i, rec);
        for (size_t c = 0; c < strlen(names[i]); c++)
            rec[16 + c * 2] = (unsigned char)names[i][c];
    }
    return DEVICES;
}

int ActivateDevice(const unsigned char *guid)
{
    unsigned char known[16];
    for (int i = 0; i < DEVICES; i++) {
        guid_of(i, known);
        if (memcmp(known, guid, 16) == 0) {
            active = i;
            midi_print("[dxmidi %ld ms] activated %s\n", midilog_ms(), names[i]);
            return 1;
        }
    }
    return 0;
}

static const char *device(void) { return active < 0 ? "(no device)" : names[active]; }

void msgNoteOn(int channel, int note, int velocity)
{
    midilog("dxmidi", device(), 0x90 | (channel & 0x0F), note, velocity);
}

void msgSetPatch(int channel, int instrument, int bankMSB, int bankLSB)
{
    midi_print("[dxmidi %ld ms] %s: program ch %d program %d bank %d/%d\n", midilog_ms(), device(), channel, instrument, bankMSB, bankLSB);
}

void msgChannelCustom(int channel, int status, int byte1, int byte2)
{
    midilog("dxmidi", device(), (status & 0xF0) | (channel & 0x0F), byte1, byte2);
}

int useStandardGMSet(void) { return 0; }
