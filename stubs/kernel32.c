/* Stand-in for the two Windows profile functions of KERNEL32.DLL that IniFile.vb declares,
 * for running under Mono, which has neither. Mapped from KERNEL32.DLL by thw2adi.exe.config.
 * It does real ini work on the file at the given path: sections in [brackets], key=value lines,
 * names matched without regard to case, backslashes in the path taken as directory separators. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static char *unix_path(const char *path)
{
    char *p = strdup(path ? path : ""), *c;
    for (c = p; *c; c++)
        if (*c == '\\') *c = '/';
    return p;
}

static char *load(const char *path, size_t *len)
{
    char *p = unix_path(path), *buf = NULL;
    FILE *f = fopen(p, "rb");
    *len = 0;
    if (f) {
        fseek(f, 0, SEEK_END);
        long n = ftell(f);
        fseek(f, 0, SEEK_SET);
        buf = malloc(n + 1);
        *len = fread(buf, 1, n, f);
        buf[*len] = 0;
        fclose(f);
    }
    free(p);
    return buf;
}

/* Trims the text in [*s, *e) of blanks and line ends. */
static void trim(const char **s, const char **e)
{
    while (*s < *e && isspace((unsigned char)**s)) (*s)++;
    while (*e > *s && isspace((unsigned char)(*e)[-1])) (*e)--;
}

static int same(const char *s, const char *e, const char *name)
{
    return (size_t)(e - s) == strlen(name) && strncasecmp(s, name, e - s) == 0;
}

/* For the line [s, e): 1 when it is the header of section app, 2 for another header, else 0. */
static int header(const char *s, const char *e, const char *app)
{
    trim(&s, &e);
    if (s == e || *s != '[') return 0;
    const char *close = memchr(s, ']', e - s);
    if (!close) return 0;
    s++;
    trim(&s, &close);
    return same(s, close, app) ? 1 : 2;
}

/* When the line [s, e) is key=value for key, points *v, *ve at the value and returns 1. */
static int entry(const char *s, const char *e, const char *key, const char **v, const char **ve)
{
    const char *eq = memchr(s, '=', e - s), *ke;
    if (!eq) return 0;
    ke = eq;
    trim(&s, &ke);
    if (s < ke && *s == ';') return 0;
    if (!same(s, ke, key)) return 0;
    *v = eq + 1;
    *ve = e;
    trim(v, ve);
    return 1;
}

int GetPrivateProfileStringA(const char *app, const char *key, const char *def, char *ret, int size, const char *file)
{
    size_t len;
    char *buf = load(file, &len);
    const char *value = def ? def : "", *value_end = value + strlen(value);
    if (buf && app && key) {
        int in = 0;
        for (const char *s = buf; s < buf + len;) {
            const char *e = memchr(s, '\n', buf + len - s);
            if (!e) e = buf + len;
            int h = header(s, e, app);
            if (h) in = h == 1;
            else if (in && entry(s, e, key, &value, &value_end)) break;
            s = e + 1;
        }
    }
    int n = 0;
    if (size > 0) {
        n = value_end - value;
        if (n > size - 1) n = size - 1;
        memcpy(ret, value, n);
        ret[n] = 0;
    }
    free(buf);
    return n;
}

/* Puts text into out at offset at, after a line end when the text before lacks one. */
static size_t put(char *out, size_t used, size_t at, const char *text)
{
    const char *lead = at && out[at - 1] != '\n' ? "\r\n" : "";
    size_t n = strlen(lead) + strlen(text);
    memmove(out + at + n, out + at, used - at);
    memcpy(out + at, lead, strlen(lead));
    memcpy(out + at + strlen(lead), text, strlen(text));
    return used + n;
}

int WritePrivateProfileStringA(const char *app, const char *key, const char *value, const char *file)
{
    if (!app || !key) return 0;
    size_t len, used = 0, n = strlen(app) + strlen(key) + (value ? strlen(value) : 0) + 8;
    char *buf = load(file, &len), *out = malloc(len + 2 * n), *line = malloc(n);
    snprintf(line, n, "%s=%s\r\n", key, value ? value : "");
    int in = 0, found = 0, done = value == NULL;
    size_t insert_at = 0;   /* after the target section's last line that is not blank */
    for (const char *s = buf; buf && s < buf + len;) {
        const char *e = memchr(s, '\n', buf + len - s), *v, *ve;
        e = e ? e + 1 : buf + len;
        int h = header(s, e, app);
        if (h && in && !done) {   /* leaving the section without the key: add it at its end */
            used = put(out, used, insert_at, line);
            done = 1;
        }
        if (h) in = h == 1;
        found |= h == 1;
        if (!h && in && entry(s, e, key, &v, &ve)) {
            if (!done)            /* replaced; a NULL value leaves the line deleted */
                used = put(out, used, used, line);
            done = 1;
        } else {
            memcpy(out + used, s, e - s);
            used += e - s;
            const char *ts = s, *te = e;
            trim(&ts, &te);
            if (in && ts < te) insert_at = used;
        }
        s = e;
    }
    if (!done && found)
        used = put(out, used, insert_at, line);
    else if (!done) {
        snprintf(line, n, "[%s]\r\n%s=%s\r\n", app, key, value);
        used = put(out, used, used, line);
    }
    char *p = unix_path(file);
    FILE *f = fopen(p, "wb");
    int ok = f && fwrite(out, 1, used, f) == used;
    if (f) fclose(f);
    free(p);
    free(buf);
    free(out);
    free(line);
    return ok;
}
