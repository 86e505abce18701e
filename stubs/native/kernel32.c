/* Stand-in for the Windows kernel32.dll: only the calls that the program makes, built as
   libkernel32.so, which Mono loads in its place. Events, critical sections, process handles
   (from shell32's ShellExecuteExA), Sleep and the last error, on this machine's threads.
   Handles are small numbers, since the Visual Basic declarations pass them as Int32. */
#include <dlfcn.h>
#include <errno.h>
#include <pthread.h>
#include <stdint.h>
#include <stdlib.h>
#include <sys/wait.h>
#include <time.h>
#include <unistd.h>

#define WAIT_OBJECT_0 0u
#define WAIT_TIMEOUT 0x102u
#define WAIT_FAILED 0xFFFFFFFFu
#define INFINITE 0xFFFFFFFFu
#define STILL_ACTIVE 259
#define ERROR_INVALID_HANDLE 6
#define MAX_HANDLES 4096
#define FIRST_HANDLE 0x100

enum kind { FREE, EVENT, PROCESS };
struct object { enum kind kind; int manual, signalled; pid_t pid; int exited, exit_code, exit_code_pipe; };

static struct object objects[MAX_HANDLES];
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static pthread_cond_t changed = PTHREAD_COND_INITIALIZER;
static __thread uint32_t last_error;

void SetLastError(uint32_t code) { last_error = code; }
uint32_t GetLastError(void) { return last_error; }

static struct object *get(void *handle)
{
    uintptr_t h = (uint32_t)(uintptr_t)handle;
    if (h < FIRST_HANDLE || h >= FIRST_HANDLE + MAX_HANDLES || objects[h - FIRST_HANDLE].kind == FREE) return NULL;
    return &objects[h - FIRST_HANDLE];
}

static void *add(struct object o)
{
    pthread_mutex_lock(&lock);
    for (int i = 0; i < MAX_HANDLES; i++)
        if (objects[i].kind == FREE) {
            objects[i] = o;
            pthread_mutex_unlock(&lock);
            return (void *)(uintptr_t)(FIRST_HANDLE + i);
        }
    pthread_mutex_unlock(&lock);
    return NULL;
}

void *CreateEventA(void *attributes, int manual_reset, int initial_state, const char *name)
{
    (void)attributes; (void)name;
    struct object o = { EVENT, manual_reset, initial_state, 0, 0, 0, -1 };
    return add(o);
}

/* Not a kernel32 call: shell32's ShellExecuteExA hands the child it started over here, with
   the pipe on which the child hands back its whole exit code. */
void *StubProcessHandle(pid_t pid, int exit_code_pipe)
{
    struct object o = { PROCESS, 1, 0, pid, 0, 0, exit_code_pipe };
    return add(o);
}

int SetEvent(void *handle)
{
    pthread_mutex_lock(&lock);
    struct object *o = get(handle);
    if (o && o->kind == EVENT) { o->signalled = 1; pthread_cond_broadcast(&changed); }
    pthread_mutex_unlock(&lock);
    return o != NULL;
}

/* With the lock held: a process is signalled once it has exited. */
static int signalled(struct object *o)
{
    if (o->kind == EVENT) return o->signalled;
    int status;
    if (!o->exited && waitpid(o->pid, &status, WNOHANG) == o->pid) {
        int32_t code;
        o->exited = 1;
        o->exit_code = WIFEXITED(status) ? WEXITSTATUS(status) : 1;
        if (read(o->exit_code_pipe, &code, sizeof code) == sizeof code) o->exit_code = code;
        close(o->exit_code_pipe);
    }
    return o->exited;
}

static int passed(const struct timespec *t)
{
    struct timespec now;
    clock_gettime(CLOCK_REALTIME, &now);
    return now.tv_sec > t->tv_sec || (now.tv_sec == t->tv_sec && now.tv_nsec >= t->tv_nsec);
}

static struct timespec after(uint32_t ms)
{
    struct timespec t;
    clock_gettime(CLOCK_REALTIME, &t);
    t.tv_sec += ms / 1000;
    t.tv_nsec += (long)(ms % 1000) * 1000000;
    if (t.tv_nsec >= 1000000000) { t.tv_sec++; t.tv_nsec -= 1000000000; }
    return t;
}

