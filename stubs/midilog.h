/* Shared by the MIDI stand-ins (dxmidi.c, winmm.c): prints one decoded MIDI message a line,
   with the milliseconds since the library loaded and the active device, to standard output or,
   when MIDI_STUB_LOG names a file, appended to that file. */
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <time.h>

static struct timespec midilog_start;

__attribute__((constructor)) static void midilog_init(void)
{
    clock_gettime(CLOCK_MONOTONIC, &midilog_start);
}

static long midilog_ms(void)
{
    struct timespec now;
    clock_gettime(CLOCK_MONOTONIC, &now);
    return (now.tv_sec - midilog_start.tv_sec) * 1000 + (now.tv_nsec - midilog_start.tv_nsec) / 1000000;
}

static void midi_print(const char *fmt, ...)
{
    static FILE *log;
    va_list args;
    if (!log) {
        const char *path = getenv("MIDI_STUB_LOG");
        log = path && *path ? fopen(path, "a") : NULL;
        if (!log) log = stdout;
    }
    va_start(args, fmt);
    vfprintf(log, fmt, args);
    va_end(args);
    fflush(log);
}

/* status: the full status byte (type and channel). */
static void midilog(const char *lib, const char *device, int status, int data1, int data2)
{
    int ch = status & 0x0F;
    long ms = midilog_ms();
    switch (status & 0xF0) {
    case 0x90:
        if (data2 > 0) {
            midi_print("[%s %ld ms] %s: note-on ch %d note %d vel %d\n", lib, ms, device, ch, data1, data2);
            break;
        }
        /* velocity 0 is a note-off */
    case 0x80:
        midi_print("[%s %ld ms] %s: note-off ch %d note %d vel %d\n", lib, ms, device, ch, data1, data2);
        break;
    case 0xB0:
        midi_print("[%s %ld ms] %s: controller ch %d num %d value %d\n", lib, ms, device, ch, data1, data2);
        break;
    case 0xC0:
        midi_print("[%s %ld ms] %s: program ch %d program %d\n", lib, ms, device, ch, data1);
        break;
    default:
        midi_print("[%s %ld ms] %s: message %02X %d %d\n", lib, ms, device, status, data1, data2);
    }
}
