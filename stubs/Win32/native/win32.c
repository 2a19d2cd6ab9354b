/*
 * Stand-in for the user32.dll and kernel32.dll functions that the viewer's ProcessManager imports,
 * plus the message loop functions its start uses (GetMessageW, PostQuitMessage). Mono maps the
 * two DLL names to this library (HDDBK.exe.config).
 * - Window messages: one queue, that of the viewer's main frame; PostMessageW and SendMessageW
 *   put a message in it (SendMessageW does not wait for it to be handled) and GetMessageW takes
 *   them out in order.
 * - Named mutexes: the file "<TMPDIR or /tmp>/<name>.mutex" holding the owner's process id. A
 *   name whose owner still runs exists already (last error 183, ERROR_ALREADY_EXISTS).
 * - Global memory: what Marshal.StringToHGlobalUni returns, which Mono allocates with malloc.
 */
#include <errno.h>
#include <pthread.h>
#include <signal.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <unistd.h>

#define WM_QUIT 0x0012
#define ERROR_ALREADY_EXISTS 183

typedef struct {
    void *hwnd;
    uint32_t message;
    intptr_t wParam;
    intptr_t lParam;
    uint32_t time;
    int32_t x;
    int32_t y;
} MSG;

typedef struct node {
    MSG msg;
    struct node *next;
} node;

static pthread_mutex_t queue_lock = PTHREAD_MUTEX_INITIALIZER;
static pthread_cond_t queue_ready = PTHREAD_COND_INITIALIZER;
static node *queue_head, *queue_tail;
static __thread uint32_t last_error;

/* Mono reads errno after a call declared with SetLastError. */
static void set_last_error(uint32_t error)
{
    last_error = error;
    errno = (int)error;
}

int PostMessageW(void *hwnd, uint32_t message, intptr_t wParam, intptr_t lParam)
{
    node *item = calloc(1, sizeof(node));
    if (item == NULL)
        return 0;
    item->msg.hwnd = hwnd;
    item->msg.message = message;
    item->msg.wParam = wParam;
    item->msg.lParam = lParam;
    pthread_mutex_lock(&queue_lock);
    if (queue_tail != NULL)
        queue_tail->next = item;
    else
        queue_head = item;
    queue_tail = item;
    pthread_cond_signal(&queue_ready);
    pthread_mutex_unlock(&queue_lock);
    return 1;
}

intptr_t SendMessageW(void *hwnd, uint32_t message, intptr_t wParam, intptr_t lParam)
{
    PostMessageW(hwnd, message, wParam, lParam);
    return 0;
}

void PostQuitMessage(int exitCode)
{
    PostMessageW(NULL, WM_QUIT, exitCode, 0);
}

/* Waits for the next message; 0 when it is WM_QUIT. */
int GetMessageW(MSG *msg, void *hwnd, uint32_t filterMin, uint32_t filterMax)
{
    node *item;
    pthread_mutex_lock(&queue_lock);
    while (queue_head == NULL)
        pthread_cond_wait(&queue_ready, &queue_lock);
    item = queue_head;
    queue_head = item->next;
    if (queue_head == NULL)
        queue_tail = NULL;
    pthread_mutex_unlock(&queue_lock);
    *msg = item->msg;
    free(item);
    return msg->message != WM_QUIT;
}

void *CreateMutexW(void *securityAttributes, int initialOwner, const uint16_t *name)
{
    char path[4096];
    const char *dir = getenv("TMPDIR");
    size_t length;
    int i, owner = 0;
    FILE *file;

    length = (size_t)snprintf(path, sizeof(path), "%s/", dir != NULL && *dir != '\0' ? dir : "/tmp");
    for (i = 0; name[i] != 0 && length < sizeof(path) - 8; i++)
        path[length++] = (char)name[i];
    snprintf(path + length, sizeof(path) - length, ".mutex");

    file = fopen(path, "r");
    if (file != NULL) {
        if (fscanf(file, "%d", &owner) != 1)
            owner = 0;
        fclose(file);
    }
    if (owner > 0 && (kill(owner, 0) == 0 || errno == EPERM)) {
        set_last_error(ERROR_ALREADY_EXISTS);
        return (void *)(intptr_t)owner;
    }
    file = fopen(path, "w");
    if (file == NULL) {
        set_last_error((uint32_t)errno);
        return NULL;
    }
    fprintf(file, "%d\n", (int)getpid());
    fclose(file);
    set_last_error(0);
    return (void *)(intptr_t)getpid();
}

void *GlobalLock(void *memory)
{
    return memory;
}

int GlobalUnlock(void *memory)
{
    return 1;
}

void *GlobalFree(void *memory)
{
    free(memory);
    return NULL;
}

uint32_t GetLastError(void)
{
    set_last_error(last_error);
    return last_error;
}
