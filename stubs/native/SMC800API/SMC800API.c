/*
 * Stand-in for SMC800API.dll, the hardware layer (HAL) of the Jalmedor handheld, called by
 * Jalmedor.SDKInterop.SMC800API. The answers come from this machine and from settings
 * (environment variables):
 *   SMC800_MANUFACTURER (default "Jalmedor"), SMC800_MODEL (default "SMC800"): the device's names;
 *   SMC800_MODULES: the modules fitted, comma-separated names of SMC800API.Modules
 *     (default BUILTIN,BIOMETRIC_SENSOR,BIOMETRIC_ALGO,WIFI,TAMPER_SWITCHES);
 *   SMC800_THERMAL: a file holding the temperature in millidegrees Celsius
 *     (default /sys/class/thermal/thermal_zone0/temp); unreadable gives INTERNAL_ERROR.
 * Serial number from /etc/machine-id; memory, CPU speed, flash, MAC and IP address of this machine;
 * boards: MAIN, KEYBOARD, LCD. LEDs, RF mode, backlight, tamper and power-loss flags are kept in
 * memory. Blocks are written in the layouts the wrapper reads (device configuration 237 bytes,
 * module 49, board 22, tamper 7 x 32 bits).
 */
#include <arpa/inet.h>
#include <ifaddrs.h>
#include <net/if.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/statvfs.h>
#include <sys/utsname.h>
#include <unistd.h>

enum { SUCCESS, BAD_PARAMETER, OUT_OF_BOUNDS, LED_ERROR, BUFFER_TOO_SMALL, INTERNAL_ERROR, CANCELLED_BY_SUSPEND };

static const char *module_names[] = { "NONE", "GSM", "WIFI", "BIOMETRIC_SENSOR", "SAM",
    "CONTACTLESS_READER", "BIOMETRIC_ALGO", "BARCODE_READER", "BUILTIN", "MEMORY_EXTENSION",
    "CONTACT_READER", "TAMPER_SWITCHES", "CAMERA", "CDMA", "GENERIC", "VISUAL_ALGO" };
#define NUM_MODULE_TYPES 16
static const int boards[] = { 1, 2, 5 }; /* MAIN, KEYBOARD, LCD */
static const char *board_names[] = { "", "MAIN", "KEYBOARD", "", "", "LCD" };

#define LEDS 4
static int led_states[LEDS][2];
static int rf_mode, backlight = 1, power_lost;
static uint32_t tamper[2][7];

static const char *setting(const char *name, const char *fallback)
{
    const char *v = getenv(name);
    return v && *v ? v : fallback;
}

static void put_text(uint8_t *p, int len, const char *text)
{
    memset(p, 0, len);
    strncpy((char *)p, text, len);
}

static void le32(uint8_t *p, uint32_t v) { p[0] = v; p[1] = v >> 8; p[2] = v >> 16; p[3] = v >> 24; }
static void be16(uint8_t *p, uint16_t v) { p[0] = v >> 8; p[1] = v; }

static void serial(char out[11])
{
    FILE *f = fopen("/etc/machine-id", "r");
    memset(out, 0, 11);
    if (!f || !fgets(out, 11, f)) gethostname(out, 10);
    if (f) fclose(f);
}

/* The fitted modules in SMC800_MODULES order; returns their count. */
static int modules(int list[NUM_MODULE_TYPES])
{
    char buf[512], *tok, *save;
    int n = 0, i;
    strncpy(buf, setting("SMC800_MODULES", "BUILTIN,BIOMETRIC_SENSOR,BIOMETRIC_ALGO,WIFI,TAMPER_SWITCHES"), sizeof buf - 1);
    buf[sizeof buf - 1] = 0;
    for (tok = strtok_r(buf, ", ", &save); tok && n < NUM_MODULE_TYPES; tok = strtok_r(NULL, ", ", &save))
        for (i = 1; i < NUM_MODULE_TYPES; i++)
            if (strcmp(tok, module_names[i]) == 0) list[n++] = i;
    return n;
}

static int fitted(int module)
{
    int list[NUM_MODULE_TYPES], n = modules(list), i;
    for (i = 0; i < n; i++) if (list[i] == module) return 1;
    return 0;
}

static uint32_t mb(unsigned long long bytes) { return (uint32_t)(bytes >> 20); }
static uint16_t cap16(uint32_t v) { return v > 0xFFFF ? 0xFFFF : (uint16_t)v; }

uint32_t SMC_GetNumPCBs(uint32_t *n)
{
    if (!n) return BAD_PARAMETER;
    *n = sizeof boards / sizeof *boards;
    return SUCCESS;
}

