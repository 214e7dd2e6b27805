/*
 * Stand-in for GDI+'s JPEG metadata writing, which libgdiplus lacks.
 * Windows' GDI+ keeps an image's property items (EXIF tags) when it saves a JPEG;
 * libgdiplus writes none. This library exports GdipSaveImageToFile, calls the real one
 * from libgdiplus, and when the file written is a JPEG puts into it an APP1 "Exif" segment
 * built from the image's property items: a little-endian TIFF structure with IFD0, the
 * Exif sub-IFD (pointer tag 34665) and the GPS sub-IFD (pointer tag 34853).
 * Mono loads it in place of libgdiplus through a dllmap (see build.sh); every other Gdip*
 * call resolves through its dependency on libgdiplus.
 * Tag values are copied as libgdiplus hands them over, in the byte order of the file they
 * came from: photos must be little-endian ("II").
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

typedef struct { uint32_t id; uint32_t length; uint16_t type; void *value; } PropertyItem;
typedef int (*SaveFn)(void *, const uint16_t *, const void *, const void *);

extern int GdipGetPropertySize(void *image, uint32_t *totalBufferSize, uint32_t *numProperties);
extern int GdipGetAllPropertyItems(void *image, uint32_t totalBufferSize, uint32_t numProperties, PropertyItem *allItems);

typedef struct { uint16_t tag, type; uint32_t count, len; const unsigned char *val; } Entry;

static const int type_size[] = {0, 1, 1, 2, 4, 8, 1, 1, 2, 4, 8, 4, 8};

static void put16(unsigned char *p, uint32_t v) { p[0] = v & 0xff; p[1] = (v >> 8) & 0xff; }
static void put32(unsigned char *p, uint32_t v) { put16(p, v & 0xffff); put16(p + 2, v >> 16); }

/* 0 IFD0, 1 Exif sub-IFD, 2 GPS sub-IFD, -1 left out (pointers rebuilt here, offsets into
   the old file, GDI+'s own thumbnail and table items) */
static int ifd_of(uint32_t id)
{
    if (id <= 31) return 2;
    if (id == 34665 || id == 34853 || id == 40965 || id == 273 || id == 279 || id == 513 || id == 514) return -1;
    if (id >= 0x5000 && id < 0x6000) return -1;
    if (id == 33434 || id == 33437 || (id >= 34850 && id <= 34867) || (id >= 36864 && id < 40000) || (id >= 40960 && id < 50000)) return 1;
    return id > 0xffff ? -1 : 0;
}

static int by_tag(const void *a, const void *b) { return ((const Entry *)a)->tag - ((const Entry *)b)->tag; }

static size_t ifd_size(const Entry *e, int n)
{
    size_t s = 2 + 12 * (size_t)n + 4;
    for (int i = 0; i < n; i++)
        if (e[i].len > 4) s += e[i].len + (e[i].len & 1);
    return s;
}

static void put_ifd(unsigned char *tiff, size_t off, Entry *e, int n)
{
    size_t data = off + 2 + 12 * (size_t)n + 4;
    qsort(e, n, sizeof(Entry), by_tag);
    put16(tiff + off, n);
    for (int i = 0; i < n; i++) {
        unsigned char *p = tiff + off + 2 + 12 * i;
        put16(p, e[i].tag);
        put16(p + 2, e[i].type);
        put32(p + 4, e[i].count);
        if (e[i].len <= 4) {
            memcpy(p + 8, e[i].val, e[i].len);
        } else {
            put32(p + 8, data);
            memcpy(tiff + data, e[i].val, e[i].len);
            data += e[i].len + (e[i].len & 1);
        }
    }
    put32(tiff + off + 2 + 12 * n, 0);
}

