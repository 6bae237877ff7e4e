/* Stand-in for the native apdapi library that Evmetix.nApdApi imports: reads a PGC document in
 * the stand-ins' own format (stubs/README.md) and hands out its pen data, pages, strokes and samples.
 * What the format does not hold (page areas, attachments, attributes, logical books, pidgets) comes
 * back empty. Own code, written from the project's call sites; not the maker's. */
#include <stdint.h>
#include <unistd.h>
#include <pthread.h>
#include "pendata.h"

/* APD_ERROR */
enum { APD_API_OK = 0, APD_API_FAIL, APD_API_INVALIDPARAMETER, APD_API_MISSED_PAD, APD_API_NO_SUCH_PROPERTY,
       APD_API_DUPLICATE_PAGE_ADDRESS_IN_PAD, APD_API_FILE_NOT_EXIST, APD_API_PAD_FILE_IN_USE,
       APD_API_AREA_HAS_NO_POSITION, APD_API_DUPLICATE_AREA_NAME, APD_API_AREA_CANNOT_BE_MAPPED,
       APD_API_BAD_DATA_FORMAT, APD_API_NO_SUCH_PAGE, APD_API_PEN_ID_MISMATCH, APD_API_UNDEFINED_ERROR };

#define API_VERSION "1.0 (stand-in)"

/* Every handle is one of these; those bound to a document hold a reference on it. */
enum { H_PENDATA = 1, H_PAGES, H_PAGE, H_STROKES, H_STROKE, H_BOUNDS, H_ADDR, H_AREAS, H_ATTACHMENTS, H_BOOKS };

typedef struct handle {
    int kind;
    pd_doc *doc;
    int page, stroke;          /* indexes into doc */
    int n, *idx;               /* H_PAGES: the pages' indexes */
    int nitems;                /* items handed out by a collection, freed with it */
    struct handle **items;
    int v[5];                  /* H_BOUNDS: left top right bottom; H_ADDR: segment shelf book page instance */
} handle;

typedef handle *H;

static H h_new(int kind, pd_doc *doc)
{
    H h = calloc(1, sizeof *h);
    h->kind = kind;
    h->doc = doc;
    if (doc) pd_doc_ref(doc);
    return h;
}

static void h_free(H h)
{
    if (!h) return;
    for (int i = 0; i < h->nitems; i++) h_free(h->items[i]);
    free(h->items); free(h->idx);
    pd_doc_unref(h->doc);
    free(h);
}

static H h_item(H coll, H item)
{
    coll->items = realloc(coll->items, (coll->nitems + 1) * sizeof(H));
    coll->items[coll->nitems++] = item;
    return item;
}

static int free_handle(void **p, int kind)
{
    if (!p) return APD_API_INVALIDPARAMETER;
    H h = *p;
    if (h && h->kind != kind) return APD_API_INVALIDPARAMETER;
    h_free(h);
    *p = NULL;
    return APD_API_OK;
}

#define IS(h, k) ((h) && ((H)(h))->kind == (k))
#define NEED(cond) do { if (!(cond)) return APD_API_INVALIDPARAMETER; } while (0)

static pd_page *page_of(H h) { return h->page >= 0 && h->page < h->doc->n ? &h->doc->p[h->page] : NULL; }
static pd_stroke *stroke_of(H h)
{
    pd_page *p = page_of(h);
    return p && h->stroke >= 0 && h->stroke < p->n ? &p->s[h->stroke] : NULL;
}

static void copy_str(char *buf, size_t size, const char *s)
{
    size_t k = strlen(s);
    if (k >= size) k = size - 1;
    memcpy(buf, s, k);
    buf[k] = 0;
}

/* Two-call pattern: a NULL buffer asks for the size only. */
static int give_bytes(void *buf, const void *data, size_t len, uint32_t *size)
{
    NEED(size);
    if (buf) memcpy(buf, data, len);
    *size = (uint32_t)len;
    return APD_API_OK;
}

