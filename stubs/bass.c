/* Stand-in for the BASS audio library (bass.dll), which no registry serves here and which would
   need a sound device. It keeps each stream that BASS_StreamCreateFile opens, with its file open
   until BASS_StreamFree, and, since nothing plays it, writes each change of its state as one line
   on standard error. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

typedef unsigned int DWORD;
typedef unsigned long long QWORD;
typedef int BOOL;

enum { STOPPED, PLAYING, PAUSED };

static struct stream { char *file; FILE *f; int state; } *streams;
static DWORD count;

static struct stream *find(DWORD handle)
{
    return handle >= 1 && handle <= count && streams[handle - 1].f ? &streams[handle - 1] : NULL;
}

static BOOL change(struct stream *s, int state, const char *what)
{
    if (!s) return 0;
    if (what) fprintf(stderr, "bass: %s: %s\n", s->file, what);
    s->state = state;
    return 1;
}

BOOL BASS_Init(int device, DWORD freq, DWORD flags, void *win, void *dsguid) { return 1; }

BOOL BASS_SetConfig(DWORD option, DWORD value) { return 1; }

DWORD BASS_StreamCreateFile(BOOL mem, const char *file, QWORD offset, QWORD length, DWORD flags)
{
    FILE *f = fopen(file, "rb");
    if (!f) return 0;
    streams = realloc(streams, (count + 1) * sizeof *streams);
    streams[count].file = strdup(file);
    streams[count].f = f;
    streams[count].state = STOPPED;
    return ++count;
}

BOOL BASS_ChannelPlay(DWORD handle, BOOL restart)
{
    struct stream *s = find(handle);
    return change(s, PLAYING, restart ? "playing from the start" : s && s->state != PLAYING ? "resumed" : NULL);
}

BOOL BASS_ChannelPause(DWORD handle)
{
    struct stream *s = find(handle);
    return s && s->state == PLAYING && change(s, PAUSED, "paused");
}

BOOL BASS_ChannelStop(DWORD handle)
{
    struct stream *s = find(handle);
    return change(s, STOPPED, s && s->state != STOPPED ? "stopped" : NULL);
}

BOOL BASS_StreamFree(DWORD handle)
{
    struct stream *s = find(handle);
    if (!s) return 0;
    fclose(s->f);
    s->f = NULL;
    return 1;
}
