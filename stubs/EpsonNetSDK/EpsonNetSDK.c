/*
 * Stand-in for the printer maker's network SDK DLL and the printer behind it.
 *
 * Mono loads this library in the DLL's place through EpsonNetSDK.dll.config. It holds only the
 * entry points the four programs call, with the parameters and structures that
 * 004_Program06/src/EpsonNetSDK.cs declares. The printer is a small text file (printer.txt
 * beside this file, or the file that ENS_PRINTER_FILE names), read on every call: the names it
 * answers to, its address, its model, and the status, error and alert codes it reports now.
 * A missing file is a printer that does not answer. Job states come from the CUPS spooler.
 */
#include <cups/cups.h>
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

#define ERR_BASE 0
#define ERR_PARAMETER (-1)
#define ERR_INITIALIZE (-2)
#define ERR_NOTSUPPORT (-3)
#define ERR_NOTFOUND (-5)
#define ERR_BUFFERSIZE (-6)
#define ERR_COMMUNICATION (-8)
#define ERR_HANDLE (-11)
#define ERR_TIMEOUT (-17)
#define ERR_INVALIDHANDLE (-21)

#define TYPE_PORT 0
#define TYPE_PRINTER 1
#define NTCTYPE_PRINTERALERT 1
#define NTCCMD_START 0
#define NTCCMD_END 1
#define NTCMETHOD_WINMSG 0
#define ALERT_MESSAGE 0x80FD /* the message the programs' Form2 hands to Form1.Check */

#define INKSIDMSTATUS_02_SIZE 1216
#define MAX_HANDLES 16

typedef struct {
    int Size, Version;
    char MFG[256], CMD[256], MDL[256], CLS[256];
    int PrnType;
} DEVICEID01;

typedef struct {
    int Size, Version, AlertLevel, AlertCode;
} PRNALERTNOTICEDATA01;

typedef struct {
    int ParamType;
    union { void *Pointer; int Dword; short Word; unsigned char Byte; } ParamValue;
} SPECIFIEDINFOPARAM;

typedef struct {
    int Version;
    const char *InfoID;
    int ParamNum;
    SPECIFIEDINFOPARAM Param[6];
    unsigned char Reserved[4];
} SPECIFIEDINFOOPTION;

/* What the printer file says. */
typedef struct {
    char names[512], address[64], model[256];
    int status, error, alert_level, alert;
} printer_t;

/* An open communication channel, and its alert watch. */
typedef struct {
    int open;
    void *window, *domain;
    volatile int watching;
    pthread_t watcher;
} channel_t;

/* The Mono embedding API, exported by the mono program that loads this library. */
extern void *mono_domain_get(void);
extern void *mono_thread_attach(void *domain);
extern void mono_thread_detach(void *thread);
extern void *mono_image_loaded(const char *name);
extern void *mono_class_from_name(void *image, const char *name_space, const char *name);
extern void *mono_class_get_method_from_name(void *klass, const char *name, int param_count);
extern void *mono_runtime_invoke(void *method, void *obj, void **params, void **exc);

static int initialized;
static channel_t channels[MAX_HANDLES];
static char *discoveries[MAX_HANDLES];

/* Reads the printer file; 0 when it can't be read, that is, when the printer does not answer. */
static int read_printer(printer_t *p)
{
    const char *path = getenv("ENS_PRINTER_FILE");
    FILE *f = fopen(path && *path ? path : PRINTER_FILE, "r");
    char line[600];
    memset(p, 0, sizeof *p);
    if (!f)
        return 0;
    while (fgets(line, sizeof line, f)) {
        char *value = strchr(line, '=');
        if (line[0] == '#' || !value)
            continue;
        *value++ = 0;
        value[strcspn(value, "\r\n")] = 0;
        if (!strcmp(line, "names")) snprintf(p->names, sizeof p->names, "%s", value);
        else if (!strcmp(line, "address")) snprintf(p->address, sizeof p->address, "%s", value);
        else if (!strcmp(line, "model")) snprintf(p->model, sizeof p->model, "%s", value);
        else if (!strcmp(line, "status")) p->status = atoi(value);
        else if (!strcmp(line, "error")) p->error = atoi(value);
        else if (!strcmp(line, "alertlevel")) p->alert_level = atoi(value);
        else if (!strcmp(line, "alert")) p->alert = atoi(value);
    }
    fclose(f);
    return 1;
}

