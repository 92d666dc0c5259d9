/*
 * Stand-in for the Windows kernel32 INI-file functions (GetPrivateProfileSectionNamesA,
 * GetPrivateProfileSectionA, GetPrivateProfileStringA, WritePrivateProfileStringA), built as
 * libkernel32.so so that Mono resolves the project's `Declare ... Lib "kernel32"` lines on Linux.
 * Written from what the callers need: section and key names match without regard to case, a missing
 * key gives the default, lists come back as "a\0b\0\0" with the count of characters copied without
 * the final null, a write creates the file, section and key as needed and keeps the other lines,
 * a null value deletes the key and a null key deletes the section.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

typedef struct { char **line; int count; int crlf; } Ini;

static char *trim(char *s)
{
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = '\0';
    return s;
}

static void load(Ini *ini, const char *path)
{
    FILE *f = path ? fopen(path, "rb") : NULL;
    char buf[65536];
    ini->line = NULL; ini->count = 0; ini->crlf = 0;
    if (!f) return;
    while (fgets(buf, sizeof buf, f)) {
        size_t n = strlen(buf);
        while (n && (buf[n - 1] == '\n' || buf[n - 1] == '\r')) { if (buf[n - 1] == '\r') ini->crlf = 1; buf[--n] = '\0'; }
        ini->line = realloc(ini->line, sizeof(char *) * (ini->count + 1));
        ini->line[ini->count++] = strdup(buf);
    }
    fclose(f);
}

static void release(Ini *ini)
{
    int i;
    for (i = 0; i < ini->count; i++) free(ini->line[i]);
    free(ini->line);
}

/* Section name of a "[name]" line, copied into out; 0 when the line is no section header. */
static int header(const char *line, char *out, size_t size)
{
    char tmp[4096], *t, *end;
    strncpy(tmp, line, sizeof tmp - 1); tmp[sizeof tmp - 1] = '\0';
    t = trim(tmp);
    if (*t != '[' || !(end = strchr(t, ']'))) return 0;
    *end = '\0';
    strncpy(out, trim(t + 1), size - 1); out[size - 1] = '\0';
    return 1;
}

/* Splits a "key=value" line; 0 for comments, blank lines and lines without '='. */
static int entry(const char *line, char *key, char *value, size_t size)
{
    char tmp[65536], *t, *eq;
    strncpy(tmp, line, sizeof tmp - 1); tmp[sizeof tmp - 1] = '\0';
    t = trim(tmp);
    if (*t == ';' || *t == '[' || !(eq = strchr(t, '='))) return 0;
    *eq = '\0';
    strncpy(key, trim(t), size - 1); key[size - 1] = '\0';
    strncpy(value, trim(eq + 1), size - 1); value[size - 1] = '\0';
    return 1;
}

/* Line index of the header of a section, or -1. */
static int find_section(Ini *ini, const char *section)
{
    char name[4096];
    int i;
    for (i = 0; i < ini->count; i++)
        if (header(ini->line[i], name, sizeof name) && strcasecmp(name, section) == 0) return i;
    return -1;
}

/* One past the last line of the section whose header is at start. */
static int section_end(Ini *ini, int start)
{
    char name[4096];
    int i;
    for (i = start + 1; i < ini->count; i++)
        if (header(ini->line[i], name, sizeof name)) break;
    return i;
}

/* Copies a list of strings as "a\0b\0\0"; returns the characters copied without the final null. */
typedef struct { char *buf; unsigned size; unsigned used; int full; } List;

static void list_add(List *l, const char *s)
{
    size_t n = strlen(s);
    if (l->full || l->size < 2) { l->full = 1; return; }
    if (l->used + n + 2 > l->size) {
        n = l->size - l->used - 2;
        l->full = 1;
    }
    memcpy(l->buf + l->used, s, n);
    l->used += n;
    l->buf[l->used++] = '\0';
}

static unsigned list_end(List *l)
{
    if (l->size == 0) return 0;
    if (l->used == 0) { l->buf[0] = '\0'; if (l->size > 1) l->buf[1] = '\0'; return 0; }
    l->buf[l->used] = '\0';
    return l->full ? l->size - 2 : l->used;
}

static unsigned copy_string(char *buf, unsigned size, const char *s)
{
    size_t n = strlen(s);
    if (size == 0) return 0;
    if (n > size - 1) n = size - 1;
    memcpy(buf, s, n);
    buf[n] = '\0';
    return (unsigned)n;
}

unsigned GetPrivateProfileSectionNamesA(char *buf, unsigned size, const char *file)
{
    Ini ini; List l = { buf, size, 0, 0 };
    char name[4096];
    int i;
    load(&ini, file);
    for (i = 0; i < ini.count; i++)
        if (header(ini.line[i], name, sizeof name)) list_add(&l, name);
    release(&ini);
    return list_end(&l);
}

