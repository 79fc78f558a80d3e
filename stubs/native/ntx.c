/* Stand-in for the NTX host library ntx.dll (built as libntx.so): the node-list and controller
 * calls of the Ntx Connection Tool. Its realtime nodes are the keys under
 * HKEY_LOCAL_MACHINE\SOFTWARE\IxviTo\INtime\Distributed System Manager\Realtime Nodes in Mono's
 * registry store ($MONO_REGISTRY_PATH). The NTX hosts are the setting NTX_HOSTS, a comma-separated
 * list of addresses on this machine; every host reaches each node that is not OFFLINE or
 * DISCONNECTED. Controllers are kept in memory. */
#include <dirent.h>
#include <limits.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define E_OK 0
#define E_TIME 1
#define E_EXIST 6
#define NODES_KEY "/LocalMachine/software/ixvito/intime/distributed system manager/realtime nodes"
#define MAX_NODES 64

struct node { char name[128], alternate[128], addr[128], state[32]; };
static struct { char addr[128], controller[128]; } controllers[MAX_NODES];

static void copy_out(char *dst, const char *src, int len)
{
    if (len > 0) {
        strncpy(dst, src, len - 1);
        dst[len - 1] = 0;
    }
}

/* Reads the string value `name` out of a values.xml text. */
static void read_value(const char *xml, const char *name, char *out, size_t size)
{
    char pattern[160];
    out[0] = 0;
    snprintf(pattern, sizeof pattern, "name=\"%s\"", name);
    const char *at = strstr(xml, pattern);
    if (!at || !(at = strchr(at, '>')) || at[-1] == '/')
        return;
    const char *end = strchr(++at, '<');
    size_t n = end ? (size_t)(end - at) : 0;
    if (n >= size)
        n = size - 1;
    memcpy(out, at, n);
    out[n] = 0;
}

/* Finds the node whose key name, alternate name or address is `id`. */
static int find_node(const char *id, struct node *found)
{
    char dir_path[PATH_MAX];
    const char *store = getenv("MONO_REGISTRY_PATH");
    snprintf(dir_path, sizeof dir_path, "%s" NODES_KEY, store ? store : "/etc/mono/registry");
    DIR *dir = opendir(dir_path);
    if (!dir || !id)
        return 0;
    int hit = 0;
    for (struct dirent *e; !hit && (e = readdir(dir)) != NULL;) {
        char file[PATH_MAX], xml[8192] = "";
        if (e->d_name[0] == '.')
            continue;
        snprintf(file, sizeof file, "%s/%s/values.xml", dir_path, e->d_name);
        FILE *f = fopen(file, "r");
        if (f) {
            xml[fread(xml, 1, sizeof xml - 1, f)] = 0;
            fclose(f);
        }
        snprintf(found->name, sizeof found->name, "%s", e->d_name);
        read_value(xml, "Alternate Name", found->alternate, sizeof found->alternate);
        read_value(xml, "UDP/IP CIM Hostname", found->addr, sizeof found->addr);
        read_value(xml, "Node State", found->state, sizeof found->state);
        if (!found->addr[0])
            strcpy(found->addr, found->name);
        hit = !strcasecmp(id, found->name) || !strcasecmp(id, found->addr)
            || (found->alternate[0] && !strcasecmp(id, found->alternate));
    }
    closedir(dir);
    return hit;
}

/* The host at 1-based `index` that reaches the node, or 0. */
static int get_host(const struct node *node, int index, char *out, size_t size)
{
    const char *hosts = getenv("NTX_HOSTS");
    if (!hosts || !strcasecmp(node->state, "OFFLINE") || !strcasecmp(node->state, "DISCONNECTED"))
        return 0;
    for (const char *at = hosts; *at;) {
        size_t n = strcspn(at, ", ");
        if (n > 0 && --index == 0) {
            if (n >= size)
                n = size - 1;
            memcpy(out, at, n);
            out[n] = 0;
            return 1;
        }
        at += n;
        at += strspn(at, ", ");
    }
    return 0;
}

static char *controller_of(const struct node *node)
{
    int free_slot = -1;
    for (int i = 0; i < MAX_NODES; i++) {
        if (!strcasecmp(controllers[i].addr, node->addr))
            return controllers[i].controller;
        if (free_slot < 0 && !controllers[i].addr[0])
            free_slot = i;
    }
    if (free_slot < 0)
        return NULL;
    snprintf(controllers[free_slot].addr, sizeof controllers[free_slot].addr, "%s", node->addr);
    return controllers[free_slot].controller;
}

int ntxRefreshRtNodeList(void)
{
    return E_OK;
}

int ntxGetRtNodeByName(const char *rtNodeName, char *rtNodeAddr, int rtNodeAddrLen)
{
    struct node node;
    if (!find_node(rtNodeName, &node))
        return E_EXIST;
    copy_out(rtNodeAddr, node.addr, rtNodeAddrLen);
    return E_OK;
}

/* Tag 0 gives the node's controller ("" when it has none); 1, 2 and on the hosts that reach it,
 * then E_TIME. */
int ntxGetRtNodeController(const char *rtNodeName, int nodeTag, char *ntxNodeName, int ntxNodeNameLen)
{
    struct node node;
    char host[128];
    if (!find_node(rtNodeName, &node))
        return E_TIME;
    if (nodeTag == 0) {
        char *controller = controller_of(&node);
        copy_out(ntxNodeName, controller ? controller : "", ntxNodeNameLen);
        return E_OK;
    }
    if (!get_host(&node, nodeTag, host, sizeof host))
        return E_TIME;
    copy_out(ntxNodeName, host, ntxNodeNameLen);
    return E_OK;
}

/* Makes `ntxNodeName` the node's controller, or clears it when given "", and hands back the
 * previous one. A host that doesn't reach the node is refused. */
int ntxSetRtNodeController(const char *rtNodeName, const char *ntxNodeName, char *previous, int previousLen)
{
    struct node node;
    char host[128];
    int reaches = !ntxNodeName || !*ntxNodeName;
    if (!find_node(rtNodeName, &node))
        return E_EXIST;
    for (int i = 1; !reaches && get_host(&node, i, host, sizeof host); i++)
        reaches = !strcasecmp(host, ntxNodeName);
    char *controller = controller_of(&node);
    if (!reaches || !controller)
        return E_EXIST;
    copy_out(previous, controller, previousLen);
    snprintf(controller, 128, "%s", ntxNodeName ? ntxNodeName : "");
    return E_OK;
}
