/* Stand-in for shell32.dll under Mono: the drag-and-drop calls that read the files of a Windows
   DROPFILES block handed in with WM_DROPFILES. */
#include <string.h>

typedef struct {
    unsigned int pFiles;  /* offset of the file list from the start of the block */
    int x, y;
    int fNC;
    int fWide;            /* the names are UTF-16 */
} DROPFILES;

long DragAcceptFiles(void *hwnd, int accept) { return 0; }

/* Copies name index of the block's list into buf as UTF-8 and returns its length; index -1
   returns how many names there are, an index past the end 0. */
unsigned int DragQueryFile(const DROPFILES *drop, unsigned int index, char *buf, unsigned int size)
{
    const char *p = (const char *)drop + drop->pFiles;
    unsigned int n = 0, len = 0;
    char name[4096];

    for (;;) {
        len = 0;
        if (drop->fWide) {
            const unsigned short *w = (const unsigned short *)p;
            for (; *w; w++) {
                unsigned int c = *w;
                if (c >= 0xD800 && c < 0xDC00 && w[1] >= 0xDC00 && w[1] < 0xE000)
                    c = 0x10000 + ((c - 0xD800) << 10) + (*++w - 0xDC00);
                if (len + 4 >= sizeof name) continue;
                if (c < 0x80) name[len++] = c;
                else if (c < 0x800) name[len++] = 0xC0 | c >> 6, name[len++] = 0x80 | (c & 0x3F);
                else {
                    if (c < 0x10000) name[len++] = 0xE0 | c >> 12;
                    else name[len++] = 0xF0 | c >> 18, name[len++] = 0x80 | (c >> 12 & 0x3F);
                    name[len++] = 0x80 | (c >> 6 & 0x3F), name[len++] = 0x80 | (c & 0x3F);
                }
            }
            p = (const char *)(w + 1);
        } else {
            for (; *p; p++) if (len + 1 < sizeof name) name[len++] = *p;
            p++;
        }
        if (len == 0) return index == 0xFFFFFFFF ? n : 0;   /* the empty name ends the list */
        if (n++ == index) break;
    }
    if (buf && size > 0) {
        if (len >= size) len = size - 1;
        memcpy(buf, name, len);
        buf[len] = 0;
    }
    return len;
}

void DragFinish(void *drop) { }
