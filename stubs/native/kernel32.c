/* Stand-in for the kernel32 event functions that the hook (005) waits on (a Windows DLL):
   CreateEvent, SetEvent, WaitForSingleObject and CloseHandle over a pthread mutex and condition. */
#include <errno.h>
#include <pthread.h>
#include <stdlib.h>
#include <time.h>

typedef struct
{
    pthread_mutex_t mutex;
    pthread_cond_t cond;
    int manualReset, signaled;
} Event;

void *CreateEvent(void *attributes, int manualReset, int initialState, const void *name)
{
    Event *e = calloc(1, sizeof(Event));
    pthread_mutex_init(&e->mutex, NULL);
    pthread_cond_init(&e->cond, NULL);
    e->manualReset = manualReset;
    e->signaled = initialState;
    return e;
}

int SetEvent(Event *e)
{
    pthread_mutex_lock(&e->mutex);
    e->signaled = 1;
    pthread_cond_broadcast(&e->cond);
    pthread_mutex_unlock(&e->mutex);
    return 1;
}

/* 0 (WAIT_OBJECT_0) when the event is signaled, 0x102 (WAIT_TIMEOUT) when the time runs out;
   a timeout of 0xFFFFFFFF waits without a limit. */
unsigned WaitForSingleObject(Event *e, unsigned timeout)
{
    struct timespec until;
    int result = 0;
    clock_gettime(CLOCK_REALTIME, &until);
    until.tv_sec += timeout / 1000;
    until.tv_nsec += (long)(timeout % 1000) * 1000000;
    if (until.tv_nsec >= 1000000000) { until.tv_sec++; until.tv_nsec -= 1000000000; }
    pthread_mutex_lock(&e->mutex);
    while (!e->signaled && result != ETIMEDOUT)
        result = timeout == 0xFFFFFFFFu ? pthread_cond_wait(&e->cond, &e->mutex) : pthread_cond_timedwait(&e->cond, &e->mutex, &until);
    int signaled = e->signaled;
    if (signaled && !e->manualReset)
        e->signaled = 0;
    pthread_mutex_unlock(&e->mutex);
    return signaled ? 0 : 0x102;
}

int CloseHandle(Event *e)
{
    pthread_mutex_destroy(&e->mutex);
    pthread_cond_destroy(&e->cond);
    free(e);
    return 1;
}
