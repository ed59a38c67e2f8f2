/*
 * Stand-in for the EasyBiometry SDK header: the capture calls with a progress callback that the
 * EBCallbacks stand-in bridges to Jalmedor.SDKInterop's callback thread. The callback gets the
 * 28-byte callback block (version, user data, type, finger ID, status, bitmap header, bitmap bits:
 * seven 32-bit values) and answers 0 to go on, anything else to cancel.
 */
#include <stdint.h>

typedef int (*EB_Callback)(uint32_t *info);

int EB_CaptureTemplate(void **tpl, unsigned id, unsigned user, EB_Callback cb);
int EB_EnrollTemplate(void **tpl, unsigned id, unsigned user, EB_Callback cb);
int EB_VerifyTemplate(const uint8_t *tpl, unsigned user, EB_Callback cb);
int EB_EnrollImage(void **image, unsigned id, unsigned user, EB_Callback cb);
