/*
 * Stand-in for KERNEL32.DLL's profile calls, for running the program off Windows.
 *
 * Config declares four DllImports of KERNEL32.DLL; app.config maps that name to this library
 * (libkernel32.so, built beside App.exe). It is a small ini reader and writer with only those
 * four calls. Sections and keys match without regard to case, values are trimmed, and lines
 * starting with ';' are comments. Backslashes in a file name become '/'.
 *
 * GetPrivateProfileString, GetPrivateProfileInt and WritePrivateProfileString take UTF-8 strings
 * (Mono marshals CharSet.Auto and the default that way); GetPrivateProfileSectionW takes UTF-16,
 * as Config declares it with CharSet.Unicode.
 */
#include <ctype.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define MAX_LINES 4096
#define LINE_SIZE 4096

typedef struct {
    int count;
    char *lines[MAX_LINES];
} IniFile;

static void unix_path(const char *name, char *path, size_t size)
{
    size_t i;
    for (i = 0; name[i] && i < size - 1; i++)
        path[i] = name[i] == '\\' ? '/' : name[i];
    path[i] = '\0';
}

static char *trim(char *s)
{
    char *end;
    while (isspace((unsigned char)*s))
        s++;
    end = s + strlen(s);
    while (end > s && isspace((unsigned char)end[-1]))
        *--end = '\0';
    return s;
}

/* Reads every line of the file; a missing file reads as empty and returns 0. */
static int ini_read(const char *name, IniFile *ini)
{
    char path[LINE_SIZE], line[LINE_SIZE];
    FILE *f;

    ini->count = 0;
    unix_path(name, path, sizeof path);
    f = fopen(path, "r");
    if (!f)
        return 0;
    while (ini->count < MAX_LINES && fgets(line, sizeof line, f))
        ini->lines[ini->count++] = strdup(trim(line));
    fclose(f);
    return 1;
}

static void ini_free(IniFile *ini)
{
    for (int i = 0; i < ini->count; i++)
        free(ini->lines[i]);
    ini->count = 0;
}

/* The line index of the section's header, or -1. */
static int find_section(const IniFile *ini, const char *section)
{
    size_t len = strlen(section);
    for (int i = 0; i < ini->count; i++) {
        const char *l = ini->lines[i];
        if (l[0] == '[' && strncasecmp(l + 1, section, len) == 0 && l[len + 1] == ']')
            return i;
    }
    return -1;
}

/* The index after the section's last line. */
static int section_end(const IniFile *ini, int header)
{
    int i = header + 1;
    while (i < ini->count && ini->lines[i][0] != '[')
        i++;
    return i;
}

/* The line index of key in the section starting at header, or -1; *value points at its value. */
static int find_key(const IniFile *ini, int header, const char *key, char *value, size_t size)
{
    int end = section_end(ini, header);
    for (int i = header + 1; i < end; i++) {
        char buff[LINE_SIZE];
        char *eq;
        strncpy(buff, ini->lines[i], sizeof buff - 1);
        buff[sizeof buff - 1] = '\0';
        eq = strchr(buff, '=');
        if (buff[0] == ';' || !eq)
            continue;
        *eq = '\0';
        if (strcasecmp(trim(buff), key) == 0) {
            char *v = trim(eq + 1);
            size_t n = strlen(v);
            if (n >= 2 && ((v[0] == '"' && v[n - 1] == '"') || (v[0] == '\'' && v[n - 1] == '\''))) {
                v[n - 1] = '\0';
                v++;
            }
            strncpy(value, v, size - 1);
            value[size - 1] = '\0';
            return i;
        }
    }
    return -1;
}

/* Looks the key up; returns 1 and fills value when found. */
static int lookup(const char *section, const char *key, const char *file, char *value, size_t size)
{
    IniFile ini;
    int header, found = 0;

    if (!section || !key || !file)
        return 0;
    ini_read(file, &ini);
    header = find_section(&ini, section);
    if (header >= 0)
        found = find_key(&ini, header, key, value, size) >= 0;
    ini_free(&ini);
    return found;
}

int GetPrivateProfileString(const char *section, const char *key, const char *def,
                            char *returned, int size, const char *file)
{
    char value[LINE_SIZE];

    if (!returned || size <= 0)
        return 0;
    if (!lookup(section, key, file, value, sizeof value)) {
        strncpy(value, def ? def : "", sizeof value - 1);
        value[sizeof value - 1] = '\0';
    }
    strncpy(returned, value, size - 1);
    returned[size - 1] = '\0';
    return (int)strlen(returned);
}

