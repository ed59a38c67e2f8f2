/*
 * Stand-in for the native ImageConvert.dll that MUGPDAImageConvert declares
 * (fnConvertBmpToJpeg, fnConvertBmpToWsq); Mono loads it as libImageConvert.so.
 *
 * fnConvertBmpToJpeg converts for real with Debian's libjpeg (libjpeg-dev).
 * fnConvertBmpToWsq does NOT encode WSQ: no served package encodes WSQ, so it writes a plain
 * container of the BMP's 8-bit grey pixels instead, in the binary PGM layout:
 *   "P5\n# ppi <ppi> bitrate <bitrate>\n<width> <height>\n255\n" then width*height bytes, top row first.
 *
 * Paths are taken as Windows CE took them: '\' separates folders and names match whatever their case
 * (as on the device, "x.bmp" and "x.BMP" are one file), like MONO_IOMAP=all does for the managed code.
 * Both read uncompressed BMPs of 1, 4, 8, 24 or 32 bits per pixel. Return codes: 0 success,
 * 1 source not opened/read, 2 not a BMP this reads, 3 destination not written, 4 bad arguments.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <setjmp.h>
#include <jpeglib.h>
#include <dirent.h>
#include <strings.h>
#include <sys/stat.h>

/* Opens a path with '\' as separator, each part matched case-insensitively when not found as is. */
static FILE *open_path(const char *name, const char *mode)
{
    char path[4096], *p, *part;
    struct stat st;
    size_t n = strlen(name);
    if (n >= sizeof path) return NULL;
    for (p = strcpy(path, name); *p; p++) if (*p == '\\') *p = '/';
    for (part = path; part && *part; part = p ? p + 1 : NULL) {
        char save;
        p = strchr(part + (*part == '/'), '/');
        if (p) *p = 0;
        if (*part && stat(path, &st) != 0) {
            DIR *d;
            struct dirent *e;
            if (part > path) { save = part[-1]; part[-1] = 0; }
            d = opendir(part > path ? (*path ? path : "/") : ".");
            if (part > path) part[-1] = save;
            while (d && (e = readdir(d)))
                if (strlen(e->d_name) == strlen(part) && !strcasecmp(e->d_name, part)) { strcpy(part, e->d_name); break; }
            if (d) closedir(d);
        }
        if (p) *p = '/';
    }
    return fopen(path, mode);
}

typedef struct { int w, h, grey; unsigned char *rgb; } image;

static unsigned u16(const unsigned char *p) { return p[0] | p[1] << 8; }
static unsigned u32(const unsigned char *p) { return p[0] | p[1] << 8 | p[2] << 16 | (unsigned)p[3] << 24; }

/* Reads a BMP into 8-bit RGB rows, top row first; grey tells whether every pixel is grey. */
static int read_bmp(const char *name, image *img)
{
    FILE *f = open_path(name, "rb");
    long size;
    unsigned char *b;
    if (!f) return 1;
    fseek(f, 0, SEEK_END);
    size = ftell(f);
    fseek(f, 0, SEEK_SET);
    b = malloc(size > 0 ? size : 1);
    if (!b || fread(b, 1, size, f) != (size_t)size) { fclose(f); free(b); return 1; }
    fclose(f);
    if (size < 54 || b[0] != 'B' || b[1] != 'M') { free(b); return 2; }
    {
        unsigned off = u32(b + 10), hsize = u32(b + 14), bpp = u16(b + 28), comp = u32(b + 30);
        int w = (int)u32(b + 18), h = (int)u32(b + 22), topdown = h < 0, x, y;
        unsigned ncol = u32(b + 46), stride;
        const unsigned char *pal = b + 14 + hsize;
        if (h < 0) h = -h;
        if (!ncol && bpp <= 8) ncol = 1u << bpp;
        stride = ((w * bpp + 31) / 32) * 4;
        if (w <= 0 || h <= 0 || (comp != 0 && !(comp == 3 && bpp == 32))
            || (bpp != 1 && bpp != 4 && bpp != 8 && bpp != 24 && bpp != 32)
            || off + (unsigned long)stride * h > (unsigned long)size
            || (bpp <= 8 && 14 + hsize + ncol * 4 > off)) { free(b); return 2; }
        img->w = w; img->h = h; img->grey = 1;
        img->rgb = malloc((size_t)w * h * 3);
        if (!img->rgb) { free(b); return 2; }
        for (y = 0; y < h; y++) {
            const unsigned char *row = b + off + (size_t)stride * (topdown ? y : h - 1 - y);
            unsigned char *o = img->rgb + (size_t)y * w * 3;
            for (x = 0; x < w; x++, o += 3) {
                if (bpp <= 8) {
                    unsigned i = (row[x * bpp / 8] >> (8 - bpp - (x * bpp % 8))) & ((1u << bpp) - 1);
                    const unsigned char *c = pal + 4 * (i < ncol ? i : 0);
                    o[0] = c[2]; o[1] = c[1]; o[2] = c[0];
                } else {
                    const unsigned char *c = row + x * (bpp / 8);
                    o[0] = c[2]; o[1] = c[1]; o[2] = c[0];
                }
                if (o[0] != o[1] || o[1] != o[2]) img->grey = 0;
            }
        }
    }
    free(b);
    return 0;
}

