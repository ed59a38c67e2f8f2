/*
 * Stand-in for tci.dll, the fingerprint sensor (TouchChip) library of the Symbol BSCR sled,
 * called by Symbol.BSCR's FingerPrint/FingerPrintManager. Only the calls that are reached here:
 * STInitialize, STAuthentify, STClose, STTerminate. STAuthentify unlocks the vendor's licensed
 * chip software; the licence check stays in force, so this stand-in always refuses it and the
 * reader never gets past Initialized. Return codes are FingerPrint.FingerPrintReturnCode values.
 */
#include <stddef.h>

#define STERR_OK              0
#define STERR_NODEVICE       -3
#define STERR_BADPARAMETER   -5
#define STERR_BAD_DEVICE    -23
#define STERR_INVALID_LICENSE -38

static int initialized;
static int opened;

/* The finger callbacks may be NULL (the manager passes IntPtr.Zero for both). */
int STInitialize(void *fingerPresent, void *fingerLeft)
{
    (void)fingerPresent;
    (void)fingerLeft;
    initialized = 1;
    return STERR_OK;
}

/* No licence is held here, so a well-formed request is refused as an invalid licence. */
int STAuthentify(const unsigned char *algoId, const char *passPhrase)
{
    if (!initialized)
        return STERR_NODEVICE;
    if (algoId == NULL || passPhrase == NULL)
        return STERR_BADPARAMETER;
    return STERR_INVALID_LICENSE;
}

int STClose(void)
{
    if (!opened)
        return STERR_BAD_DEVICE;
    opened = 0;
    return STERR_OK;
}

int STTerminate(void)
{
    if (!initialized)
        return STERR_NODEVICE;
    initialized = 0;
    opened = 0;
    return STERR_OK;
}