uint32_t SMC_GetPCBInfo(int32_t i, uint8_t *info)
{
    char s[11], text[16];
    if (!info) return BAD_PARAMETER;
    if (i < 0 || i >= (int)(sizeof boards / sizeof *boards)) return OUT_OF_BOUNDS;
    serial(s);
    info[0] = boards[i];
    snprintf(text, sizeof text, "%s", board_names[boards[i]]);
    put_text(info + 1, 10, text);
    info[11] = 1;
    snprintf(text, sizeof text, "%.8s%02d", s, i);
    put_text(info + 12, 10, text);
    return SUCCESS;
}

uint32_t SMC_GetNumModules(uint32_t *n)
{
    int list[NUM_MODULE_TYPES];
    if (!n) return BAD_PARAMETER;
    *n = modules(list);
    return SUCCESS;
}

uint32_t SMC_GetModuleInfo(int32_t i, uint8_t *info)
{
    int list[NUM_MODULE_TYPES], n = modules(list);
    char s[11], text[17];
    if (!info) return BAD_PARAMETER;
    if (i < 0 || i >= n) return OUT_OF_BOUNDS;
    serial(s);
    info[0] = list[i];
    put_text(info + 1, 16, setting("SMC800_MANUFACTURER", "Jalmedor"));
    snprintf(text, sizeof text, "%.10s-%02d", s, list[i]);
    put_text(info + 17, 16, text);
    put_text(info + 33, 8, module_names[list[i]]);
    info[41] = 0; /* on the MAIN board */
    memset(info + 42, 0, 7);
    return SUCCESS;
}

uint32_t SMC_GetSysModuleVersion(int32_t module, uint32_t *major, uint32_t *minor)
{
    if (!major || !minor || module <= 0 || module >= NUM_MODULE_TYPES || !fitted(module)) return BAD_PARAMETER;
    *major = 1;
    *minor = module;
    return SUCCESS;
}

/* This machine's first non-loopback interface: its IPv4 address, mask and MAC. */
static void network(uint8_t ip[4], uint8_t mask[4], uint16_t mac[3])
{
    struct ifaddrs *all, *a;
    memset(ip, 0, 4); memset(mask, 0, 4); memset(mac, 0, 6);
    if (getifaddrs(&all) != 0) return;
    for (a = all; a; a = a->ifa_next)
        if (a->ifa_addr && a->ifa_addr->sa_family == AF_INET && !(a->ifa_flags & IFF_LOOPBACK)) {
            char path[300];
            unsigned b[6];
            FILE *f;
            memcpy(ip, &((struct sockaddr_in *)a->ifa_addr)->sin_addr, 4);
            if (a->ifa_netmask) memcpy(mask, &((struct sockaddr_in *)a->ifa_netmask)->sin_addr, 4);
            snprintf(path, sizeof path, "/sys/class/net/%s/address", a->ifa_name);
            if ((f = fopen(path, "r"))) {
                if (fscanf(f, "%x:%x:%x:%x:%x:%x", &b[0], &b[1], &b[2], &b[3], &b[4], &b[5]) == 6)
                    for (int k = 0; k < 3; k++) mac[k] = (uint16_t)(b[2 * k] << 8 | b[2 * k + 1]);
                fclose(f);
            }
            break;
        }
    freeifaddrs(all);
}

uint32_t SMC_GetDeviceConfig(uint8_t *c)
{
    char s[11], line[256], text[33];
    struct statvfs fs;
    struct utsname u;
    uint8_t ip[4], mask[4];
    uint16_t mac[3];
    uint32_t ram = mb((unsigned long long)sysconf(_SC_PHYS_PAGES) * sysconf(_SC_PAGESIZE)), flash = 0, mhz = 0;
    FILE *f;
    int k;
    if (!c) return BAD_PARAMETER;
    memset(c, 0, 237);
    serial(s);
    if (statvfs("/", &fs) == 0) flash = mb((unsigned long long)fs.f_blocks * fs.f_frsize);
    if ((f = fopen("/proc/cpuinfo", "r"))) {
        double v;
        while (fgets(line, sizeof line, f))
            if (sscanf(line, "cpu MHz : %lf", &v) == 1) { mhz = (uint32_t)(v + 0.5); break; }
        fclose(f);
    }
    network(ip, mask, mac);
    uname(&u);
    put_text(c, 10, s);
    put_text(c + 10, 32, setting("SMC800_MANUFACTURER", "Jalmedor"));
    put_text(c + 42, 16, setting("SMC800_MODEL", "SMC800"));
    be16(c + 58, cap16(ram));
    be16(c + 60, cap16(flash));
    c[66] = 1; c[67] = 0;
    for (k = 0; k < 3; k++) be16(c + 68 + 2 * k, mac[k]);
    c[86] = 1; c[87] = 0;
    le32(c + 88, ram);
    le32(c + 92, mhz);
    c[96] = cap16(flash) & 0xFF; c[97] = cap16(flash) >> 8;
    put_text(c + 98, 32, setting("SMC800_MANUFACTURER", "Jalmedor"));
    put_text(c + 130, 16, setting("SMC800_MODEL", "SMC800"));
    snprintf(text, sizeof text, "%.15s %.16s", u.sysname, u.release);
    put_text(c + 146, 32, text);
    put_text(c + 178, 32, u.machine);
    memcpy(c + 211, ip, 4);
    memcpy(c + 215, mask, 4);
    c[232] = 1; /* Autoboot */
    return SUCCESS;
}