static H pages_handle(pd_doc *d, int all)
{
    H h = h_new(H_PAGES, d);
    h->n = all ? d->n : 0;
    h->idx = calloc(h->n ? h->n : 1, sizeof(int));
    for (int i = 0; i < h->n; i++) h->idx[i] = i;
    return h;
}

static H page_handle(pd_doc *d, int i) { H h = h_new(H_PAGE, d); h->page = i; return h; }

static H addr_handle(const unsigned *a)
{
    H h = h_new(H_ADDR, NULL);
    for (int i = 0; i < 4; i++) h->v[i] = (int)a[i];
    return h;
}

static void bounds_add(int *v, int *any, const pd_stroke *s)
{
    for (int k = 0; k < s->n; k++) {
        if (!*any || s->x[k] < v[0]) v[0] = s->x[k];
        if (!*any || s->y[k] < v[1]) v[1] = s->y[k];
        if (!*any || s->x[k] > v[2]) v[2] = s->x[k];
        if (!*any || s->y[k] > v[3]) v[3] = s->y[k];
        *any = 1;
    }
}

static H bounds_handle(const pd_page *p, const pd_stroke *only)
{
    H h = h_new(H_BOUNDS, NULL);
    int any = 0;
    if (only) bounds_add(h->v, &any, only);
    else for (int j = 0; p && j < p->n; j++) bounds_add(h->v, &any, &p->s[j]);
    return h;
}

static int out_empty(void **out, int kind) { NEED(out); *out = h_new(kind, NULL); return APD_API_OK; }

/* ---------------- pen data ---------------- */

int apdInitialize(const uint8_t *pData, int32_t dataLength, void **penData)
{
    NEED(penData && (pData || !dataLength) && dataLength >= 0);
    pd_doc *d = pd_read_pgc(pData ? (const void *)pData : "", (size_t)dataLength);
    if (!d) return APD_API_BAD_DATA_FORMAT;
    *penData = h_new(H_PENDATA, d);
    pd_doc_unref(d);
    return APD_API_OK;
}

int apdPenDataFreeHandle(void **penData) { return free_handle(penData, H_PENDATA); }

int apdGetPage(H pd, H addr, void **page)
{
    NEED(IS(pd, H_PENDATA) && IS(addr, H_ADDR) && page);
    unsigned a[4] = { addr->v[0], addr->v[1], addr->v[2], addr->v[3] };
    for (int i = 0; i < pd->doc->n; i++)
        if (pd_addr_eq(pd->doc->p[i].a, a)) { *page = page_handle(pd->doc, i); return APD_API_OK; }
    return APD_API_NO_SUCH_PAGE;
}

int apdGetPages(H pd, void **pages) { NEED(IS(pd, H_PENDATA) && pages); *pages = pages_handle(pd->doc, 1); return APD_API_OK; }
int apdGetRawPages(H pd, void **pages) { return apdGetPages(pd, pages); }
/* Undefined pages are those a loaded pad does not define; the stand-in's pads define none and the
 * format holds no page definitions, so the list is empty. */
int apdGetUndefinedPages(H pd, void **pages) { NEED(IS(pd, H_PENDATA) && pages); *pages = pages_handle(pd->doc, 0); return APD_API_OK; }

int apdGetMagicBoxId(H pd, int32_t *id) { NEED(IS(pd, H_PENDATA) && id); return APD_API_NO_SUCH_PROPERTY; }
int apdGetMagicBoxPageAddress(H pd, void **addr) { NEED(IS(pd, H_PENDATA) && addr); return APD_API_NO_SUCH_PROPERTY; }

