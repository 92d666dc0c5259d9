/*
 * Stand-in for the few Windows user32 functions the scheduler calls, built as libuser32.so so that
 * Mono resolves `DllImport("user32.dll")` on Linux. RegisterWindowMessage gives each name one id of
 * at least 0xC000 (the same id for the same name, never 0). RegisterHotKey and UnregisterHotKey only
 * record the key and report success: no X11 hot key is grabbed, so the key is never delivered.
 */
#include <stdlib.h>
#include <string.h>
#include <wchar.h>

static char **names;
static unsigned count;

static unsigned register_name(const char *name)
{
    unsigned i;
    if (!name) return 0;
    for (i = 0; i < count; i++)
        if (strcmp(names[i], name) == 0) return 0xC000 + i;
    if (count >= 0x4000) return 0;
    names = realloc(names, sizeof(char *) * (count + 1));
    names[count] = strdup(name);
    return 0xC000 + count++;
}

unsigned RegisterWindowMessageA(const char *name) { return register_name(name); }
unsigned RegisterWindowMessage(const char *name) { return register_name(name); }

/* The UTF-16 name is folded to bytes for the lookup only. */
unsigned RegisterWindowMessageW(const unsigned short *name)
{
    char buf[1024];
    unsigned i;
    if (!name) return 0;
    for (i = 0; name[i] && i < sizeof buf - 1; i++) buf[i] = (char)(name[i] & 0xFF);
    buf[i] = '\0';
    return register_name(buf);
}

typedef struct { void *hwnd; int id, modifiers, vk; } HotKey;
static HotKey keys[64];
static int nkeys;

int RegisterHotKey(void *hwnd, int id, int modifiers, int vk)
{
    int i;
    for (i = 0; i < nkeys; i++)
        if (keys[i].hwnd == hwnd && keys[i].id == id) { keys[i].modifiers = modifiers; keys[i].vk = vk; return 1; }
    if (nkeys >= 64) return 0;
    keys[nkeys].hwnd = hwnd; keys[nkeys].id = id; keys[nkeys].modifiers = modifiers; keys[nkeys].vk = vk;
    nkeys++;
    return 1;
}

int UnregisterHotKey(void *hwnd, int id)
{
    int i;
    for (i = 0; i < nkeys; i++)
        if (keys[i].hwnd == hwnd && keys[i].id == id) { keys[i] = keys[--nkeys]; return 1; }
    return 0;
}
