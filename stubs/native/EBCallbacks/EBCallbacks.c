/*
 * Stand-in for EBCallbacks.dll (also loaded as EbCallbacks.dll), the Jalmedor handheld's bridge
 * between the EasyBiometry capture calls and 009's managed callback thread
 * (EasyBiometry.CallbackHandler). EBC_* run the EasyBiometry stand-in's capture; at each progress
 * status the bridge publishes the callback block (GetCallbackInfo), signals the begin event, waits
 * for the end event that the callback thread signals once the managed callback has answered
 * (SetCallbackReturnValue), and hands that answer back to the capture (non-zero cancels).
 * Events are auto-reset events of Windows CE (SignalEvent/WaitForEvent on a handle), made of a
 * pthread mutex and condition; they live as long as the process.
 */
#include <pthread.h>
#include <stdint.h>
#include <stdlib.h>
#include "EasyBiometry.h"

#define WAIT_OBJECT_0 0u
#define WAIT_FAILED 0xFFFFFFFFu

typedef struct { pthread_mutex_t lock; pthread_cond_t cond; int set; } event_t;

static pthread_mutex_t guard = PTHREAD_MUTEX_INITIALIZER;
static event_t *begin_event, *end_event;
static int users;
static uint32_t *volatile current;
static volatile int answer;

static event_t *new_event(void)
{
    event_t *e = calloc(1, sizeof *e);
    pthread_mutex_init(&e->lock, NULL);
    pthread_cond_init(&e->cond, NULL);
    return e;
}

int SignalEvent(event_t *e)
{
    if (!e) return 0;
    pthread_mutex_lock(&e->lock);
    e->set = 1;
    pthread_cond_signal(&e->cond);
    pthread_mutex_unlock(&e->lock);
    return 1;
}

unsigned WaitForEvent(event_t *e)
{
    if (!e) return WAIT_FAILED;
    pthread_mutex_lock(&e->lock);
    while (!e->set) pthread_cond_wait(&e->cond, &e->lock);
    e->set = 0;
    pthread_mutex_unlock(&e->lock);
    return WAIT_OBJECT_0;
}

void InitCallbacks(void)
{
    pthread_mutex_lock(&guard);
    if (!begin_event) {
        begin_event = new_event();
        end_event = new_event();
    }
    users++;
    pthread_mutex_unlock(&guard);
}

void FreeCallbacks(void)
{
    pthread_mutex_lock(&guard);
    if (users > 0 && --users == 0) current = NULL;
    pthread_mutex_unlock(&guard);
}

event_t *GetCallbackEvent(void) { return begin_event; }
event_t *GetEndCallbackEvent(void) { return end_event; }
uint32_t *GetCallbackInfo(void) { return current; }
void SetCallbackReturnValue(int value) { answer = value; }

/* Runs on the capturing thread: the managed callback thread answers in between. */
static int bridge(uint32_t *info)
{
    if (!begin_event) return 0;
    answer = 0;
    current = info;
    SignalEvent(begin_event);
    WaitForEvent(end_event);
    current = NULL;
    return answer;
}

int EBC_CaptureTemplate(void **tpl, unsigned id, unsigned user) { return EB_CaptureTemplate(tpl, id, user, bridge); }
int EBC_EnrollTemplate(void **tpl, unsigned id, unsigned user) { return EB_EnrollTemplate(tpl, id, user, bridge); }
int EBC_VerifyTemplate(const uint8_t *tpl, unsigned user) { return EB_VerifyTemplate(tpl, user, bridge); }
int EBC_EnrollImage(void **image, unsigned id, unsigned user) { return EB_EnrollImage(image, id, user, bridge); }