int apdGetFullName(H pd, char *buf) { NEED(IS(pd, H_PENDATA) && buf); copy_str(buf, 128, pd->doc->name); return APD_API_OK; }
int apdGetEmailAddress(H pd, char *buf) { NEED(IS(pd, H_PENDATA) && buf); copy_str(buf, 128, pd->doc->email); return APD_API_OK; }
int apdGetMobilePhone(H pd, char *buf) { NEED(IS(pd, H_PENDATA) && buf); copy_str(buf, 128, pd->doc->phone); return APD_API_OK; }
int apdGetPenBrand(H pd, char *buf) { NEED(IS(pd, H_PENDATA) && buf); copy_str(buf, 128, pd->doc->brand); return APD_API_OK; }
int apdGetPenSerial(H pd, char *buf) { NEED(IS(pd, H_PENDATA) && buf); copy_str(buf, 15, pd->doc->serial); return APD_API_OK; }
int apdGetPenSoftwareVersion(H pd, char *buf) { NEED(IS(pd, H_PENDATA) && buf); buf[0] = 0; return APD_API_OK; }
int apdGetProtocolVersion(H pd, char *buf) { NEED(IS(pd, H_PENDATA) && buf); buf[0] = 0; return APD_API_OK; }
int apdGetPenSoftwareVersionNumber(H pd, int16_t *v) { NEED(IS(pd, H_PENDATA) && v); return APD_API_NO_SUCH_PROPERTY; }
int apdGetPgcVersion(H pd, int16_t *v) { NEED(IS(pd, H_PENDATA) && v); *v = (int16_t)pd->doc->version; return APD_API_OK; }
int apdGetDassDiff(H pd, int64_t *v) { NEED(IS(pd, H_PENDATA) && v); return APD_API_NO_SUCH_PROPERTY; }
/* The pen's time of its latest stroke (TIME's last value), in ms. */
int apdGetSystemTime(H pd, int64_t *v) { NEED(IS(pd, H_PENDATA) && v); *v = pd->doc->tlast; return APD_API_OK; }
int apdGetManufacturerData(H pd, void *buf, uint32_t *size) { NEED(IS(pd, H_PENDATA)); return give_bytes(buf, "", 0, size); }
int apdIsBookRequest(H pd, uint8_t *b) { NEED(IS(pd, H_PENDATA) && b); *b = 0; return APD_API_OK; }

int apdGetMacAddressAuthenticator(H pd, uint64_t *mac)
{
    NEED(IS(pd, H_PENDATA) && mac);
    if (!pd->doc->has_mac) return APD_API_NO_SUCH_PROPERTY;
    *mac = pd->doc->mac;
    return APD_API_OK;
}

/* The whole document written back as PGC. */
int apdGetStream(H pd, void *buf, uint32_t *size)
{
    NEED(IS(pd, H_PENDATA));
    pd_sb sb = pd_write_pgc(pd->doc);
    int rc = give_bytes(buf, sb.b, sb.len, size);
    free(sb.b);
    return rc;
}

static void copy_page(pd_doc *to, const pd_page *from)
{
    pd_page *p = pd_doc_page(to, from->a);
    for (int j = 0; j < from->n; j++) pd_stroke_copy(pd_page_add(p), &from->s[j]);
}

static pd_doc *copy_header(const pd_doc *from)
{
    pd_doc *d = pd_doc_new();
    d->version = from->version;
    free(d->serial); free(d->brand); free(d->name); free(d->email); free(d->phone);
    d->serial = pd_strdup(from->serial); d->brand = pd_strdup(from->brand);
    d->name = pd_strdup(from->name); d->email = pd_strdup(from->email); d->phone = pd_strdup(from->phone);
    d->has_mac = from->has_mac; d->mac = from->mac;
    return d;
}

/* The pages of both, in order (a page in both gets the strokes of each); the header of the first. */
int apdMergePenData(H a, H b, void **out)
{
    NEED(IS(a, H_PENDATA) && IS(b, H_PENDATA) && out);
    if (strcmp(a->doc->serial, b->doc->serial)) return APD_API_PEN_ID_MISMATCH;
    pd_doc *d = copy_header(a->doc);
    for (int i = 0; i < a->doc->n; i++) copy_page(d, &a->doc->p[i]);
    for (int i = 0; i < b->doc->n; i++) copy_page(d, &b->doc->p[i]);
    pd_doc_times(d);
    *out = h_new(H_PENDATA, d);
    pd_doc_unref(d);
    return APD_API_OK;
}

