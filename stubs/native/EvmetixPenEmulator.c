/* Stand-in for the native pen emulator behind Evmetix.Live.PenAccess.EmulationApi's InternalCAPI (libEvmetixPenEmulator).
 * It keeps the emulated pens in a store folder on disk, $EVMETIX_PEN_STORE (default
 * /tmp/evmetix-pen-store), laid out as stubs/README.md describes, so that separate processes see
 * the same pens. Handles are small numbers into a per-process table. Every call returns a status:
 * 0 success, 1 invalid handle, 2 invalid parameter, 3 store input/output failed, 4 no such object. */
#include <dirent.h>
#include <errno.h>
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <sys/time.h>
#include <unistd.h>

#define OK 0
#define E_HANDLE 1
#define E_PARAM 2
#define E_IO 3
#define E_NOOBJ 4

#define MAX_HANDLES 4096
#define CONN_USB 1
#define CONN_BT 2

typedef void (*pen_cb)(const char *serial, void *param);

typedef struct {
    int kind; /* 0 free, 1 emulator, 2 pen */
    int refs;
    char serial[128];
    pen_cb created, forgotten;
    void *param;
} entry;

static entry table[MAX_HANDLES];
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static int notify_seq;

static const char *store(void)
{
    const char *s = getenv("EVMETIX_PEN_STORE");
    return (s && *s) ? s : "/tmp/evmetix-pen-store";
}

static int valid_name(const char *s)
{
    return s && *s && !strchr(s, '/') && strcmp(s, ".") && strcmp(s, "..");
}

static unsigned alloc_entry(int kind, const char *serial)
{
    for (unsigned i = 0; i < MAX_HANDLES; i++)
        if (!table[i].kind) {
            memset(&table[i], 0, sizeof(entry));
            table[i].kind = kind;
            table[i].refs = 1;
            if (serial)
                snprintf(table[i].serial, sizeof(table[i].serial), "%s", serial);
            return i + 1;
        }
    return 0;
}

static entry *get(unsigned h, int kind)
{
    if (h == 0 || h > MAX_HANDLES || table[h - 1].kind != kind)
        return NULL;
    return &table[h - 1];
}

static void pen_path(char *buf, size_t n, const char *serial, const char *rest)
{
    snprintf(buf, n, "%s/%s%s%s", store(), serial, rest ? "/" : "", rest ? rest : "");
}

static int mkdirs(const char *path)
{
    char tmp[4096];
    snprintf(tmp, sizeof(tmp), "%s", path);
    for (char *p = tmp + 1; *p; p++)
        if (*p == '/') {
            *p = 0;
            if (mkdir(tmp, 0777) && errno != EEXIST)
                return -1;
            *p = '/';
        }
    return (mkdir(tmp, 0777) && errno != EEXIST) ? -1 : 0;
}

/* Writes through a temporary file and a rename, so readers in other processes never see half a file. */
static int write_file(const char *path, const void *data, size_t len)
{
    char tmp[4200];
    snprintf(tmp, sizeof(tmp), "%s.tmp%d", path, (int)getpid());
    FILE *f = fopen(tmp, "wb");
    if (!f)
        return E_IO;
    size_t w = len ? fwrite(data, 1, len, f) : 0;
    if (fclose(f) || w != len || rename(tmp, path)) {
        unlink(tmp);
        return E_IO;
    }
    return OK;
}

static char *read_file(const char *path, size_t *len)
{
    FILE *f = fopen(path, "rb");
    if (!f)
        return NULL;
    size_t cap = 4096, n = 0, r;
    char *buf = malloc(cap + 1);
    while ((r = fread(buf + n, 1, cap - n, f)) > 0) {
        n += r;
        if (n == cap)
            buf = realloc(buf, (cap *= 2) + 1);
    }
    fclose(f);
    buf[n] = 0;
    if (len)
        *len = n;
    return buf;
}

/* Sets key=value in the pen's properties file, keeping the other lines. */
static int set_property(const char *serial, const char *key, const char *value)
{
    char path[4096];
    pen_path(path, sizeof(path), serial, "properties");
    char *old = read_file(path, NULL);
    size_t klen = strlen(key), cap = (old ? strlen(old) : 0) + klen + strlen(value) + 4, n = 0;
    char *out = malloc(cap);
    for (char *line = old, *next; line && *line; line = next) {
        next = strchr(line, '\n');
        size_t l = next ? (size_t)(next - line) : strlen(line);
        next = next ? next + 1 : line + l;
        if (!(l > klen && !strncmp(line, key, klen) && line[klen] == '=')) {
            memcpy(out + n, line, l);
            n += l;
            out[n++] = '\n';
        }
    }
    n += sprintf(out + n, "%s=%s\n", key, value);
    int rc = write_file(path, out, n);
    free(out);
    free(old);
    return rc;
}

