/* Stand-in for Windows' advapi32.dll (built as libadvapi32.so): the registry calls that the Ntx
 * Connection Tool's watcher makes, over Mono's registry store. HKEY_LOCAL_MACHINE is the folder
 * $MONO_REGISTRY_PATH/LocalMachine, a key is a folder with a lowercased name. A change under a
 * key is seen through inotify and signals the event (an event of the kernel32 stand-in). */
#include <ctype.h>
#include <dirent.h>
#include <limits.h>
#include <poll.h>
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/inotify.h>
#include <sys/stat.h>
#include <unistd.h>

#define HKEY_LOCAL_MACHINE ((int32_t)0x80000002)
#define ERROR_SUCCESS 0
#define ERROR_FILE_NOT_FOUND 2
#define ERROR_INVALID_HANDLE 6
#define MAX_KEYS 64

intptr_t SetEvent(intptr_t handle);

static char *keys[MAX_KEYS];
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

static const char *key_path(intptr_t key)
{
    int i = (int)key - 1;
    return (i >= 0 && i < MAX_KEYS) ? keys[i] : NULL;
}

intptr_t RegOpenKey(intptr_t key, const char *subKey, intptr_t *result)
{
    char path[PATH_MAX];
    const char *store = getenv("MONO_REGISTRY_PATH");
    struct stat st;

    *result = 0;
    if ((int32_t)key != HKEY_LOCAL_MACHINE)
        return ERROR_INVALID_HANDLE;
    snprintf(path, sizeof path, "%s/LocalMachine", store ? store : "/etc/mono/registry");
    size_t n = strlen(path);
    if (subKey && *subKey && n + 1 < sizeof path) {
        path[n++] = '/';
        for (const char *c = subKey; *c && n + 1 < sizeof path; c++)
            path[n++] = *c == '\\' ? '/' : (char)tolower((unsigned char)*c);
        path[n] = 0;
    }
    if (stat(path, &st) != 0 || !S_ISDIR(st.st_mode))
        return ERROR_FILE_NOT_FOUND;
    pthread_mutex_lock(&lock);
    for (int i = 0; i < MAX_KEYS; i++) {
        if (!keys[i]) {
            keys[i] = strdup(path);
            *result = i + 1;
            break;
        }
    }
    pthread_mutex_unlock(&lock);
    return *result ? ERROR_SUCCESS : ERROR_INVALID_HANDLE;
}

#define WATCHED (IN_CREATE | IN_DELETE | IN_MODIFY | IN_CLOSE_WRITE | IN_MOVED_FROM | IN_MOVED_TO | IN_ATTRIB)

static void watch_tree(int fd, const char *path, int subtree)
{
    inotify_add_watch(fd, path, WATCHED);
    if (!subtree)
        return;
    DIR *dir = opendir(path);
    if (!dir)
        return;
    for (struct dirent *e; (e = readdir(dir)) != NULL;) {
        char child[PATH_MAX];
        struct stat st;
        if (e->d_name[0] == '.')
            continue;
        snprintf(child, sizeof child, "%s/%s", path, e->d_name);
        if (stat(child, &st) == 0 && S_ISDIR(st.st_mode))
            watch_tree(fd, child, 1);
    }
    closedir(dir);
}

struct notify { int fd; intptr_t event; };

/* Waits for a change, then for the changes to settle (a key's folder comes before its values), and
 * signals the event. */
static void *notify_thread(void *arg)
{
    struct notify *n = arg;
    char buffer[4096];
    struct pollfd more = { n->fd, POLLIN, 0 };
    if (read(n->fd, buffer, sizeof buffer) > 0) {
        while (poll(&more, 1, 200) > 0 && read(n->fd, buffer, sizeof buffer) > 0)
            ;
        SetEvent(n->event);
    }
    close(n->fd);
    free(n);
    return NULL;
}

/* The watcher asks for an asynchronous notification: a thread waits for the change. */
long RegNotifyChangeKeyValue(intptr_t key, int watchSubTree, int32_t notifyFilter, intptr_t regEvent, int async)
{
    const char *path = key_path(key);
    if (!path)
        return ERROR_INVALID_HANDLE;
    struct notify *n = malloc(sizeof *n);
    n->fd = inotify_init();
    n->event = regEvent;
    watch_tree(n->fd, path, watchSubTree);
    pthread_t thread;
    pthread_create(&thread, NULL, notify_thread, n);
    pthread_detach(thread);
    return ERROR_SUCCESS;
}
