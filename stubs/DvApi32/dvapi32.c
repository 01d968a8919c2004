/* Stand-in for the two native exports of Tobit David's DvApi32.dll (see README).
 * The item arrives as a pointer to the fields of DvApi32.MailItem; the first one is the path of
 * the item file ("Name: value" header lines, an empty line, the body). */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <time.h>

typedef struct { const char *path; } item_t;

static char *read_item(const char *path)
{
    FILE *f = fopen(path, "rb");
    long n;
    char *text;
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    n = ftell(f);
    rewind(f);
    text = calloc(n + 1, 1);
    if (text && fread(text, 1, n, f) != (size_t)n) { free(text); text = NULL; }
    fclose(f);
    return text;
}

/* The header value of name, copied into out (empty when the item has none). */
static void field(const char *text, const char *name, char *out, size_t size)
{
    size_t len = strlen(name);
    const char *p = text;
    out[0] = 0;
    while (*p && *p != '\n' && *p != '\r') {
        size_t n = strcspn(p, "\r\n");
        if (n > len && strncasecmp(p, name, len) == 0 && p[len] == ':') {
            const char *v = p + len + 1;
            while (*v == ' ') v++;
            snprintf(out, size, "%.*s", (int)(p + n - v), v);
            return;
        }
        p += n;
        if (*p == '\r') p++;
        if (*p == '\n') p++;
    }
}

static const char *body(const char *text)
{
    const char *b = strstr(text, "\n\n");
    const char *c = strstr(text, "\r\n\r\n");
    if (c && (!b || c < b)) return c + 4;
    return b ? b + 2 : "";
}

/* "dd.mm.yyyy hh:mm:ss" as a struct tm (local time). */
static int parse_time(const char *s, struct tm *tm)
{
    memset(tm, 0, sizeof *tm);
    if (sscanf(s, "%d.%d.%d %d:%d:%d", &tm->tm_mday, &tm->tm_mon, &tm->tm_year,
               &tm->tm_hour, &tm->tm_min, &tm->tm_sec) < 3) return 0;
    tm->tm_mon -= 1;
    tm->tm_year -= 1900;
    tm->tm_isdst = -1;
    return mktime(tm) != (time_t)-1;
}

long long DVEmlFromMailItem(item_t *item, char *file_name)
{
    static const char *days[] = {"Sun", "Mon", "Tue", "Wed", "Thu", "Fri", "Sat"};
    static const char *months[] = {"Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec"};
    char tmp[] = "/tmp/dvemlXXXXXX.tmp", value[1024], zone[8];
    struct tm tm;
    char *text;
    FILE *out;
    int fd;
    if (!item || !item->path || !(text = read_item(item->path))) return 0;
    fd = mkstemps(tmp, 4);
    if (fd < 0 || !(out = fdopen(fd, "wb"))) { free(text); return 0; }
    field(text, "SRFrom", value, sizeof value);
    fprintf(out, "From: %s\r\n", value);
    field(text, "SRTo", value, sizeof value);
    fprintf(out, "To: %s\r\n", value);
    field(text, "Subject", value, sizeof value);
    fprintf(out, "Subject: %s\r\n", value);
    field(text, "StatusTime", value, sizeof value);
    if (parse_time(value, &tm)) {
        strftime(zone, sizeof zone, "%z", &tm);
        fprintf(out, "Date: %s, %02d %s %d %02d:%02d:%02d %s\r\n", days[tm.tm_wday], tm.tm_mday,
                months[tm.tm_mon], tm.tm_year + 1900, tm.tm_hour, tm.tm_min, tm.tm_sec, zone);
    }
    fprintf(out, "MIME-Version: 1.0\r\nContent-Type: text/plain; charset=utf-8\r\n\r\n%s", body(text));
    fclose(out);
    free(text);
    snprintf(file_name, 260, "%s", tmp);
    return 1;
}

static void ical_time(FILE *out, const char *name, const char *text, const char *field_name)
{
    char value[64];
    struct tm tm;
    field(text, field_name, value, sizeof value);
    if (parse_time(value, &tm))
        fprintf(out, "%s:%04d%02d%02dT%02d%02d%02d\r\n", name, tm.tm_year + 1900, tm.tm_mon + 1,
                tm.tm_mday, tm.tm_hour, tm.tm_min, tm.tm_sec);
}

long long DVVCalendarFromCalendarItem(item_t *item, const char *path)
{
    char target[1024], value[1024], *p, *text;
    const char *b;
    FILE *out;
    if (!item || !item->path || !path || !(text = read_item(item->path))) return 0;
    snprintf(target, sizeof target, "%s", path);
    for (p = target; *p; p++) if (*p == '\\') *p = '/';
    if (!(out = fopen(target, "wb"))) { free(text); return 0; }
    fputs("BEGIN:VCALENDAR\r\nVERSION:2.0\r\nBEGIN:VEVENT\r\n", out);
    field(text, "Subject", value, sizeof value);
    fprintf(out, "SUMMARY:%s\r\n", value);
    ical_time(out, "DTSTART", text, "SendTime");
    ical_time(out, "DTEND", text, "StopTime");
    fputs("DESCRIPTION:", out);
    for (b = body(text); *b; b++) {
        if (*b == '\r') continue;
        if (*b == '\n') fputs("\\n", out); else fputc(*b, out);
    }
    fputs("\r\nEND:VEVENT\r\nEND:VCALENDAR\r\n", out);
    fclose(out);
    free(text);
    return 1;
}