static int remove_tree(const char *path)
{
    DIR *d = opendir(path);
    if (!d)
        return unlink(path);
    struct dirent *e;
    while ((e = readdir(d))) {
        if (!strcmp(e->d_name, ".") || !strcmp(e->d_name, ".."))
            continue;
        char sub[4200];
        snprintf(sub, sizeof(sub), "%s/%s", path, e->d_name);
        remove_tree(sub);
    }
    closedir(d);
    return rmdir(path);
}

static const char *type_name(unsigned pid)
{
    static const struct { unsigned pid; const char *name; } types[] = {
        {0x0700, "UltimateSmallMem"}, {0x0710, "Uchida"}, {0x0711, "UchidaTouch"}, {0x0712, "UchidaSlate"},
        {0x0704, "Standard"}, {0x0706, "UltimateSmallMemEx"}, {0x0709, "UltimateLargeMem"}, {0x0715, "MikaS"},
        {0x0714, "SonyHero"}, {0x0708, "OpenPen"}, {0x0707, "Cipher"}};
    for (size_t i = 0; i < sizeof(types) / sizeof(types[0]); i++)
        if (types[i].pid == pid)
            return types[i].name;
    return "UltimateSmallMem";
}

int EvmetixPenEmulatorCreate(const char *name, uint32_t *emulator)
{
    (void)name;
    if (!emulator)
        return E_PARAM;
    if (mkdirs(store()))
        return E_IO;
    pthread_mutex_lock(&lock);
    *emulator = alloc_entry(1, NULL);
    pthread_mutex_unlock(&lock);
    return *emulator ? OK : E_IO;
}

int EvmetixPenEmulatorSetEventHandlers(uint32_t emulator, pen_cb created, pen_cb forgotten, void *param)
{
    pthread_mutex_lock(&lock);
    entry *e = get(emulator, 1);
    if (e) {
        e->created = created;
        e->forgotten = forgotten;
        e->param = param;
    }
    pthread_mutex_unlock(&lock);
    return e ? OK : E_HANDLE;
}

int EvmetixPenEmulatorRelease(uint32_t emulator)
{
    pthread_mutex_lock(&lock);
    entry *e = get(emulator, 1);
    if (e)
        e->kind = 0;
    pthread_mutex_unlock(&lock);
    return e ? OK : E_HANDLE;
}

/* Raises created (which != 0) or forgotten on every emulator of this process that has handlers. */
static void raise_event(int which, const char *serial)
{
    pen_cb cbs[MAX_HANDLES];
    void *params[MAX_HANDLES];
    int n = 0;
    pthread_mutex_lock(&lock);
    for (unsigned i = 0; i < MAX_HANDLES; i++)
        if (table[i].kind == 1 && (which ? table[i].created : table[i].forgotten)) {
            cbs[n] = which ? table[i].created : table[i].forgotten;
            params[n++] = table[i].param;
        }
    pthread_mutex_unlock(&lock);
    for (int i = 0; i < n; i++)
        cbs[i](serial, params[i]);
}

/* The list is an int array preceded by its count, so that EvmetixPenEmulatorPensFree can release the handles. */
int EvmetixPenEmulatorGetPens(uint32_t emulator, int32_t **pens, uint32_t *count)
{
    if (!pens || !count)
        return E_PARAM;
    pthread_mutex_lock(&lock);
    int ok = get(emulator, 1) != NULL;
    pthread_mutex_unlock(&lock);
    if (!ok)
        return E_HANDLE;
    int cap = 16, n = 0;
    int32_t *list = malloc(sizeof(int32_t) * (cap + 1));
    DIR *d = opendir(store());
    struct dirent *de;
    while (d && (de = readdir(d))) {
        char props[4096];
        struct stat st;
        if (!valid_name(de->d_name))
            continue;
        pen_path(props, sizeof(props), de->d_name, "properties");
        if (stat(props, &st))
            continue;
        if (n == cap)
            list = realloc(list, sizeof(int32_t) * ((cap *= 2) + 1));
        pthread_mutex_lock(&lock);
        list[1 + n] = (int32_t)alloc_entry(2, de->d_name);
        pthread_mutex_unlock(&lock);
        if (list[1 + n])
            n++;
    }
    if (d)
        closedir(d);
    list[0] = n;
    *pens = list + 1;
    *count = (uint32_t)n;
    return OK;
}

int EvmetixPenEmulatorPenRelease(uint32_t pen);

