/*
 * Stand-in for EBCallbacks.dll (also loaded as EbCallbacks.dll), the Jalmedor handheld's bridge
 * between the EasyBiometry capture calls and Jalmedor.SDKInterop's managed callback thread
 * (EasyBiometry.CallbackHandler). EBC_* run the EasyBiometry stand-in's capture; at each progress
 * status the bridge publishes the callback block (GetCallbackInfo), signals the begin event and
 * waits until the callback thread has answered (SetCallbackReturnValue) and signalled the end
 * event; the answer goes back to the capture (non-zero cancels).
 * The events are Windows CE style handles for SignalEvent/WaitForEvent. Jalmedor.SDKInterop
 * signals the begin event itself only to stop a handler thread (CallbackHandler.Terminate), and
 * every handler shares the same handles, so such a stop wakes every handler thread created before
 * it (each thread's own stop is then never taken by another thread), while a published status
 * wakes one thread. A block is answered once; a wake-up that finds none only signals a spare end
 * event, which the bridge passes over until its answer has come.
 */
#include <pthread.h>
#include <stdint.h>
#include "EasyBiometry.h"

#define WAIT_OBJECT_0 0u
#define WAIT_FAILED 0xFFFFFFFFu

static pthread_mutex_t guard = PTHREAD_MUTEX_INITIALIZER;
static pthread_cond_t changed = PTHREAD_COND_INITIALIZER;
static char begin_event, end_event;
static int users, begin_pending, end_pending, answered, answer;
static long stops, stops_at_init;
static __thread long stops_seen = -1;
static uint32_t *current;

int SignalEvent(void *e)
{
    if (e != &begin_event && e != &end_event) return 0;
    pthread_mutex_lock(&guard);
    if (e == &begin_event) stops++;
    else end_pending = 1;
    pthread_cond_broadcast(&changed);
    pthread_mutex_unlock(&guard);
    return 1;
}

unsigned WaitForEvent(void *e)
{
    if (e != &begin_event && e != &end_event) return WAIT_FAILED;
    pthread_mutex_lock(&guard);
    if (e == &end_event) {
        while (!end_pending) pthread_cond_wait(&changed, &guard);
        end_pending = 0;
    } else {
        if (stops_seen < 0) stops_seen = stops_at_init;
        while (!begin_pending && stops <= stops_seen) pthread_cond_wait(&changed, &guard);
        if (stops > stops_seen) stops_seen = stops;
        else begin_pending = 0;
    }
    pthread_mutex_unlock(&guard);
    return WAIT_OBJECT_0;
}

void InitCallbacks(void)
{
    pthread_mutex_lock(&guard);
    users++;
    stops_at_init = stops;
    pthread_mutex_unlock(&guard);
}

void FreeCallbacks(void)
{
    pthread_mutex_lock(&guard);
    if (users > 0) users--;
    pthread_mutex_unlock(&guard);
}

void *GetCallbackEvent(void) { return &begin_event; }
void *GetEndCallbackEvent(void) { return &end_event; }

uint32_t *GetCallbackInfo(void)
{
    uint32_t *info;
    pthread_mutex_lock(&guard);
    info = current;
    pthread_mutex_unlock(&guard);
    return info;
}

void SetCallbackReturnValue(int value)
{
    pthread_mutex_lock(&guard);
    if (current) {
        answer = value;
        answered = 1;
        current = NULL;
    }
    pthread_mutex_unlock(&guard);
}

/* Runs on the capturing thread: the managed callback thread answers in between. */
static int bridge(uint32_t *info)
{
    int r = 0;
    pthread_mutex_lock(&guard);
    if (users > 0) {
        current = info;
        answered = 0;
        begin_pending = 1;
        pthread_cond_broadcast(&changed);
        while (!answered || !end_pending) pthread_cond_wait(&changed, &guard);
        end_pending = 0;
        r = answer;
    }
    pthread_mutex_unlock(&guard);
    return r;
}

int EBC_CaptureTemplate(void **tpl, unsigned id, unsigned user) { return EB_CaptureTemplate(tpl, id, user, bridge); }
int EBC_EnrollTemplate(void **tpl, unsigned id, unsigned user) { return EB_EnrollTemplate(tpl, id, user, bridge); }
int EBC_VerifyTemplate(const uint8_t *tpl, unsigned user) { return EB_VerifyTemplate(tpl, user, bridge); }
int EBC_EnrollImage(void **image, unsigned id, unsigned user) { return EB_EnrollImage(image, id, user, bridge); }
