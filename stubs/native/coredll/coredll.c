/* Stand-in for Windows CE's coredll.dll: the platform calls MUGPDAClass.clsDevice makes to ask the
 * handheld who it is.
 *  - SystemParametersInfoW(SPI_GETOEMINFO): the OEM/model text, from the environment variable
 *    COREDLL_OEMINFO, default "Symbol MC75".
 *  - KernelIoControl(IOCTL_HAL_GET_DEVICEID): a DEVICE_ID whose preset id is the model text and
 *    whose platform id is the 16 bytes of this machine's /etc/machine-id.
 *  - RegOpenKeyExW / RegQueryValueExW / RegCloseKey: HKEY_LOCAL_MACHINE\Ident, value Name, which is
 *    this machine's host name.
 * Errors go to errno, which Mono hands to Marshal.GetLastWin32Error. */
#include <errno.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <ctype.h>
#include <unistd.h>

#define SPI_GETOEMINFO 258
#define IOCTL_HAL_GET_DEVICEID 0x01010054
#define HKEY_LOCAL_MACHINE 0x80000002u
#define IDENT_KEY ((uintptr_t)0x1D)
#define REG_SZ 1
#define ERROR_FILE_NOT_FOUND 2
#define ERROR_INVALID_HANDLE 6
#define ERROR_NOT_SUPPORTED 50
#define ERROR_INSUFFICIENT_BUFFER 122
#define ERROR_MORE_DATA 234

static const char *oem_info(void)
{
    const char *s = getenv("COREDLL_OEMINFO");
    return (s && *s) ? s : "Symbol MC75";
}

/* Writes s as UTF-16 with its NUL; returns the bytes needed. Writes only when they fit. */
static uint32_t put_wide(const char *s, void *out, uint32_t cap)
{
    uint32_t need = (uint32_t)(strlen(s) + 1) * 2, i;
    if (out && cap >= need)
        for (i = 0; i < need / 2; i++)
            ((uint16_t *)out)[i] = (unsigned char)s[i];
    return need;
}

static int wide_equals(const uint16_t *w, const char *s)
{
    if (!w) return 0;
    for (; *w && *s; w++, s++)
        if (*w > 127 || tolower(*w) != tolower((unsigned char)*s)) return 0;
    return *w == 0 && *s == 0;
}

int SystemParametersInfoW(uint32_t uiAction, uint32_t uiParam, void *pvParam, uint32_t fWinIni)
{
    (void)fWinIni;
    if (uiAction != SPI_GETOEMINFO || !pvParam) { errno = ERROR_NOT_SUPPORTED; return 0; }
    if (put_wide(oem_info(), NULL, 0) > uiParam) { errno = ERROR_INSUFFICIENT_BUFFER; return 0; }
    put_wide(oem_info(), pvParam, uiParam);
    return 1;
}

static int machine_id(unsigned char id[16])
{
    const char *files[] = { "/etc/machine-id", "/var/lib/dbus/machine-id" };
    char hex[33];
    int f, i;
    for (f = 0; f < 2; f++) {
        FILE *fp = fopen(files[f], "r");
        if (!fp) continue;
        i = fscanf(fp, "%32s", hex);
        fclose(fp);
        if (i != 1 || strlen(hex) != 32) continue;
        for (i = 0; i < 16; i++) {
            unsigned int b;
            if (sscanf(hex + 2 * i, "%2x", &b) != 1) break;
            id[i] = (unsigned char)b;
        }
        if (i == 16) return 1;
    }
    return 0;
}

int KernelIoControl(uint32_t dwIoControlCode, void *lpInBuf, uint32_t nInBufSize,
                    void *lpOutBuf, uint32_t nOutBufSize, uint32_t *lpBytesReturned)
{
    unsigned char id[16];
    const char *preset = oem_info();
    uint32_t n = (uint32_t)strlen(preset), total = 20 + n + 16;
    uint32_t *hdr = (uint32_t *)lpOutBuf;
    (void)lpInBuf; (void)nInBufSize;
    if (dwIoControlCode != IOCTL_HAL_GET_DEVICEID || !machine_id(id)) { errno = ERROR_NOT_SUPPORTED; return 0; }
    if (!lpOutBuf || nOutBufSize < total) {
        if (lpOutBuf && nOutBufSize >= 4) hdr[0] = total;
        errno = ERROR_INSUFFICIENT_BUFFER;
        return 0;
    }
    hdr[0] = total;          /* dwSize */
    hdr[1] = 20;             /* dwPresetIDOffset */
    hdr[2] = n;              /* dwPresetIDBytes */
    hdr[3] = 20 + n;         /* dwPlatformIDOffset */
    hdr[4] = 16;             /* dwPlatformIDBytes */
    memcpy((char *)lpOutBuf + 20, preset, n);
    memcpy((char *)lpOutBuf + 20 + n, id, 16);
    if (lpBytesReturned) *lpBytesReturned = total;
    return 1;
}

int RegOpenKeyExW(uintptr_t hKey, const uint16_t *lpSubKey, uint32_t ulOptions, uint32_t samDesired,
                  uintptr_t *phkResult)
{
    (void)ulOptions; (void)samDesired;
    if ((uint32_t)hKey != HKEY_LOCAL_MACHINE || !wide_equals(lpSubKey, "Ident")) return ERROR_FILE_NOT_FOUND;
    *phkResult = IDENT_KEY;
    return 0;
}

int RegQueryValueExW(uintptr_t hKey, const uint16_t *lpValueName, uint32_t *lpReserved, uint32_t *lpType,
                     void *lpData, uint32_t *lpcbData)
{
    char name[256] = "";
    uint32_t need;
    (void)lpReserved;
    if (hKey != IDENT_KEY) return ERROR_INVALID_HANDLE;
    if (!wide_equals(lpValueName, "Name")) return ERROR_FILE_NOT_FOUND;
    gethostname(name, sizeof name - 1);
    need = put_wide(name, NULL, 0);
    if (lpType) *lpType = REG_SZ;
    if (lpData && (!lpcbData || *lpcbData < need)) { if (lpcbData) *lpcbData = need; return ERROR_MORE_DATA; }
    put_wide(name, lpData, need);
    if (lpcbData) *lpcbData = need;
    return 0;
}

int RegCloseKey(uintptr_t hKey)
{
    return hKey == IDENT_KEY ? 0 : ERROR_INVALID_HANDLE;
}