/* The pages among the given addresses, in the document's order; addresses it lacks add nothing. */
int apdExtractPenData(H pd, H *addrs, int32_t n, void **out)
{
    NEED(IS(pd, H_PENDATA) && (addrs || !n) && n >= 0 && out);
    for (int k = 0; k < n; k++) NEED(IS(addrs[k], H_ADDR));
    pd_doc *d = copy_header(pd->doc);
    for (int i = 0; i < pd->doc->n; i++)
        for (int k = 0; k < n; k++) {
            unsigned a[4] = { addrs[k]->v[0], addrs[k]->v[1], addrs[k]->v[2], addrs[k]->v[3] };
            if (pd_addr_eq(pd->doc->p[i].a, a)) { copy_page(d, &pd->doc->p[i]); break; }
        }
    pd_doc_times(d);
    *out = h_new(H_PENDATA, d);
    pd_doc_unref(d);
    return APD_API_OK;
}

/* ---------------- logical books (none in the format) ---------------- */

int apdGetLogicalBooks(H pd, void **books) { NEED(IS(pd, H_PENDATA)); return out_empty(books, H_BOOKS); }
int apdGetLogicalBooksByAreaName(H pd, const char *name, void **books) { NEED(IS(pd, H_PENDATA) && name); return out_empty(books, H_BOOKS); }
int apdGetLogicalBooksByPidgetId(H pd, const int32_t *ids, uint32_t n, void **books) { NEED(IS(pd, H_PENDATA) && (ids || !n)); return out_empty(books, H_BOOKS); }
int apdGetLogicalBooksByPidgetType(H pd, int32_t type, void **books) { NEED(IS(pd, H_PENDATA)); return out_empty(books, H_BOOKS); }
int apdLogicalBooksGetCount(H b, uint32_t *count) { NEED(IS(b, H_BOOKS) && count); *count = 0; return APD_API_OK; }
int apdLogicalBooksGetItem(H b, uint32_t index, void **pages) { NEED(IS(b, H_BOOKS) && pages); return APD_API_INVALIDPARAMETER; }
int apdLogicalBooksFreeHandle(void **b) { return free_handle(b, H_BOOKS); }

/* ---------------- pages ---------------- */

int apdPagesGetCount(H h, uint32_t *count) { NEED(IS(h, H_PAGES) && count); *count = (uint32_t)h->n; return APD_API_OK; }

int apdPagesGetItem(H h, uint32_t index, void **page)
{
    NEED(IS(h, H_PAGES) && page && index < (uint32_t)h->n);
    *page = h_item(h, page_handle(h->doc, h->idx[index]));
    return APD_API_OK;
}

int apdPagesFreeHandle(void **h) { return free_handle(h, H_PAGES); }

int apdPageFreeHandle(void **h) { return free_handle(h, H_PAGE); }

int apdPageGetPageAddress(H h, void **addr)
{
    NEED(IS(h, H_PAGE) && addr && page_of(h));
    *addr = addr_handle(page_of(h)->a);
    return APD_API_OK;
}

int apdPageGetPageNumber(H h, int32_t *n) { NEED(IS(h, H_PAGE) && n && page_of(h)); *n = (int32_t)page_of(h)->a[3]; return APD_API_OK; }

int apdPageHasPenStrokes(H h, uint8_t *has) { NEED(IS(h, H_PAGE) && has && page_of(h)); *has = page_of(h)->n > 0; return APD_API_OK; }

int apdPageGetPenStrokes(H h, void **strokes)
{
    NEED(IS(h, H_PAGE) && strokes && page_of(h));
    H s = h_new(H_STROKES, h->doc);
    s->page = h->page;
    *strokes = s;
    return APD_API_OK;
}

/* The format keeps the strokes as the pen gave them, so raw strokes are the strokes. */
int apdPageGetRawPenStrokes(H h, void **strokes) { return apdPageGetPenStrokes(h, strokes); }

int apdPageGetBounds(H h, void **bounds) { NEED(IS(h, H_PAGE) && bounds && page_of(h)); *bounds = bounds_handle(page_of(h), NULL); return APD_API_OK; }

