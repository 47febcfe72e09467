/*
 * Stand-in for the two INI calls of the Windows DLL kernel32 that ResizePic declares
 * (GetPrivateProfileStringA and WritePrivateProfileStringA), for running under Mono where
 * there is no kernel32. Built into libkernel32.so beside the program by kernel32.targets.
 * Section and key names match without regard to case; values are trimmed of blanks.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <stdint.h>

/* Reads the whole file; NULL when it can't be read. */
static char *read_file(const char *path, size_t *len)
{
    FILE *f = fopen(path, "rb");
    if (!f)
        return NULL;
    fseek(f, 0, SEEK_END);
    long n = ftell(f);
    fseek(f, 0, SEEK_SET);
    char *buf = malloc(n + 1);
    *len = fread(buf, 1, n, f);
    buf[*len] = 0;
    fclose(f);
    return buf;
}

/* Start and length of a line's text between blanks and the line end. */
static void trim(const char *s, const char *end, const char **b, size_t *n)
{
    while (s < end && (*s == ' ' || *s == '\t'))
        s++;
    while (end > s && (end[-1] == ' ' || end[-1] == '\t' || end[-1] == '\r' || end[-1] == '\n'))
        end--;
    *b = s;
    *n = end - s;
}

static int same(const char *a, size_t n, const char *name)
{
    return strlen(name) == n && strncasecmp(a, name, n) == 0;
}

/* Where the section's header line and its last line end, and where the key's line starts and
 * ends, as offsets into buf; -1 where not found. */
typedef struct { long sec_end, key_start, key_end; const char *value; size_t value_len; } spot;

static spot find(const char *buf, size_t len, const char *section, const char *key)
{
    spot s = { -1, -1, -1, NULL, 0 };
    int in = 0;
    const char *p = buf, *end = buf + len;
    while (p < end) {
        const char *nl = memchr(p, '\n', end - p);
        const char *le = nl ? nl + 1 : end;
        const char *t;
        size_t n;
        trim(p, le, &t, &n);
        if (n >= 2 && t[0] == '[' && t[n - 1] == ']') {
            if (in)
                break;
            in = same(t + 1, n - 2, section);
            if (in)
                s.sec_end = le - buf;
        } else if (in) {
            if (n > 0)
                s.sec_end = le - buf;
            const char *eq = memchr(t, '=', n);
            if (eq && s.key_start < 0) {
                const char *k;
                size_t kn;
                trim(t, eq, &k, &kn);
                if (same(k, kn, key)) {
                    s.key_start = p - buf;
                    s.key_end = le - buf;
                    trim(eq + 1, t + n, &s.value, &s.value_len);
                }
            }
        }
        p = le;
    }
    return s;
}

uint32_t GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                                  char *out, uint32_t size, const char *path)
{
    if (size == 0)
        return 0;
    size_t len = 0;
    char *buf = read_file(path, &len);
    const char *v = def ? def : "";
    size_t n = strlen(v);
    if (buf) {
        spot s = find(buf, len, section, key);
        if (s.value) {
            v = s.value;
            n = s.value_len;
        }
    }
    if (n > size - 1)
        n = size - 1;
    memcpy(out, v, n);
    out[n] = 0;
    free(buf);
    return (uint32_t)n;
}

int64_t WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                                   const char *path)
{
    size_t len = 0;
    char *buf = read_file(path, &len);
    spot s = buf ? find(buf, len, section, key) : (spot){ -1, -1, -1, NULL, 0 };
    FILE *f = fopen(path, "wb");
    if (!f) {
        free(buf);
        return 0;
    }
    if (!value)
        value = "";
    long head = s.key_start >= 0 ? s.key_start : s.sec_end >= 0 ? s.sec_end : (long)len;
    long tail = s.key_start >= 0 ? s.key_end : head;
    fwrite(buf, 1, head, f);
    if (s.sec_end < 0) {
        if (len > 0 && buf[len - 1] != '\n')
            fputs("\r\n", f);
        fprintf(f, "[%s]\r\n", section);
    } else if (s.key_start < 0 && head > 0 && buf[head - 1] != '\n') {
        fputs("\r\n", f);
    }
    fprintf(f, "%s=%s\r\n", key, value);
    fwrite(buf + tail, 1, len - tail, f);
    free(buf);
    return fclose(f) == 0;
}