/* Whether the printer answers to this path: IP_<address> for TYPE_PORT, a name for TYPE_PRINTER. */
static int printer_at(const printer_t *p, int path_type, const char *path)
{
    char names[512], *name, *rest;
    if (!path)
        return 0;
    if (path_type == TYPE_PORT)
        return p->address[0] && !strncmp(path, "IP_", 3) && !strcmp(path + 3, p->address);
    if (path_type != TYPE_PRINTER)
        return 0;
    snprintf(names, sizeof names, "%s", p->names);
    for (name = strtok_r(names, ";", &rest); name; name = strtok_r(NULL, ";", &rest))
        if (!strcmp(name, path))
            return 1;
    return 0;
}

/* Answers -6 with the length needed when no buffer, or too small a one, is given. */
static int buffer_fits(void *buffer, int *length, int needed)
{
    if (buffer && length && *length >= needed)
        return 1;
    if (length)
        *length = needed;
    return 0;
}

/* The open channel of a printer handle: 0 with it in *channel, or the error to answer. */
static int use_channel(void *handle, channel_t **channel)
{
    intptr_t index = (intptr_t)handle - 1;
    if (!initialized)
        return ERR_INITIALIZE;
    if (index < 0 || index >= MAX_HANDLES || !channels[index].open)
        return ERR_HANDLE;
    *channel = &channels[index];
    return ERR_BASE;
}

/* The search of a discovery handle: 0 with its slot in *found, or the error to answer. */
static int use_discovery(int handle, char ***found)
{
    if (!initialized)
        return ERR_INITIALIZE;
    if (handle < 1 || handle > MAX_HANDLES || !discoveries[handle - 1])
        return ERR_INVALIDHANDLE;
    *found = &discoveries[handle - 1];
    return ERR_BASE;
}

/* Posts the alert message to the window, through Windows Forms' own message queue. It runs on a
 * thread of its own that ends after posting: Mono keeps a thread that it has known until the
 * thread ends, and a known thread asleep in the watch would hold up its garbage collector. */
static void *post_alert(void *arg)
{
    channel_t *channel = arg;
    void *thread = mono_thread_attach(channel->domain);
    void *window = channel->window;
    void *klass = mono_class_from_name(mono_image_loaded("System.Windows.Forms"), "System.Windows.Forms", "XplatUI");
    void *method = klass ? mono_class_get_method_from_name(klass, "PostMessage", 4) : NULL;
    int32_t message = ALERT_MESSAGE;
    void *no_param = NULL, *exception = NULL;
    void *args[] = { &window, &message, &no_param, &no_param };
    if (method)
        mono_runtime_invoke(method, NULL, args, &exception);
    mono_thread_detach(thread);
    return NULL;
}

/* Watches the printer file; each time the alert code turns non-zero, the window is told. */
static void *watch_alerts(void *arg)
{
    channel_t *channel = arg;
    printer_t p;
    int last = read_printer(&p) ? p.alert : 0;
    while (channel->watching) {
        usleep(100000);
        if (!read_printer(&p))
            continue;
        if (p.alert && !last) {
            pthread_t poster;
            if (!pthread_create(&poster, NULL, post_alert, channel))
                pthread_join(poster, NULL);
        }
        last = p.alert;
    }
    return NULL;
}

static void stop_watch(channel_t *channel)
{
    if (!channel->watching)
        return;
    channel->watching = 0;
    pthread_join(channel->watcher, NULL);
}

int ENSInitialize(void)
{
    initialized = 1;
    return ERR_BASE;
}

