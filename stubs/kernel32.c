/* Stand-in for the INI functions of Windows' kernel32.dll (see README), reached through the
 * dllmap in dv2kerio.exe.config: GetPrivateProfileStringA and WritePrivateProfileStringA.
 * Sections and keys match without regard to case; the file name may use "\". */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static void unix_path(const char *name, char *out, size_t size)
{
    char *p;
    snprintf(out, size, "%s", name);
    for (p = out; *p; p++) if (*p == '\\') *p = '/';
}

/* The text between the spaces at both ends of [begin, end). */
static void trim(const char **begin, const char **end)
{
    while (*begin < *end && isspace((unsigned char)**begin)) (*begin)++;
    while (*end > *begin && isspace((unsigned char)(*end)[-1])) (*end)--;
}

static int same(const char *begin, const char *end, const char *name)
{
    return (size_t)(end - begin) == strlen(name) && strncasecmp(begin, name, end - begin) == 0;
}

/* Reads the file into lines; returns the count, or -1 when it can't be read. */
static int read_lines(const char *file, char ***lines)
{
    char buf[4096], path[1024];
    int n = 0;
    FILE *f;
    unix_path(file, path, sizeof path);
    *lines = NULL;
    if (!(f = fopen(path, "r"))) return -1;
    while (fgets(buf, sizeof buf, f)) {
        buf[strcspn(buf, "\r\n")] = 0;
        *lines = realloc(*lines, (n + 1) * sizeof **lines);
        (*lines)[n++] = strdup(buf);
    }
    fclose(f);
    return n;
}

static void free_lines(char **lines, int n)
{
    while (n-- > 0) free(lines[n]);
    free(lines);
}

/* Line index of key in section (or -1); *section_end is the line after the section (or -1). */
static int find(char **lines, int n, const char *section, const char *key, int *section_end)
{
    int i, in = 0;
    *section_end = -1;
    for (i = 0; i < n; i++) {
        const char *b = lines[i], *e = lines[i] + strlen(lines[i]), *eq;
        trim(&b, &e);
        if (b < e && *b == '[') {
            const char *cb = b + 1, *ce = memchr(b, ']', e - b);
            if (in) { *section_end = i; return -1; }
            if (ce) { trim(&cb, &ce); in = same(cb, ce, section); }
            if (in) *section_end = n;
        } else if (in && (eq = memchr(b, '=', e - b))) {
            const char *ke = eq;
            trim(&b, &ke);
            if (same(b, ke, key)) return i;
        }
    }
    return -1;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *out, int size, const char *file)
{
    char **lines;
    const char *value = def ? def : "";
    int n = read_lines(file, &lines), end, i = n > 0 ? find(lines, n, section, key, &end) : -1;
    if (i >= 0) {
        const char *b = strchr(lines[i], '=') + 1, *e = b + strlen(b);
        trim(&b, &e);
        lines[i][e - lines[i]] = 0;
        value = b;
    }
    if (size <= 0) { free_lines(lines, n); return 0; }
    snprintf(out, size, "%s", value);
    free_lines(lines, n);
    return (int)strlen(out);
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *file)
{
    char **lines, path[1024];
    int n = read_lines(file, &lines), end, i, at;
    FILE *f;
    if (n < 0) n = 0;
    i = find(lines, n, section, key, &end);
    unix_path(file, path, sizeof path);
    if (!(f = fopen(path, "w"))) { free_lines(lines, n); return 0; }
    /* Without the key it goes at the end of its section, or into a new section at the end. */
    at = i >= 0 ? i : end >= 0 ? end : n;
    while (end > 0 && i < 0 && at > 0 && lines[at - 1][0] == 0) at--;
    for (int j = 0; j <= n; j++) {
        if (j == at && value) {
            if (i < 0 && end < 0) fprintf(f, "[%s]\r\n", section);
            fprintf(f, "%s=%s\r\n", key, value);
        }
        if (j < n && j != i) fprintf(f, "%s\r\n", lines[j]);
    }
    fclose(f);
    free_lines(lines, n);
    return 1;
}