/* The APP1 segment's bytes, or NULL when the image has no item to write. */
static unsigned char *build_app1(void *image, size_t *app1_len)
{
    uint32_t total = 0, num = 0;
    if (GdipGetPropertySize(image, &total, &num) != 0 || num == 0) return NULL;
    PropertyItem *items = malloc(total);
    Entry *e = calloc(3 * (num + 2), sizeof(Entry));
    Entry *lists[3] = {e, e + num + 2, e + 2 * (num + 2)};
    int counts[3] = {0, 0, 0};
    unsigned char ptr[2][4];
    unsigned char *seg = NULL;
    if (!items || !e || GdipGetAllPropertyItems(image, total, num, items) != 0) goto done;

    for (uint32_t i = 0; i < num; i++) {
        int k = ifd_of(items[i].id);
        int t = items[i].type;
        if (k < 0 || t < 1 || t > 12 || items[i].length == 0) continue;
        Entry *x = &lists[k][counts[k]++];
        x->tag = items[i].id; x->type = t; x->len = items[i].length;
        x->count = items[i].length / type_size[t];
        x->val = items[i].value;
    }
    /* pointers to the sub-IFDs, their values set once the sizes are known */
    for (int k = 1; k <= 2; k++)
        if (counts[k]) {
            Entry *x = &lists[0][counts[0]++];
            x->tag = k == 1 ? 34665 : 34853; x->type = 4; x->count = 1; x->len = 4; x->val = ptr[k - 1];
        }
    size_t s0 = ifd_size(lists[0], counts[0]);
    size_t s1 = counts[1] ? ifd_size(lists[1], counts[1]) : 0;
    size_t s2 = counts[2] ? ifd_size(lists[2], counts[2]) : 0;
    size_t tiff_len = 8 + s0 + s1 + s2;
    if (tiff_len + 8 > 0xffff) goto done;
    put32(ptr[0], 8 + s0);
    put32(ptr[1], 8 + s0 + s1);

    *app1_len = 4 + 6 + tiff_len;
    seg = calloc(1, *app1_len);
    seg[0] = 0xff; seg[1] = 0xe1;
    seg[2] = (*app1_len - 2) >> 8; seg[3] = (*app1_len - 2) & 0xff;
    memcpy(seg + 4, "Exif\0\0", 6);
    unsigned char *tiff = seg + 10;
    memcpy(tiff, "II*\0", 4);
    put32(tiff + 4, 8);
    put_ifd(tiff, 8, lists[0], counts[0]);
    if (counts[1]) put_ifd(tiff, 8 + s0, lists[1], counts[1]);
    if (counts[2]) put_ifd(tiff, 8 + s0 + s1, lists[2], counts[2]);
done:
    free(items);
    free(e);
    return seg;
}

static char *utf8_path(const uint16_t *w)
{
    size_t n = 0;
    while (w[n]) n++;
    char *s = malloc(3 * n + 1), *p = s;
    for (size_t i = 0; i < n; i++) {
        uint32_t c = w[i];
        if (c >= 0xd800 && c < 0xdc00 && i + 1 < n) c = 0x10000 + ((c - 0xd800) << 10) + (w[++i] - 0xdc00);
        if (c < 0x80) *p++ = c;
        else if (c < 0x800) { *p++ = 0xc0 | c >> 6; *p++ = 0x80 | (c & 0x3f); }
        else if (c < 0x10000) { *p++ = 0xe0 | c >> 12; *p++ = 0x80 | ((c >> 6) & 0x3f); *p++ = 0x80 | (c & 0x3f); }
        else { *p++ = 0xf0 | c >> 18; *p++ = 0x80 | ((c >> 12) & 0x3f); *p++ = 0x80 | ((c >> 6) & 0x3f); *p++ = 0x80 | (c & 0x3f); }
    }
    *p = 0;
    return s;
}

/* Puts the segment after SOI and the JFIF APP0 segment, if there is one. */
static void insert_app1(const char *path, const unsigned char *seg, size_t seg_len)
{
    FILE *f = fopen(path, "rb");
    if (!f) return;
    fseek(f, 0, SEEK_END);
    long n = ftell(f);
    fseek(f, 0, SEEK_SET);
    unsigned char *buf = n > 4 ? malloc(n) : NULL;
    int ok = buf && fread(buf, 1, n, f) == (size_t)n;
    fclose(f);
    if (ok && buf[0] == 0xff && buf[1] == 0xd8) {
        long at = 2;
        if (buf[2] == 0xff && buf[3] == 0xe0) at = 4 + ((buf[4] << 8) | buf[5]);
        f = fopen(path, "wb");
        if (f) {
            fwrite(buf, 1, at, f);
            fwrite(seg, 1, seg_len, f);
            fwrite(buf + at, 1, n - at, f);
            fclose(f);
        }
    }
    free(buf);
}

int GdipSaveImageToFile(void *image, const uint16_t *filename, const void *encoder, const void *params)
{
    static SaveFn real;
    if (!real) real = (SaveFn)dlsym(RTLD_NEXT, "GdipSaveImageToFile");
    if (!real) real = (SaveFn)dlsym(dlopen("libgdiplus.so.0", RTLD_LAZY), "GdipSaveImageToFile");
    int status = real(image, filename, encoder, params);
    if (status != 0) return status;
    size_t seg_len = 0;
    unsigned char *seg = build_app1(image, &seg_len);
    if (seg) {
        char *path = utf8_path(filename);
        insert_app1(path, seg, seg_len);
        free(path);
        free(seg);
    }
    return status;
}