int ENSRelease(void)
{
    int i;
    if (!initialized)
        return ERR_INITIALIZE;
    for (i = 0; i < MAX_HANDLES; i++) {
        stop_watch(&channels[i]);
        channels[i].open = 0;
        free(discoveries[i]);
        discoveries[i] = NULL;
    }
    initialized = 0;
    return ERR_BASE;
}

int ENSStartDiscovery(const char *protocol, const char *key, int type, int option, void *data, intptr_t *length)
{
    printer_t p;
    int i;
    if (!initialized)
        return ERR_INITIALIZE;
    if (!length)
        return ERR_PARAMETER;
    for (i = 0; i < MAX_HANDLES && discoveries[i]; i++)
        ;
    if (i == MAX_HANDLES)
        return ERR_HANDLE;
    /* The printers found: this one, where it answers. */
    read_printer(&p);
    discoveries[i] = strdup(p.address);
    *length = strlen(p.address);
    return i + 1;
}

int ENSGetDiscoveryResult(int handle, unsigned timeout, unsigned *device_type, unsigned char *result)
{
    char **found;
    int error = use_discovery(handle, &found);
    if (error != ERR_BASE)
        return error;
    if (!(*found)[0])
        return ERR_TIMEOUT;
    if (!result)
        return ERR_PARAMETER;
    if (device_type)
        *device_type = TYPE_PRINTER;
    memcpy(result, *found, strlen(*found));
    return ERR_BASE;
}

int ENSTerminateDiscovery(int handle)
{
    char **found;
    int error = use_discovery(handle, &found);
    if (error != ERR_BASE)
        return error;
    free(*found);
    *found = NULL;
    return ERR_BASE;
}

/* Finds the printer at a path: 0, or the error to answer. */
static int reach(int path_type, const char *path, printer_t *p)
{
    if (!initialized)
        return ERR_INITIALIZE;
    if (!read_printer(p))
        return ERR_COMMUNICATION;
    return printer_at(p, path_type, path) ? ERR_BASE : ERR_NOTFOUND;
}

int ENSGetDeviceID(int path_type, const char *path, void *buffer, int *length, int version)
{
    printer_t p;
    DEVICEID01 *id = buffer;
    int result = reach(path_type, path, &p);
    if (result != ERR_BASE)
        return result;
    if (!buffer_fits(buffer, length, sizeof *id))
        return ERR_BUFFERSIZE;
    memset(id, 0, sizeof *id);
    id->Size = sizeof *id;
    id->Version = version;
    snprintf(id->MDL, sizeof id->MDL, "%s", p.model);
    *length = sizeof *id;
    return ERR_BASE;
}

int ENSOpenCommunication(int path_type, const char *path, void *id, void **handle)
{
    printer_t p;
    int i, result = reach(path_type, path, &p);
    if (result != ERR_BASE)
        return result;
    if (!handle)
        return ERR_PARAMETER;
    for (i = 0; i < MAX_HANDLES && channels[i].open; i++)
        ;
    if (i == MAX_HANDLES)
        return ERR_HANDLE;
    channels[i].open = 1;
    *handle = (void *)(intptr_t)(i + 1);
    return ERR_BASE;
}

int ENSCloseCommunication(void *handle)
{
    channel_t *channel;
    int error = use_channel(handle, &channel);
    if (error != ERR_BASE)
        return error;
    stop_watch(channel);
    channel->open = 0;
    return ERR_BASE;
}

/* The spooler's state of a job, as the SDK's JOBSTATE_ values. */
static int job_state(int id)
{
    cups_job_t *jobs;
    int i, count = cupsGetJobs(&jobs, NULL, 0, CUPS_WHICHJOBS_ALL), state = 99;
    for (i = 0; i < count; i++) {
        if (jobs[i].id != id)
            continue;
        if (jobs[i].state == IPP_JSTATE_COMPLETED)
            state = 2;
        else if (jobs[i].state == IPP_JSTATE_CANCELED || jobs[i].state == IPP_JSTATE_ABORTED)
            state = 3;
        else
            state = 1;
    }
    cupsFreeJobs(count, jobs);
    return state;
}

