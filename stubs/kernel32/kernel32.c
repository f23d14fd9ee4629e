/* Stand-in for the two functions of the Windows DLL kernel32 that modINI declares:
 * GetPrivateProfileStringW and WritePrivateProfileStringW, reading and writing real ini files
 * as Windows does. Mono loads it as libkernel32.so from the folder of ObtaRia.exe. Visual
 * Basic passes a Declare's ByVal strings by reference, and Mono hands them all over as one
 * byte a character. Paths may hold backslashes, which are turned into slashes here. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

/* The path as this machine writes it: backslashes become slashes. */
static char *local_path(const char *s)
{
    char *out, *p;
    if (!s) return NULL;
    out = strdup(s);
    for (p = out; *p; p++)
        if (*p == '\\') *p = '/';
    return out;
}

static char *trim(char *s)
{
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

/* The file's lines, each without its line end; NULL when the file cannot be read. */
static char **read_lines(const char *path, int *count)
{
    FILE *f = fopen(path, "rb");
    char **lines = NULL, buf[4096];
    int n = 0;
    if (!f) return NULL;
    while (fgets(buf, sizeof buf, f)) {
        buf[strcspn(buf, "\r\n")] = 0;
        lines = realloc(lines, (n + 1) * sizeof *lines);
        lines[n++] = strdup(buf);
    }
    fclose(f);
    *count = n;
    return lines;
}

/* Is this line the header of the section? */
static int is_section(const char *line, const char *section)
{
    char tmp[4096], *t, *end;
    snprintf(tmp, sizeof tmp, "%s", line);
    t = trim(tmp);
    if (*t != '[' || !(end = strchr(t, ']'))) return -1;
    *end = 0;
    return strcasecmp(trim(t + 1), section) == 0;
}

/* The value when the line holds the key, else NULL; the value lands in tmp. */
static char *key_value(const char *line, const char *key, char *tmp, size_t size)
{
    char *eq, *v;
    snprintf(tmp, size, "%s", line);
    if (!(eq = strchr(tmp, '='))) return NULL;
    *eq = 0;
    if (strcasecmp(trim(tmp), key) != 0) return NULL;
    v = trim(eq + 1);
    if (strlen(v) >= 2 && (*v == '"' || *v == '\'') && v[strlen(v) - 1] == *v) {
        v[strlen(v) - 1] = 0;
        v++;
    }
    return v;
}

int GetPrivateProfileStringW(const char *app, const char *key, const char *def,
                             char *buffer, int size, const char *file)
{
    char *path, *dflt, tmp[4096], *found = NULL, *result;
    char **lines;
    int n = 0, i, in = 0, len;
    if (size <= 0) return 0;
    path = local_path(file);
    dflt = def ? strdup(def) : NULL;
    lines = path ? read_lines(path, &n) : NULL;
    for (i = 0; lines && i < n && !found; i++) {
        int s = is_section(lines[i], app ? app : "");
        if (s >= 0) in = s;
        else if (in && key) found = key_value(lines[i], key, tmp, sizeof tmp);
    }
    result = found ? found : (dflt ? trim(dflt) : "");
    len = (int)strlen(result);
    if (len > size - 1) len = size - 1;
    memcpy(buffer, result, len);
    buffer[len] = 0;
    for (i = 0; i < n; i++) free(lines[i]);
    free(lines); free(path); free(dflt);
    return len;
}

int WritePrivateProfileStringW(const char *app, const char *key, const char *value,
                               const char *file)
{
    char *path = local_path(file), tmp[4096];
    char **lines;
    int n = 0, i, in = 0, sec_end = -1, hit = -1;
    FILE *f = NULL;
    if (path && app) {
        lines = read_lines(path, &n);
        if (!lines) n = 0;
        for (i = 0; i < n; i++) {
            int s = is_section(lines[i], app);
            if (s >= 0) { in = s; if (s) sec_end = i + 1; continue; }
            if (!in) continue;
            if (trim(strcpy(tmp, lines[i]))[0]) sec_end = i + 1;
            if (key && hit < 0 && key_value(lines[i], key, tmp, sizeof tmp)) hit = i;
        }
        if ((f = fopen(path, "wb"))) {
            for (i = 0; i < n; i++) {
                if (i != hit) fprintf(f, "%s\r\n", lines[i]);
                else if (value) fprintf(f, "%s=%s\r\n", key, value);
                if (i + 1 == sec_end && hit < 0 && key && value) fprintf(f, "%s=%s\r\n", key, value);
            }
            if (sec_end < 0 && key && value) fprintf(f, "[%s]\r\n%s=%s\r\n", app, key, value);
            fclose(f);
        }
        for (i = 0; i < n; i++) free(lines[i]);
        free(lines);
    }
    free(path);
    return f != NULL;
}
