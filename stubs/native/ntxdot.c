/* Stand-in for ntxdot.dll (built as libntxdot.so), the NTX calls that INtime wraps, over a
 * real-time node held in memory. Locations are "Local" and the comma-separated names of the
 * setting NTXDOT_LOCATIONS. A handle is ((location + 1) << 16) | slot, its RT handle the slot.
 * ntxSendRtMessage and ntxSendRtMessageRSVP stand for the RT side that sends to a port (the last
 * argument of ntxSendRtMessage is the transaction that a reply answers, 0 for none), and
 * ntxCreateRtMemory makes a memory object: neither is wrapped by INtime. */
#include <errno.h>
#include <pthread.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <time.h>
#include <unistd.h>

#define E_OK 0
#define E_TIME 1
#define E_LIMIT 4
#define E_CONTEXT 5
#define E_EXIST 6
#define E_STATE 7
#define E_TYPE ((short)0x8002)
#define E_PARAM ((short)0x8004)
#define E_BAD_ADDR ((short)0x800f)
#define E_LOCATION 0x8f0

enum { T_PROCESS = 1, T_MAILBOX = 3, T_SEMAPHORE = 4, T_MEMORY = 6, T_PORT = 9 };
enum { REQUEST_MESSAGE = 0x20, RESPONSE_MESSAGE = 0x40 };

#define MAX_OBJECTS 1024
#define MAX_LOCATIONS 16
#define NO_WAIT_LIMIT 0xFFFFFFFFu

#pragma pack(push, 1)
typedef struct { uint8_t len, reserved; uint16_t port; uint8_t address[28]; } GENADDR;
typedef struct {
    uint16_t flags, status, trans;
    uint32_t size;
    uint8_t reserved[6];
    uint16_t forward;
    GENADDR local, remote;
    uint16_t control_len;
    uint8_t control[];
} RECEIVEINFO;
typedef struct { uint16_t opcode, len; uint8_t data[]; } SERVICEATTRS;
#pragma pack(pop)

typedef struct message {
    struct message *next;
    uint16_t flags, trans, from, control_len;
    uint8_t control[256];
    uint8_t *data;
    uint32_t size;
} message;

typedef struct entry { struct entry *next; char *name; int handle; } entry;

typedef struct {
    int type, location;
    entry *directory;                  /* process: its object directory */
    int *handles, count, capacity;     /* mailbox: queued handles */
    uint32_t units, max_units;         /* semaphore */
    uint8_t *bytes; uint32_t size;     /* memory */
    uint16_t port_id, next_trans, trans[64];
    int sink;
    message *queue;
    SERVICEATTRS *attrs[8];            /* port: service attributes by opcode */
} object;

static object *objects[MAX_OBJECTS];
static char *locations[MAX_LOCATIONS];
static int location_count, roots[MAX_LOCATIONS];
static entry *sponsors, *dependencies;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static pthread_cond_t changed = PTHREAD_COND_INITIALIZER;
static __thread short last_error;

static int fail(short status) { last_error = status; return -1; }

static void load_locations(void)
{
    if (location_count)
        return;
    locations[location_count++] = strdup("Local");
    const char *more = getenv("NTXDOT_LOCATIONS");
    for (const char *at = more ? more : ""; *at && location_count < MAX_LOCATIONS;) {
        size_t n = strcspn(at, ",");
        if (n)
            locations[location_count++] = strndup(at, n);
        at += n + (at[n] == ',');
    }
}

static int valid_location(int loc) { load_locations(); return loc >= 0 && loc < location_count; }

static object *get(int handle, int type, short *status)
{
    int slot = handle & 0xFFFF;
    object *o = handle > 0 && slot < MAX_OBJECTS ? objects[slot] : NULL;
    if (!o || o->location != (handle >> 16) - 1)
        *status = E_EXIST;
    else if (type && o->type != type)
        *status = E_TYPE;
    else
        return o;
    return NULL;
}

static int create(int loc, int type, object **made)
{
    if (!valid_location(loc))
        return fail(E_LOCATION);
    for (int slot = 1; slot < MAX_OBJECTS; slot++) {
        if (!objects[slot]) {
            *made = objects[slot] = calloc(1, sizeof(object));
            (*made)->type = type;
            (*made)->location = loc;
            return ((loc + 1) << 16) | slot;
        }
    }
    return fail(E_LIMIT);
}

