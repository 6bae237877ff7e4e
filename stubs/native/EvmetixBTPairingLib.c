/* Stand-in for the native EvmetixBTPairingLib (called by Evmetix.Bluetooth.Pairing): a simulated
 * Bluetooth radio, enabled unless the file <store>/.bluetooth-off exists (then it sees no devices). Its
 * devices in range are the emulated pens of the pen store
 * ($EVMETIX_PEN_STORE, default /tmp/evmetix-pen-store, see stubs/README.md) whose properties say
 * discoverable=1; their name and btaddress come from the same properties. Pairing checks the pen's
 * pin property when it has one. Paired devices persist in <store>/.bluetooth-paired, one line each:
 * "<btaddress> <serial> <name>". Results: 0 ok, 1 fail, 2 invalid parameter, 4 pair failed,
 * 6 already paired, 7 not connected, 8 wrong PIN (EvmetixBTPairingLibraryError). */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <stdint.h>
#include <dirent.h>
#include <unistd.h>

enum { OK = 0, FAIL = 1, INVALIDPARAMETER = 2, PAIR_FAIL = 4, ALREADY_PAIRED = 6, NOT_CONNECTED = 7, WRONG_PIN = 8 };

typedef struct {
    char address[18];  /* AA:BB:CC:DD:EE:FF */
    char serial[128];
    char name[256];    /* UTF-8 */
} Device;

/* The LocalDeviceInfo struct of Evmetix.Bluetooth.Pairing: ByValTStr (UTF-16) name[250], address[6], manufacturer, lmpVersion. */
typedef struct {
    uint16_t name[250];
    uint8_t address[6];
    uint16_t manufacturer;
    uint16_t lmpVersion;
} LocalDeviceInfo;

static const char *store(void)
{
    const char *s = getenv("EVMETIX_PEN_STORE");
    return (s && *s) ? s : "/tmp/evmetix-pen-store";
}

static void paired_path(char *buf, size_t n) { snprintf(buf, n, "%s/.bluetooth-paired", store()); }

static int radio_on(void)
{
    char path[1024];
    snprintf(path, sizeof path, "%s/.bluetooth-off", store());
    return access(path, F_OK) != 0;
}

static void chomp(char *s)
{
    size_t n = strlen(s);
    while (n && (s[n - 1] == '\n' || s[n - 1] == '\r')) s[--n] = 0;
}

/* Reads one property of a pen into out (empty when missing); returns 1 when found. */
static int pen_property(const char *serial, const char *key, char *out, size_t n)
{
    char path[1024], line[1024];
    size_t kl = strlen(key);
    int found = 0;
    snprintf(path, sizeof path, "%s/%s/properties", store(), serial);
    out[0] = 0;
    FILE *f = fopen(path, "r");
    if (!f) return 0;
    while (fgets(line, sizeof line, f)) {
        chomp(line);
        if (strncmp(line, key, kl) == 0 && line[kl] == '=') {
            snprintf(out, n, "%s", line + kl + 1);
            found = 1;
        }
    }
    fclose(f);
    return found;
}

/* Finds the pen in the store with this Bluetooth address; returns 1 and its serial when found. */
static int pen_by_address(const char *address, char *serial, size_t n)
{
    char value[64];
    int found = 0;
    DIR *d = opendir(store());
    if (!d) return 0;
    struct dirent *e;
    while (!found && (e = readdir(d))) {
        if (e->d_name[0] == '.') continue;
        if (pen_property(e->d_name, "btaddress", value, sizeof value) && strcasecmp(value, address) == 0) {
            snprintf(serial, n, "%s", e->d_name);
            found = 1;
        }
    }
    closedir(d);
    return found;
}

static Device *new_device(const char *address, const char *serial, const char *name)
{
    Device *d = calloc(1, sizeof *d);
    snprintf(d->address, sizeof d->address, "%s", address);
    snprintf(d->serial, sizeof d->serial, "%s", serial);
    snprintf(d->name, sizeof d->name, "%s", name);
    return d;
}

/* Collects devices into a malloc'd array of Device pointers. */
typedef struct { Device **items; int count, cap; } List;

static void list_add(List *l, Device *d)
{
    if (l->count == l->cap) {
        l->cap = l->cap ? l->cap * 2 : 8;
        l->items = realloc(l->items, l->cap * sizeof *l->items);
    }
    l->items[l->count++] = d;
}

