/* Stand-in: the pen-data format (STF and PGC, see stubs/README.md) shared by the InkConverterAPI and
 * apdapi stand-ins: reading STF, reading and writing PGC, and the document held in memory.
 * Own code, written from the project's call sites; not the maker's. */
#ifndef PENDATA_H
#define PENDATA_H

#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <stdarg.h>

#define PD_UNUSED __attribute__((unused))

typedef struct {
    long long start, end;   /* ms since 1970-01-01 UTC */
    unsigned colour;        /* 0xRRGGBB */
    int width;              /* 1-48, 0 default, 255 not set */
    int n;                  /* samples */
    int *dt, *x, *y, *f;
} pd_stroke;

typedef struct {
    unsigned a[4];          /* segment, shelf, book, page */
    int n, cap;
    pd_stroke *s;
} pd_page;

typedef struct {
    int refs;
    int version;
    char *serial, *brand, *name, *email, *phone;
    long long tfirst, tlast;
    int has_mac;
    unsigned long long mac;
    int n, cap;
    pd_page *p;
} pd_doc;

/* ---- growing text buffer ---- */
typedef struct { char *b; size_t len, cap; } pd_sb;

static PD_UNUSED void pd_sb_printf(pd_sb *sb, const char *fmt, ...)
{
    va_list ap;
    for (;;) {
        size_t room = sb->cap - sb->len;
        va_start(ap, fmt);
        int k = vsnprintf(sb->b ? sb->b + sb->len : NULL, room, fmt, ap);
        va_end(ap);
        if (k >= 0 && (size_t)k < room) { sb->len += (size_t)k; return; }
        sb->cap = sb->cap * 2 + (size_t)k + 64;
        sb->b = realloc(sb->b, sb->cap);
    }
}

static PD_UNUSED char *pd_strdup(const char *s) { return strdup(s ? s : ""); }

/* ---- documents ---- */
static PD_UNUSED pd_doc *pd_doc_new(void)
{
    pd_doc *d = calloc(1, sizeof *d);
    d->refs = 1; d->version = 1;
    d->serial = pd_strdup(""); d->brand = pd_strdup("");
    d->name = pd_strdup(""); d->email = pd_strdup(""); d->phone = pd_strdup("");
    return d;
}

static PD_UNUSED void pd_stroke_free(pd_stroke *s)
{
    free(s->dt); free(s->x); free(s->y); free(s->f);
    memset(s, 0, sizeof *s);
}

static PD_UNUSED void pd_stroke_alloc(pd_stroke *s, int n)
{
    s->n = n;
    s->dt = calloc(n ? n : 1, sizeof(int)); s->x = calloc(n ? n : 1, sizeof(int));
    s->y = calloc(n ? n : 1, sizeof(int)); s->f = calloc(n ? n : 1, sizeof(int));
}

static PD_UNUSED void pd_stroke_copy(pd_stroke *to, const pd_stroke *from)
{
    *to = *from;
    pd_stroke_alloc(to, from->n);
    memcpy(to->dt, from->dt, from->n * sizeof(int)); memcpy(to->x, from->x, from->n * sizeof(int));
    memcpy(to->y, from->y, from->n * sizeof(int)); memcpy(to->f, from->f, from->n * sizeof(int));
}

static PD_UNUSED void pd_page_clear(pd_page *p)
{
    for (int i = 0; i < p->n; i++) pd_stroke_free(&p->s[i]);
    free(p->s); p->s = NULL; p->n = p->cap = 0;
}

static PD_UNUSED void pd_doc_free(pd_doc *d)
{
    if (!d) return;
    for (int i = 0; i < d->n; i++) pd_page_clear(&d->p[i]);
    free(d->p); free(d->serial); free(d->brand); free(d->name); free(d->email); free(d->phone);
    free(d);
}

