/*
 * Stand-in for Windows' shell32.dll, built into libshell32.so beside the exe, which Mono loads
 * for DllImport("shell32.dll"). It holds only the three functions that frmSet calls:
 * ExtractIconEx reads icon groups out of a PE file and hands them back as libgdiplus bitmaps
 * (an HICON under Mono), CommandLineToArgvW splits a command line by Windows' rules, and
 * SHChangeNotify does nothing, as there is no shell here to tell.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

typedef unsigned short wchar16;

/* libgdiplus: loads an image file (UTF-16 path) into a GpBitmap; 0 is Ok. */
extern int GdipCreateBitmapFromFile(const wchar16 *filename, void **bitmap);

#define RT_ICON 3
#define RT_GROUP_ICON 14

static unsigned rd16(const unsigned char *p) { return p[0] | (p[1] << 8); }
static unsigned rd32(const unsigned char *p) { return rd16(p) | ((unsigned)rd16(p + 2) << 16); }

struct pe {
    unsigned char *data;
    size_t size;
    size_t sections, nsections;
    size_t rsrc; /* file offset of the resource directory */
};

static size_t rva_to_offset(const struct pe *pe, unsigned rva)
{
    for (size_t i = 0; i < pe->nsections; i++) {
        const unsigned char *s = pe->data + pe->sections + i * 40;
        unsigned va = rd32(s + 12), vsize = rd32(s + 8), raw = rd32(s + 20), rawsize = rd32(s + 16);
        if (vsize < rawsize) vsize = rawsize;
        if (rva >= va && rva < va + vsize) return raw + (rva - va);
    }
    return 0;
}

static int pe_open(struct pe *pe, const char *file)
{
    memset(pe, 0, sizeof *pe);
    FILE *f = fopen(file, "rb");
    if (!f) return 0;
    fseek(f, 0, SEEK_END);
    long n = ftell(f);
    fseek(f, 0, SEEK_SET);
    if (n < 64 || !(pe->data = malloc(n)) || fread(pe->data, 1, n, f) != (size_t)n) {
        fclose(f);
        return 0;
    }
    fclose(f);
    pe->size = n;
    size_t h = rd32(pe->data + 0x3c);
    if (h + 24 > pe->size || memcmp(pe->data + h, "PE\0\0", 4)) return 0;
    const unsigned char *coff = pe->data + h + 4;
    pe->nsections = rd16(coff + 2);
    size_t opt = h + 24, optsize = rd16(coff + 16);
    pe->sections = opt + optsize;
    if (pe->sections + pe->nsections * 40 > pe->size) return 0;
    unsigned magic = rd16(pe->data + opt);
    size_t dirs = opt + (magic == 0x20b ? 112 : 96);
    unsigned ndirs = rd32(pe->data + opt + (magic == 0x20b ? 108 : 92));
    if (ndirs < 3 || dirs + 24 > pe->size) return 0;
    unsigned rsrc_rva = rd32(pe->data + dirs + 16);
    if (!rsrc_rva) return 0;
    pe->rsrc = rva_to_offset(pe, rsrc_rva);
    return pe->rsrc != 0 && pe->rsrc + 16 <= pe->size;
}

/* Entry number 'index' of the resource directory at 'dir' (offsets within the resource section),
 * in the order they are stored: named entries, then ids ascending, as Windows counts them. */
static int dir_entry(const struct pe *pe, unsigned dir, unsigned index, unsigned *name, unsigned *target)
{
    const unsigned char *d = pe->data + pe->rsrc + dir;
    if (pe->rsrc + dir + 16 > pe->size) return 0;
    unsigned count = rd16(d + 12) + rd16(d + 14);
    if (index >= count || pe->rsrc + dir + 16 + (index + 1) * 8 > pe->size) return 0;
    *name = rd32(d + 16 + index * 8);
    *target = rd32(d + 20 + index * 8);
    return 1;
}

static int find_id(const struct pe *pe, unsigned dir, unsigned id, unsigned *target)
{
    unsigned name;
    for (unsigned i = 0; dir_entry(pe, dir, i, &name, target); i++)
        if (name == id) return 1;
    return 0;
}

/* The first language's data of a resource subdirectory: its bytes and size. */
static const unsigned char *leaf_data(const struct pe *pe, unsigned target, unsigned *size)
{
    unsigned name;
    while (target & 0x80000000u)
        if (!dir_entry(pe, target & 0x7fffffffu, 0, &name, &target)) return NULL;
    const unsigned char *e = pe->data + pe->rsrc + target;
    if (pe->rsrc + target + 8 > pe->size) return NULL;
    size_t off = rva_to_offset(pe, rd32(e));
    *size = rd32(e + 4);
    if (!off || off + *size > pe->size) return NULL;
    return pe->data + off;
}

/* Builds an .ico file of one image of the group, the one whose width is nearest 'want', and
 * loads it with libgdiplus. */