int apdPageGetPageAreas(H h, void **areas) { NEED(IS(h, H_PAGE)); return out_empty(areas, H_AREAS); }
int apdPageGetPageArea(H h, const char *name, void **area) { NEED(IS(h, H_PAGE) && name && area); return APD_API_NO_SUCH_PROPERTY; }
int apdPageGetAttachments(H h, void **att) { NEED(IS(h, H_PAGE)); return out_empty(att, H_ATTACHMENTS); }
int apdPageGetAttribute(H h, const char *name, char *value, uint32_t *len) { NEED(IS(h, H_PAGE) && name && len); return APD_API_NO_SUCH_PROPERTY; }
int apdPageHasAttribute(H h, const char *name, uint8_t *has) { NEED(IS(h, H_PAGE) && name && has); *has = 0; return APD_API_OK; }
int apdPageHasPidget(H h, int32_t id, uint8_t *has) { NEED(IS(h, H_PAGE) && has); *has = 0; return APD_API_OK; }
int apdPageIsChecked(H h, int32_t id, uint8_t *checked) { NEED(IS(h, H_PAGE) && checked); *checked = 0; return APD_API_OK; }
int apdPageGetLayoutImage(H h, char *path, uint32_t *len) { NEED(IS(h, H_PAGE)); return give_bytes(path, "", 1, len); }

int apdPageGetAttributes(H h, char **list, uint32_t *maxLen, uint32_t *count)
{
    NEED(IS(h, H_PAGE) && maxLen && count);
    *maxLen = 1; *count = 0;
    return APD_API_OK;
}

static int empty_pages(H h, void **pages) { NEED(IS(h, H_PAGE) && pages); *pages = pages_handle(h->doc, 0); return APD_API_OK; }
int apdPageGetLogicalPages(H h, void **pages) { return empty_pages(h, pages); }
int apdPageGetLogicalPagesByPidgetId(H h, const int32_t *ids, uint32_t n, void **pages) { NEED(ids || !n); return empty_pages(h, pages); }
int apdPageGetLogicalPagesByAreaName(H h, const char *name, void **pages) { NEED(name); return empty_pages(h, pages); }
int apdPageGetLogicalPagesByPidgetType(H h, int32_t type, void **pages) { return empty_pages(h, pages); }

/* ---------------- attachments and page areas (none in the format) ---------------- */

int apdAttachmentsGetCount(H h, uint32_t *count) { NEED(IS(h, H_ATTACHMENTS) && count); *count = 0; return APD_API_OK; }
int apdAttachmentsGetItem(H h, uint32_t index, void **att) { NEED(IS(h, H_ATTACHMENTS) && att); return APD_API_INVALIDPARAMETER; }
int apdAttachmentsFreeHandle(void **h) { return free_handle(h, H_ATTACHMENTS); }
/* No attachment handle is ever handed out, so these refuse every handle. */
int apdAttachmentGetStartSecond(void *h, int32_t *v) { return APD_API_INVALIDPARAMETER; }
int apdAttachmentGetStartMillisecond(void *h, int32_t *v) { return APD_API_INVALIDPARAMETER; }
int apdAttachmentGetType(void *h, int32_t *v) { return APD_API_INVALIDPARAMETER; }
int apdAttachmentGetValue(void *h, void *buf, uint32_t *size) { return APD_API_INVALIDPARAMETER; }
int apdAttachmentFreeHandle(void **h) { NEED(h && !*h); return APD_API_OK; }