/* The value's leading decimal number, or def when the key is missing or holds none. */
int GetPrivateProfileInt(const char *section, const char *key, int def, const char *file)
{
    char value[LINE_SIZE], *end;
    long n;

    if (!lookup(section, key, file, value, sizeof value))
        return def;
    n = strtol(value, &end, 10);
    return end == value ? def : (int)n;
}

/* UTF-16 to UTF-8, characters of the Basic Multilingual Plane. */
static void to_utf8(const uint16_t *w, char *s, size_t size)
{
    size_t n = 0;
    for (; *w && n + 4 < size; w++) {
        if (*w < 0x80) {
            s[n++] = (char)*w;
        } else if (*w < 0x800) {
            s[n++] = (char)(0xC0 | (*w >> 6));
            s[n++] = (char)(0x80 | (*w & 0x3F));
        } else {
            s[n++] = (char)(0xE0 | (*w >> 12));
            s[n++] = (char)(0x80 | ((*w >> 6) & 0x3F));
            s[n++] = (char)(0x80 | (*w & 0x3F));
        }
    }
    s[n] = '\0';
}

/* Copies one UTF-8 string as UTF-16 into out, at most room characters; returns the count. */
static int from_utf8(const char *s, uint16_t *out, int room)
{
    int n = 0;
    const unsigned char *p = (const unsigned char *)s;
    while (*p && n < room) {
        if (*p < 0x80) {
            out[n++] = *p++;
        } else if ((*p & 0xE0) == 0xC0 && p[1]) {
            out[n++] = (uint16_t)(((p[0] & 0x1F) << 6) | (p[1] & 0x3F));
            p += 2;
        } else if ((*p & 0xF0) == 0xE0 && p[1] && p[2]) {
            out[n++] = (uint16_t)(((p[0] & 0x0F) << 12) | ((p[1] & 0x3F) << 6) | (p[2] & 0x3F));
            p += 3;
        } else {
            out[n++] = '?';
            p++;
        }
    }
    return n;
}

/*
 * Fills returned with the section's "key=value" entries, each ending in NUL, and a final NUL.
 * Returns the number of characters copied, the final NUL not counted.
 */
int GetPrivateProfileSectionW(const uint16_t *section, uint16_t *returned, int size,
                              const uint16_t *file)
{
    char name[LINE_SIZE], path[LINE_SIZE];
    IniFile ini;
    int header, n = 0;

    if (!returned || size < 2)
        return 0;
    to_utf8(section, name, sizeof name);
    to_utf8(file, path, sizeof path);
    ini_read(path, &ini);
    header = find_section(&ini, name);
    if (header >= 0) {
        int end = section_end(&ini, header);
        for (int i = header + 1; i < end; i++) {
            const char *l = ini.lines[i];
            if (l[0] == '\0' || l[0] == ';')
                continue;
            n += from_utf8(l, returned + n, size - 2 - n);
            if (n >= size - 2)
                break;
            returned[n++] = 0;
        }
    }
    ini_free(&ini);
    returned[n] = 0;
    returned[n + 1] = 0;
    return n;
}

/* Sets key to value, creating the file and the section when missing. Returns 0 on failure. */
int WritePrivateProfileString(const char *section, const char *key, const char *value,
                              const char *file)
{
    char path[LINE_SIZE], old[LINE_SIZE], line[LINE_SIZE];
    IniFile ini;
    FILE *f;
    int header, at;

    if (!section || !key || !value || !file)
        return 0;
    ini_read(file, &ini);
    snprintf(line, sizeof line, "%s=%s", key, value);
    header = find_section(&ini, section);
    if (header < 0 && ini.count + 2 <= MAX_LINES) {
        char head[LINE_SIZE];
        snprintf(head, sizeof head, "[%s]", section);
        ini.lines[ini.count++] = strdup(head);
        ini.lines[ini.count++] = strdup(line);
    } else if (header >= 0 && (at = find_key(&ini, header, key, old, sizeof old)) >= 0) {
        free(ini.lines[at]);
        ini.lines[at] = strdup(line);
    } else if (header >= 0 && ini.count < MAX_LINES) {
        at = section_end(&ini, header);
        while (at > header + 1 && ini.lines[at - 1][0] == '\0')
            at--;
        memmove(&ini.lines[at + 1], &ini.lines[at], (ini.count - at) * sizeof(char *));
        ini.lines[at] = strdup(line);
        ini.count++;
    } else {
        ini_free(&ini);
        return 0;
    }

    unix_path(file, path, sizeof path);
    f = fopen(path, "w");
    if (f) {
        for (int i = 0; i < ini.count; i++)
            fprintf(f, "%s\n", ini.lines[i]);
        fclose(f);
    }
    ini_free(&ini);
    return f != NULL;
}