static short destroy(int handle, int type)
{
    short status = E_OK;
    object *o = get(handle, type, &status);
    if (!o)
        return status;
    for (message *m = o->queue, *next; m; m = next) {
        next = m->next;
        free(m->data);
        free(m);
    }
    for (int i = 0; i < 8; i++)
        free(o->attrs[i]);
    free(o->handles);
    free(o->bytes);
    free(o);
    objects[handle & 0xFFFF] = NULL;
    pthread_cond_broadcast(&changed);
    return E_OK;
}

/* Waits on the node's condition until `until`; gives 0 once that time has passed. */
static int wait_until(const struct timespec *until, uint32_t ms)
{
    if (ms == NO_WAIT_LIMIT)
        return pthread_cond_wait(&changed, &lock) == 0;
    return pthread_cond_timedwait(&changed, &lock, until) != ETIMEDOUT;
}

static struct timespec deadline(uint32_t ms)
{
    struct timespec t;
    clock_gettime(CLOCK_REALTIME, &t);
    t.tv_sec += ms / 1000;
    t.tv_nsec += (long)(ms % 1000) * 1000000L;
    if (t.tv_nsec >= 1000000000L) { t.tv_sec++; t.tv_nsec -= 1000000000L; }
    return t;
}

static entry **find_entry(entry **list, const char *name)
{
    while (*list && strcmp((*list)->name, name))
        list = &(*list)->next;
    return list;
}

static short add_name(entry **list, const char *name, int handle)
{
    entry **at = find_entry(list, name);
    if (*at)
        return E_CONTEXT;
    *at = calloc(1, sizeof(entry));
    (*at)->name = strdup(name);
    (*at)->handle = handle;
    return E_OK;
}

static short remove_name(entry **list, const char *name)
{
    entry **at = find_entry(list, name), *gone = *at;
    if (!gone)
        return E_EXIST;
    *at = gone->next;
    free(gone->name);
    free(gone);
    return E_OK;
}

short ntxGetLastRtError(void) { return last_error; }

/* ---- locations ---- */
int ntxGetFirstLocation(void) { load_locations(); return 0; }

int ntxGetNextLocation(int loc)
{
    return valid_location(loc) && valid_location(loc + 1) ? loc + 1 : fail(E_LOCATION);
}

int ntxGetLocationByName(const char *name)
{
    load_locations();
    for (int i = 0; name && i < location_count; i++)
        if (!strcasecmp(locations[i], name))
            return i;
    return fail(E_LOCATION);
}

const char *ntxGetNameOfLocation(int loc)
{
    if (valid_location(loc))
        return locations[loc];
    last_error = E_LOCATION;
    return NULL;
}

short ntxGetRtStatus(int loc) { return valid_location(loc) ? E_OK : E_LOCATION; }

/* ---- processes and the object directory ---- */
int ntxGetRootRtProcess(int loc)
{
    object *o;
    pthread_mutex_lock(&lock);
    if (valid_location(loc) && !roots[loc])
        roots[loc] = create(loc, T_PROCESS, &o);
    int handle = valid_location(loc) ? roots[loc] : fail(E_LOCATION);
    pthread_mutex_unlock(&lock);
    return handle;
}

int ntxCreateRtProcess(int loc, const char *file, const char *args, void *attributes, uint32_t flags)
{
    object *o;
    if (!file || access(file, R_OK) != 0)
        return fail(E_EXIST);
    pthread_mutex_lock(&lock);
    int handle = create(loc, T_PROCESS, &o);
    pthread_mutex_unlock(&lock);
    return handle;
}

short ntxCatalogNtxHandle(int process, int handle, const char *name)
{
    short status = E_OK;
    pthread_mutex_lock(&lock);
    object *p = get(process, T_PROCESS, &status);
    if (p && get(handle, 0, &status) && (status = add_name(&p->directory, name, handle)) == E_OK)
        pthread_cond_broadcast(&changed);
    pthread_mutex_unlock(&lock);
    return status;
}

short ntxUncatalogNtxHandle(int process, int handle, const char *name)
{
    short status = E_OK;
    pthread_mutex_lock(&lock);
    object *p = get(process, T_PROCESS, &status);
    if (p)
        status = remove_name(&p->directory, name);
    pthread_mutex_unlock(&lock);
    return status;
}

