/* Stand-in for Windows' kernel32.dll (built as libkernel32.so): the event calls that the Ntx
 * Connection Tool's registry watcher makes. Events live in a table here; a handle is the table
 * index plus one, so it fits in 32 bits. */
#include <pthread.h>
#include <stdint.h>
#include <time.h>
#include <errno.h>

#define MAX_EVENTS 256
#define WAIT_OBJECT_0 0L
#define WAIT_TIMEOUT 0x102L
#define WAIT_FAILED -1L

static struct { int used, manual, signaled; pthread_cond_t cond; } events[MAX_EVENTS];
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

static int slot(intptr_t handle)
{
    int i = (int)handle - 1;
    return (i >= 0 && i < MAX_EVENTS && events[i].used) ? i : -1;
}

intptr_t CreateEvent(void *attributes, int manualReset, int initialState, const char *name)
{
    pthread_mutex_lock(&lock);
    for (int i = 0; i < MAX_EVENTS; i++) {
        if (!events[i].used) {
            events[i].used = 1;
            events[i].manual = manualReset;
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

long WaitForSingleObject(intptr_t handle, int timeout)
{
    struct timespec until;
    long result = WAIT_OBJECT_0;
    clock_gettime(CLOCK_REALTIME, &until);
    if (timeout >= 0) {
        until.tv_sec += timeout / 1000;
        until.tv_nsec += (long)(timeout % 1000) * 1000000L;
        if (until.tv_nsec >= 1000000000L) { until.tv_sec++; until.tv_nsec -= 1000000000L; }
    }
    pthread_mutex_lock(&lock);
    int i = slot(handle);
    if (i < 0) {
        pthread_mutex_unlock(&lock);
        return WAIT_FAILED;
    }
    while (!events[i].signaled) {
        if (timeout < 0) {
            pthread_cond_wait(&events[i].cond, &lock);
        } else if (pthread_cond_timedwait(&events[i].cond, &lock, &until) == ETIMEDOUT) {
            result = WAIT_TIMEOUT;
            break;
        }
    }
    if (result == WAIT_OBJECT_0 && !events[i].manual)
        events[i].signaled = 0;
    pthread_mutex_unlock(&lock);
    return result;
}

intptr_t CloseHandle(intptr_t handle)
{
    pthread_mutex_lock(&lock);
    int i = slot(handle);
    if (i >= 0) {
        pthread_cond_destroy(&events[i].cond);
        events[i].used = 0;
    }
    pthread_mutex_unlock(&lock);
    return i >= 0;
}
