/*
 * Stand-in for the native OPC server toolkit WtOPCSvr, a Windows DLL that can't be had here.
 * It holds the tags and the server's registration record in memory and carries only the entry
 * points the program calls (Module2 declares them; the program's App.config maps Mono to these
 * plain names). An OPC client is a host program and is not rebuilt: the Client... calls at the
 * end play a client's side for the tests. The licence check refuses every key.
 * Build: gcc -shared -fPIC -o libWtOPCSvr.so WtOPCSvr.c
 */
#include <pthread.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define VT_I2 2
#define VT_I4 3

/* The VARIANT that Mono passes for an Object marshalled as UnmanagedType.Struct. */
typedef struct {
    unsigned short vt, reserved1, reserved2, reserved3;
    union { short iVal; int lVal; long long llVal; } u;
    void *record;
} VARIANT;

typedef struct { unsigned int dwLowDateTime, dwHighDateTime; } FILETIME;

typedef void (*WriteCallback)(int handle, VARIANT *newValue, int *deviceError);
typedef void (*UnknownItemCallback)(char *path, char *item);

typedef struct {
    int handle;
    char *name;
    VARIANT value;
    short quality;
    int writable;
} Tag;

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static Tag *tags;
static int tagCount, tagSpace, lastHandle;

static char serverClsid[40], serverName[256], serverDescr[256], serverPath[1024];
static int registered, clientConnections;
static WriteCallback writeCallback;
static UnknownItemCallback unknownItemCallback;

static void CopyText(char *dest, const char *source, size_t size)
{
    snprintf(dest, size, "%s", source ? source : "");
}

/* The 16 bytes of a GUID as its registry text {xxxxxxxx-xxxx-xxxx-xxxx-xxxxxxxxxxxx}. */
static void GuidText(const unsigned char *g, char *text)
{
    sprintf(text, "{%02X%02X%02X%02X-%02X%02X-%02X%02X-%02X%02X-%02X%02X%02X%02X%02X%02X}",
            g[3], g[2], g[1], g[0], g[5], g[4], g[7], g[6],
            g[8], g[9], g[10], g[11], g[12], g[13], g[14], g[15]);
}

static Tag *FindHandle(int handle)
{
    for (int i = 0; i < tagCount; i++)
        if (tags[i].handle == handle) return &tags[i];
    return NULL;
}

/* The newest tag of that name. */
static Tag *FindName(const char *name)
{
    for (int i = tagCount - 1; i >= 0; i--)
        if (strcmp(tags[i].name, name) == 0) return &tags[i];
    return NULL;
}

int Deactivate30MinTimer(char *sn)
{
    (void)sn;
    return 0;
}

int UpdateRegistry(unsigned char *clsid, char *name, char *descr, char *exePath)
{
    pthread_mutex_lock(&lock);
    GuidText(clsid, serverClsid);
    CopyText(serverName, name, sizeof serverName);
    CopyText(serverDescr, descr, sizeof serverDescr);
    CopyText(serverPath, exePath, sizeof serverPath);
    registered = 1;
    pthread_mutex_unlock(&lock);
    return 1;
}

int UnregisterServer(unsigned char *clsid, char *name)
{
    char text[40];
    int done;
    GuidText(clsid, text);
    pthread_mutex_lock(&lock);
    done = registered && strcmp(text, serverClsid) == 0 && strcmp(name, serverName) == 0;
    if (done) {
        registered = 0;
        serverClsid[0] = serverName[0] = serverDescr[0] = serverPath[0] = 0;
    }
    pthread_mutex_unlock(&lock);
    return done;
}

/* The vendor text and the update rate are not kept: nothing reads them. */
int SetVendorInfo(char *info)
{
    (void)info;
    return 1;
}

int InitWTOPCsvr(unsigned char *clsid, int rate)
{
    (void)clsid;
    (void)rate;
    return 1;
}

int ResetServerRate(int rate)
{
    (void)rate;
    return 1;
}

int EnableWriteNotification(WriteCallback callback, int convertToNative)
{
    (void)convertToNative;
    writeCallback = callback;
    return 1;
}

int EnableUnknownItemNotification(UnknownItemCallback callback)
{
    unknownItemCallback = callback;
    return 1;
}

