/* Stand-in for the printing system's client library (libcups.so.2), the calls through which Mono lists
   the installed printers (PrinterSettings.InstalledPrinters). The printers are the printer folders of the
   gswin32c shim's spool, $GSWIN32C_SPOOL (default /tmp/gswin32c-spool): each folder is a printer of
   that name, the first in name order is the default. Loaded by Mono when its folder is on
   LD_LIBRARY_PATH. Not the maker's code. */
#include <dirent.h>
#include <stdlib.h>
#include <string.h>

typedef struct { char *name, *value; } cups_option_t;
typedef struct { char *name, *instance; int is_default; int num_options; cups_option_t *options; } cups_dest_t;

static int by_name(const void *a, const void *b) { return strcmp(((const cups_dest_t *)a)->name, ((const cups_dest_t *)b)->name); }

int cupsGetDests(cups_dest_t **dests)
{
    const char *spool = getenv("GSWIN32C_SPOOL");
    DIR *dir = opendir(spool ? spool : "/tmp/gswin32c-spool");
    struct dirent *e;
    int n = 0;
    *dests = NULL;
    while (dir && (e = readdir(dir)) != NULL) {
        if (e->d_type != DT_DIR || e->d_name[0] == '.') continue;
        *dests = realloc(*dests, (n + 1) * sizeof(cups_dest_t));
        memset(*dests + n, 0, sizeof(cups_dest_t));
        (*dests)[n++].name = strdup(e->d_name);
    }
    if (dir) closedir(dir);
    if (n > 0) { qsort(*dests, n, sizeof(cups_dest_t), by_name); (*dests)[0].is_default = 1; }
    return n;
}

void cupsFreeDests(int n, cups_dest_t *dests)
{
    for (int i = 0; i < n; i++) free(dests[i].name);
    free(dests);
}

const char *cupsGetDefault(void)
{
    static char name[256];
    cups_dest_t *dests;
    int n = cupsGetDests(&dests);
    name[0] = 0;
    if (n > 0) strncat(name, dests[0].name, sizeof name - 1);
    cupsFreeDests(n, dests);
    return n > 0 ? name : NULL;
}