/* Windows ends a process's threads with it, wherever they wait, and .NET an application
   domain's; Mono waits for them to come back from native code. So an endless wait fails once
   Mono says that the program or the waiting thread's domain is ending. */
static int ending(void)
{
    static int (*shutting_down)(void), (*unloading)(void *);
    static void *(*domain)(void);
    if (!shutting_down) {
        shutting_down = (int (*)(void))dlsym(RTLD_DEFAULT, "mono_runtime_is_shutting_down");
        unloading = (int (*)(void *))dlsym(RTLD_DEFAULT, "mono_domain_is_unloading");
        domain = (void *(*)(void))dlsym(RTLD_DEFAULT, "mono_domain_get");
    }
    return (shutting_down && shutting_down()) || (unloading && domain && domain() && unloading(domain()));
}

/* With the lock held. A successful wait resets an auto-reset event. */
static uint32_t wait_locked(void *handle, uint32_t ms)
{
    struct timespec until = after(ms);
    for (;;) {
        struct object *o = get(handle);
        if (!o) { last_error = ERROR_INVALID_HANDLE; return WAIT_FAILED; }
        if (signalled(o)) {
            if (!o->manual) o->signalled = 0;
            return WAIT_OBJECT_0;
        }
        if (ms == 0 || (ms != INFINITE && passed(&until))) return WAIT_TIMEOUT;
        if (ms == INFINITE && ending()) return WAIT_FAILED;
        /* A process gives no signal of its own, so its waiter looks again every 10 ms; an endless
           wait looks every 100 ms whether the program is ending. */
        struct timespec wake = o->kind == PROCESS ? after(10) : ms == INFINITE ? after(100) : until;
        pthread_cond_timedwait(&changed, &lock, &wake);
    }
}

uint32_t WaitForSingleObject(void *handle, uint32_t ms)
{
    pthread_mutex_lock(&lock);
    uint32_t rc = wait_locked(handle, ms);
    pthread_mutex_unlock(&lock);
    return rc;
}

/* Signals one object and waits on the other as one step: no waiter can slip in between. */
uint32_t SignalObjectAndWait(void *to_signal, void *to_wait, uint32_t ms, int alertable)
{
    (void)alertable;
    pthread_mutex_lock(&lock);
    struct object *o = get(to_signal);
    uint32_t rc = WAIT_FAILED;
    if (o && o->kind == EVENT) {
        o->signalled = 1;
        pthread_cond_broadcast(&changed);
        rc = wait_locked(to_wait, ms);
    } else last_error = ERROR_INVALID_HANDLE;
    pthread_mutex_unlock(&lock);
    return rc;
}

int GetExitCodeProcess(void *handle, int32_t *code)
{
    pthread_mutex_lock(&lock);
    struct object *o = get(handle);
    int ok = o && o->kind == PROCESS;
    if (ok) *code = signalled(o) ? o->exit_code : STILL_ACTIVE;
    else last_error = ERROR_INVALID_HANDLE;
    pthread_mutex_unlock(&lock);
    return ok;
}

int CloseHandle(void *handle)
{
    pthread_mutex_lock(&lock);
    struct object *o = get(handle);
    if (o && o->kind == PROCESS && !o->exited) close(o->exit_code_pipe);
    if (o) o->kind = FREE;
    else last_error = ERROR_INVALID_HANDLE;
    pthread_mutex_unlock(&lock);
    return o != NULL;
}

void Sleep(uint32_t ms) { usleep((useconds_t)ms * 1000); }

/* A critical section keeps a recursive mutex of this machine in its first field. */
struct critical_section { pthread_mutex_t *mutex; };

void InitializeCriticalSection(struct critical_section *cs)
{
    pthread_mutexattr_t attr;
    pthread_mutexattr_init(&attr);
    pthread_mutexattr_settype(&attr, PTHREAD_MUTEX_RECURSIVE);
    cs->mutex = malloc(sizeof(pthread_mutex_t));
    pthread_mutex_init(cs->mutex, &attr);
    pthread_mutexattr_destroy(&attr);
}

void EnterCriticalSection(struct critical_section *cs) { pthread_mutex_lock(cs->mutex); }
void LeaveCriticalSection(struct critical_section *cs) { pthread_mutex_unlock(cs->mutex); }
