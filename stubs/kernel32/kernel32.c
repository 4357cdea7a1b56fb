/* Stand-in for the two INI calls of Windows' kernel32 that modINI declares
 * (GetPrivateProfileStringW, WritePrivateProfileStringW). Mono loads it as libkernel32.so for
 * Lib "kernel32" and hands the strings over as UTF-8; the file is read and written for real.
 * Section and key names match without regard to case; the path's '\' become '/'. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

#define MAXLINES 4096

static void unixpath(const char *in, char *out, size_t n)
{
    size_t i;
    for (i = 0; in[i] && i + 1 < n; i++)
        out[i] = in[i] == '\\' ? '/' : in[i];
    out[i] = 0;
}

static char *trim(char *s)
{
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

/* Reads the file into lines (without their line ends); returns the count. */
static int readlines(const char *path, char **lines)
{
    char buf[8192];
    int n = 0;
    FILE *f = fopen(path, "r");
    if (!f) return 0;
    while (n < MAXLINES && fgets(buf, sizeof buf, f)) {
        buf[strcspn(buf, "\r\n")] = 0;
        lines[n++] = strdup(buf);
    }
    fclose(f);
    return n;
}

static int is_section(const char *line, const char *name)
{
    char tmp[8192], *t;
    strncpy(tmp, line, sizeof tmp - 1);
    tmp[sizeof tmp - 1] = 0;
    t = trim(tmp);
    if (*t != '[') return 0;
    if (!name) return 1;
    t = strtok(t + 1, "]");
    return t && strcasecmp(trim(t), name) == 0;
}

/* The value part of "key = value" when the line holds that key, else NULL. */
static char *key_value(char *line, const char *key)
{
    char *eq = strchr(line, '=');
    size_t len;
    const char *k = line;
    if (!eq) return NULL;
    while (isspace((unsigned char)*k)) k++;
    len = eq - k;
    while (len > 0 && isspace((unsigned char)k[len - 1])) len--;
    if (len != strlen(key) || strncasecmp(k, key, len) != 0) return NULL;
    return trim(eq + 1);
}

static int utf8_chars(const char *s)
{
    int n = 0;
    for (; *s; s++)
        if (((unsigned char)*s & 0xC0) != 0x80) n++;
    return n;
}

int GetPrivateProfileStringW(const char *app, const char *key, const char *def, char *ret, int size, const char *file)
{
    char path[4096], *lines[MAXLINES];
    const char *found = def ? def : "";
    int n, i, in = 0;
    unixpath(file, path, sizeof path);
    n = readlines(path, lines);
    for (i = 0; i < n; i++) {
        char *v;
        if (is_section(lines[i], NULL)) { in = is_section(lines[i], app); continue; }
        if (in && (v = key_value(lines[i], key))) { found = v; break; }
    }
    if (size > 0) {
        strncpy(ret, found, size - 1);
        ret[size - 1] = 0;
    }
    for (i = 0; i < n; i++) free(lines[i]);
    return size > 0 ? utf8_chars(ret) : 0;
}

int WritePrivateProfileStringW(const char *app, const char *key, const char *value, const char *file)
{
    char path[4096], *lines[MAXLINES], copy[8192];
    int n, i, in = 0, section = -1, last = -1, done = 0;
    FILE *f;
    unixpath(file, path, sizeof path);
    n = readlines(path, lines);
    f = fopen(path, "w");
    if (!f) return 0;
    for (i = 0; i < n; i++) {
        if (is_section(lines[i], NULL)) {
            in = is_section(lines[i], app);
            if (in) section = last = i;
        } else if (in) {
            strncpy(copy, lines[i], sizeof copy - 1);
            copy[sizeof copy - 1] = 0;
            if (*trim(copy)) last = i;
            if (!done && key_value(copy, key)) { free(lines[i]); lines[i] = NULL; last = i; done = 1; }
        }
    }
    if (section < 0) {
        for (i = 0; i < n; i++) fprintf(f, "%s\n", lines[i]);
        fprintf(f, "[%s]\n%s=%s\n", app, key, value);
    } else {
        for (i = 0; i < n; i++) {
            if (lines[i]) fprintf(f, "%s\n", lines[i]);
            else fprintf(f, "%s=%s\n", key, value);
            if (i == last && !done) fprintf(f, "%s=%s\n", key, value);
        }
    }
    fclose(f);
    for (i = 0; i < n; i++) free(lines[i]);
    return 1;
}