void EvmetixPenEmulatorPensFree(int32_t **pens)
{
    if (!pens || !*pens)
        return;
    int32_t *list = *pens - 1;
    for (int i = 0; i < list[0]; i++)
        EvmetixPenEmulatorPenRelease((uint32_t)list[1 + i]);
    free(list);
    *pens = NULL;
}

void EvmetixPenEmulatorFree(void *memory)
{
    free(memory);
}

int EvmetixPenEmulatorCreatePen(uint32_t emulator, const char *serial, uint16_t pid, uint16_t vid, uint32_t *pen)
{
    char path[4096], value[64];
    if (!valid_name(serial) || !pen)
        return E_PARAM;
    pthread_mutex_lock(&lock);
    int ok = get(emulator, 1) != NULL;
    pthread_mutex_unlock(&lock);
    if (!ok)
        return E_HANDLE;
    pen_path(path, sizeof(path), serial, "objects");
    if (mkdirs(path))
        return E_IO;
    pen_path(path, sizeof(path), serial, "notifications");
    if (mkdirs(path))
        return E_IO;
    pen_path(path, sizeof(path), serial, "properties");
    if (access(path, F_OK)) {
        /* A new pen: its defaults. The Bluetooth address is made from the serial's last digits. */
        unsigned long long num = strtoull(serial, NULL, 10);
        char text[1024];
        int n = snprintf(text, sizeof(text),
                         "serial=%s\nname=Pen %s\nowner=\nemail=\nphone=\nbtaddress=00:1E:61:%02X:%02X:%02X\n"
                         "btpower=1\ndiscoverable=0\npin=0000\npassword=\nlocked=0\nfirmware=1.0.0\nbattery=100\n",
                         serial, serial, (unsigned)(num >> 16) & 0xFF, (unsigned)(num >> 8) & 0xFF, (unsigned)num & 0xFF);
        if (write_file(path, text, (size_t)n))
            return E_IO;
    }
    snprintf(value, sizeof(value), "%u", pid);
    if (set_property(serial, "pid", value))
        return E_IO;
    snprintf(value, sizeof(value), "%u", vid);
    if (set_property(serial, "vid", value) || set_property(serial, "type", type_name(pid)))
        return E_IO;
    pthread_mutex_lock(&lock);
    *pen = alloc_entry(2, serial);
    pthread_mutex_unlock(&lock);
    if (!*pen)
        return E_IO;
    raise_event(1, serial);
    return OK;
}

uint32_t EvmetixPenEmulatorPenRetain(uint32_t pen)
{
    pthread_mutex_lock(&lock);
    entry *e = get(pen, 2);
    if (e)
        e->refs++;
    pthread_mutex_unlock(&lock);
    return e ? pen : 0;
}

int EvmetixPenEmulatorPenRelease(uint32_t pen)
{
    pthread_mutex_lock(&lock);
    entry *e = get(pen, 2);
    if (e && --e->refs <= 0)
        e->kind = 0;
    pthread_mutex_unlock(&lock);
    return e ? OK : E_HANDLE;
}

/* Copies the serial of a live pen handle; 0 when the handle is not a pen. */
static int serial_of(uint32_t pen, char *serial)
{
    pthread_mutex_lock(&lock);
    entry *e = get(pen, 2);
    if (e)
        strcpy(serial, e->serial);
    pthread_mutex_unlock(&lock);
    return e != NULL;
}

int EvmetixPenEmulatorPenGetSerial(uint32_t pen, char **serial)
{
    char s[128];
    if (!serial)
        return E_PARAM;
    if (!serial_of(pen, s))
        return E_HANDLE;
    *serial = strdup(s);
    return OK;
}

int EvmetixPenEmulatorPenGetPID(uint32_t pen, uint16_t *pid)
{
    char s[128], path[4096];
    if (!pid)
        return E_PARAM;
    if (!serial_of(pen, s))
        return E_HANDLE;
    pen_path(path, sizeof(path), s, "properties");
    char *text = read_file(path, NULL);
    if (!text)
        return E_NOOBJ;
    char *p = strstr(text, "\npid=");
    *pid = p ? (uint16_t)strtoul(p + 5, NULL, 10) : (!strncmp(text, "pid=", 4) ? (uint16_t)strtoul(text + 4, NULL, 10) : 0);
    free(text);
    return OK;
}

int EvmetixPenEmulatorPenGetConnections(uint32_t pen, int32_t **connections, uint32_t *count)
{
    char s[128], path[4096];
    if (!connections || !count)
        return E_PARAM;
    if (!serial_of(pen, s))
        return E_HANDLE;
    pen_path(path, sizeof(path), s, "docked");
    char *text = read_file(path, NULL);
    *connections = malloc(sizeof(int32_t));
    *count = 0;
    if (text) {
        **connections = strncmp(text, "bluetooth", 9) ? CONN_USB : CONN_BT;
        *count = 1;
        free(text);
    }
    return OK;
}

