/* Stand-in for the two native exports of Tobit David's DvApi32.dll (see README).
 * The item arrives as a pointer to the fields of DvApi32.MailItem: the path of the item file
 * ("Name: value" header lines, an empty line, the body), then the path of its side files without
 * their endings (attachment n is parts.$0n, beside the item or packed away). */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <time.h>

typedef struct { const char *path; const char *parts; } item_t;

/* The whole file, with a NUL after it; its length in size when size isn't NULL. */
static char *read_item(const char *path, long *size)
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
    if (text && size) *size = n;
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

/* data as base64, in lines of 76 characters */
static void base64(FILE *out, const unsigned char *data, long n)
{
    static const char digits[] = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/";
    long i;
    for (i = 0; i < n; i += 3) {
        unsigned long v = (unsigned long)data[i] << 16 | (i + 1 < n ? data[i + 1] << 8 : 0) | (i + 2 < n ? data[i + 2] : 0);
        fprintf(out, "%c%c%c%c", digits[v >> 18], digits[v >> 12 & 63],
                i + 1 < n ? digits[v >> 6 & 63] : '=', i + 2 < n ? digits[v & 63] : '=');
        if ((i / 3 + 1) % 19 == 0 || i + 3 >= n) fputs("\r\n", out);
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
    char tmp[] = "/tmp/dvemlXXXXXX.tmp", value[1024], zone[8], names[1024], part[1024], *name, *next;
    struct tm tm;
    char *text, *data;
    FILE *out;
    int fd, i;
    long size;
    if (!item || !item->path || !(text = read_item(item->path, NULL))) return 0;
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
    fputs("MIME-Version: 1.0\r\n", out);
    /* With attachments: multipart/mixed, the body first, then each listed attachment from its
     * part file; a part file past the listed names (a placeholder) is none. */
    field(text, "Attachments", names, sizeof names);
    if (!names[0]) {
        fprintf(out, "Content-Type: text/plain; charset=utf-8\r\n\r\n%s", body(text));
    } else {
        fprintf(out, "Content-Type: multipart/mixed; boundary=\"dvapi32-part\"\r\n\r\n"
                     "--dvapi32-part\r\nContent-Type: text/plain; charset=utf-8\r\n\r\n%s\r\n", body(text));
        for (name = names, i = 0; name; name = next, i++) {
            if ((next = strchr(name, ','))) *next++ = 0;
            while (*name == ' ') name++;
            snprintf(part, sizeof part, "%s.$%02X", item->parts, i);
            if (!(data = read_item(part, &size))) { fclose(out); remove(tmp); free(text); return 0; }
            fprintf(out, "--dvapi32-part\r\nContent-Type: application/octet-stream; name=\"%s\"\r\n"
                         "Content-Transfer-Encoding: base64\r\n"
                         "Content-Disposition: attachment; filename=\"%s\"\r\n\r\n", name, name);
            base64(out, (unsigned char *)data, size);
            free(data);
        }
        fputs("--dvapi32-part--\r\n", out);
    }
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
    if (!item || !item->path || !path || !(text = read_item(item->path, NULL))) return 0;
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