int ntxLookupNtxhandle(int process, const char *name, uint32_t ms)
{
    short status = E_OK;
    int handle = -1;
    struct timespec until = deadline(ms);
    pthread_mutex_lock(&lock);
    for (;;) {
        object *p = get(process, T_PROCESS, &status);
        entry **at = p ? find_entry(&p->directory, name) : NULL;
        if (!p || *at) {
            handle = p ? (*at)->handle : fail(status);
            break;
        }
        if (!wait_until(&until, ms)) {
            fail(E_TIME);
            break;
        }
    }
    pthread_mutex_unlock(&lock);
    return handle;
}

int ntxImportRthandle(short rt, int source)
{
    short status = E_OK;
    pthread_mutex_lock(&lock);
    object *from = get(source, 0, &status);
    int handle = from ? (((from->location + 1) << 16) | (uint16_t)rt) : fail(status);
    if (from && !get(handle, 0, &status))
        handle = fail(status);
    pthread_mutex_unlock(&lock);
    return handle;
}

unsigned short ntxGetType(int handle)
{
    short status = E_OK;
    pthread_mutex_lock(&lock);
    object *o = get(handle, 0, &status);
    int type = o ? o->type : fail(status);
    pthread_mutex_unlock(&lock);
    return (unsigned short)type;
}

uint32_t ntxGetRtSize(int handle)
{
    short status = E_OK;
    pthread_mutex_lock(&lock);
    object *o = get(handle, T_MEMORY, &status);
    uint32_t size = o ? o->size : (uint32_t)fail(status);
    pthread_mutex_unlock(&lock);
    return size;
}

/* ---- mailboxes ---- */
int ntxCreateRtMailbox(int loc, uint32_t flags)
{
    object *o;
    pthread_mutex_lock(&lock);
    int handle = create(loc, T_MAILBOX, &o);
    pthread_mutex_unlock(&lock);
    return handle;
}

short ntxSendRtHandle(int mailbox, int handle, int response)
{
    short status = E_OK;
    pthread_mutex_lock(&lock);
    object *m = get(mailbox, T_MAILBOX, &status);
    if (m && get(handle, 0, &status)) {
        if (m->count == m->capacity) {
            m->capacity = m->capacity ? 2 * m->capacity : 8;
            m->handles = realloc(m->handles, m->capacity * sizeof(int));
        }
        m->handles[m->count++] = handle;
        pthread_cond_broadcast(&changed);
    }
    pthread_mutex_unlock(&lock);
    return status;
}

short ntxDeleteRtMailbox(int mailbox)
{
    pthread_mutex_lock(&lock);
    short status = destroy(mailbox, T_MAILBOX);
    pthread_mutex_unlock(&lock);
    return status;
}

/* ---- semaphores ---- */
int ntxCreateRtSemaphore(int loc, uint32_t initial, uint32_t maximum, uint32_t flags)
{
    object *o;
    if (initial > maximum)
        return fail(E_LIMIT);
    pthread_mutex_lock(&lock);
    int handle = create(loc, T_SEMAPHORE, &o);
    if (handle != -1) {
        o->units = initial;
        o->max_units = maximum;
    }
    pthread_mutex_unlock(&lock);
    return handle;
}

short ntxReleaseRtSemaphore(int semaphore, unsigned short units)
{
    short status = E_OK;
    pthread_mutex_lock(&lock);
    object *s = get(semaphore, T_SEMAPHORE, &status);
    if (s && s->units + units > s->max_units) {
        status = E_LIMIT;
    } else if (s) {
        s->units += units;
        pthread_cond_broadcast(&changed);
    }
    pthread_mutex_unlock(&lock);
    return status;
}

/* Takes `units` once they are there and gives the units left, or 0xFFFF at the timeout. */
unsigned short ntxWaitForRtSemaphore(int semaphore, unsigned short units, uint32_t ms)
{
    short status = E_OK;
    int left = -1;
    struct timespec until = deadline(ms);
    pthread_mutex_lock(&lock);
    for (;;) {
        object *s = get(semaphore, T_SEMAPHORE, &status);
        if (s && units > s->max_units)
            status = E_LIMIT;
        if (status != E_OK) {
            fail(status);
            break;
        }
        if (s->units >= units) {
            s->units -= units;
            left = (int)s->units;
            break;
        }
        if (!wait_until(&until, ms)) {
            fail(E_TIME);
            break;
        }
    }
    pthread_mutex_unlock(&lock);
    return (unsigned short)left;
}