static List read_paired(void)
{
    List l = { 0 };
    char path[1024], line[1024];
    paired_path(path, sizeof path);
    FILE *f = fopen(path, "r");
    if (!f) return l;
    while (fgets(line, sizeof line, f)) {
        chomp(line);
        char address[18] = "", serial[128] = "";
        int used = 0;
        if (sscanf(line, "%17s %127s %n", address, serial, &used) < 2) continue;
        list_add(&l, new_device(address, serial, used ? line + used : ""));
    }
    fclose(f);
    return l;
}

static void free_list(List *l)
{
    for (int i = 0; i < l->count; i++) free(l->items[i]);
    free(l->items);
}

static int write_paired(List *l)
{
    char path[1024];
    paired_path(path, sizeof path);
    FILE *f = fopen(path, "w");
    if (!f) return FAIL;
    for (int i = 0; i < l->count; i++)
        fprintf(f, "%s %s %s\n", l->items[i]->address, l->items[i]->serial, l->items[i]->name);
    fclose(f);
    return OK;
}

static int find_paired(List *l, const char *address)
{
    for (int i = 0; i < l->count; i++)
        if (strcasecmp(l->items[i]->address, address) == 0) return i;
    return -1;
}

/* UTF-8 to a malloc'd, zero-ended UTF-16 string (what Marshal.PtrToStringUni reads). */
static uint16_t *to_utf16(const char *s, uint16_t *out, size_t max)
{
    const unsigned char *p = (const unsigned char *)s;
    size_t n = 0;
    if (!out) { max = strlen(s) * 2 + 1; out = malloc(max * sizeof *out); }
    while (*p && n + 2 < max) {
        uint32_t c = *p++;
        if (c >= 0xF0 && p[0] && p[1] && p[2]) { c = ((c & 7) << 18) | ((p[0] & 63) << 12) | ((p[1] & 63) << 6) | (p[2] & 63); p += 3; }
        else if (c >= 0xE0 && p[0] && p[1]) { c = ((c & 15) << 12) | ((p[0] & 63) << 6) | (p[1] & 63); p += 2; }
        else if (c >= 0xC0 && p[0]) { c = ((c & 31) << 6) | (p[0] & 63); p += 1; }
        if (c >= 0x10000) { c -= 0x10000; out[n++] = 0xD800 | (c >> 10); out[n++] = 0xDC00 | (c & 0x3FF); }
        else out[n++] = (uint16_t)c;
    }
    out[n] = 0;
    return out;
}

int abtpairBTEnabled(uint8_t *enabled)
{
    if (!enabled) return INVALIDPARAMETER;
    *enabled = (uint8_t)radio_on();
    return OK;
}

/* Every discoverable pen in range (the simulated radio sees only pens, so the search type adds nothing). */
int abtpairScanDevices(Device ***devices, int *count, int searchType)
{
    char address[64], name[256];
    List l = { 0 };
    if (!devices || !count) return INVALIDPARAMETER;
    DIR *d = radio_on() ? opendir(store()) : NULL;
    if (d) {
        struct dirent *e;
        while ((e = readdir(d))) {
            if (e->d_name[0] == '.') continue;
            if (!pen_property(e->d_name, "discoverable", name, sizeof name) || strcmp(name, "1") != 0) continue;
            if (!pen_property(e->d_name, "btaddress", address, sizeof address) || strlen(address) != 17) continue;
            if (!pen_property(e->d_name, "name", name, sizeof name) || !*name) snprintf(name, sizeof name, "%s", e->d_name);
            list_add(&l, new_device(address, e->d_name, name));
        }
        closedir(d);
    }
    *devices = l.items;
    *count = l.count;
    return OK;
}

int abtpairGetPairedDevices(Device ***devices, int *count, int searchType)
{
    if (!devices || !count) return INVALIDPARAMETER;
    List l = read_paired();
    *devices = l.items;
    *count = l.count;
    return OK;
}

int abtpairStopScanning(void) { return OK; }

int abtpairPair(Device *device, const char *passKey, int length)
{
    char serial[128], pin[256];
    if (!device || (length > 0 && !passKey)) return INVALIDPARAMETER;
    List l = read_paired();
    int ret = OK;
    if (find_paired(&l, device->address) >= 0) ret = ALREADY_PAIRED;
    else if (!pen_by_address(device->address, serial, sizeof serial)) ret = PAIR_FAIL;
    else if (pen_property(serial, "pin", pin, sizeof pin) && *pin
             && ((int)strlen(pin) != length || memcmp(pin, passKey, length) != 0)) ret = WRONG_PIN;
    else {
        list_add(&l, new_device(device->address, serial, device->name));
        ret = write_paired(&l);
    }
    free_list(&l);
    return ret;
}

