/*
 * Stand-in for the few Windows user32 functions the scheduler calls, built as libuser32.so so that
 * Mono resolves `DllImport("user32.dll")` on Linux. RegisterWindowMessage gives each name one id of
 * at least 0xC000 (the same id for the same name, never 0). RegisterHotKey and UnregisterHotKey only
 * report success: no X11 hot key is grabbed, so the key is never delivered.
 */
#include <stdlib.h>
#include <string.h>

static char **names;
static unsigned count;

unsigned RegisterWindowMessage(const char *name)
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

int RegisterHotKey(void *hwnd, int id, int modifiers, int vk) { return 1; }

int UnregisterHotKey(void *hwnd, int id) { return 1; }