short ntxDeleteRtSemaphore(int semaphore)
{
    pthread_mutex_lock(&lock);
    short status = destroy(semaphore, T_SEMAPHORE);
    pthread_mutex_unlock(&lock);
    return status;
}

/* ---- memory ---- */
int ntxCreateRtMemory(int loc, uint32_t size)
{
    object *o;
    pthread_mutex_lock(&lock);
    int handle = create(loc, T_MEMORY, &o);
    if (handle != -1) {
        o->bytes = calloc(size ? size : 1, 1);
        o->size = size;
    }
    pthread_mutex_unlock(&lock);
    return handle;
}

/* Where `handle` is a memory object, `at` is an offset into it; where it is NTX_LOCAL (0), `at`
 * is a pointer in this process. */
static uint8_t *resolve(int handle, void *at, uint32_t len, short *status)
{
    if (handle == 0)
        return at;
    object *m = get(handle, T_MEMORY, status);
    uint32_t offset = (uint32_t)(uintptr_t)at;
    if (m && (offset > m->size || len > m->size - offset)) {
        *status = E_BAD_ADDR;
        return NULL;
    }
    return m ? m->bytes + offset : NULL;
}

short ntxCopyRtData(int source, void *from, int target, void *to, uint32_t len)
{
    short status = E_OK;
    pthread_mutex_lock(&lock);
    uint8_t *src = resolve(source, from, len, &status);
    uint8_t *dst = src ? resolve(target, to, len, &status) : NULL;
    if (src && dst)
        memmove(dst, src, len);
    pthread_mutex_unlock(&lock);
    return status;
}

/* ---- ports ---- */
static object *find_port(uint16_t id)
{
    for (int i = 1; i < MAX_OBJECTS; i++)
        if (objects[i] && objects[i]->type == T_PORT && objects[i]->port_id == id)
            return objects[i];
    return NULL;
}

int ntxCreateRtPort(int loc, const char *service, unsigned short portId, unsigned short maxTransactions,
                    unsigned short flags, uint32_t heapSize)
{
    object *o;
    pthread_mutex_lock(&lock);
    if (portId && find_port(portId)) {
        pthread_mutex_unlock(&lock);
        return fail(E_CONTEXT);
    }
    int handle = create(loc, T_PORT, &o);
    if (handle != -1) {
        o->port_id = portId ? portId : (uint16_t)(handle & 0xFFFF) | 0x8000;
        o->next_trans = 1;
    }
    pthread_mutex_unlock(&lock);
    return handle;
}

short ntxDeleteRtPort(int port)
{
    pthread_mutex_lock(&lock);
    short status = destroy(port, T_PORT);
    pthread_mutex_unlock(&lock);
    return status;
}

short ntxAttachRtPort(int port, int sink)
{
    short status = E_OK;
    pthread_mutex_lock(&lock);
    object *p = get(port, T_PORT, &status);
    if (p && get(sink, T_PORT, &status))
        p->sink = sink;
    pthread_mutex_unlock(&lock);
    return status;
}

short ntxDetachRtPort(int port)
{
    short status = E_OK;
    pthread_mutex_lock(&lock);
    object *p = get(port, T_PORT, &status);
    if (p && !p->sink)
        status = E_STATE;
    else if (p)
        p->sink = 0;
    pthread_mutex_unlock(&lock);
    return status;
}

static uint16_t *open_transaction(object *p, uint16_t trans)
{
    for (int i = 0; i < 64; i++)
        if (p->trans[i] == trans)
            return &p->trans[i];
    return NULL;
}

short ntxCancelRtTransaction(int port, unsigned short trans)
{
    short status = E_OK;
    pthread_mutex_lock(&lock);
    object *p = get(port, T_PORT, &status);
    uint16_t *slot = p && trans ? open_transaction(p, trans) : NULL;
    if (slot) {
        *slot = 0;
        pthread_cond_broadcast(&changed);
    } else if (p) {
        status = E_EXIST;
    }
    pthread_mutex_unlock(&lock);
    return status;
}

