/* Stand-in for the two INI calls of Windows' kernel32 that NowBook declares, for Linux/Mono:
   built into libkernel32.so beside NowBook.exe. Strings arrive as UTF-8; a '\' in the file
   name is a path separator, so ".\NowBook.ini" is NowBook.ini in the current folder. Section
   and key names match regardless of case, as on Windows. */
#include <ctype.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static char *unix_path(const char *name)
{
    char *path = strdup(name), *p;
    for (p = path; *p; p++)
        if (*p == '\\') *p = '/';
    return path;
}

static char *read_all(const char *name)
{
    char *path = unix_path(name), *text;
    FILE *f = fopen(path, "rb");
    long size;
    free(path);
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    size = ftell(f);
    fseek(f, 0, SEEK_SET);
    text = malloc(size + 1);
    size = (long)fread(text, 1, size, f);
    text[size] = '\0';
    fclose(f);
    return text;
}

/* [start, end) without the spaces around it. */
static void trim(const char **start, const char **end)
{
    while (*start < *end && isspace((unsigned char)**start)) (*start)++;
    while (*end > *start && isspace((unsigned char)(*end)[-1])) (*end)--;
}

static int same(const char *start, const char *end, const char *name)
{
    size_t n = strlen(name);
    return (size_t)(end - start) == n && strncasecmp(start, name, n) == 0;
}

/* Walks the lines of text. Returns the line of key in section, or NULL. *after is where a new key of the section goes (NULL when the section is
   missing); *value and *value_end delimit the key's value. */
static const char *find(const char *text, const char *section, const char *key,
                        const char **after, const char **value, const char **value_end)
{
    const char *line = text, *next, *eol, *s, *e, *eq;
    int in_section = 0;
    *after = NULL;
    for (; *line; line = next) {
        eol = strchr(line, '\n');
        next = eol ? eol + 1 : line + strlen(line);
        eol = eol ? eol : next;
        s = line;
        e = eol;
        trim(&s, &e);
        if (s < e && *s == '[') {
            const char *close = memchr(s, ']', e - s);
            if (!close) continue;
            s++;
            trim(&s, &close);
            in_section = same(s, close, section);
            if (in_section) *after = next;
            continue;
        }
        if (!in_section || s == e || *s == ';') continue;
        *after = next;
        eq = memchr(s, '=', e - s);
        if (!eq) continue;
        {
            const char *ks = s, *ke = eq;
            trim(&ks, &ke);
            if (same(ks, ke, key)) {
                *value = eq + 1;
                *value_end = e;
                trim(value, value_end);
                return line;
            }
        }
    }
    return NULL;
}

uint32_t GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                                  char *buffer, uint32_t size, const char *file)
{
    char *text = read_all(file);
    const char *after, *value, *value_end;
    uint32_t n;
    if (size == 0) return 0;
    if (!text || !find(text, section, key, &after, &value, &value_end)) {
        value = def ? def : "";
        value_end = value + strlen(value);
    }
    n = (uint32_t)(value_end - value);
    if (n > size - 1) {
        n = size - 1;
        while (n > 0 && ((unsigned char)value[n] & 0xC0) == 0x80) n--;   /* whole UTF-8 characters */
    }
    memcpy(buffer, value, n);
    buffer[n] = '\0';
    free(text);
    return n;
}

int32_t WritePrivateProfileStringA(const char *section, const char *key, const char *string,
                                   const char *file)
{
    char *text = read_all(file), *path = unix_path(file);
    const char *after, *value, *value_end, *line;
    FILE *f;
    int ok;
    if (!text) text = strdup("");
    line = find(text, section, key, &after, &value, &value_end);
    f = fopen(path, "wb");
    free(path);
    if (!f) {
        free(text);
        return 0;
    }
    if (line) {
        /* Replace the value, keeping the rest of the file. */
        fwrite(text, 1, value - text, f);
        fputs(string, f);
        fputs(value_end, f);
    } else if (after) {
        /* The section exists: the key goes after its last entry. */
        fwrite(text, 1, after - text, f);
        if (after > text && after[-1] != '\n') fputs("\n", f);
        fprintf(f, "%s=%s\n", key, string);
        fputs(after, f);
    } else {
        fputs(text, f);
        if (*text && text[strlen(text) - 1] != '\n') fputs("\n", f);
        fprintf(f, "[%s]\n%s=%s\n", section, key, string);
    }
    ok = fclose(f) == 0;
    free(text);
    return ok ? 1 : 0;
}
