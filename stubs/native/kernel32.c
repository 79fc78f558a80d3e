/* Stand-in for Windows' kernel32.dll (built as libkernel32.so): the event calls that the Ntx
 * Connection Tool's registry watcher makes. Events live in a table here; a handle is the table
 * index plus one, so it fits in 32 bits. */
#include <pthread.h>
#include <stdint.h>

#define MAX_EVENTS 256
#define WAIT_OBJECT_0 0L
#define WAIT_FAILED -1L

static struct { int used, signaled; pthread_cond_t cond; } events[MAX_EVENTS];
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

static int slot(intptr_t handle)
{
    int i = (int)handle - 1;
    return (i >= 0 && i < MAX_EVENTS && events[i].used) ? i : -1;
}

/* The watcher's events are auto-reset; a wait takes the one signal. */
intptr_t CreateEvent(void *attributes, int manualReset, int initialState, const char *name)
{
    pthread_mutex_lock(&lock);
    for (int i = 0; i < MAX_EVENTS; i++) {
        if (!events[i].used) {
            events[i].used = 1;
            events[i].signaled = initialState;
            pthread_cond_init(&events[i].cond, NULL);
            pthread_mutex_unlock(&lock);
            return i + 1;
        }
    }
    pthread_mutex_unlock(&lock);
    return 0;
}

intptr_t SetEvent(intptr_t handle)
{
    pthread_mutex_lock(&lock);
    int i = slot(handle);
    if (i >= 0) {
        events[i].signaled = 1;
        pthread_cond_broadcast(&events[i].cond);
    }
    pthread_mutex_unlock(&lock);
    return i >= 0;
}

/* The watcher waits INFINITE only. */
long WaitForSingleObject(intptr_t handle, int timeout)
{
    pthread_mutex_lock(&lock);
    int i = slot(handle);
    if (i < 0) {
        pthread_mutex_unlock(&lock);
        return WAIT_FAILED;
    }
    while (!events[i].signaled)
        pthread_cond_wait(&events[i].cond, &lock);
    events[i].signaled = 0;
    pthread_mutex_unlock(&lock);
    return WAIT_OBJECT_0;
}
