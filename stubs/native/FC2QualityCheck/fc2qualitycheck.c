/*
 * Stand-in for the native FC2 fingerprint quality engine (FC2QualityCheck.dll) that
 * MUGPDAFPQualityCheck.clsMUGPDAFPQualityCheck calls. It reads a BMP (8-bit palette, 24 or 32-bit)
 * and computes plain figures from its pixels:
 *   Quality  - 0..100: block contrast times ridge orientation coherence, over the whole image;
 *   Minutiae - ridge endings and bifurcations (crossing number) on the thinned, binarised print;
 *   Cores, Deltas - Poincare index of the block orientation field (+1/2 core, -1/2 delta).
 * Returns 0 on success; 1 file cannot be opened, 2 not a BMP, 3 unsupported BMP format,
 * 4 truncated file, 5 out of memory.
 */
#include <math.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define BS 12            /* block size in pixels */
#define PI 3.14159265358979

static unsigned rd16(const unsigned char *p) { return p[0] | (p[1] << 8); }
static unsigned rd32(const unsigned char *p) { return rd16(p) | ((unsigned)rd16(p + 2) << 16); }

/* Loads the BMP as grey levels, top row first. */
static int load_bmp(const char *name, unsigned char **grey, int *w, int *h)
{
    FILE *f = fopen(name, "rb");
    unsigned char hd[54], pal[1024], *row;
    int bpp, x, y, stride, topdown, ncol;
    unsigned off, comp;
    if (!f) return 1;
    if (fread(hd, 1, 54, f) != 54 || hd[0] != 'B' || hd[1] != 'M' || rd32(hd + 14) < 40) { fclose(f); return 2; }
    off = rd32(hd + 10); *w = (int)rd32(hd + 18); *h = (int)rd32(hd + 22);
    bpp = rd16(hd + 28); comp = rd32(hd + 30); ncol = (int)rd32(hd + 46);
    topdown = *h < 0; if (topdown) *h = -*h;
    if ((bpp != 8 && bpp != 24 && bpp != 32) || (comp != 0 && !(comp == 3 && bpp == 32)) || *w <= 0 || *h <= 0 || *w > 10000 || *h > 10000) { fclose(f); return 3; }
    if (bpp == 8) {
        if (ncol <= 0 || ncol > 256) ncol = 256;
        if (fseek(f, 14 + rd32(hd + 14), SEEK_SET) || fread(pal, 4, ncol, f) != (size_t)ncol) { fclose(f); return 4; }
    }
    stride = ((*w * bpp / 8) + 3) & ~3;
    *grey = malloc((size_t)*w * *h); row = malloc(stride);
    if (!*grey || !row) { free(*grey); free(row); fclose(f); return 5; }
    if (fseek(f, off, SEEK_SET)) { free(*grey); free(row); fclose(f); return 4; }
    for (y = 0; y < *h; y++) {
        unsigned char *out = *grey + (size_t)(topdown ? y : *h - 1 - y) * *w;
        if (fread(row, 1, stride, f) != (size_t)stride) { free(*grey); free(row); fclose(f); return 4; }
        for (x = 0; x < *w; x++) {
            const unsigned char *c = bpp == 8 ? (row[x] < ncol ? pal + 4 * row[x] : pal) : row + bpp / 8 * x;
            out[x] = (unsigned char)((c[0] * 29 + c[1] * 150 + c[2] * 77) >> 8);   /* B, G, R */
        }
    }
    free(row); fclose(f);
    return 0;
}

/* Zhang-Suen thinning of a 0/1 image with a 1-pixel zero border. */
static void thin(unsigned char *b, int w, int h)
{
    int changed = 1, pass, x, y, k;
    unsigned char *del = calloc((size_t)w * h, 1);
    while (changed && del) {
        changed = 0;
        for (pass = 0; pass < 2; pass++) {
            memset(del, 0, (size_t)w * h);
            for (y = 1; y < h - 1; y++)
                for (x = 1; x < w - 1; x++) {
                    unsigned char *p = b + y * w + x, n[9];
                    int cnt = 0, trans = 0;
                    if (!*p) continue;
                    n[0] = p[-w]; n[1] = p[-w + 1]; n[2] = p[1]; n[3] = p[w + 1];
                    n[4] = p[w]; n[5] = p[w - 1]; n[6] = p[-1]; n[7] = p[-w - 1]; n[8] = n[0];
                    for (k = 0; k < 8; k++) { cnt += n[k]; trans += !n[k] && n[k + 1]; }
                    if (cnt < 2 || cnt > 6 || trans != 1) continue;
                    if (pass == 0 ? ((n[0] && n[2] && n[4]) || (n[2] && n[4] && n[6]))
                                  : ((n[0] && n[2] && n[6]) || (n[0] && n[4] && n[6]))) continue;
                    del[y * w + x] = 1;
                }
            for (k = 0; k < w * h; k++) if (del[k]) { b[k] = 0; changed = 1; }
        }
    }
    free(del);
}