void EvmetixPenEmulatorPenConnectionsFree(int32_t **connections)
{
    if (connections) {
        free(*connections);
        *connections = NULL;
    }
}

int EvmetixPenEmulatorPenAttach(uint32_t pen, int connection)
{
    char s[128], path[4096];
    if (connection != CONN_USB && connection != CONN_BT)
        return E_PARAM;
    if (!serial_of(pen, s))
        return E_HANDLE;
    /* A pen with a password comes to the dock locked. */
    pen_path(path, sizeof(path), s, "properties");
    char *props = read_file(path, NULL);
    int has_password = props && (strstr(props, "\npassword=") || !strncmp(props, "password=", 9)) &&
                       !strstr(props, "\npassword=\n") && strncmp(props, "password=\n", 10);
    free(props);
    if (has_password && set_property(s, "locked", "1"))
        return E_IO;
    pen_path(path, sizeof(path), s, "docked");
    const char *text = connection == CONN_USB ? "usb\n" : "bluetooth\n";
    return write_file(path, text, strlen(text));
}

int EvmetixPenEmulatorPenDetach(uint32_t pen, int connection)
{
    char s[128], path[4096];
    (void)connection;
    if (!serial_of(pen, s))
        return E_HANDLE;
    pen_path(path, sizeof(path), s, "docked");
    return (unlink(path) && errno != ENOENT) ? E_IO : OK;
}

int EvmetixPenEmulatorPenForget(uint32_t pen)
{
    char s[128], path[4096];
    if (!serial_of(pen, s))
        return E_HANDLE;
    pen_path(path, sizeof(path), s, NULL);
    if (remove_tree(path) && errno != ENOENT)
        return E_IO;
    raise_event(0, s);
    return OK;
}

static int object_path(uint32_t pen, const char *name, char *path, size_t n)
{
    char s[128], rel[1024];
    if (!valid_name(name))
        return E_PARAM;
    if (!serial_of(pen, s))
        return E_HANDLE;
    snprintf(rel, sizeof(rel), "objects/%s", name);
    pen_path(path, n, s, rel);
    return OK;
}

int EvmetixPenEmulatorPenPutBinaryObject(uint32_t pen, const char *name, const void *data, uint32_t length)
{
    char path[4096];
    int rc = object_path(pen, name, path, sizeof(path));
    if (rc)
        return rc;
    if (!data && length)
        return E_PARAM;
    return write_file(path, data, length);
}

int EvmetixPenEmulatorPenPutObjectWithPath(uint32_t pen, const char *name, const char *file)
{
    size_t len;
    if (!file)
        return E_PARAM;
    char *data = read_file(file, &len);
    if (!data)
        return E_NOOBJ;
    int rc = EvmetixPenEmulatorPenPutBinaryObject(pen, name, data, (uint32_t)len);
    free(data);
    return rc;
}

int EvmetixPenEmulatorPenPutJsonObject(uint32_t pen, const char *name, const char *json)
{
    if (!json)
        return E_PARAM;
    return EvmetixPenEmulatorPenPutBinaryObject(pen, name, json, (uint32_t)strlen(json));
}

int EvmetixPenEmulatorPenGetJsonObject(uint32_t pen, const char *name, char **json)
{
    char path[4096];
    int rc = object_path(pen, name, path, sizeof(path));
    if (rc)
        return rc;
    if (!json)
        return E_PARAM;
    *json = read_file(path, NULL);
    return *json ? OK : E_NOOBJ;
}

int EvmetixPenEmulatorPenDeleteObject(uint32_t pen, const char *name)
{
    char path[4096];
    int rc = object_path(pen, name, path, sizeof(path));
    if (rc)
        return rc;
    return (unlink(path) && errno != ENOENT) ? E_IO : OK;
}

/* One file per notification, named so that names sort oldest first. */
int EvmetixPenEmulatorPenSendNotification(uint32_t pen, const void *data, uint32_t length)
{
    char s[128], rel[256], path[4096];
    struct timeval tv;
    if (!data && length)
        return E_PARAM;
    if (!serial_of(pen, s))
        return E_HANDLE;
    gettimeofday(&tv, NULL);
    pthread_mutex_lock(&lock);
    int seq = ++notify_seq;
    pthread_mutex_unlock(&lock);
    snprintf(rel, sizeof(rel), "notifications/%013lld-%06d-%06d", (long long)tv.tv_sec * 1000 + tv.tv_usec / 1000,
             (int)getpid() % 1000000, seq % 1000000);
    pen_path(path, sizeof(path), s, rel);
    return write_file(path, data, length);
}
