/* Stand-in for Windows' gm.dls (the General MIDI DLS collection): writes a small DLS Level 1 file
   with generated samples: one melodic instrument for each General MIDI program on bank 0 (three
   looped waveforms shared among them) and a drum kit (a kick and a noise burst).
   Usage: make_gm_dls OUTPUT */
#include <math.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define RATE 44100
#define PERIOD 100            /* 441 Hz: A4 (note 69) 4 cents sharp, corrected by the fine tune */
#define MELODIC_LEN 2000
#define DRUM_LEN 11025
#define WAVES 5               /* 0-2 melodic, 3 kick, 4 noise */

static unsigned char *out;
static size_t len, cap;

static void put(const void *p, size_t n)
{
    if (len + n > cap) { cap = (len + n) * 2; out = realloc(out, cap); }
    memcpy(out + len, p, n);
    len += n;
}
static void u16(uint16_t v) { put(&v, 2); }
static void u32(uint32_t v) { put(&v, 4); }
static size_t begin(const char *id, const char *type)
{
    put(id, 4);
    u32(0);
    size_t at = len;
    if (type) put(type, 4);
    return at;
}
static void end(size_t at)
{
    if (len & 1) put("", 1);
    uint32_t size = (uint32_t)(len - at);
    memcpy(out + at - 4, &size, 4);
}

static void wsmp(int unity, int finetune, int loop_start, int loop_len)
{
    size_t c = begin("wsmp", NULL);
    u32(20); u16(unity); u16((uint16_t)finetune); u32(0); u32(0); u32(loop_len ? 1 : 0);
    u32(16); u32(0); u32(loop_start); u32(loop_len);
    end(c);
}

static int16_t sample(int wave, int i)
{
    double ph = 2 * M_PI * i / PERIOD, v;
    switch (wave) {
    case 0: v = sin(ph); break;
    case 1: v = 0.6 * sin(ph) + 0.3 * sin(2 * ph) + 0.1 * sin(3 * ph); break;
    case 2: v = 2.0 * (i % PERIOD) / PERIOD - 1; break;
    case 3: v = sin(2 * M_PI * 60.0 * i / RATE * (1 + 2.0 * exp(-i / 800.0))) * exp(-i / 4000.0); break;
    default: v = (rand() / (double)RAND_MAX * 2 - 1) * exp(-i / 2500.0);
    }
    if (wave < 3 && i < 400) v *= i / 400.0;
    return (int16_t)(v * 12000);
}

static void instrument(const char *name, uint32_t bank, int program, int regions[][3], int count, int release_ms)
{
    size_t ins = begin("LIST", "ins ");
    size_t c = begin("insh", NULL);
    u32(count); u32(bank); u32(program);
    end(c);
    size_t lrgn = begin("LIST", "lrgn");
    for (int r = 0; r < count; r++) {
        int wave = regions[r][2];
        size_t rgn = begin("LIST", "rgn ");
        c = begin("rgnh", NULL);
        u16(regions[r][0]); u16(regions[r][1]); u16(0); u16(127); u16(0); u16(0);
        end(c);
        if (wave < 3) wsmp(69, -4, 1000, PERIOD); else wsmp(regions[r][0], 0, 0, 0);
        c = begin("wlnk", NULL);
        u16(0); u16(0); u32(1); u32(wave);
        end(c);
        end(rgn);
    }
    end(lrgn);
    size_t lart = begin("LIST", "lart");
    c = begin("art1", NULL);
    u32(8); u32(1);
    u16(0); u16(0); u16(0x209); u16(0); u32((uint32_t)(int32_t)lround(log2(release_ms / 1000.0) * 78643200.0));
    end(c);
    end(lart);
    size_t info = begin("LIST", "INFO");
    c = begin("INAM", NULL);
    put(name, strlen(name) + 1);
    end(c);
    end(info);
    end(ins);
}

int main(int argc, char **argv)
{
    if (argc != 2) { fprintf(stderr, "usage: make_gm_dls OUTPUT\n"); return 2; }
    size_t riff = begin("RIFF", "DLS ");
    size_t c = begin("colh", NULL);
    u32(129);
    end(c);

    size_t lins = begin("LIST", "lins");
    char name[32];
    for (int p = 0; p < 128; p++) {
        int region[1][3] = { { 0, 127, p / 8 % 3 } };
        snprintf(name, sizeof name, "GM %d", p);
        instrument(name, 0, p, region, 1, 300);
    }
    int drums[2][3] = { { 35, 36, 3 }, { 37, 81, 4 } };
    instrument("Standard", 0x80000000u, 0, drums, 2, 100);
    end(lins);

    /* Pool table: each wave's offset from the start of the wave pool's data. */
    size_t ptbl = begin("ptbl", NULL);
    u32(8); u32(WAVES);
    size_t offsets = len;
    for (int w = 0; w < WAVES; w++) u32(0);
    end(ptbl);

    size_t wvpl = begin("LIST", "wvpl");
    for (int w = 0; w < WAVES; w++) {
        uint32_t at = (uint32_t)(len - (wvpl + 4));
        memcpy(out + offsets + 4 * w, &at, 4);
        size_t wave = begin("LIST", "wave");
        c = begin("fmt ", NULL);
        u16(1); u16(1); u32(RATE); u32(RATE * 2); u16(2); u16(16);
        end(c);
        if (w < 3) wsmp(69, -4, 1000, PERIOD); else wsmp(60, 0, 0, 0);
        c = begin("data", NULL);
        int n = w < 3 ? MELODIC_LEN : DRUM_LEN;
        for (int i = 0; i < n; i++) { int16_t s = sample(w, i); put(&s, 2); }
        end(c);
        end(wave);
    }
    end(wvpl);
    end(riff);

    FILE *f = fopen(argv[1], "wb");
    if (!f || fwrite(out, 1, len, f) != len || fclose(f) != 0) { perror(argv[1]); return 1; }
    return 0;
}