int fnQualityCheckFC2(char *sBmpFileName, int *iQuality, int *iMinutiae, int *iCores, int *iDeltas)
{
    unsigned char *g = NULL, *bin, *fg;
    double *ox, *oy, qsum = 0;
    int w, h, bw, bh, bx, by, x, y, i, j, rc, min = 0, cores = 0, deltas = 0;

    if (!sBmpFileName || !iQuality || !iMinutiae || !iCores || !iDeltas) return 1;
    if ((rc = load_bmp(sBmpFileName, &g, &w, &h)) != 0) return rc;
    bw = w / BS; bh = h / BS;
    bin = calloc((size_t)w * h, 1); fg = calloc((size_t)(bw + 1) * (bh + 1), 1);
    ox = calloc((size_t)(bw + 1) * (bh + 1), sizeof(double)); oy = calloc((size_t)(bw + 1) * (bh + 1), sizeof(double));
    if (!bin || !fg || !ox || !oy) { free(g); free(bin); free(fg); free(ox); free(oy); return 5; }

    /* Per block: contrast, gradient orientation (doubled angle) and coherence; binarise by block mean. */
    for (by = 0; by < bh; by++)
        for (bx = 0; bx < bw; bx++) {
            double sum = 0, sq = 0, gxx = 0, gyy = 0, gxy = 0, mean, sd, coh;
            for (y = by * BS; y < by * BS + BS; y++)
                for (x = bx * BS; x < bx * BS + BS; x++) {
                    double v = g[y * w + x];
                    sum += v; sq += v * v;
                    if (x > 0 && y > 0 && x < w - 1 && y < h - 1) {
                        double gx = (double)g[y * w + x + 1] - g[y * w + x - 1];
                        double gy = (double)g[(y + 1) * w + x] - g[(y - 1) * w + x];
                        gxx += gx * gx; gyy += gy * gy; gxy += gx * gy;
                    }
                }
            mean = sum / (BS * BS); sd = sqrt(fmax(sq / (BS * BS) - mean * mean, 0));
            coh = gxx + gyy > 0 ? sqrt((gxx - gyy) * (gxx - gyy) + 4 * gxy * gxy) / (gxx + gyy) : 0;
            qsum += coh * fmin(sd / 40.0, 1.0);
            i = by * bw + bx;
            fg[i] = sd >= 12 && coh >= 0.2;
            ox[i] = gxx - gyy; oy[i] = 2 * gxy;
            if (fg[i])
                for (y = by * BS; y < by * BS + BS; y++)
                    for (x = bx * BS; x < bx * BS + BS; x++)
                        bin[y * w + x] = x > 0 && y > 0 && x < w - 1 && y < h - 1 && g[y * w + x] < mean;
        }
    *iQuality = bw > 0 && bh > 0 ? (int)(100.0 * qsum / (bw * bh) + 0.5) : 0;

    /* Minutiae: crossing number on the skeleton, away from the print's edge. */
    thin(bin, w, h);
    for (y = 1; y < h - 1; y++)
        for (x = 1; x < w - 1; x++) {
            unsigned char *p = bin + y * w + x, n[9];
            int cn = 0, k, inner = 1;
            if (!*p || x / BS < 1 || y / BS < 1 || x / BS >= bw - 1 || y / BS >= bh - 1) continue;
            for (j = -1; j <= 1; j++) for (i = -1; i <= 1; i++) inner &= fg[(y / BS + j) * bw + x / BS + i];
            if (!inner) continue;
            n[0] = p[-w]; n[1] = p[-w + 1]; n[2] = p[1]; n[3] = p[w + 1];
            n[4] = p[w]; n[5] = p[w - 1]; n[6] = p[-1]; n[7] = p[-w - 1]; n[8] = n[0];
            for (k = 0; k < 8; k++) cn += n[k] != n[k + 1];
            if (cn == 2 || cn == 6) min++;          /* cn/2 == 1 ending, == 3 bifurcation */
        }

    /* Cores and deltas: Poincare index of the smoothed ridge orientation round each block corner. */
    {
        double *th = malloc(sizeof(double) * (bw + 1) * (bh + 1));
        unsigned char *mark = calloc((size_t)(bw + 1) * (bh + 1), 1);
        static const int cx[4] = {0, 1, 1, 0}, cy[4] = {0, 0, 1, 1};
        for (by = 0; th && by < bh; by++)
            for (bx = 0; bx < bw; bx++) {
                double sx = 0, sy = 0;
                for (j = -1; j <= 1; j++) for (i = -1; i <= 1; i++)
                    if (by + j >= 0 && bx + i >= 0 && by + j < bh && bx + i < bw) { sx += ox[(by + j) * bw + bx + i]; sy += oy[(by + j) * bw + bx + i]; }
                th[by * bw + bx] = 0.5 * atan2(sy, sx);
            }
        for (by = 0; th && mark && by < bh - 1; by++)
            for (bx = 0; bx < bw - 1; bx++) {
                double idx = 0;
                int k, ok = 1;
                for (k = 0; k < 4; k++) ok &= fg[(by + cy[k]) * bw + bx + cx[k]];
                if (!ok) continue;
                for (k = 0; k < 4; k++) {
                    double d = th[(by + cy[(k + 1) % 4]) * bw + bx + cx[(k + 1) % 4]] - th[(by + cy[k]) * bw + bx + cx[k]];
                    while (d > PI / 2) d -= PI;
                    while (d <= -PI / 2) d += PI;
                    idx += d;
                }
                if (fabs(idx) < PI / 2) continue;
                k = idx > 0 ? 1 : 2;
                /* neighbouring corners with the same sign are one singular point */
                if (!((bx > 0 && mark[by * bw + bx - 1] == k) || (by > 0 && mark[(by - 1) * bw + bx] == k) ||
                      (by > 0 && bx > 0 && mark[(by - 1) * bw + bx - 1] == k) ||
                      (by > 0 && mark[(by - 1) * bw + bx + 1] == k))) { if (k == 1) cores++; else deltas++; }
                mark[by * bw + bx] = (unsigned char)k;
            }
        free(th); free(mark);
    }
    *iMinutiae = min; *iCores = cores; *iDeltas = deltas;
    free(g); free(bin); free(fg); free(ox); free(oy);
    return 0;
}
