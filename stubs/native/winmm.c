/* Stand-in for winmm.dll on Linux: mciSendStringA for the waveaudio command strings the add-in
   sends, one device open at a time. There is no sound hardware: recording inserts silence for the
   wall-clock time it ran, save writes a real PCM WAV, and play runs the clock over the length. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <time.h>

enum { STOPPED, PLAYING, PAUSED, RECORDING };
static const char *modes[] = { "stopped", "playing", "paused", "recording" };
static struct {
    char alias[64];
    int open, mode, was; /* was: the activity a pause interrupted */
    unsigned rate, bits, chans;
    unsigned char *data;
    size_t size;
    double pos, t0; /* ms: position when the activity began, and the clock then */
} d;

static double now(void)
{
    struct timespec t;
    clock_gettime(CLOCK_MONOTONIC, &t);
    return t.tv_sec * 1e3 + t.tv_nsec / 1e6;
}
static size_t block(void) { return d.chans * d.bits / 8; }
static double len(void) { return d.size * 1000.0 / (d.rate * block()); }
static double elapsed(void) { return d.mode == PLAYING || d.mode == RECORDING ? now() - d.t0 : 0; }

/* Ends the running activity: a recording becomes silence inserted at its start position. */
static void halt(void)
{
    double e = elapsed();
    if (d.mode == RECORDING) {
        size_t at = (size_t)(d.pos * d.rate / 1000) * block(), n = (size_t)(e * d.rate / 1000) * block();
        if (at > d.size) at = d.size;
        d.data = realloc(d.data, d.size + n);
        memmove(d.data + at + n, d.data + at, d.size - at);
        memset(d.data + at, d.bits == 8 ? 0x80 : 0, n);
        d.size += n;
        d.pos = (at + n) * 1000.0 / (d.rate * block());
    } else if (d.mode == PLAYING)
        d.pos = d.pos + e < len() ? d.pos + e : len();
    d.t0 = now();
}
static void go(int mode) { halt(); d.mode = mode; }

static int answer(char *ret, int retlen, const char *text)
{
    if (!ret || (int)strlen(text) >= retlen) return 268; /* MCIERR_PARAM_OVERFLOW */
    strcpy(ret, text);
    return 0;
}
static char *unix_path(char *p)
{
    for (char *c = p; *c; c++) if (*c == '\\') *c = '/';
    return p;
}
static unsigned le(const unsigned char *p, int n) { return n == 2 ? p[0] | p[1] << 8 : p[0] | p[1] << 8 | p[2] << 16 | (unsigned)p[3] << 24; }
static void put(unsigned char *p, unsigned v, int n) { for (int i = 0; i < n; i++) p[i] = v >> 8 * i; }

static int load(const char *path)
{
    FILE *f = fopen(path, "rb");
    if (!f) return 275; /* MCIERR_FILE_NOT_FOUND */
    fseek(f, 0, SEEK_END);
    long n = ftell(f);
    unsigned char *b = malloc(n > 0 ? n : 1), *p = b + 12;
    rewind(f);
    n = fread(b, 1, n, f);
    fclose(f);
    int fmt = 0;
    if (n < 12 || memcmp(b, "RIFF", 4) || memcmp(b + 8, "WAVE", 4)) goto bad;
    for (; p + 8 <= b + n; p += 8 + ((le(p + 4, 4) + 1) & ~1u)) {
        size_t sz = le(p + 4, 4);
        if (sz > (size_t)(b + n - p - 8)) sz = b + n - p - 8;
        if (!memcmp(p, "fmt ", 4) && sz >= 16) {
            fmt = le(p + 8, 2) == 1;
            d.chans = le(p + 10, 2), d.rate = le(p + 12, 4), d.bits = le(p + 22, 2);
        } else if (!memcmp(p, "data", 4) && fmt && d.chans && d.rate && d.bits % 8 == 0 && d.bits) {
            d.data = malloc(sz + 1);
            memcpy(d.data, p + 8, d.size = sz - sz % block());
            free(b);
            return 0;
        }
    }
bad:
    free(b);
    return 296; /* MCIERR_INVALID_FILE */
}

static int save(const char *path)
{
    unsigned char h[44];
    FILE *f = fopen(path, "wb");
    if (!f) return 286; /* MCIERR_FILE_NOT_SAVED */
    memcpy(h, "RIFF....WAVEfmt ", 16);
    put(h + 4, 36 + d.size, 4), put(h + 16, 16, 4), put(h + 20, 1, 2), put(h + 22, d.chans, 2);
    put(h + 24, d.rate, 4), put(h + 28, d.rate * block(), 4), put(h + 32, block(), 2), put(h + 34, d.bits, 2);
    memcpy(h + 36, "data", 4), put(h + 40, d.size, 4);
    int ok = fwrite(h, 1, 44, f) == 44 && fwrite(d.data, 1, d.size, f) == d.size;
    return fclose(f) == 0 && ok ? 0 : 286;
}