int CreateTag(char *name, VARIANT value, short quality, int writable)
{
    int handle;
    pthread_mutex_lock(&lock);
    if (tagCount == tagSpace) {
        tagSpace = tagSpace ? tagSpace * 2 : 64;
        tags = realloc(tags, tagSpace * sizeof *tags);
    }
    handle = ++lastHandle;
    tags[tagCount].handle = handle;
    tags[tagCount].name = strdup(name);
    tags[tagCount].value = value;
    tags[tagCount].quality = quality;
    tags[tagCount].writable = writable;
    tagCount++;
    pthread_mutex_unlock(&lock);
    return handle;
}

int UpdateTag(int handle, VARIANT value, short quality)
{
    Tag *tag;
    pthread_mutex_lock(&lock);
    tag = FindHandle(handle);
    if (tag) {
        tag->value = value;
        tag->quality = quality;
    }
    pthread_mutex_unlock(&lock);
    return tag != NULL;
}

int RemoveTag(int handle)
{
    Tag *tag;
    pthread_mutex_lock(&lock);
    tag = FindHandle(handle);
    if (tag) {
        free(tag->name);
        *tag = tags[--tagCount];
    }
    pthread_mutex_unlock(&lock);
    return tag != NULL;
}

int NumbrClientConnections(void)
{
    return clientConnections;
}

/* The OLE DATE counts days from 1899-12-30 (a negative one keeps a positive time of day); a
 * FILETIME counts 100 ns from 1601-01-01, 109205 days earlier. */
int ConvertVBDateToFileTime1(double *vbDate, FILETIME *timestamp)
{
    double days = *vbDate;
    unsigned long long ticks;
    if (days < 0) days = 2 * (double)(long long)days - days;
    ticks = (unsigned long long)((days + 109205.0) * 864000000000.0 + 0.5);
    timestamp->dwLowDateTime = (unsigned int)ticks;
    timestamp->dwHighDateTime = (unsigned int)(ticks >> 32);
    return 1;
}

/* ---- An OPC client's side, for the tests ---- */

int ClientConnect(void)
{
    return ++clientConnections;
}

int ClientDisconnect(void)
{
    if (clientConnections > 0) clientConnections--;
    return clientConnections;
}

/* Reads a tag's value and quality by name; returns 0 for an unknown name. */
int ClientReadTag(char *name, double *value, short *quality)
{
    Tag *tag;
    pthread_mutex_lock(&lock);
    tag = FindName(name);
    if (tag) {
        switch (tag->value.vt) {
        case VT_I2: *value = tag->value.u.iVal; break;
        case VT_I4: *value = tag->value.u.lVal; break;
        default: *value = 0;
        }
        *quality = tag->quality;
    }
    pthread_mutex_unlock(&lock);
    return tag != NULL;
}

/* Writes a tag by name: the program's write callback takes the value and sets the device error
 * returned here. -1: unknown or read-only tag. */
int ClientWriteTag(char *name, VARIANT value)
{
    Tag *tag;
    int handle, deviceError = 0;
    pthread_mutex_lock(&lock);
    tag = FindName(name);
    handle = tag && tag->writable ? tag->handle : 0;
    pthread_mutex_unlock(&lock);
    if (!handle) return -1;
    writeCallback(handle, &value, &deviceError);
    return deviceError;
}

/* Adds an item as a client would: one that the server lacks goes to the program's unknown-item
 * callback, its path and name in buffers of 100 bytes. Returns whether the server then has it. */
int ClientAddItem(char *path, char *item)
{
    char pathBuffer[100], itemBuffer[100];
    int found;
    pthread_mutex_lock(&lock);
    found = FindName(item) != NULL;
    pthread_mutex_unlock(&lock);
    if (found) return found;
    CopyText(pathBuffer, path, sizeof pathBuffer);
    CopyText(itemBuffer, item, sizeof itemBuffer);
    unknownItemCallback(pathBuffer, itemBuffer);
    pthread_mutex_lock(&lock);
    found = FindName(item) != NULL;
    pthread_mutex_unlock(&lock);
    return found;
}

/* Copies the registration record into four buffers of the given size; returns 0 when none. */
int ClientReadRegistration(char *clsid, char *name, char *descr, char *exePath, int size)
{
    pthread_mutex_lock(&lock);
    CopyText(clsid, serverClsid, size);
    CopyText(name, serverName, size);
    CopyText(descr, serverDescr, size);
    CopyText(exePath, serverPath, size);
    pthread_mutex_unlock(&lock);
    return registered;
}