int apdPageAreasGetCount(H h, uint32_t *count) { NEED(IS(h, H_AREAS) && count); *count = 0; return APD_API_OK; }
int apdPageAreasGetItem(H h, uint32_t index, void **area) { NEED(IS(h, H_AREAS) && area); return APD_API_INVALIDPARAMETER; }
int apdPageAreasFreeHandle(void **h) { return free_handle(h, H_AREAS); }
/* No page area handle is ever handed out, so these refuse every handle. */
int apdPageAreaGetBounds(void *h, void **bounds) { return APD_API_INVALIDPARAMETER; }
int apdPageAreaGetName(void *h, char *name, uint32_t *len) { return APD_API_INVALIDPARAMETER; }
int apdPageAreaGetType(void *h, int32_t *type) { return APD_API_INVALIDPARAMETER; }
int apdPageAreaGetPidgetType(void *h, int32_t *type) { return APD_API_INVALIDPARAMETER; }
int apdPageAreaGetPenStrokes(void *h, void **strokes) { return APD_API_INVALIDPARAMETER; }
int apdPageAreaGetCroppedPenStrokes(void *h, void **strokes) { return APD_API_INVALIDPARAMETER; }
int apdPageAreaHasPenStrokes(void *h, uint8_t *has) { return APD_API_INVALIDPARAMETER; }
int apdPageAreaGetAttribute(void *h, const char *name, char *value, uint32_t *len) { return APD_API_INVALIDPARAMETER; }
int apdPageAreaHasAttribute(void *h, const char *name, uint8_t *has) { return APD_API_INVALIDPARAMETER; }
int apdPageAreaGetAttributes(void *h, char **list, uint32_t *maxLen, uint32_t *count) { return APD_API_INVALIDPARAMETER; }
int apdPageAreaFreeHandle(void **h) { NEED(h && !*h); return APD_API_OK; }

/* ---------------- strokes ---------------- */

int apdPenStrokesGetCount(H h, uint32_t *count) { NEED(IS(h, H_STROKES) && count && page_of(h)); *count = (uint32_t)page_of(h)->n; return APD_API_OK; }

int apdPenStrokesGetItem(H h, uint32_t index, void **stroke)
{
    NEED(IS(h, H_STROKES) && stroke && page_of(h) && index < (uint32_t)page_of(h)->n);
    H s = h_new(H_STROKE, h->doc);
    s->page = h->page; s->stroke = (int)index;
    *stroke = h_item(h, s);
    return APD_API_OK;
}

int apdPenStrokesFreeHandle(void **h) { return free_handle(h, H_STROKES); }
int apdPenStrokesGetBounds(H h, void **bounds) { NEED(IS(h, H_STROKES) && bounds && page_of(h)); *bounds = bounds_handle(page_of(h), NULL); return APD_API_OK; }

/* The stream is the page's STROKE records with their samples, as in PGC. */
int apdPenStrokesGetStream(H h, void *buf, int32_t *count)
{
    NEED(IS(h, H_STROKES) && count && page_of(h));
    pd_sb sb = {0};
    pd_write_strokes(&sb, page_of(h));
    if (buf) memcpy(buf, sb.b, sb.len);
    *count = (int32_t)sb.len;
    free(sb.b);
    return APD_API_OK;
}

/* Replaces the page's strokes by those the stream holds. */
int apdPenStrokesSetStream(H h, const void *data, int32_t count)
{
    NEED(IS(h, H_STROKES) && (data || !count) && count >= 0 && page_of(h));
    pd_page np = {0};
    pd_lines l;
    pd_lines_init(&l, data ? data : "", (size_t)count);
    const char *line, *rest;
    int ok = 1;
    while (ok && (line = pd_next_line(&l)))
        ok = *line == 0 || ((rest = pd_kind(line, "STROKE")) && pd_read_stroke(&l, rest, &np));
    free(l.buf);
    if (!ok) { pd_page_clear(&np); return APD_API_BAD_DATA_FORMAT; }
    pd_page *p = page_of(h);
    pd_page_clear(p);
    p->s = np.s; p->n = np.n; p->cap = np.cap;
    pd_doc_times(h->doc);
    return APD_API_OK;
}

int apdPenStrokeFreeHandle(void **h) { NEED(h); if (*h) NEED(IS(*h, H_STROKE)); return APD_API_OK; /* freed with its collection */ }

#define STROKE(h) pd_stroke *s; NEED(IS(h, H_STROKE) && (s = stroke_of(h)))

static int give_ints(const pd_stroke *s, const int *from, int32_t *to, uint32_t *len)
{
    NEED(len);
    if (to) memcpy(to, from, s->n * sizeof(int));
    *len = (uint32_t)s->n;
    return APD_API_OK;
}