static void *load_icon(const struct pe *pe, unsigned icons, const unsigned char *grp, unsigned grpsize, unsigned want)
{
    unsigned count = grpsize >= 6 ? rd16(grp + 4) : 0, best = count, bestdiff = 0;
    for (unsigned i = 0; i < count && 6 + (i + 1) * 14 <= grpsize; i++) {
        const unsigned char *e = grp + 6 + i * 14;
        unsigned w = e[0] ? e[0] : 256, diff = w > want ? w - want : want - w;
        if (best == count || diff < bestdiff || (diff == bestdiff && rd16(e + 6) > rd16(grp + 6 + best * 14 + 6)))
            best = i, bestdiff = diff;
    }
    if (best == count) return NULL;
    const unsigned char *e = grp + 6 + best * 14;
    unsigned target, size;
    if (!find_id(pe, icons, rd16(e + 12), &target)) return NULL;
    const unsigned char *img = leaf_data(pe, target, &size);
    if (!img) return NULL;

    char path[] = "/tmp/shell32-icon-XXXXXX";
    int fd = mkstemp(path);
    if (fd < 0) return NULL;
    unsigned char head[22] = {0, 0, 1, 0, 1, 0};
    memcpy(head + 6, e, 8);
    for (int i = 0; i < 4; i++) head[14 + i] = (unsigned char)(size >> (8 * i));
    head[18] = 22;
    FILE *f = fdopen(fd, "wb");
    int ok = f && fwrite(head, 1, 22, f) == 22 && fwrite(img, 1, size, f) == size;
    if (f) fclose(f); else close(fd);
    void *bitmap = NULL;
    if (ok) {
        wchar16 wpath[sizeof path];
        for (size_t i = 0; i < sizeof path; i++) wpath[i] = (unsigned char)path[i];
        if (GdipCreateBitmapFromFile(wpath, &bitmap) != 0) bitmap = NULL;
    }
    unlink(path);
    return bitmap;
}

unsigned ExtractIconEx(const char *file, int index, void **large, void **small, unsigned n)
{
    struct pe pe = {0};
    unsigned done = 0, name, groups, icons, target, size;
    if (index >= 0 && pe_open(&pe, file) && find_id(&pe, 0, RT_GROUP_ICON, &groups) &&
        find_id(&pe, 0, RT_ICON, &icons) && (groups & icons & 0x80000000u)) {
        groups &= 0x7fffffffu;
        icons &= 0x7fffffffu;
        for (; done < n && dir_entry(&pe, groups, index + done, &name, &target); done++) {
            const unsigned char *grp = leaf_data(&pe, target, &size);
            if (!grp) break;
            if (large) large[done] = load_icon(&pe, icons, grp, size, 32);
            if (small) small[done] = load_icon(&pe, icons, grp, size, 16);
        }
    }
    free(pe.data);
    return done;
}

/* One block: the argv pointers, then the strings. The caller frees it with free(). */
wchar16 **CommandLineToArgvW(const wchar16 *cmd, int *argc)
{
    size_t len = 0;
    while (cmd && cmd[len]) len++;
    size_t most = len / 2 + 2;
    wchar16 **argv = malloc((most + 1) * sizeof *argv + (len + most) * sizeof(wchar16));
    if (!argv) return NULL;
    wchar16 *d = (wchar16 *)(argv + most + 1);
    const wchar16 *s = cmd ? cmd : d;
    int n = 0;

    /* The program name: up to the closing quote, or to the first space; no escapes. */
    argv[n++] = d;
    if (*s == '"') {
        for (s++; *s && *s != '"'; ) *d++ = *s++;
        if (*s) s++;
    } else {
        while (*s && *s != ' ' && *s != '\t') *d++ = *s++;
    }
    *d++ = 0;

    for (;;) {
        while (*s == ' ' || *s == '\t') s++;
        if (!*s) break;
        argv[n++] = d;
        int quoted = 0;
        while (*s && (quoted || (*s != ' ' && *s != '\t'))) {
            if (*s == '\\') {
                size_t slashes = 0;
                while (*s == '\\') slashes++, s++;
                /* Backslashes before a quote are halved; an odd one left over makes the quote
                 * literal. Elsewhere they stay as they are. */
                for (size_t k = 0; k < (*s == '"' ? slashes / 2 : slashes); k++) *d++ = '\\';
                if (*s == '"' && (slashes & 1)) *d++ = *s++;
            } else if (*s == '"') {
                s++;
                if (quoted && *s == '"') *d++ = *s++; /* "" inside quotes is one quote */
                else quoted = !quoted;
            } else {
                *d++ = *s++;
            }
        }
        *d++ = 0;
    }
    argv[n] = NULL;
    *argc = n;
    return argv;
}

void SHChangeNotify(int event, int flags, const void *item1, const void *item2)
{
    (void)event, (void)flags, (void)item1, (void)item2;
}