static PD_UNUSED void pd_doc_ref(pd_doc *d) { __atomic_add_fetch(&d->refs, 1, __ATOMIC_SEQ_CST); }
static PD_UNUSED void pd_doc_unref(pd_doc *d)
{
    if (d && __atomic_sub_fetch(&d->refs, 1, __ATOMIC_SEQ_CST) == 0) pd_doc_free(d);
}

static PD_UNUSED int pd_addr_eq(const unsigned *a, const unsigned *b)
{
    return a[0] == b[0] && a[1] == b[1] && a[2] == b[2] && a[3] == b[3];
}

/* The page with this address, added at the end when the document has none yet. */
static PD_UNUSED pd_page *pd_doc_page(pd_doc *d, const unsigned *a)
{
    for (int i = 0; i < d->n; i++)
        if (pd_addr_eq(d->p[i].a, a)) return &d->p[i];
    if (d->n == d->cap) { d->cap = d->cap * 2 + 4; d->p = realloc(d->p, d->cap * sizeof(pd_page)); }
    pd_page *p = &d->p[d->n++];
    memset(p, 0, sizeof *p);
    memcpy(p->a, a, sizeof p->a);
    return p;
}

static PD_UNUSED pd_stroke *pd_page_add(pd_page *p)
{
    if (p->n == p->cap) { p->cap = p->cap * 2 + 8; p->s = realloc(p->s, p->cap * sizeof(pd_stroke)); }
    pd_stroke *s = &p->s[p->n++];
    memset(s, 0, sizeof *s);
    return s;
}

/* TIME from the strokes: first start, last end (0 0 without strokes). */
static PD_UNUSED void pd_doc_times(pd_doc *d)
{
    int any = 0;
    d->tfirst = d->tlast = 0;
    for (int i = 0; i < d->n; i++)
        for (int j = 0; j < d->p[i].n; j++) {
            pd_stroke *s = &d->p[i].s[j];
            if (!any || s->start < d->tfirst) d->tfirst = s->start;
            if (!any || s->end > d->tlast) d->tlast = s->end;
            any = 1;
        }
}

/* ---- line reading ---- */
typedef struct { char *buf; char *pos; } pd_lines;

static PD_UNUSED void pd_lines_init(pd_lines *l, const void *data, size_t len)
{
    l->buf = malloc(len + 1);
    memcpy(l->buf, data, len);
    l->buf[len] = 0;
    l->pos = l->buf;
}

/* Next line without its end ("\n", or "\r\n"), NULL at the end. */
static PD_UNUSED char *pd_next_line(pd_lines *l)
{
    if (!l->pos || !*l->pos) return NULL;
    char *line = l->pos, *nl = strchr(line, '\n');
    if (nl) { *nl = 0; l->pos = nl + 1; } else l->pos = NULL;
    size_t k = strlen(line);
    if (k && line[k - 1] == '\r') line[k - 1] = 0;
    return line;
}

/* "KIND rest": returns rest when the line's kind is kind ("" when nothing follows), else NULL. */
static PD_UNUSED const char *pd_kind(const char *line, const char *kind)
{
    size_t k = strlen(kind);
    if (strncmp(line, kind, k)) return NULL;
    if (line[k] == 0) return line + k;
    if (line[k] == ' ') return line + k + 1;
    return NULL;
}

static PD_UNUSED int pd_parse_addr(const char *s, unsigned *a)
{
    char tail;
    return sscanf(s, "%u.%u.%u.%u%c", &a[0], &a[1], &a[2], &a[3], &tail) == 4;
}

/* AA:BB:CC:DD:EE:FF, first byte the highest. */
static PD_UNUSED int pd_parse_mac(const char *s, unsigned long long *mac)
{
    unsigned b[6]; char tail;
    if (sscanf(s, "%2x:%2x:%2x:%2x:%2x:%2x%c", &b[0], &b[1], &b[2], &b[3], &b[4], &b[5], &tail) != 6) return 0;
    *mac = 0;
    for (int i = 0; i < 6; i++) *mac = (*mac << 8) | b[i];
    return 1;
}

