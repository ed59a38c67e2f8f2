/*
 * Stand-in for EasyBiometry.dll, the biometry SDK of the Jalmedor handheld, called by
 * Jalmedor.SDKInterop.EasyBiometry. One fingerprint device (number 0). A capture is a grey
 * 256x360 frame at 500 dpi: the file named by the environment variable EB_SENSOR_IMAGE (8/24-bit
 * BMP, binary PGM or a saved Jalmedor image) when set, else a ridge pattern generated from the
 * finger ID; every capture shifts it and adds noise. A template holds the frame's ridge
 * orientation field (one byte per 16x16 block, 255 = background); two templates match when their
 * orientations differ by at most MATCH_DEGREES on average. Layouts are those the wrappers read:
 *   image:    u32 size, u8 version, u8 pixel format, u16 width, height, hdpi, vdpi, u32 data size,
 *             pixels from 18 (top row first)
 *   template: u32 size, u8 version, type, format, finger ID, u32 data size, data from 12
 *   device info: u32 version, 64 UTF-16 name, u32 capabilities (132), type (136), format (140)
 * The capture calls with a progress callback (EB_CaptureTemplate, EB_EnrollTemplate,
 * EB_VerifyTemplate, EB_EnrollImage) are what the EBCallbacks stand-in bridges to the wrappers'
 * callback thread; a callback answering non-zero cancels. The callback block keeps the bitmap
 * header and bits pointers as 32-bit values (a 32-bit device): frames and images are therefore
 * mapped below 2 GB (MAP_32BIT) so those values stay whole in this 64-bit process.
 */
#define _GNU_SOURCE
#include <math.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/mman.h>
#include "EasyBiometry.h"

#ifndef MAP_32BIT
#define MAP_32BIT 0
#endif

#define EB_OK 0
#define EB_ERROR -1
#define EB_BAD_PARAMETERS -2
#define EB_NO_DEVICE -3
#define EB_CANCELLED -7
#define EB_BAD_CONSOLIDATE -8
#define EB_BIO_NOT_MATCH -9
#define EB_WRONG_BIO_TYPE -10
#define EB_WRONG_BIO_FORMAT -11
#define EB_INVALID_TEMPLATE -13
#define EB_INVALID_IMAGE -14
#define EB_UNSUPPORTED_FILEFORMAT -18

#define TYPE_FINGERPRINT 1
#define DEVICE_FORMAT 4 /* BioFormats._123ID */
#define WIDTH 256
#define HEIGHT 360
#define DPI 500
#define BLOCK 16
#define MAX_IMAGE_SIZE 100000
#define MAX_TEMPLATE_SIZE 3600
#define MATCH_DEGREES 6

enum { CHECK_CANCEL = 0, PLACE_FINGER = 8, REPLACE_FINGER = 9, REMOVE_FINGER = 10,
       SCANNING_FINGER = 11, ANALYSING_FINGER = 12, STATUS_DONE = 17 };

static int selected = 0;
static unsigned captures = 0;

static uint32_t rd32(const uint8_t *p) { return p[0] | p[1] << 8 | p[2] << 16 | (uint32_t)p[3] << 24; }
static uint16_t rd16(const uint8_t *p) { return (uint16_t)(p[0] | p[1] << 8); }
static void wr32(uint8_t *p, uint32_t v) { p[0] = v; p[1] = v >> 8; p[2] = v >> 16; p[3] = v >> 24; }
static void wr16(uint8_t *p, uint16_t v) { p[0] = v; p[1] = v >> 8; }

/* Blocks whose address the callback block holds in 32 bits: mapped low, freed with their size. */
static void *alloc_low(size_t size)
{
    void *p = mmap(NULL, size, PROT_READ | PROT_WRITE, MAP_PRIVATE | MAP_ANONYMOUS | MAP_32BIT, -1, 0);
    return p == MAP_FAILED ? NULL : p;
}

static uint8_t *new_image(int w, int h)
{
    uint32_t size = 18 + (uint32_t)(w * h);
    uint8_t *img = alloc_low(size);
    if (!img) return NULL;
    wr32(img, size);
    img[4] = 1;
    img[5] = 1; /* GRAY8 */
    wr16(img + 6, w); wr16(img + 8, h); wr16(img + 10, DPI); wr16(img + 12, DPI);
    wr32(img + 14, (uint32_t)(w * h));
    return img;
}

