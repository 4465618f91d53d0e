/*
 * Stand-in for kernel32's timer queue, which Mono on Linux lacks: CreateTimerQueueTimer and
 * DeleteTimerQueueTimer only, on POSIX threads. App.dll.config maps kernel32.dll here.
 * Build: cc -shared -fPIC -pthread -o libkernel32.so kernel32.c
 */
#include <errno.h>
#include <pthread.h>
#include <stdlib.h>
#include <time.h>

/* The managed delegate marshals its Boolean as a 4-byte BOOL. */
typedef void (*timer_callback)(void *parameter, int timer_or_wait_fired);

typedef struct {
    pthread_mutex_t lock;
    pthread_cond_t wake;
    timer_callback callback;
    void *parameter;
    unsigned int due_time;
    unsigned int period;
    int stopped;
    int references; /* the handle and the thread; the last one out frees the timer */
} queue_timer;

static void release(queue_timer *timer)
{
    pthread_mutex_lock(&timer->lock);
    int left = --timer->references;
    pthread_mutex_unlock(&timer->lock);
    if (left == 0) {
        pthread_cond_destroy(&timer->wake);
        pthread_mutex_destroy(&timer->lock);
        free(timer);
    }
}

/* Waits ms milliseconds unless the timer is stopped first; returns nonzero while it runs. */
static int wait_running(queue_timer *timer, unsigned int ms)
{
    struct timespec until;
    clock_gettime(CLOCK_MONOTONIC, &until);
    until.tv_sec += ms / 1000;
    until.tv_nsec += (long)(ms % 1000) * 1000000L;
    if (until.tv_nsec >= 1000000000L) {
        until.tv_sec += 1;
        until.tv_nsec -= 1000000000L;
    }
    pthread_mutex_lock(&timer->lock);
    while (!timer->stopped && pthread_cond_timedwait(&timer->wake, &timer->lock, &until) != ETIMEDOUT) {
    }
    int running = !timer->stopped;
    pthread_mutex_unlock(&timer->lock);
    return running;
}

static void *run(void *argument)
{
    queue_timer *timer = argument;
    unsigned int ms = timer->due_time;
    while (wait_running(timer, ms)) {
        timer->callback(timer->parameter, 1);
        if (timer->period == 0)
            break;
        ms = timer->period;
    }
    release(timer);
    return NULL;
}

int CreateTimerQueueTimer(void **new_timer, void *timer_queue, timer_callback callback, void *parameter,
                          unsigned int due_time, unsigned int period, unsigned int flags)
{
    (void)timer_queue;
    (void)flags;
    queue_timer *timer = calloc(1, sizeof *timer);
    if (timer == NULL)
        return 0;
    pthread_condattr_t attributes;
    pthread_condattr_init(&attributes);
    pthread_condattr_setclock(&attributes, CLOCK_MONOTONIC);
    pthread_cond_init(&timer->wake, &attributes);
    pthread_condattr_destroy(&attributes);
    pthread_mutex_init(&timer->lock, NULL);
    timer->callback = callback;
    timer->parameter = parameter;
    timer->due_time = due_time;
    timer->period = period;
    timer->references = 2;

    pthread_t thread;
    if (pthread_create(&thread, NULL, run, timer) != 0) {
        pthread_cond_destroy(&timer->wake);
        pthread_mutex_destroy(&timer->lock);
        free(timer);
        return 0;
    }
    pthread_detach(thread);
    *new_timer = timer;
    return 1;
}

/* Ends the timer's calls; a callback already running finishes on its own thread. */
int DeleteTimerQueueTimer(void *timer_queue, void *handle, void *completion_event)
{
    (void)timer_queue;
    (void)completion_event;
    queue_timer *timer = handle;
    pthread_mutex_lock(&timer->lock);
    timer->stopped = 1;
    pthread_cond_signal(&timer->wake);
    pthread_mutex_unlock(&timer->lock);
    release(timer);
    return 1;
}