/* n sample lines "<dt> <x> <y> <force>" into s. */
static PD_UNUSED int pd_read_samples(pd_lines *l, pd_stroke *s, int n)
{
    pd_stroke_alloc(s, n);
    for (int i = 0; i < n; i++) {
        char *line = pd_next_line(l);
        char tail;
        if (!line || sscanf(line, "%d %d %d %d %c", &s->dt[i], &s->x[i], &s->y[i], &s->f[i], &tail) != 4) return 0;
    }
    return 1;
}

/* ---- STF ----
 * Reads STF into a new document: pages once each in order of first use, strokes with colour 000000
 * and width 255 (not set), end = start + the last sample's dt. With only_mac set, only the strokes
 * after a "MAC <address>" record naming *mac are taken. macs/nmacs, when given, collect the distinct
 * MAC addresses of the strokes. Returns NULL when the data is not STF. */
static PD_UNUSED pd_doc *pd_read_stf(const void *data, size_t len, int only_mac, unsigned long long mac,
                                     unsigned long long **macs, int *nmacs)
{
    pd_lines l;
    pd_lines_init(&l, data, len);
    pd_doc *d = pd_doc_new();
    pd_page *page = NULL;
    unsigned cur[4];
    int have_page = 0, have_mac = 0, ok = 1;
    unsigned long long cur_mac = 0;
    char *line = pd_next_line(&l);
    const char *rest;
    if (!line || !(rest = pd_kind(line, "STF")) || atoi(rest) < 1) ok = 0;
    while (ok && (line = pd_next_line(&l))) {
        if ((rest = pd_kind(line, "SERIAL"))) { free(d->serial); d->serial = pd_strdup(rest); }
        else if ((rest = pd_kind(line, "PAGE"))) { ok = pd_parse_addr(rest, cur); have_page = 1; page = NULL; }
        else if ((rest = pd_kind(line, "MAC"))) { ok = pd_parse_mac(rest, &cur_mac); have_mac = 1; }
        else if ((rest = pd_kind(line, "STROKE"))) {
            long long start; int n; char tail;
            if (!have_page || sscanf(rest, "%lld %d %c", &start, &n, &tail) != 2 || n < 0) { ok = 0; break; }
            pd_stroke s;
            memset(&s, 0, sizeof s);
            if (!pd_read_samples(&l, &s, n)) { pd_stroke_free(&s); ok = 0; break; }
            s.start = start; s.end = start + (n ? s.dt[n - 1] : 0); s.colour = 0; s.width = 255;
            if (macs && have_mac) {
                int k;
                for (k = 0; k < *nmacs && (*macs)[k] != cur_mac; k++) ;
                if (k == *nmacs) { *macs = realloc(*macs, (k + 1) * sizeof **macs); (*macs)[k] = cur_mac; (*nmacs)++; }
            }
            if (only_mac && (!have_mac || cur_mac != mac)) { pd_stroke_free(&s); continue; }
            if (!page) page = pd_doc_page(d, cur);
            *pd_page_add(page) = s;
        }
    }
    free(l.buf);
    if (!ok) { pd_doc_free(d); return NULL; }
    if (only_mac) { d->has_mac = 1; d->mac = mac; }
    pd_doc_times(d);
    return d;
}

/* ---- PGC ---- */

/* STROKE records with their samples, until a line that is not one; used for a whole PGC page and for
 * a stroke stream (apdPenStrokesSetStream). Returns 0 on a malformed record. */
static PD_UNUSED int pd_read_stroke(pd_lines *l, const char *rest, pd_page *p)
{
    long long start, end; unsigned colour; int width, n; char tail;
    if (sscanf(rest, "%lld %lld %x %d %d %c", &start, &end, &colour, &width, &n, &tail) != 5 || n < 0) return 0;
    pd_stroke *s = pd_page_add(p);
    if (!pd_read_samples(l, s, n)) return 0;
    s->start = start; s->end = end; s->colour = colour & 0xFFFFFF; s->width = width;
    return 1;
}