int EB_FreeImage(void *image)
{
    if (!image) return EB_BAD_PARAMETERS;
    munmap(image, rd32(image));
    return EB_OK;
}

int EB_FreeTemplate(void *tpl)
{
    if (!tpl) return EB_BAD_PARAMETERS;
    free(tpl);
    return EB_OK;
}

/* ---- devices ---- */

int EB_GetNumDevices(void) { return 1; }
int EB_GetSelectedDevice(void) { return selected; }

int EB_SelectDevice(int n)
{
    if (n < 0 || n >= EB_GetNumDevices()) return EB_NO_DEVICE;
    selected = n;
    return EB_OK;
}

int EB_GetDeviceInfos(uint8_t *info, int n)
{
    const char *name = getenv("EB_DEVICE_NAME");
    int i;
    if (!info || rd32(info) != 1) return EB_BAD_PARAMETERS;
    if (n < 0 || n >= EB_GetNumDevices()) return EB_NO_DEVICE;
    if (!name) name = "Fingerprint sensor";
    memset(info + 4, 0, 128);
    for (i = 0; i < 63 && name[i]; i++) wr16(info + 4 + 2 * i, (uint8_t)name[i]);
    wr32(info + 132, 3); /* BIOMETRY | IMAGE */
    wr32(info + 136, TYPE_FINGERPRINT);
    wr32(info + 140, DEVICE_FORMAT);
    return EB_OK;
}

/* ---- image files ---- */

static uint8_t *read_file(const char *name, long *len)
{
    FILE *f = fopen(name, "rb");
    uint8_t *buf;
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    *len = ftell(f);
    fseek(f, 0, SEEK_SET);
    buf = malloc(*len > 0 ? *len : 1);
    if (fread(buf, 1, *len, f) != (size_t)*len) { free(buf); buf = NULL; }
    fclose(f);
    return buf;
}

/* A Jalmedor image, an 8- or 24-bit BMP or a binary PGM, by its contents. */
static int decode_image(const uint8_t *b, long len, uint8_t **out)
{
    int w, h, x, y;
    uint8_t *img;
    if (len >= 2 && b[0] == 'B' && b[1] == 'M' && len >= 54) {
        uint32_t off = rd32(b + 10), bpp = rd16(b + 28);
        int32_t hh = (int32_t)rd32(b + 22);
        w = (int32_t)rd32(b + 18); h = hh < 0 ? -hh : hh;
        if ((bpp != 8 && bpp != 24) || w <= 0 || h <= 0 || 18L + w * h > MAX_IMAGE_SIZE) return EB_INVALID_IMAGE;
        uint32_t stride = ((uint32_t)w * bpp / 8 + 3) & ~3u;
        if (off + (long)stride * h > len) return EB_INVALID_IMAGE;
        if (!(img = new_image(w, h))) return EB_ERROR;
        for (y = 0; y < h; y++) {
            const uint8_t *row = b + off + (long)stride * (hh < 0 ? y : h - 1 - y);
            for (x = 0; x < w; x++) {
                const uint8_t *px = bpp == 24 ? row + 3 * x : b + 54 + 4 * row[x];
                img[18 + y * w + x] = (uint8_t)((px[0] + px[1] + px[2]) / 3);
            }
        }
    } else if (len >= 2 && b[0] == 'P' && b[1] == '5') {
        int max, pos = 0;
        if (sscanf((const char *)b + 2, "%d %d %d%n", &w, &h, &max, &pos) != 3) return EB_INVALID_IMAGE;
        pos += 3;
        if (max != 255 || w <= 0 || h <= 0 || 18L + w * h > MAX_IMAGE_SIZE || pos + (long)w * h > len) return EB_INVALID_IMAGE;
        if (!(img = new_image(w, h))) return EB_ERROR;
        memcpy(img + 18, b + pos, (size_t)w * h);
    } else if (len >= 18 && rd32(b) == (uint32_t)len && b[4] == 1 && b[5] == 1
               && 18L + rd16(b + 6) * rd16(b + 8) == len && len <= MAX_IMAGE_SIZE) {
        if (!(img = alloc_low(len))) return EB_ERROR;
        memcpy(img, b, len);
    } else {
        return EB_UNSUPPORTED_FILEFORMAT;
    }
    *out = img;
    return EB_OK;
}

int EB_LoadImage(const char *filename, void **image)
{
    long len;
    uint8_t *b;
    int r;
    if (!filename || !image) return EB_BAD_PARAMETERS;
    *image = NULL;
    if (!(b = read_file(filename, &len))) return EB_ERROR;
    r = decode_image(b, len, (uint8_t **)image);
    free(b);
    return r;
}

