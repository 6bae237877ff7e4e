/* Stand-in for the native PCSDKNotificationAPI.dll (called by nPCSDKNotificationAPI): hands a pen's
 * pages to the PC SDK subscribers on this machine. The subscribers live in the folder named by
 * $EVMETIX_PCSDK_FOLDER (default /tmp/evmetix-pcsdk); its file "subscribers" has one line a
 * subscription, "<page address D.S.B.P> <subscriber name>", where a field of the address may be "*".
 * An upload delivers, to each subscriber with at least one of the pages, into <folder>/<subscriber>/:
 * <serial>-<n>.pgc (the page data), <serial>-<n>.pages (its subscribed pages, one a line) and copies
 * of the binary files keyed (";page*file*...*") by one of those pages. The pages delivered to anyone
 * are the handled pages. Results: 0 ok, 1 not initialized, 2 invalid parameter, 3 write failed. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <time.h>

enum { OK = 0, NOT_INITIALIZED = 1, INVALIDPARAMETER = 2, WRITE_FAILED = 3 };

static int initialized;

typedef struct { char *handled; } Handle;

static const char *folder(void)
{
    const char *s = getenv("EVMETIX_PCSDK_FOLDER");
    return (s && *s) ? s : "/tmp/evmetix-pcsdk";
}

int notificationInitialize(void) { initialized++; return OK; }

int notificationExit(void) { if (initialized > 0) initialized--; return OK; }

int notificationGetApiVersion(char **version)
{
    if (!version) return INVALIDPARAMETER;
    *version = strdup("1.0.0 (stand-in)");
    return OK;
}

int notificationFreeString(char **s)
{
    if (!s) return INVALIDPARAMETER;
    free(*s);
    *s = NULL;
    return OK;
}

/* "1.128.0.3" against "1.*.0.*". */
static int address_matches(const char *pattern, const char *address)
{
    char p[128], a[128], *sp, *sa;
    snprintf(p, sizeof p, "%s", pattern);
    snprintf(a, sizeof a, "%s", address);
    char *fp = strtok_r(p, ".", &sp), *fa = strtok_r(a, ".", &sa);
    while (fp && fa) {
        if (strcmp(fp, "*") != 0 && strtoul(fp, NULL, 10) != strtoul(fa, NULL, 10)) return 0;
        fp = strtok_r(NULL, ".", &sp);
        fa = strtok_r(NULL, ".", &sa);
    }
    return !fp && !fa;
}

static int subscribed(const char *subscriber, const char *address)
{
    char path[1024], line[1024], pattern[128], name[512];
    int yes = 0;
    snprintf(path, sizeof path, "%s/subscribers", folder());
    FILE *f = fopen(path, "r");
    if (!f) return 0;
    while (!yes && fgets(line, sizeof line, f))
        if (sscanf(line, "%127s %511s", pattern, name) == 2 && strcmp(name, subscriber) == 0)
            yes = address_matches(pattern, address);
    fclose(f);
    return yes;
}

static int copy_file(const char *from, const char *toDir)
{
    char to[2048], buf[65536];
    const char *base = strrchr(from, '/');
    base = base ? base + 1 : from;
    snprintf(to, sizeof to, "%s/%s", toDir, base);
    FILE *in = fopen(from, "rb");
    if (!in) return WRITE_FAILED;
    FILE *out = fopen(to, "wb");
    if (!out) { fclose(in); return WRITE_FAILED; }
    size_t n;
    while ((n = fread(buf, 1, sizeof buf, in)) > 0) fwrite(buf, 1, n, out);
    fclose(in);
    return fclose(out) == 0 ? OK : WRITE_FAILED;
}

/* Appends s and a ';' to a growing list. */
static void append(char **list, const char *s)
{
    size_t old = *list ? strlen(*list) : 0;
    *list = realloc(*list, old + strlen(s) + 2);
    sprintf(*list + old, "%s;", s);
}

/* Whether a ';'-ended list holds s. */
static int contains(const char *list, const char *s)
{
    size_t n = strlen(s);
    for (const char *p = list; p && *p; p = strchr(p, ';') + 1)
        if (strncmp(p, s, n) == 0 && p[n] == ';') return 1;
    return 0;
}