unsigned GetPrivateProfileSectionA(const char *section, char *buf, unsigned size, const char *file)
{
    Ini ini; List l = { buf, size, 0, 0 };
    char key[4096], value[65536], pair[69632];
    int i, start;
    load(&ini, file);
    start = section ? find_section(&ini, section) : -1;
    if (start >= 0)
        for (i = start + 1; i < section_end(&ini, start); i++)
            if (entry(ini.line[i], key, value, sizeof key)) {
                snprintf(pair, sizeof pair, "%s=%s", key, value);
                list_add(&l, pair);
            }
    release(&ini);
    return list_end(&l);
}

unsigned GetPrivateProfileStringA(const char *section, const char *keyName, const char *def,
                                  char *buf, unsigned size, const char *file)
{
    Ini ini; List l = { buf, size, 0, 0 };
    char key[4096], value[65536], tmp[65536];
    int i, start;
    unsigned n;
    if (!section) return GetPrivateProfileSectionNamesA(buf, size, file);
    load(&ini, file);
    start = find_section(&ini, section);
    if (start >= 0 && !keyName) {
        for (i = start + 1; i < section_end(&ini, start); i++)
            if (entry(ini.line[i], key, value, sizeof key)) list_add(&l, key);
        release(&ini);
        return list_end(&l);
    }
    if (start >= 0)
        for (i = start + 1; i < section_end(&ini, start); i++)
            if (entry(ini.line[i], key, value, sizeof key) && strcasecmp(key, keyName) == 0) {
                size_t len = strlen(value);
                if (len >= 2 && (value[0] == '"' || value[0] == '\'') && value[len - 1] == value[0]) {
                    value[len - 1] = '\0';
                    n = copy_string(buf, size, value + 1);
                } else n = copy_string(buf, size, value);
                release(&ini);
                return n;
            }
    release(&ini);
    strncpy(tmp, def ? def : "", sizeof tmp - 1); tmp[sizeof tmp - 1] = '\0';
    return copy_string(buf, size, trim(tmp));
}

int WritePrivateProfileStringA(const char *section, const char *keyName, const char *value, const char *file)
{
    Ini ini;
    char key[4096], val[65536], *newline = NULL;
    int i, start, end, found = -1, insert_at, remove_from = -1, remove_to = -1;
    FILE *f;
    if (!section || !file) return 0;
    load(&ini, file);
    start = find_section(&ini, section);
    end = start >= 0 ? section_end(&ini, start) : ini.count;
    if (!keyName) {                       /* delete the whole section */
        if (start >= 0) { remove_from = start; remove_to = end; }
    } else {
        if (start >= 0)
            for (i = start + 1; i < end; i++)
                if (entry(ini.line[i], key, val, sizeof key) && strcasecmp(key, keyName) == 0) { found = i; break; }
        if (!value) {                     /* delete the key */
            if (found >= 0) { remove_from = found; remove_to = found + 1; }
        } else {
            newline = malloc(strlen(keyName) + strlen(value) + 2);
            sprintf(newline, "%s=%s", keyName, value);
            if (found >= 0) { free(ini.line[found]); ini.line[found] = newline; }
            else {
                if (start < 0) {          /* new section at the end of the file */
                    char *head = malloc(strlen(section) + 3);
                    sprintf(head, "[%s]", section);
                    ini.line = realloc(ini.line, sizeof(char *) * (ini.count + 2));
                    ini.line[ini.count++] = head;
                    insert_at = ini.count;
                } else {                  /* after the section's last entry, before its trailing blank lines */
                    insert_at = end;
                    while (insert_at > start + 1 && trim(ini.line[insert_at - 1])[0] == '\0') insert_at--;
                    ini.line = realloc(ini.line, sizeof(char *) * (ini.count + 1));
                }
                memmove(ini.line + insert_at + 1, ini.line + insert_at, sizeof(char *) * (ini.count - insert_at));
                ini.line[insert_at] = newline;
                ini.count++;
            }
        }
    }
    if (remove_from >= 0) {
        for (i = remove_from; i < remove_to; i++) free(ini.line[i]);
        memmove(ini.line + remove_from, ini.line + remove_to, sizeof(char *) * (ini.count - remove_to));
        ini.count -= remove_to - remove_from;
    } else if (!newline) {                /* nothing to delete: the file stays as it is */
        release(&ini);
        return 1;
    }
    f = fopen(file, "wb");
    if (!f) { release(&ini); return 0; }
    for (i = 0; i < ini.count; i++) fprintf(f, "%s%s", ini.line[i], ini.crlf ? "\r\n" : "\n");
    fclose(f);
    release(&ini);
    return 1;
}