static PD_UNUSED pd_doc *pd_read_pgc(const void *data, size_t len)
{
    pd_lines l;
    pd_lines_init(&l, data, len);
    pd_doc *d = pd_doc_new();
    pd_page *page = NULL;
    int ok = 1;
    char *line = pd_next_line(&l);
    const char *rest;
    if (!line || !(rest = pd_kind(line, "PGC")) || (d->version = atoi(rest)) < 1) ok = 0;
    while (ok && (line = pd_next_line(&l))) {
        if ((rest = pd_kind(line, "SERIAL"))) { free(d->serial); d->serial = pd_strdup(rest); }
        else if ((rest = pd_kind(line, "BRAND"))) { free(d->brand); d->brand = pd_strdup(rest); }
        else if ((rest = pd_kind(line, "OWNER"))) {
            const char *b1 = strchr(rest, '|'), *b2 = b1 ? strchr(b1 + 1, '|') : NULL;
            free(d->name); free(d->email); free(d->phone);
            d->name = b1 ? strndup(rest, b1 - rest) : pd_strdup(rest);
            d->email = b1 ? (b2 ? strndup(b1 + 1, b2 - b1 - 1) : pd_strdup(b1 + 1)) : pd_strdup("");
            d->phone = pd_strdup(b2 ? b2 + 1 : "");
        }
        else if ((rest = pd_kind(line, "TIME"))) ok = sscanf(rest, "%lld %lld", &d->tfirst, &d->tlast) == 2;
        else if ((rest = pd_kind(line, "MAC"))) ok = d->has_mac = pd_parse_mac(rest, &d->mac);
        else if ((rest = pd_kind(line, "PAGE"))) {
            unsigned a[4];
            ok = pd_parse_addr(rest, a);
            if (ok) page = pd_doc_page(d, a);
        }
        else if ((rest = pd_kind(line, "STROKE"))) ok = page && pd_read_stroke(&l, rest, page);
    }
    free(l.buf);
    if (!ok) { pd_doc_free(d); return NULL; }
    return d;
}

static PD_UNUSED void pd_write_strokes(pd_sb *sb, const pd_page *p)
{
    for (int j = 0; j < p->n; j++) {
        const pd_stroke *s = &p->s[j];
        pd_sb_printf(sb, "STROKE %lld %lld %06X %d %d\n", s->start, s->end, s->colour, s->width, s->n);
        for (int k = 0; k < s->n; k++) pd_sb_printf(sb, "%d %d %d %d\n", s->dt[k], s->x[k], s->y[k], s->f[k]);
    }
}

/* The document as PGC text (not NUL-terminated in the count). */
static PD_UNUSED pd_sb pd_write_pgc(const pd_doc *d)
{
    pd_sb sb = {0};
    pd_sb_printf(&sb, "PGC %d\nSERIAL %s\n", d->version, d->serial);
    pd_sb_printf(&sb, *d->brand ? "BRAND %s\n" : "BRAND%s\n", d->brand);
    pd_sb_printf(&sb, "OWNER %s|%s|%s\nTIME %lld %lld\n", d->name, d->email, d->phone, d->tfirst, d->tlast);
    if (d->has_mac) {
        unsigned long long m = d->mac;
        pd_sb_printf(&sb, "MAC %02X:%02X:%02X:%02X:%02X:%02X\n", (unsigned)(m >> 40) & 255, (unsigned)(m >> 32) & 255,
                     (unsigned)(m >> 24) & 255, (unsigned)(m >> 16) & 255, (unsigned)(m >> 8) & 255, (unsigned)m & 255);
    }
    for (int i = 0; i < d->n; i++) {
        const pd_page *p = &d->p[i];
        pd_sb_printf(&sb, "PAGE %u.%u.%u.%u\n", p->a[0], p->a[1], p->a[2], p->a[3]);
        pd_write_strokes(&sb, p);
    }
    return sb;
}

#endif