int EB_SaveImage(const char *filename, const uint8_t *img, int format)
{
    int w, h, y, x;
    FILE *f;
    if (!filename || !img) return EB_BAD_PARAMETERS;
    if (format < 1 || format > 4) return EB_UNSUPPORTED_FILEFORMAT;
    w = rd16(img + 6); h = rd16(img + 8);
    if (!(f = fopen(filename, "wb"))) return EB_ERROR;
    if (format == 1) {
        fwrite(img, 1, rd32(img), f);
    } else if (format == 2) {
        fwrite(img + 18, 1, (size_t)w * h, f);
    } else if (format == 4) {
        fprintf(f, "P5\n%d %d\n255\n", w, h);
        fwrite(img + 18, 1, (size_t)w * h, f);
    } else {
        uint8_t hdr[54 + 1024] = {0}, pad[3] = {0};
        uint32_t stride = (w + 3) & ~3u, off = sizeof hdr;
        hdr[0] = 'B'; hdr[1] = 'M';
        wr32(hdr + 2, off + stride * h); wr32(hdr + 10, off); wr32(hdr + 14, 40);
        wr32(hdr + 18, w); wr32(hdr + 22, h); wr16(hdr + 26, 1); wr16(hdr + 28, 8);
        wr32(hdr + 34, stride * h); wr32(hdr + 38, DPI * 10000 / 254); wr32(hdr + 42, DPI * 10000 / 254);
        wr32(hdr + 46, 256);
        for (x = 0; x < 256; x++) hdr[54 + 4 * x] = hdr[55 + 4 * x] = hdr[56 + 4 * x] = x;
        fwrite(hdr, 1, sizeof hdr, f);
        for (y = h - 1; y >= 0; y--) {
            fwrite(img + 18 + (size_t)y * w, 1, w, f);
            fwrite(pad, 1, stride - w, f);
        }
    }
    return fclose(f) == 0 ? EB_OK : EB_ERROR;
}

/* ---- the sensor ---- */

static unsigned next_random(unsigned *s) { *s = *s * 1103515245u + 12345u; return (*s >> 16) & 0x7fff; }

/* One frame of finger `id`: the chosen file or a pattern of ridges (period 9 px) whose cores and
   their pull come from the finger ID; the pulls (0.4 to 0.8) are of one sign, so that they never
   cancel over a wide area and the ridges stay about 6 to 20 px apart over most of the print, as in a
   real one. Shifted by up to 3 px and noised per capture. */
static int sense(unsigned id, uint8_t **out)
{
    const char *file = getenv("EB_SENSOR_IMAGE");
    unsigned seed = ++captures * 2654435761u;
    int dx = (int)(next_random(&seed) % 7) - 3, dy = (int)(next_random(&seed) % 7) - 3, x, y, w, h;
    uint8_t *img, *src = NULL;
    if (file) {
        long len;
        uint8_t *b = read_file(file, &len);
        int r = b ? decode_image(b, len, &src) : EB_ERROR;
        free(b);
        if (r != EB_OK) return r;
        w = rd16(src + 6); h = rd16(src + 8);
    } else {
        w = WIDTH; h = HEIGHT;
    }
    if (!(img = new_image(w, h))) { if (src) EB_FreeImage(src); return EB_ERROR; }
    unsigned fs = id * 7919u + 17;
    double cx[2], cy[2], k[2];
    for (x = 0; x < 2; x++) {
        cx[x] = 40 + next_random(&fs) % 176;
        cy[x] = 60 + next_random(&fs) % 240;
        next_random(&fs); /* unused draw: keeps the later draws, and so each finger's cores, as they are */
        k[x] = 0.4 + (next_random(&fs) % 100) / 250.0;
    }
    for (y = 0; y < h; y++)
        for (x = 0; x < w; x++) {
            int sx = x - dx, sy = y - dy, v;
            if (src) {
                v = (sx >= 0 && sy >= 0 && sx < w && sy < h) ? src[18 + sy * w + sx] : 255;
            } else {
                double ex = (sx - w / 2.0) / (w * 0.45), ey = (sy - h / 2.0) / (h * 0.47), phase = 0;
                int i;
                for (i = 0; i < 2; i++) phase += k[i] * hypot(sx - cx[i], sy - cy[i]);
                v = ex * ex + ey * ey > 1 ? 255 : (int)(128 + 90 * sin(phase * 2 * M_PI / 9));
            }
            v += (int)(next_random(&seed) % 25) - 12;
            img[18 + y * w + x] = v < 0 ? 0 : v > 255 ? 255 : v;
        }
    if (src) EB_FreeImage(src);
    *out = img;
    return EB_OK;
}