int apdPenStrokeGetX(H h, float *xs, uint32_t *len)
{
    STROKE(h);
    NEED(len);
    for (int k = 0; xs && k < s->n; k++) xs[k] = (float)s->x[k];
    *len = (uint32_t)s->n;
    return APD_API_OK;
}

int apdPenStrokeGetY(H h, float *ys, uint32_t *len)
{
    STROKE(h);
    NEED(len);
    for (int k = 0; ys && k < s->n; k++) ys[k] = (float)s->y[k];
    *len = (uint32_t)s->n;
    return APD_API_OK;
}

int apdPenStrokeGetForce(H h, int32_t *fs, uint32_t *len) { STROKE(h); return give_ints(s, s->f, fs, len); }

/* Two entries a sample: x and y moved from the sample before (0 0 for the first). */
int apdPenStrokeGetDelta(H h, int32_t *ds, uint32_t *len)
{
    STROKE(h);
    NEED(len);
    for (int k = 0; ds && k < s->n; k++) {
        ds[2 * k] = k ? s->x[k] - s->x[k - 1] : 0;
        ds[2 * k + 1] = k ? s->y[k] - s->y[k - 1] : 0;
    }
    *len = (uint32_t)(2 * s->n);
    return APD_API_OK;
}

/* The start time is the pen's clock, so it is also the system time. */
int apdPenStrokeGetStartSecond(H h, int32_t *v) { STROKE(h); NEED(v); *v = (int32_t)(s->start / 1000); return APD_API_OK; }
int apdPenStrokeGetStartMillisecond(H h, int32_t *v) { STROKE(h); NEED(v); *v = (int32_t)(s->start % 1000); return APD_API_OK; }
int apdPenStrokeGetSystemSecond(H h, int32_t *v) { return apdPenStrokeGetStartSecond(h, v); }
int apdPenStrokeGetSystemMillisecond(H h, int32_t *v) { return apdPenStrokeGetStartMillisecond(h, v); }
int apdPenStrokeGetDuration(H h, int32_t *v) { STROKE(h); NEED(v); *v = (int32_t)(s->end - s->start); return APD_API_OK; }

/* Colours cross the API as Win32 values (0x00BBGGRR); the format keeps RRGGBB. */
int apdPenStrokeGetColor(H h, int32_t *c)
{
    STROKE(h);
    NEED(c);
    unsigned v = s->colour;
    *c = (int32_t)(((v >> 16) & 255) | (v & 0xFF00) | ((v & 255) << 16));
    return APD_API_OK;
}

int apdPenStrokeSetColor(H h, int32_t c)
{
    STROKE(h);
    unsigned v = (unsigned)c;
    s->colour = ((v & 255) << 16) | (v & 0xFF00) | ((v >> 16) & 255);
    return APD_API_OK;
}

int apdPenStrokeGetLineWidth(H h, uint8_t *w) { STROKE(h); NEED(w); *w = (uint8_t)s->width; return APD_API_OK; }

/* 1 to 48, 0 (default) or 255 (not set). */
int apdPenStrokeSetLineWidth(H h, uint8_t w)
{
    STROKE(h);
    NEED(w <= 48 || w == 255);
    s->width = w;
    return APD_API_OK;
}

int apdPenStrokeGetBounds(H h, void **bounds) { STROKE(h); NEED(bounds); *bounds = bounds_handle(NULL, s); return APD_API_OK; }

/* ---------------- bounds ---------------- */

#define BOUNDS_GET(name, expr) \
    int name(H h, int32_t *out) { NEED(IS(h, H_BOUNDS) && out); int *v = h->v; *out = (expr); return APD_API_OK; }
BOUNDS_GET(apdBoundsGetLeft, v[0])
BOUNDS_GET(apdBoundsGetTop, v[1])
BOUNDS_GET(apdBoundsGetRight, v[2])
BOUNDS_GET(apdBoundsGetBottom, v[3])
BOUNDS_GET(apdBoundsGetWidth, v[2] - v[0])
BOUNDS_GET(apdBoundsGetHeight, v[3] - v[1])
int apdBoundsFreeHandle(void **h) { return free_handle(h, H_BOUNDS); }