static unsigned char grey_of(const unsigned char *c) { return (unsigned char)((299 * c[0] + 587 * c[1] + 114 * c[2] + 500) / 1000); }

struct jerr { struct jpeg_error_mgr mgr; jmp_buf jb; };
static void on_jpeg_error(j_common_ptr c) { longjmp(((struct jerr *)c->err)->jb, 1); }

int fnConvertBmpToJpeg(char *bmpFileName, char *jpegFileName)
{
    image img;
    struct jpeg_compress_struct cinfo;
    struct jerr err;
    unsigned char *line = NULL;
    FILE *f;
    int r = read_bmp(bmpFileName, &img), y, x;
    if (r) return r;
    if (!(f = open_path(jpegFileName, "wb"))) { free(img.rgb); return 3; }
    cinfo.err = jpeg_std_error(&err.mgr);
    err.mgr.error_exit = on_jpeg_error;
    if (setjmp(err.jb)) { jpeg_destroy_compress(&cinfo); fclose(f); free(img.rgb); free(line); return 3; }
    jpeg_create_compress(&cinfo);
    jpeg_stdio_dest(&cinfo, f);
    cinfo.image_width = img.w;
    cinfo.image_height = img.h;
    cinfo.input_components = img.grey ? 1 : 3;
    cinfo.in_color_space = img.grey ? JCS_GRAYSCALE : JCS_RGB;
    jpeg_set_defaults(&cinfo);
    jpeg_set_quality(&cinfo, 90, TRUE);
    jpeg_start_compress(&cinfo, TRUE);
    line = malloc(img.w);
    for (y = 0; y < img.h; y++) {
        JSAMPROW row = img.rgb + (size_t)y * img.w * 3;
        if (img.grey) { for (x = 0; x < img.w; x++) line[x] = row[x * 3]; row = line; }
        jpeg_write_scanlines(&cinfo, &row, 1);
    }
    jpeg_finish_compress(&cinfo);
    jpeg_destroy_compress(&cinfo);
    free(line);
    free(img.rgb);
    return fclose(f) ? 3 : 0;
}

/* iWidth/iHeight 0 take the BMP's size, otherwise they must be its size; iPpi 0 is 500. */
int fnConvertBmpToWsq(char *bmpFileName, char *wsqFileName, int iWidth, int iHeight,
                      int iDepth, int iPpi, double *dBitrate)
{
    image img;
    FILE *f;
    size_t i, n;
    int r;
    if (iDepth != 8) return 4;
    if ((r = read_bmp(bmpFileName, &img))) return r;
    if ((iWidth && iWidth != img.w) || (iHeight && iHeight != img.h)) { free(img.rgb); return 4; }
    if (!(f = open_path(wsqFileName, "wb"))) { free(img.rgb); return 3; }
    fprintf(f, "P5\n# ppi %d bitrate %g\n%d %d\n255\n", iPpi ? iPpi : 500, dBitrate ? *dBitrate : 0.0, img.w, img.h);
    n = (size_t)img.w * img.h;
    for (i = 0; i < n; i++) img.rgb[i] = grey_of(img.rgb + 3 * i);
    r = fwrite(img.rgb, 1, n, f) == n;
    free(img.rgb);
    return (fclose(f) == 0 && r) ? 0 : 3;
}