int abtpairRemove(Device *device)
{
    if (!device) return INVALIDPARAMETER;
    List l = read_paired();
    int i = find_paired(&l, device->address), ret = FAIL;
    if (i >= 0) {
        free(l.items[i]);
        memmove(l.items + i, l.items + i + 1, (l.count - i - 1) * sizeof *l.items);
        l.count--;
        ret = write_paired(&l);
    }
    free_list(&l);
    return ret;
}

/* Connected: the pen is docked over Bluetooth (its docked file says bluetooth). */
static int bt_docked(Device *device, char *dockedPath, size_t n)
{
    char serial[128], line[64] = "";
    if (!pen_by_address(device->address, serial, sizeof serial)) return 0;
    snprintf(dockedPath, n, "%s/%s/docked", store(), serial);
    FILE *f = fopen(dockedPath, "r");
    if (!f) return 0;
    if (!fgets(line, sizeof line, f)) line[0] = 0;
    fclose(f);
    chomp(line);
    return strcmp(line, "bluetooth") == 0;
}

int abtpairIsConnected(Device *device, uint8_t *isConnected)
{
    char path[1024];
    if (!device || !isConnected) return INVALIDPARAMETER;
    *isConnected = (uint8_t)bt_docked(device, path, sizeof path);
    return OK;
}

int abtpairIsPaired(Device *device, uint8_t *isPaired)
{
    if (!device || !isPaired) return INVALIDPARAMETER;
    List l = read_paired();
    *isPaired = find_paired(&l, device->address) >= 0;
    free_list(&l);
    return OK;
}

int abtpairPinRequired(Device *device, uint8_t *pinRequired)
{
    char serial[128], pin[256] = "";
    if (!device || !pinRequired) return INVALIDPARAMETER;
    if (pen_by_address(device->address, serial, sizeof serial)) pen_property(serial, "pin", pin, sizeof pin);
    *pinRequired = *pin != 0;
    return OK;
}

int abtpairGetDeviceName(Device *device, uint16_t **name)
{
    if (!device || !name) return INVALIDPARAMETER;
    *name = to_utf16(device->name, NULL, 0);
    return OK;
}

/* Six bytes, last octet first (Evmetix.Bluetooth.Pairing prints them from the end). */
int abtpairGetDeviceAddress(Device *device, uint8_t **address)
{
    unsigned int b[6];
    if (!device || !address) return INVALIDPARAMETER;
    if (sscanf(device->address, "%x:%x:%x:%x:%x:%x", &b[0], &b[1], &b[2], &b[3], &b[4], &b[5]) != 6) return FAIL;
    *address = malloc(6);
    for (int i = 0; i < 6; i++) (*address)[i] = (uint8_t)b[5 - i];
    return OK;
}

/* Ends the pen's Bluetooth connection: it is no longer docked. */
int abtpairDisconnectDevice(Device *device)
{
    char path[1024];
    if (!device) return INVALIDPARAMETER;
    if (!bt_docked(device, path, sizeof path)) return NOT_CONNECTED;
    return unlink(path) == 0 ? OK : FAIL;
}

int abtpairFreeDevice(Device **device)
{
    if (!device) return INVALIDPARAMETER;
    free(*device);
    *device = NULL;
    return OK;
}

/* Frees the array only: each device in it is freed on its own by abtpairFreeDevice. */
int abtpairFreeDevices(Device ***devices)
{
    if (!devices) return INVALIDPARAMETER;
    free(*devices);
    *devices = NULL;
    return OK;
}

int abtpairFreeBuffer(void **buffer)
{
    if (!buffer) return INVALIDPARAMETER;
    free(*buffer);
    *buffer = NULL;
    return OK;
}

/* The one local adapter: named after the host, its address made from the host name. */
int abtpairGetLocalDevices(LocalDeviceInfo **devices, int *size)
{
    char host[256] = "localhost";
    uint32_t h = 2166136261u;
    if (!devices || !size) return INVALIDPARAMETER;
    gethostname(host, sizeof host - 1);
    LocalDeviceInfo *d = calloc(1, sizeof *d);
    to_utf16(host, d->name, 250);
    for (const char *p = host; *p; p++) h = (h ^ (unsigned char)*p) * 16777619u;
    for (int i = 0; i < 4; i++) d->address[i] = (uint8_t)(h >> (8 * i));
    d->address[4] = 0x5A;
    d->address[5] = 0x00;
    d->manufacturer = 10;
    d->lmpVersion = 1;
    *devices = d;
    *size = 1;
    return OK;
}

int abtpairFreeLocalDevices(LocalDeviceInfo **devices)
{
    if (!devices) return INVALIDPARAMETER;
    free(*devices);
    *devices = NULL;
    return OK;
}