int ENSGetInformation(void *handle, const char *command, const void *parameter, void *buffer, int *length)
{
    printer_t p;
    channel_t *channel;
    int error = use_channel(handle, &channel);
    if (error != ERR_BASE)
        return error;
    if (!command)
        return ERR_PARAMETER;
    if (!read_printer(&p))
        return ERR_COMMUNICATION;
    if (!strcmp(command, "STATUS") || !strcmp(command, "PRN_STATUS")) {
        unsigned char *status = buffer;
        int is_status = !strcmp(command, "STATUS");
        /* PRN_STATUS takes the buffer's size from the STATUSHEADER at its start. */
        int size = is_status ? *length : buffer ? *(int *)buffer : 0;
        if (is_status && (!parameter || strcmp(parameter, "STRUCTURE=INKSIDMSTATUS_02")))
            return ERR_PARAMETER;
        if (p.status < 0) /* a printer that has gone quiet since it was opened */
            return ERR_COMMUNICATION;
        if (!buffer || size < INKSIDMSTATUS_02_SIZE) {
            *length = INKSIDMSTATUS_02_SIZE;
            return ERR_BUFFERSIZE;
        }
        memset(status, 0, INKSIDMSTATUS_02_SIZE);
        *(int *)status = INKSIDMSTATUS_02_SIZE;      /* StatusSize */
        *(short *)(status + 4) = 2;                   /* Version.MajorVersion */
        status[8] = (unsigned char)p.status;          /* StatusCode */
        status[9] = (unsigned char)p.error;           /* ErrorCode */
        *length = INKSIDMSTATUS_02_SIZE;
        return ERR_BASE;
    }
    if (!strcmp(command, "SPECIFIED_INFO")) {
        const SPECIFIEDINFOOPTION *option = parameter;
        if (!option || !option->InfoID || strcmp(option->InfoID, "ID_JOBSTATE") || option->ParamNum < 1 || option->Param[0].ParamType != 3)
            return ERR_PARAMETER;
        if (!buffer_fits(buffer, length, sizeof(int)))
            return ERR_BUFFERSIZE;
        *(int *)buffer = job_state(option->Param[0].ParamValue.Dword);
        return ERR_BASE;
    }
    return ERR_NOTSUPPORT;
}

int ENSSetNotification(void *handle, int type, int command, int *condition, int method, void *window)
{
    channel_t *channel;
    int error = use_channel(handle, &channel);
    if (error != ERR_BASE)
        return error;
    if (type != NTCTYPE_PRINTERALERT)
        return ERR_NOTSUPPORT;
    if (command == NTCCMD_END) {
        stop_watch(channel);
        return ERR_BASE;
    }
    if (command != NTCCMD_START || method != NTCMETHOD_WINMSG || !window)
        return ERR_PARAMETER;
    stop_watch(channel);
    channel->window = window;
    channel->domain = mono_domain_get(); /* the caller's application domain holds its windows */
    channel->watching = 1;
    if (pthread_create(&channel->watcher, NULL, watch_alerts, channel)) {
        channel->watching = 0;
        return ERR_COMMUNICATION;
    }
    return ERR_BASE;
}

int ENSGetNoticeData(void *handle, int type, void *buffer, int *length, int version)
{
    printer_t p;
    PRNALERTNOTICEDATA01 *notice = buffer;
    channel_t *channel;
    int error = use_channel(handle, &channel);
    if (error != ERR_BASE)
        return error;
    if (type != NTCTYPE_PRINTERALERT)
        return ERR_NOTSUPPORT;
    if (!read_printer(&p))
        return ERR_COMMUNICATION;
    if (!buffer_fits(buffer, length, sizeof *notice))
        return ERR_BUFFERSIZE;
    notice->Size = sizeof *notice;
    notice->Version = version;
    notice->AlertLevel = p.alert_level;
    notice->AlertCode = p.alert;
    *length = sizeof *notice;
    return ERR_BASE;
}