int mciSendStringA(const char *command, char *ret, int retlen, int callback)
{
    char s[1024], *w[12] = { 0 }, *p = s;
    int n = 0, i;
    (void)callback;
    if (ret && retlen > 0) *ret = 0;
    snprintf(s, sizeof s, "%s", command ? command : "");
    while (n < 11) {
        while (*p == ' ') p++;
        if (!*p) break;
        if (*p == '"') w[n++] = ++p, p += strcspn(p, "\"");
        else w[n++] = p, p += strcspn(p, " ");
        if (*p) *p++ = 0;
    }
    if (n < 2) return 267; /* MCIERR_MISSING_COMMAND_STRING */
    if (!strcasecmp(w[0], "open")) {
        char *alias = w[1];
        for (i = 2; i + 1 < n; i++) {
            if (!strcasecmp(w[i], "alias")) alias = w[i + 1];
            if (!strcasecmp(w[i], "type") && strcasecmp(w[i + 1], "waveaudio")) return 263;
        }
        if (d.open) return strcasecmp(alias, d.alias) ? 265 : 289; /* DEVICE_OPEN, DUPLICATE_ALIAS */
        memset(&d, 0, sizeof d);
        d.chans = 1, d.rate = 11025, d.bits = 8;
        if (strcasecmp(w[1], "new") && (i = load(unix_path(w[1])))) return memset(&d, 0, sizeof d), i;
        snprintf(d.alias, sizeof d.alias, "%s", alias);
        d.open = 1;
        return 0;
    }
    if (!d.open || strcasecmp(w[1], d.alias)) return 263; /* MCIERR_INVALID_DEVICE_NAME */
    if (d.mode == PLAYING && d.pos + elapsed() >= len()) go(STOPPED);
    if (!strcasecmp(w[0], "close")) {
        free(d.data);
        memset(&d, 0, sizeof d);
    } else if (!strcasecmp(w[0], "status") && n > 2) {
        char t[24];
        snprintf(t, sizeof t, "%ld", (long)(len() + (d.mode == RECORDING ? elapsed() : 0)));
        if (!strcasecmp(w[2], "mode")) return answer(ret, retlen, modes[d.mode]);
        if (!strcasecmp(w[2], "length")) return answer(ret, retlen, t);
        return 259; /* MCIERR_UNRECOGNIZED_KEYWORD */
    } else if (!strcasecmp(w[0], "capability") && n > 3 && !strcasecmp(w[2], "can"))
        return answer(ret, retlen, strcasecmp(w[3], "play") && strcasecmp(w[3], "record") && strcasecmp(w[3], "save") ? "false" : "true");
    else if (!strcasecmp(w[0], "set")) {
        for (i = 2; i + 1 < n; i += 2) {
            if (!strcasecmp(w[i], "time") && i + 2 < n && !strcasecmp(w[i + 1], "format") &&
                (!strcasecmp(w[i + 2], "ms") || !strcasecmp(w[i + 2], "milliseconds"))) i++;
            else if (!strcasecmp(w[i], "bitspersample") && atoi(w[i + 1]) > 0 && atoi(w[i + 1]) % 8 == 0) d.bits = atoi(w[i + 1]);
            else if (!strcasecmp(w[i], "samplespersec") && atoi(w[i + 1]) > 0) d.rate = atoi(w[i + 1]);
            else if (!strcasecmp(w[i], "channels") && atoi(w[i + 1]) > 0) d.chans = atoi(w[i + 1]);
            else return 259;
        }
    } else if (!strcasecmp(w[0], "play")) {
        int from = n > 3 && !strcasecmp(w[2], "from");
        if (from && atof(w[3]) > len()) return 282; /* MCIERR_OUTOFRANGE */
        go(PLAYING);
        if (from) d.pos = atof(w[3]);
    } else if (!strcasecmp(w[0], "pause")) {
        if (d.mode == PLAYING || d.mode == RECORDING) d.was = d.mode, go(PAUSED);
    } else if (!strcasecmp(w[0], "resume")) {
        if (d.mode == PAUSED) go(d.was);
    } else if (!strcasecmp(w[0], "stop")) go(STOPPED);
    else if (!strcasecmp(w[0], "record")) go(RECORDING);
    else if (!strcasecmp(w[0], "save") && n > 2) {
        if (d.mode == RECORDING) go(STOPPED);
        return save(unix_path(w[2]));
    } else return 261; /* MCIERR_UNRECOGNIZED_COMMAND */
    return 0;
}