/* Queues a message from `port` at the port that `to` names (or at the sink attached to it). */
static int deliver(int port, GENADDR *to, const uint8_t *control, uint16_t control_len, const uint8_t *data,
                   uint32_t size, uint16_t flags, uint16_t trans)
{
    short status = E_OK;
    object *from = get(port, T_PORT, &status), *dest = from && to ? find_port(to->port) : NULL, *sink;
    if (!from)
        return fail(status);
    if (!dest || control_len > sizeof ((message *)0)->control)
        return fail(!dest ? E_EXIST : E_LIMIT);
    if (flags == RESPONSE_MESSAGE && !open_transaction(dest, trans))
        return fail(E_EXIST);
    if (dest->sink && (sink = get(dest->sink, T_PORT, &status)) != NULL)
        dest = sink;
    message *m = calloc(1, sizeof(message)), **tail = &dest->queue;
    m->flags = flags;
    m->trans = trans;
    m->from = from->port_id;
    m->control_len = control_len;
    memcpy(m->control, control, control_len);
    m->data = malloc(size ? size : 1);
    memcpy(m->data, data, size);
    m->size = size;
    while (*tail)
        tail = &(*tail)->next;
    *tail = m;
    pthread_cond_broadcast(&changed);
    return E_OK;
}

unsigned short ntxSendRtMessage(int port, GENADDR *to, uint8_t *control, unsigned short control_len, uint8_t *data,
                                uint32_t size, unsigned short trans)
{
    pthread_mutex_lock(&lock);
    int status = deliver(port, to, control, control_len, data, size, trans ? RESPONSE_MESSAGE : 0, trans);
    pthread_mutex_unlock(&lock);
    return (unsigned short)status;
}

unsigned short ntxSendRtMessageRSVP(int port, GENADDR *to, uint8_t *control, unsigned short control_len,
                                    uint8_t *data, uint32_t size, uint8_t *reply, uint32_t reply_size,
                                    unsigned short flags)
{
    short status = E_OK;
    int trans = -1;
    pthread_mutex_lock(&lock);
    object *p = get(port, T_PORT, &status);
    uint16_t *slot = p ? open_transaction(p, 0) : NULL;
    if (!p) {
        fail(status);
    } else if (!slot) {
        fail(E_LIMIT);
    } else {
        trans = p->next_trans;
        p->next_trans = p->next_trans == 0x7FFF ? 1 : p->next_trans + 1;
        if (deliver(port, to, control, control_len, data, size, REQUEST_MESSAGE, (uint16_t)trans) == -1)
            trans = -1;
        else
            *slot = (uint16_t)trans;
    }
    pthread_mutex_unlock(&lock);
    return (unsigned short)trans;
}

/* Takes the first queued message at `port` (the reply to `trans` where it isn't 0), waiting up to
 * `ms`. */
static uint8_t *receive(int port, uint32_t ms, RECEIVEINFO *info, uint16_t trans)
{
    short status = E_OK;
    uint8_t *data = (uint8_t *)(intptr_t)-1;
    struct timespec until = deadline(ms);
    pthread_mutex_lock(&lock);
    for (;;) {
        object *p = get(port, T_PORT, &status);
        if (p && trans && !open_transaction(p, trans))
            status = E_EXIST;
        if (status != E_OK) {
            fail(status);
            break;
        }
        message **at = &p->queue;
        while (*at && (trans ? (*at)->flags != RESPONSE_MESSAGE || (*at)->trans != trans
                             : (*at)->flags == RESPONSE_MESSAGE))
            at = &(*at)->next;
        if (*at) {
            message *m = *at;
            *at = m->next;
            if (trans)
                *open_transaction(p, trans) = 0;
            uint16_t room = info->control_len;
            memset(info, 0, sizeof *info);
            info->flags = m->flags;
            info->trans = m->trans;
            info->size = m->size;
            info->local.len = info->remote.len = 2;
            info->local.port = p->port_id;
            info->remote.port = m->from;
            info->control_len = m->control_len;
            memcpy(info->control, m->control, m->control_len < room ? m->control_len : room);
            data = m->data;
            free(m);
            break;
        }
        if (!wait_until(&until, ms)) {
            fail(E_TIME);
            break;
        }
    }
    pthread_mutex_unlock(&lock);
    return data;
}

uint8_t *ntxReceiveRtMessage(int port, uint32_t ms, RECEIVEINFO *info) { return receive(port, ms, info, 0); }