/* The orientation field: per block, the doubled-angle sum of the pixel gradients. */
static uint8_t *make_template(const uint8_t *img, unsigned id)
{
    int w = rd16(img + 6), h = rd16(img + 8), bw = w / BLOCK, bh = h / BLOCK, bx, by, x, y;
    uint32_t n = (uint32_t)(bw * bh), size = 12 + n;
    const uint8_t *p = img + 18;
    uint8_t *t;
    if (n == 0 || size > MAX_TEMPLATE_SIZE || !(t = malloc(size))) return NULL;
    wr32(t, size);
    t[4] = 1; t[5] = TYPE_FINGERPRINT; t[6] = DEVICE_FORMAT; t[7] = (uint8_t)id;
    wr32(t + 8, n);
    for (by = 0; by < bh; by++)
        for (bx = 0; bx < bw; bx++) {
            double vx = 0, vy = 0, energy = 0;
            for (y = by * BLOCK; y < by * BLOCK + BLOCK; y++)
                for (x = bx * BLOCK; x < bx * BLOCK + BLOCK; x++) {
                    if (x == 0 || y == 0 || x == w - 1 || y == h - 1) continue;
                    double gx = p[y * w + x + 1] - p[y * w + x - 1], gy = p[(y + 1) * w + x] - p[(y - 1) * w + x];
                    vx += 2 * gx * gy; vy += gx * gx - gy * gy; energy += gx * gx + gy * gy;
                }
            double angle = 0.5 * atan2(vx, vy) * 180 / M_PI + 90;
            t[12 + by * bw + bx] = hypot(vx, vy) < 0.3 * energy || energy < 1000.0 * BLOCK * BLOCK
                ? 255 : (uint8_t)((int)(angle + 0.5) % 180);
        }
    return t;
}

/* Mean orientation difference in degrees over the blocks both templates cover, or -1. */
static int compare(const uint8_t *a, const uint8_t *b)
{
    uint32_t n = rd32(a + 8), i, both = 0, sum = 0;
    for (i = 0; i < n; i++) {
        int d;
        if (a[12 + i] == 255 || b[12 + i] == 255) continue;
        d = abs(a[12 + i] - b[12 + i]);
        sum += d > 90 ? 180 - d : d;
        both++;
    }
    return both * 2 < n ? -1 : (int)(sum / both);
}

static int valid_template(const uint8_t *t)
{
    return t && rd32(t) >= 12 && rd32(t) <= MAX_TEMPLATE_SIZE && t[4] == 1 && rd32(t + 8) == rd32(t) - 12;
}

int EB_VerifyMatchTemplate(const uint8_t *t1, const uint8_t *t2)
{
    int score;
    if (!t1 || !t2) return EB_BAD_PARAMETERS;
    if (!valid_template(t1) || !valid_template(t2)) return EB_INVALID_TEMPLATE;
    if (t1[5] != t2[5]) return EB_WRONG_BIO_TYPE;
    if (t1[6] != t2[6] || rd32(t1 + 8) != rd32(t2 + 8)) return EB_WRONG_BIO_FORMAT;
    score = compare(t1, t2);
    return score >= 0 && score <= MATCH_DEGREES ? EB_OK : EB_BIO_NOT_MATCH;
}

int EB_CaptureImage(void **image)
{
    if (!image) return EB_BAD_PARAMETERS;
    *image = NULL;
    if (selected < 0) return EB_NO_DEVICE;
    return sense(0, (uint8_t **)image);
}

/* Raises one progress status; the frame, when given, goes with it as a bitmap header and bits. */
static int progress(EB_Callback cb, unsigned user, unsigned id, unsigned status, const uint8_t *img)
{
    uint32_t info[7] = { 2, user, TYPE_FINGERPRINT, id, status, 0, 0 };
    uint8_t *bmp = NULL;
    size_t len = 0;
    int r;
    if (img) {
        int w = rd16(img + 6), h = rd16(img + 8);
        len = 40 + (size_t)w * h;
        if ((bmp = alloc_low(len))) {
            wr32(bmp, 40); wr32(bmp + 4, w); wr32(bmp + 8, h); wr16(bmp + 12, 1); wr16(bmp + 14, 8);
            memcpy(bmp + 40, img + 18, (size_t)w * h);
            info[5] = (uint32_t)(uintptr_t)bmp;
            info[6] = (uint32_t)(uintptr_t)(bmp + 40);
        }
    }
    r = cb(info);
    if (bmp) munmap(bmp, len);
    return r;
}

