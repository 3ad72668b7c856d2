/* Stand-in for the handheld device: shared helpers (see device.h). */
#include "device.h"
#include <stdarg.h>
#include <stdlib.h>
#include <string.h>

void dev_file(const char *name, char *out, size_t n)
{
    const char *dir = getenv("SELVEMEX_DEVICE");
    snprintf(out, n, "%s/%s", dir && *dir ? dir : ".", name);
}

void dev_path16(const wchar16 *path, char *out, size_t n)
{
    char name[1024], *p;
    u16_to_u8(path, name, sizeof name);
    for (p = name; *p; p++)
        if (*p == '\\') *p = '/';
    if (name[0] == '/' && path[0] != '\\') { snprintf(out, n, "%s", name); return; }
    for (p = name; *p == '/'; p++) ;
    dev_file(p, out, n);
}

void u16_to_u8(const wchar16 *s, char *out, size_t n)
{
    size_t o = 0;
    for (; s && *s; s++) {
        uint32_t c = *s;
        char b[4]; size_t k;
        if (c >= 0xD800 && c < 0xDC00 && s[1] >= 0xDC00 && s[1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (*++s - 0xDC00);
        if (c < 0x80) { b[0] = c; k = 1; }
        else if (c < 0x800) { b[0] = 0xC0 | c >> 6; b[1] = 0x80 | (c & 63); k = 2; }
        else if (c < 0x10000) { b[0] = 0xE0 | c >> 12; b[1] = 0x80 | (c >> 6 & 63); b[2] = 0x80 | (c & 63); k = 3; }
        else { b[0] = 0xF0 | c >> 18; b[1] = 0x80 | (c >> 12 & 63); b[2] = 0x80 | (c >> 6 & 63); b[3] = 0x80 | (c & 63); k = 4; }
        if (o + k >= n) break;
        memcpy(out + o, b, k); o += k;
    }
    if (n) out[o] = 0;
}

size_t u8_to_u16(const char *s, wchar16 *out, size_t n)
{
    const unsigned char *p = (const unsigned char *)s;
    size_t o = 0;
    if (!out || !n) return 0;
    while (p && *p) {
        uint32_t c = *p++;
        if (c >= 0xF0) { c = (c & 7) << 18; c |= (*p++ & 63) << 12; c |= (*p++ & 63) << 6; c |= *p++ & 63; }
        else if (c >= 0xE0) { c = (c & 15) << 12; c |= (*p++ & 63) << 6; c |= *p++ & 63; }
        else if (c >= 0xC0) { c = (c & 31) << 6; c |= *p++ & 63; }
        if (c >= 0x10000) {
            if (o + 2 >= n) break;
            out[o++] = 0xD800 + ((c - 0x10000) >> 10);
            out[o++] = 0xDC00 + ((c - 0x10000) & 0x3FF);
        } else {
            if (o + 1 >= n) break;
            out[o++] = c;
        }
    }
    out[o] = 0;
    return o;
}

int dev_append(const char *name, const char *fmt, ...)
{
    char path[1024];
    va_list ap;
    FILE *f;
    dev_file(name, path, sizeof path);
    if (!(f = fopen(path, "a"))) return 0;
    va_start(ap, fmt);
    vfprintf(f, fmt, ap);
    va_end(ap);
    fputc('\n', f);
    fclose(f);
    return 1;
}

FILE *dev_open_filled(const char *name, char *out, size_t n)
{
    FILE *f;
    dev_file(name, out, n);
    if (!(f = fopen(out, "r"))) return 0;
    if (fgetc(f) == EOF) { fclose(f); return 0; }
    rewind(f);
    return f;
}

int dev_readline(FILE *f, char *out, size_t n)
{
    size_t l;
    if (!fgets(out, n, f)) return 0;
    l = strlen(out);
    while (l && (out[l - 1] == '\n' || out[l - 1] == '\r')) out[--l] = 0;
    return 1;
}

uint32_t dev_new_handle(void)
{
    static uint32_t next = 0x100;
    return __sync_add_and_fetch(&next, 1);
}