static int delivers(const char *subscriber, const char *pages)
{
    char list[8192], *sp;
    snprintf(list, sizeof list, "%s", pages);
    for (char *a = strtok_r(list, ";", &sp); a; a = strtok_r(NULL, ";", &sp))
        if (subscribed(subscriber, a)) return 1;
    return 0;
}

/* Delivers to one subscriber; adds its pages to *handled. */
static int deliver(const char *subscriber, const char *serial, const char *pages, const unsigned char *data,
                   int size, const char *binary, char **handled)
{
    char dir[1024], path[1280], list[8192], *sp;
    snprintf(dir, sizeof dir, "%s/%s", folder(), subscriber);
    mkdir(dir, 0777);
    struct timespec ts;
    clock_gettime(CLOCK_REALTIME, &ts);
    long long n = (long long)ts.tv_sec * 1000000 + ts.tv_nsec / 1000;
    snprintf(path, sizeof path, "%s/%s-%lld.pgc", dir, serial, n);
    FILE *f = fopen(path, "wb");
    if (!f) return WRITE_FAILED;
    if (size > 0) fwrite(data, 1, size, f);
    if (fclose(f) != 0) return WRITE_FAILED;
    snprintf(path, sizeof path, "%s/%s-%lld.pages", dir, serial, n);
    if (!(f = fopen(path, "w"))) return WRITE_FAILED;
    snprintf(list, sizeof list, "%s", pages);
    for (char *a = strtok_r(list, ";", &sp); a; a = strtok_r(NULL, ";", &sp))
        if (subscribed(subscriber, a)) {
            fprintf(f, "%s\n", a);
            if (!contains(*handled, a)) append(handled, a);
        }
    fclose(f);
    if (binary) {
        /* ";page*file1*file2*;page*file*" */
        char *copy = strdup(binary), *se;
        for (char *entry = strtok_r(copy, ";", &se); entry; entry = strtok_r(NULL, ";", &se)) {
            char *star = strchr(entry, '*');
            if (!star) continue;
            *star = 0;
            if (!subscribed(subscriber, entry)) continue;
            char *sf;
            for (char *file = strtok_r(star + 1, "*", &sf); file; file = strtok_r(NULL, "*", &sf))
                if (copy_file(file, dir) != OK) { free(copy); return WRITE_FAILED; }
        }
        free(copy);
    }
    return OK;
}

int notificationUploadPages(const char *penSerial, const char *pageAddressList, const unsigned char *pageData,
                            int pageDataSize, const char *binaryData, Handle **handle)
{
    char path[1024], line[1024], pattern[128], name[512], done[8192] = ";";
    if (!initialized) return NOT_INITIALIZED;
    if (!penSerial || !pageAddressList || !handle || pageDataSize < 0 || (pageDataSize > 0 && !pageData))
        return INVALIDPARAMETER;
    Handle *h = calloc(1, sizeof *h);
    int ret = OK;
    snprintf(path, sizeof path, "%s/subscribers", folder());
    FILE *f = fopen(path, "r");
    while (f && ret == OK && fgets(line, sizeof line, f)) {
        char key[520];
        if (sscanf(line, "%127s %511s", pattern, name) != 2) continue;
        snprintf(key, sizeof key, ";%s;", name);
        if (strstr(done, key) || !delivers(name, pageAddressList)) continue;
        ret = deliver(name, penSerial, pageAddressList, pageData, pageDataSize, binaryData, &h->handled);
        if (strlen(done) + strlen(name) + 2 < sizeof done) { strcat(done, name); strcat(done, ";"); }
    }
    if (f) fclose(f);
    *handle = h;
    return ret;
}

int notificationGetAllHandledPagesList(Handle *handle, char **list)
{
    if (!handle || !list) return INVALIDPARAMETER;
    *list = strdup(handle->handled ? handle->handled : "");
    return OK;
}

int notificationFreeHandledPagesList(char **list) { return notificationFreeString(list); }

int notificationFreeHandle(Handle **handle)
{
    if (!handle) return INVALIDPARAMETER;
    if (*handle) free((*handle)->handled);
    free(*handle);
    *handle = NULL;
    return OK;
}