/* One placement of the finger with its statuses; a non-zero answer cancels. */
static int scan(EB_Callback cb, unsigned user, unsigned id, unsigned first, uint8_t **img)
{
    int r;
    *img = NULL;
    if (progress(cb, user, id, first, NULL) || progress(cb, user, id, CHECK_CANCEL, NULL)) return EB_CANCELLED;
    if ((r = sense(id, img)) != EB_OK) return r;
    if (progress(cb, user, id, SCANNING_FINGER, *img) || progress(cb, user, id, ANALYSING_FINGER, NULL)
        || progress(cb, user, id, REMOVE_FINGER, NULL)) {
        EB_FreeImage(*img);
        *img = NULL;
        return EB_CANCELLED;
    }
    return EB_OK;
}

static int take_template(EB_Callback cb, unsigned user, unsigned id, unsigned first, uint8_t **tpl)
{
    uint8_t *img;
    int r = scan(cb, user, id, first, &img);
    if (r != EB_OK) return r;
    *tpl = make_template(img, id);
    EB_FreeImage(img);
    return *tpl ? EB_OK : EB_INVALID_IMAGE;
}

static int check_call(void **out, unsigned id, EB_Callback cb)
{
    if (out) *out = NULL;
    if (!out || !cb || id > 10) return EB_BAD_PARAMETERS;
    return selected < 0 ? EB_NO_DEVICE : EB_OK;
}

int EB_CaptureTemplate(void **tpl, unsigned id, unsigned user, EB_Callback cb)
{
    int r = check_call(tpl, id, cb);
    if (r == EB_OK) r = take_template(cb, user, id, PLACE_FINGER, (uint8_t **)tpl);
    if (r == EB_OK) progress(cb, user, id, STATUS_DONE, NULL);
    return r;
}

/* Three placements consolidated: each block's orientations averaged as doubled angles; the
   placements must match one another. */
int EB_EnrollTemplate(void **out, unsigned id, unsigned user, EB_Callback cb)
{
    uint8_t *t[3] = { NULL, NULL, NULL };
    int r = check_call(out, id, cb), i;
    uint32_t n, b;
    for (i = 0; i < 3 && r == EB_OK; i++) r = take_template(cb, user, id, i ? REPLACE_FINGER : PLACE_FINGER, &t[i]);
    for (i = 1; i < 3 && r == EB_OK; i++) if (EB_VerifyMatchTemplate(t[0], t[i]) != EB_OK) r = EB_BAD_CONSOLIDATE;
    if (r == EB_OK) {
        n = rd32(t[0] + 8);
        for (b = 0; b < n; b++) {
            double sx = 0, sy = 0;
            int count = 0;
            for (i = 0; i < 3; i++)
                if (t[i][12 + b] != 255) {
                    sx += cos(t[i][12 + b] * M_PI / 90); sy += sin(t[i][12 + b] * M_PI / 90); count++;
                }
            t[0][12 + b] = count < 2 ? 255 : (uint8_t)((int)(atan2(sy, sx) * 90 / M_PI + 180.5) % 180);
        }
        *out = t[0];
        t[0] = NULL;
        progress(cb, user, id, STATUS_DONE, NULL);
    }
    for (i = 0; i < 3; i++) free(t[i]);
    return r;
}

int EB_VerifyTemplate(const uint8_t *tpl, unsigned user, EB_Callback cb)
{
    uint8_t *t;
    void *dummy;
    int r;
    if (!tpl) return EB_BAD_PARAMETERS;
    if (!valid_template(tpl)) return EB_INVALID_TEMPLATE;
    if ((r = check_call(&dummy, tpl[7], cb)) != EB_OK) return r;
    if ((r = take_template(cb, user, tpl[7], PLACE_FINGER, &t)) != EB_OK) return r;
    r = EB_VerifyMatchTemplate(tpl, t);
    free(t);
    progress(cb, user, tpl[7], STATUS_DONE, NULL);
    return r;
}