uint32_t SMC_GetTemperature(uint32_t *t)
{
    FILE *f;
    long milli;
    if (!t) return BAD_PARAMETER;
    if (!(f = fopen(setting("SMC800_THERMAL", "/sys/class/thermal/thermal_zone0/temp"), "r"))) return INTERNAL_ERROR;
    if (fscanf(f, "%ld", &milli) != 1) { fclose(f); return INTERNAL_ERROR; }
    fclose(f);
    *t = (uint32_t)((milli + 500) / 1000);
    return SUCCESS;
}

uint32_t SMC_SetLedState(uint32_t led, int32_t c1, int32_t c2)
{
    if (led >= LEDS) return OUT_OF_BOUNDS;
    if (c1 < 0 || c1 > 2 || c2 < 0 || c2 > 2) return BAD_PARAMETER;
    led_states[led][0] = c1;
    led_states[led][1] = c2;
    return SUCCESS;
}

uint32_t SMC_GetLastTamper(int32_t which, uint8_t *info)
{
    if (!info || which < 0 || which > 1) return BAD_PARAMETER;
    if (!fitted(11)) return INTERNAL_ERROR; /* no TAMPER_SWITCHES */
    for (int k = 0; k < 7; k++) le32(info + 4 * k, tamper[which][k]);
    return SUCCESS;
}

uint32_t SMC_ResetTamper(int32_t which)
{
    if (which < 0 || which > 1) return BAD_PARAMETER;
    memset(tamper[which], 0, sizeof tamper[which]);
    return SUCCESS;
}

uint32_t SMC_GetPowerLoss(int32_t *lost)
{
    if (!lost) return BAD_PARAMETER;
    *lost = power_lost;
    return SUCCESS;
}

uint32_t SMC_ResetPowerLoss(void)
{
    power_lost = 0;
    return SUCCESS;
}

uint32_t SMC_IsModulePresent(int32_t module, int32_t *present)
{
    if (!present || module < 0 || module >= NUM_MODULE_TYPES) return BAD_PARAMETER;
    *present = fitted(module);
    return SUCCESS;
}

/* WIFI = 1 needs the WIFI module, GSM = 2 the GSM module. */
uint32_t SMC_SetRfMode(int32_t mode)
{
    if (mode < 0 || mode > 2 || (mode == 1 && !fitted(2)) || (mode == 2 && !fitted(1))) return BAD_PARAMETER;
    rf_mode = mode;
    return SUCCESS;
}

uint32_t SMC_GetRfMode(int32_t *mode)
{
    if (!mode) return BAD_PARAMETER;
    *mode = rf_mode;
    return SUCCESS;
}

uint32_t SMC_SetBacklight(int32_t on)
{
    backlight = on != 0;
    return SUCCESS;
}

uint32_t SMC_GetBacklight(int32_t *on)
{
    if (!on) return BAD_PARAMETER;
    *on = backlight;
    return SUCCESS;
}

int32_t SMC_GetErrorMessageW(int32_t error, uint32_t lang, uint16_t *buf, uint32_t size)
{
    static const char *messages[] = { "Function performed successfully", "An input parameter was invalid",
        "Index out of bounds", "An LED error was returned from driver", "The buffer passed is too small",
        "An internal error occurred within the SMC800", "The function was cancelled because the application was suspended" };
    uint32_t i;
    (void)lang;
    if (!buf || size == 0 || error < 0 || error > CANCELLED_BY_SUSPEND) return BAD_PARAMETER;
    if (strlen(messages[error]) >= size) return BUFFER_TOO_SMALL;
    for (i = 0; messages[error][i]; i++) buf[i] = (uint8_t)messages[error][i];
    buf[i] = 0;
    return SUCCESS;
}
