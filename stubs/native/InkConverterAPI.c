/* Stand-in for the native InkConverterAPI library that Evmetix.Live.InkConverter imports:
 * converts STF strokes to a PGC document in the stand-ins' own format (stubs/README.md).
 * Own code, written from the project's call sites; not the maker's. */
#include <stdint.h>
#include "pendata.h"

/* InkConverterErrorCode, counting up from OK = 0. */
enum { OK = 0, WRONG_ARGUMENT, BAD_FORMAT, ENCRYPTED_DATA, NO_SUCH_PROPERTY, API_FAIL, INVALIDPAGEADDRESS,
       PGC_CREATION_FAILED, UNDEFINED_ERROR };

/* ConversionOptions flags: IgnoreUtilityPidgets 1, NoPenletIdStrokes 2, StfToPgc11and2to1 4. The format
 * holds no pidgets and no penlet ids, so they leave the strokes as they are; other bits are refused. */
#define KNOWN_OPTIONS 7

typedef struct {
    uint64_t MacAddress;
    uint32_t PgcDataLength;
    void *PgcData;
} AuthenticatedData;

static int check(const uint8_t *stf, uint32_t len, int options, void *out, void *outLen)
{
    if (!stf || !len || !out || !outLen || (options & ~KNOWN_OPTIONS)) return WRONG_ARGUMENT;
    return OK;
}

static void set_brand(pd_doc *d, const char *brand)
{
    free(d->brand);
    d->brand = pd_strdup(brand);
    for (char *c = d->brand; *c; c++) if (*c == '\n' || *c == '\r') *c = ' ';
}

int InkConverterConvertStfToPgcEx(const uint8_t *stfData, uint32_t stfDataLen, int options, const char *penBrand,
                                  void **pgcData, uint32_t *pgcDataLen)
{
    int rc = check(stfData, stfDataLen, options, pgcData, pgcDataLen);
    if (rc) return rc;
    *pgcData = NULL; *pgcDataLen = 0;
    pd_doc *d = pd_read_stf(stfData, stfDataLen, 0, 0, NULL, NULL);
    if (!d) return BAD_FORMAT;
    set_brand(d, penBrand);
    pd_sb sb = pd_write_pgc(d);
    pd_doc_free(d);
    *pgcData = sb.b; *pgcDataLen = (uint32_t)sb.len;
    return OK;
}

int InkConverterConvertStfToPgc(const uint8_t *stfData, uint32_t stfDataLen, void **pgcData, uint32_t *pgcDataLen)
{
    return InkConverterConvertStfToPgcEx(stfData, stfDataLen, 0, NULL, pgcData, pgcDataLen);
}

/* One PGC per pen MAC address named by the STF's MAC records; strokes before any MAC record are not
 * authenticated and go into none. */
int InkConverterConvertAuthenticatedStfToPgcsEx(const uint8_t *stfData, uint32_t stfDataLen, int options,
                                                const char *penBrand, void **authData, uint32_t *authDataSize)
{
    int rc = check(stfData, stfDataLen, options, authData, authDataSize);
    if (rc) return rc;
    *authData = NULL; *authDataSize = 0;
    unsigned long long *macs = NULL;
    int nmacs = 0;
    pd_doc *all = pd_read_stf(stfData, stfDataLen, 0, 0, &macs, &nmacs);
    if (!all) return BAD_FORMAT;
    pd_doc_free(all);
    AuthenticatedData *out = calloc(nmacs ? nmacs : 1, sizeof *out);
    for (int i = 0; i < nmacs; i++) {
        pd_doc *d = pd_read_stf(stfData, stfDataLen, 1, macs[i], NULL, NULL);
        set_brand(d, penBrand);
        pd_sb sb = pd_write_pgc(d);
        pd_doc_free(d);
        out[i].MacAddress = macs[i]; out[i].PgcData = sb.b; out[i].PgcDataLength = (uint32_t)sb.len;
    }
    free(macs);
    *authData = out; *authDataSize = (uint32_t)nmacs;
    return OK;
}

int InkConverterConvertAuthenticatedStfToPgcs(const uint8_t *stfData, uint32_t stfDataLen, void **authData,
                                              uint32_t *authDataSize)
{
    return InkConverterConvertAuthenticatedStfToPgcsEx(stfData, stfDataLen, 0, NULL, authData, authDataSize);
}

int InkConverterFreePgcData(void **data)
{
    if (!data) return WRONG_ARGUMENT;
    free(*data);
    *data = NULL;
    return OK;
}

/* Frees the record array only: each record's PGC is freed with InkConverterFreePgcData. */
int InkConverterFreePgcAuthenticatedData(void **data)
{
    if (!data) return WRONG_ARGUMENT;
    free(*data);
    *data = NULL;
    return OK;
}