uint8_t *ntxReceiveRtReply(int port, unsigned short trans, uint32_t ms, RECEIVEINFO *info)
{
    if (!trans) {
        last_error = E_EXIST;
        return (uint8_t *)(intptr_t)-1;
    }
    return receive(port, ms, info, trans);
}

short ntxReleaseRtBuffer(int port, void *buffer)
{
    free(buffer);
    return E_OK;
}

short ntxGetRtServiceAttributes(int port, SERVICEATTRS *attrs)
{
    short status = E_OK;
    pthread_mutex_lock(&lock);
    object *p = get(port, T_PORT, &status);
    SERVICEATTRS *kept = p && attrs->opcode < 8 ? p->attrs[attrs->opcode] : NULL;
    if (p && !kept) {
        status = E_PARAM;
    } else if (p) {
        uint16_t n = kept->len < attrs->len ? kept->len : attrs->len;
        memcpy(attrs->data, kept->data, n);
        attrs->len = n;
    }
    pthread_mutex_unlock(&lock);
    return status;
}

short ntxSetRtServiceAttributes(int port, SERVICEATTRS *attrs)
{
    short status = E_OK;
    pthread_mutex_lock(&lock);
    object *p = get(port, T_PORT, &status);
    if (p && attrs->opcode >= 8) {
        status = E_PARAM;
    } else if (p) {
        free(p->attrs[attrs->opcode]);
        p->attrs[attrs->opcode] = malloc(sizeof(SERVICEATTRS) + attrs->len);
        memcpy(p->attrs[attrs->opcode], attrs, sizeof(SERVICEATTRS) + attrs->len);
    }
    pthread_mutex_unlock(&lock);
    return status;
}

/* ---- sponsors and dependencies ---- */
short ntxRegisterSponsor(const char *name)
{
    pthread_mutex_lock(&lock);
    short status = add_name(&sponsors, name, 0);
    pthread_cond_broadcast(&changed);
    pthread_mutex_unlock(&lock);
    return status;
}

short ntxUnregisterSponsor(const char *name)
{
    pthread_mutex_lock(&lock);
    short status = remove_name(&sponsors, name);
    pthread_mutex_unlock(&lock);
    return status;
}

/* A dependency names a registered sponsor; it waits up to `ms` for that sponsor. */
short ntxRegisterDependency(const char *name, uint32_t ms)
{
    short status = E_OK;
    struct timespec until = deadline(ms);
    pthread_mutex_lock(&lock);
    while (!*find_entry(&sponsors, name) && status == E_OK)
        if (!wait_until(&until, ms))
            status = E_TIME;
    if (status == E_OK)
        status = add_name(&dependencies, name, 0);
    pthread_mutex_unlock(&lock);
    return status;
}

short ntxUnregisterDependency(const char *name)
{
    pthread_mutex_lock(&lock);
    short status = remove_name(&dependencies, name);
    pthread_mutex_unlock(&lock);
    return status;
}

const char *ntxGetRtErrorName(short status)
{
    static const struct { short code; const char *name; } names[] = {
        {E_OK, "E_OK"}, {E_TIME, "E_TIME"}, {2, "E_MEM"}, {3, "E_BUSY"}, {E_LIMIT, "E_LIMIT"},
        {E_CONTEXT, "E_CONTEXT"}, {E_EXIST, "E_EXIST"}, {E_STATE, "E_STATE"}, {12, "E_SLOT"},
        {0x1001, "E_NTX_INTERNAL_ERROR"}, {0x1002, "E_NTX_COMM_FAILURE"}, {0x1004, "E_NTX_DSM_INTERNAL_ERROR"},
        {E_TYPE, "E_TYPE"}, {E_PARAM, "E_PARAM"}, {(short)0x8005, "E_BAD_CALL"}, {(short)0x800d, "E_PROTECTION"},
        {E_BAD_ADDR, "E_BAD_ADDR"}, {(short)0x8084, "E_STRING"}, {(short)0x80f1, "E_ALIGNMENT"},
        {E_LOCATION, "E_LOCATION"},
    };
    for (size_t i = 0; i < sizeof names / sizeof names[0]; i++)
        if (names[i].code == status)
            return names[i].name;
    last_error = E_PARAM;
    return NULL;
}
