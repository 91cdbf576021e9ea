/* Replacement for the two profile-string calls that form1 declares from kernel32 (Windows only):
 * GetPrivateProfileStringA and WritePrivateProfileStringA on an ini file. Built as libkernel32.so
 * beside the exe, where Mono looks for Lib "kernel32". A '\' in a path is read as '/'. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

static char *trim(char *s)
{
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

static FILE *open_ini(const char *file, const char *mode)
{
    char path[4096], *p;
    snprintf(path, sizeof path, "%s", file);
    for (p = path; *p; p++) if (*p == '\\') *p = '/';
    return fopen(path, mode);
}

/* Reads the file into lines; *count gets their number. */
static char **read_lines(const char *file, int *count)
{
    char line[4096], **lines = NULL;
    FILE *f = open_ini(file, "r");
    *count = 0;
    if (!f) return NULL;
    while (fgets(line, sizeof line, f)) {
        line[strcspn(line, "\n")] = 0;
        lines = realloc(lines, (*count + 1) * sizeof *lines);
        lines[(*count)++] = strdup(line);
    }
    fclose(f);
    return lines;
}

/* Whether the line is "[section]" (1), another section header (-1), or no header (0). */
static int header(const char *line, const char *section)
{
    char buf[4096], *s;
    snprintf(buf, sizeof buf, "%s", line);
    s = trim(buf);
    if (*s != '[' || !strchr(s, ']')) return 0;
    *strchr(s, ']') = 0;
    return strcasecmp(trim(s + 1), section) == 0 ? 1 : -1;
}

/* The value of key in the line "key=value", or NULL. */
static char *value_of(char *buf, const char *key)
{
    char *eq = strchr(buf, '=');
    if (!eq) return NULL;
    *eq = 0;
    return strcasecmp(trim(buf), key) == 0 ? trim(eq + 1) : NULL;
}

/* Index of the key's line in the section (or -1), with the section's header and last line. */
static int find(char **lines, int n, const char *section, const char *key, int *head, int *last)
{
    char buf[4096];
    int i, in = 0, at = -1;
    *head = *last = -1;
    for (i = 0; i < n; i++) {
        int h = header(lines[i], section);
        if (h) {
            in = h > 0;
            if (in && *head < 0) *head = i;
            if (in) *last = i;
            continue;
        }
        if (!in) continue;
        strcpy(buf, lines[i]);
        if (*trim(buf)) *last = i;
        if (at < 0 && value_of(buf, key)) at = i;
    }
    return at;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *out, int size, const char *file)
{
    char buf[4096];
    const char *v = def ? def : "";
    int n, i, head, last, at;
    char **lines;
    if (size <= 0) return 0;
    lines = read_lines(file, &n);
    at = find(lines, n, section, key, &head, &last);
    if (at >= 0) v = value_of(strcpy(buf, lines[at]), key);
    snprintf(out, size, "%s", v);
    for (i = 0; i < n; i++) free(lines[i]);
    free(lines);
    return (int)strlen(out);
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *file)
{
    int n, i, head, last, at;
    char **lines = read_lines(file, &n);
    FILE *f;
    at = find(lines, n, section, key, &head, &last);
    f = open_ini(file, "w");
    if (!f) return 0;
    for (i = 0; i < n; i++) {
        if (i == at) fprintf(f, "%s=%s\n", key, value);
        else fprintf(f, "%s\n", lines[i]);
        if (at < 0 && i == last) fprintf(f, "%s=%s\n", key, value);
        free(lines[i]);
    }
    if (head < 0) fprintf(f, "[%s]\n%s=%s\n", section, key, value);
    free(lines);
    return fclose(f) == 0;
}