/* ---------------- page addresses ---------------- */

int apdPageAddressCreate(const char *s, void **addr)
{
    unsigned a[4];
    NEED(s && addr && pd_parse_addr(s, a));
    *addr = addr_handle(a);
    return APD_API_OK;
}

#define ADDR_PART(get, set, i) \
    int get(H h, int32_t *out) { NEED(IS(h, H_ADDR) && out); *out = h->v[i]; return APD_API_OK; } \
    int set(H h, int32_t val) { NEED(IS(h, H_ADDR) && val >= 0); h->v[i] = val; return APD_API_OK; }
ADDR_PART(apdPageAddressGetSegment, apdPageAddressSetSegment, 0)
ADDR_PART(apdPageAddressGetShelf, apdPageAddressSetShelf, 1)
ADDR_PART(apdPageAddressGetBook, apdPageAddressSetBook, 2)
ADDR_PART(apdPageAddressGetPage, apdPageAddressSetPage, 3)
ADDR_PART(apdPageAddressGetInstance, apdPageAddressSetInstance, 4)

int apdPageAddressGetAsString(H h, char *buf)
{
    NEED(IS(h, H_ADDR) && buf);
    sprintf(buf, "%u.%u.%u.%u", (unsigned)h->v[0], (unsigned)h->v[1], (unsigned)h->v[2], (unsigned)h->v[3]);
    return APD_API_OK;
}

int apdPageAddressFreeHandle(void **h) { return free_handle(h, H_ADDR); }

/* ---------------- pad files: the list of those loaded ---------------- */

static pthread_mutex_t pads_lock = PTHREAD_MUTEX_INITIALIZER;
static char **pads;
static int npads;

static int pad_index(const char *path)
{
    for (int i = 0; i < npads; i++) if (!strcmp(pads[i], path)) return i;
    return -1;
}

int apdLoadPad(const char *path)
{
    NEED(path && *path);
    if (access(path, F_OK)) return APD_API_FILE_NOT_EXIST;
    pthread_mutex_lock(&pads_lock);
    if (pad_index(path) < 0) {
        pads = realloc(pads, (npads + 1) * sizeof *pads);
        pads[npads++] = strdup(path);
    }
    pthread_mutex_unlock(&pads_lock);
    return APD_API_OK;
}

int apdUnloadPad(const char *path)
{
    NEED(path);
    pthread_mutex_lock(&pads_lock);
    int i = pad_index(path);
    if (i >= 0) { free(pads[i]); memmove(&pads[i], &pads[i + 1], (npads - i - 1) * sizeof *pads); npads--; }
    pthread_mutex_unlock(&pads_lock);
    return i >= 0 ? APD_API_OK : APD_API_MISSED_PAD;
}

int apdUnloadAllPads(void)
{
    pthread_mutex_lock(&pads_lock);
    for (int i = 0; i < npads; i++) free(pads[i]);
    free(pads); pads = NULL; npads = 0;
    pthread_mutex_unlock(&pads_lock);
    return APD_API_OK;
}

/* A NULL list asks for the count and the longest path's size; else list holds count buffers of that size. */
int apdGetLoadedPadFiles(char **list, int32_t *maxLen, uint32_t *count)
{
    NEED(maxLen && count);
    pthread_mutex_lock(&pads_lock);
    int m = 1;
    for (int i = 0; i < npads; i++) if ((int)strlen(pads[i]) + 1 > m) m = (int)strlen(pads[i]) + 1;
    for (int i = 0; list && i < npads; i++) strcpy(list[i], pads[i]);
    *maxLen = m; *count = (uint32_t)npads;
    pthread_mutex_unlock(&pads_lock);
    return APD_API_OK;
}

int apdGetApiVersion(char *buf, int *len)
{
    NEED(len);
    if (buf) strcpy(buf, API_VERSION);
    *len = (int)sizeof API_VERSION;
    return APD_API_OK;
}
