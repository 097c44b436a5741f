/* Stand-in for the Win32 entry points (kernel32, user32, ...) that the program's Declare
 * statements reach. Mono maps those libraries onto this one with <dllmap> in each assembly's
 * .config file. Where a job needs a result the work is done here; window calls answer
 * neutrally. Strings arrive as UTF-8. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

/* ---- INI profile strings ---------------------------------------------------------------- */

static char *unix_path(const char *path)
{
    char *p = strdup(path), *c;
    for (c = p; *c; c++)
        if (*c == '\\') *c = '/';
    return p;
}

static char *trim(char *s)
{
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

/* Reads the whole file; NULL when it cannot be read. */
static char *read_all(const char *file)
{
    char *path = unix_path(file), *buf = NULL;
    FILE *f = fopen(path, "rb");
    long n;
    free(path);
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    n = ftell(f);
    fseek(f, 0, SEEK_SET);
    buf = malloc(n + 1);
    buf[fread(buf, 1, n, f)] = 0;
    fclose(f);
    return buf;
}

/* Is this line the header of the named section? */
static int is_section(const char *line, const char *section)
{
    char name[1024];
    const char *s = line, *e;
    while (isspace((unsigned char)*s)) s++;
    if (*s != '[' || !(e = strchr(s, ']'))) return 0;
    snprintf(name, sizeof name, "%.*s", (int)(e - s - 1), s + 1);
    return strcasecmp(trim(name), section) == 0;
}

/* Does this line set the named key? Then *value points at its value. */
static int is_key(char *line, const char *key, char **value)
{
    char *eq = strchr(line, '='), save;
    int hit;
    if (!eq) return 0;
    save = *eq;
    *eq = 0;
    {
        char copy[1024];
        snprintf(copy, sizeof copy, "%s", line);
        hit = strcasecmp(trim(copy), key) == 0;
    }
    *eq = save;
    if (hit && value) *value = trim(eq + 1);
    return hit;
}

int GetPrivateProfileString(const char *section, const char *key, const char *def,
                            char *ret, int size, const char *file)
{
    char *text = read_all(file), *line, *next, *value = NULL;
    const char *result = def ? def : "";
    int in_section = 0, n;
    if (size <= 0) return 0;
    if (text && section && key) {
        for (line = text; line && !value; line = next) {
            next = strchr(line, '\n');
            if (next) *next++ = 0;
            line[strcspn(line, "\r")] = 0;
            if (strchr(trim(line), '[') == line && strchr(line, ']')) in_section = is_section(line, section);
            else if (in_section && is_key(line, key, &value)) result = value;
        }
    }
    n = (int)strlen(result);
    if (n > size - 1) n = size - 1;
    memcpy(ret, result, n);
    ret[n] = 0;
    free(text);
    return n;
}

/* Sets (value), deletes (value NULL) a key, or deletes a section (key NULL). */
int WritePrivateProfileString(const char *section, const char *key, const char *value, const char *file)
{
    char *text = read_all(file), *line, *next, *path;
    int in_section = 0, done = 0;
    size_t cap = (text ? 2 * strlen(text) : 0) + (section ? strlen(section) : 0) +
                 (key ? strlen(key) : 0) + (value ? strlen(value) : 0) + 16;
    char *out = calloc(1, cap);
    FILE *f;
    if (!section) { free(text); free(out); return 0; }
    for (line = text; line && *line; line = next) {
        int header;
        next = strchr(line, '\n');
        if (next) *next++ = 0;
        line[strcspn(line, "\r")] = 0;
        header = *trim(line) == '[' && strchr(line, ']') != NULL;
        if (header) {
            if (in_section && !done && key && value) {
                sprintf(out + strlen(out), "%s=%s\r\n", key, value);
                done = 1;
            }
            in_section = is_section(line, section);
            if (in_section && !key) continue;
        } else if (in_section) {
            if (!key) continue;
            if (is_key(line, key, NULL)) {
                if (value && !done) sprintf(out + strlen(out), "%s=%s\r\n", key, value);
                done = 1;
                continue;
            }
        }
        sprintf(out + strlen(out), "%s\r\n", line);
    }
    if (key && value && !done) {
        if (!in_section) sprintf(out + strlen(out), "[%s]\r\n", section);
        sprintf(out + strlen(out), "%s=%s\r\n", key, value);
    }
    path = unix_path(file);
    f = fopen(path, "wb");
    free(path);
    if (f) {
        fputs(out, f);
        fclose(f);
    }
    free(text);
    free(out);
    return f != NULL;
}