int EB_EnrollImage(void **image, unsigned id, unsigned user, EB_Callback cb)
{
    int r = check_call(image, id, cb);
    if (r == EB_OK) r = scan(cb, user, id, PLACE_FINGER, (uint8_t **)image);
    if (r == EB_OK) progress(cb, user, id, STATUS_DONE, NULL);
    return r;
}

/* ---- template files ---- */

int EB_SaveTemplate(const char *filename, const uint8_t *tpl, int format)
{
    FILE *f;
    if (!filename || !tpl) return EB_BAD_PARAMETERS;
    if (!valid_template(tpl)) return EB_INVALID_TEMPLATE;
    if (format != 1 && format != 2) return EB_UNSUPPORTED_FILEFORMAT;
    if (!(f = fopen(filename, "wb"))) return EB_ERROR;
    if (format == 1) fwrite(tpl, 1, rd32(tpl), f);
    else fwrite(tpl + 12, 1, rd32(tpl + 8), f);
    return fclose(f) == 0 ? EB_OK : EB_ERROR;
}

/* A saved Jalmedor template, or raw data taken as this device's fingerprint data. */
int EB_LoadTemplate(const char *filename, void **out)
{
    long len;
    uint8_t *b, *t;
    if (!filename || !out) return EB_BAD_PARAMETERS;
    *out = NULL;
    if (!(b = read_file(filename, &len))) return EB_ERROR;
    if (len >= 12 && rd32(b) == (uint32_t)len && valid_template(b)) {
        *out = b;
        return EB_OK;
    }
    if (len == 0 || len + 12 > MAX_TEMPLATE_SIZE || !(t = malloc(len + 12))) { free(b); return EB_INVALID_TEMPLATE; }
    wr32(t, (uint32_t)len + 12);
    t[4] = 1; t[5] = TYPE_FINGERPRINT; t[6] = DEVICE_FORMAT; t[7] = 0;
    wr32(t + 8, (uint32_t)len);
    memcpy(t + 12, b, len);
    free(b);
    *out = t;
    return EB_OK;
}

/* ---- messages (UTF-16, as the W calls give them) ---- */

static int put_text(const char *text, uint16_t *buf, unsigned size)
{
    unsigned i;
    if (!buf || size == 0) return EB_BAD_PARAMETERS;
    for (i = 0; i + 1 < size && text[i]; i++) buf[i] = (uint8_t)text[i];
    buf[i] = 0;
    return EB_OK;
}

static const char *errors[] = { "Success", "Error", "Bad parameters", "No device", "Device in use",
    "Bad device", "Sensor is dirty", "Cancelled", "Enrollment could not be consolidated",
    "Biometric data do not match", "Wrong biometric type", "Wrong biometric format",
    "Function not supported", "Invalid template", "Invalid image", "No finger", "Latent finger",
    "Invalid license", "Unsupported file format", "Bad quality", "Cancelled by suspend",
    "Plug-in not found", "No plug-ins key" };

static const char *statuses[] = { "Checking for cancel", "Move up", "Move down", "Move left",
    "Move right", "Turn left", "Turn right", "Press harder", "Place finger", "Replace finger",
    "Remove finger", "Scanning finger", "Analysing finger", "Move up right", "Move up left",
    "Move down right", "Move down left", "Done" };

static const char *fingers[] = { "Unknown finger", "Right thumb", "Right index", "Right middle",
    "Right ring", "Right little", "Left thumb", "Left index", "Left middle", "Left ring", "Left little" };

int EB_GetErrorMessageW(int error, unsigned lang, uint16_t *buf, unsigned size)
{
    (void)lang;
    if (error > 0 || -error >= (int)(sizeof errors / sizeof *errors)) return EB_BAD_PARAMETERS;
    return put_text(errors[-error], buf, size);
}

int EB_GetStatusMessageW(unsigned status, unsigned lang, uint16_t *buf, unsigned size)
{
    (void)lang;
    if (status >= sizeof statuses / sizeof *statuses) return EB_BAD_PARAMETERS;
    return put_text(statuses[status], buf, size);
}

int EB_GetBioIdentifierNameW(unsigned type, unsigned id, unsigned lang, uint16_t *buf, unsigned size)
{
    (void)lang;
    if (type != TYPE_FINGERPRINT) return EB_WRONG_BIO_TYPE;
    if (id >= sizeof fingers / sizeof *fingers) return EB_BAD_PARAMETERS;
    return put_text(fingers[id], buf, size);
}
