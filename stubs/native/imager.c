/* Stand-in for the device's imaging library (imager.dll): images are 8-bit grey buffers behind
 * handles, a capture fills one with a test pattern, BMP, JPG and PNG files are read and written
 * through libgd, and the settings it is told (aimer, illumination, exposure, profile) are kept and
 * read back. Each call writes one line to standard error. Strings arrive as UTF-8.
 * Images are kept as a DIB is: one byte a pixel, rows bottom-up, a row as long as the width.
 * imgFlipHorizontal turns an image over its horizontal axis (top and bottom swap), imgFlipVertical
 * over its vertical axis (left and right swap). */
#include <gd.h>
#include <gdfontg.h>
#include <gdfontl.h>
#include <gdfontmb.h>
#include <gdfonts.h>
#include <gdfontt.h>
#include <math.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>

enum { imgOk, imgErrorMemoryAllocation, imgErrorMemoryFree, imgErrorFileCreation, imgErrorFileWrite,
       imgErrorInvalidDIB, imgErrorUnknown, imgErrorInvalidParm, imgErrorAlreadyInitialized,
       imgErrorNotInitialized, imgErrorDuplicateProfile, imgErrorReadOnlyProfile,
       imgErrorProfileNotFound, imgErrorInvalidProfile, imgErrorAlreadyCapturing,
       imgErrorNotCapturing, imgErrorFileRead, imgErrorConfigFileRead };

#define MAX_IMAGES 64
#define IMG_TAG 0x50000
#define MAX_FIELDS 64
#define PROFILE_SLOT 260 /* UTF-16 characters a profile name slot holds */

typedef struct { int used, w, h, colors, bits; unsigned char *px; } Image;

static Image images[MAX_IMAGES];
static int initialized, capturing, aimer, illumination, exposure_mode, frames;
static int exposure[MAX_FIELDS];
static char profile_name[PROFILE_SLOT];

static Image *image_of(void *h)
{
    uintptr_t i = (uintptr_t)h - IMG_TAG;
    return (i >= 1 && i <= MAX_IMAGES && images[i - 1].used) ? &images[i - 1] : NULL;
}

static void *new_image(int w, int h)
{
    if (w <= 0 || h <= 0) return NULL;
    for (int i = 0; i < MAX_IMAGES; i++)
        if (!images[i].used) {
            unsigned char *px = calloc((size_t)w * h, 1);
            if (!px) return NULL;
            images[i] = (Image){ 1, w, h, 256, 8, px };
            return (void *)(uintptr_t)(IMG_TAG + i + 1);
        }
    return NULL;
}

static int resize(Image *im, int w, int h)
{
    unsigned char *px = calloc((size_t)w * h, 1);
    if (!px) return imgErrorMemoryAllocation;
    free(im->px);
    im->px = px;
    im->w = w;
    im->h = h;
    return imgOk;
}

static unsigned char clamp(double v) { return v < 0 ? 0 : v > 255 ? 255 : (unsigned char)lround(v); }

/* pixel at column x of row y counted from the top */
static unsigned char *at(Image *im, int x, int y) { return &im->px[(size_t)(im->h - 1 - y) * im->w + x]; }

static int log_result(const char *call, void *h, int rc)
{
    fprintf(stderr, "imager: %s(%#lx) = %d\n", call, (unsigned long)(uintptr_t)h, rc);
    return rc;
}

/* ---- camera ---- */

/* A profile file is plain text: one profile name a line. */
static int read_profiles(const char *path, char names[][PROFILE_SLOT], int max)
{
    FILE *f = path ? fopen(path, "r") : NULL;
    if (!f) return -1;
    int n = 0;
    char line[PROFILE_SLOT];
    while (n < max && fgets(line, sizeof line, f)) {
        line[strcspn(line, "\r\n")] = 0;
        if (line[0]) strcpy(names[n++], line);
    }
    fclose(f);
    return n;
}

int imgInitCamera(const char *config, const char *profile, uint32_t *configID)
{
    static char names[100][PROFILE_SLOT];
    int rc = imgOk, n = initialized ? 0 : read_profiles(config, names, 100);
    if (initialized) rc = imgErrorAlreadyInitialized;
    else if (n < 0) rc = imgErrorConfigFileRead;
    else {
        rc = imgErrorProfileNotFound;
        for (int i = 0; i < n; i++)
            if (strcmp(names[i], profile ? profile : "") == 0) rc = imgOk;
        if (n > 0 && profile && !profile[0]) rc = imgOk, profile = names[0]; /* no name: the first */
    }
    if (rc == imgOk) {
        initialized = 1;
        snprintf(profile_name, sizeof profile_name, "%s", profile);
    }
    fprintf(stderr, "imager: imgInitCamera(\"%s\", \"%s\", %u) = %d\n", config ? config : "",
            profile ? profile : "", configID ? *configID : 0, rc);
    return rc;
}

int imgUninitCamera(void)
{
    int rc = !initialized ? imgErrorNotInitialized : imgOk;
    if (rc == imgOk) initialized = capturing = 0;
    fprintf(stderr, "imager: imgUninitCamera() = %d\n", rc);
    return rc;
}

int imgStartCapture(void)
{
    int rc = !initialized ? imgErrorNotInitialized : capturing ? imgErrorAlreadyCapturing : imgOk;
    if (rc == imgOk) capturing = 1;
    fprintf(stderr, "imager: imgStartCapture() = %d\n", rc);
    return rc;
}

int imgStopCapture(void)
{
    int rc = !capturing ? imgErrorNotCapturing : imgOk;
    capturing = 0;
    fprintf(stderr, "imager: imgStopCapture() = %d\n", rc);
    return rc;
}

/* The test pattern: a grey ramp from black at the left to white at the right, a black block in
 * the top left quarter and a white one in the bottom right; the ramp moves a step each frame
 * while previewing. A full capture is 640 x 480, a preview 212 x 160. */
int imgCaptureImage(void *h, int type)
{
    Image *im = image_of(h);
    int full = type == 1, rc = !im ? imgErrorInvalidDIB : !initialized ? imgErrorNotInitialized : imgOk;
    if (rc == imgOk && im->w * im->h != (full ? 640 * 480 : 212 * 160))
        rc = resize(im, full ? 640 : 212, full ? 480 : 160);
    if (rc == imgOk) {
        int shift = full ? 0 : frames++ % im->w;
        for (int y = 0; y < im->h; y++)
            for (int x = 0; x < im->w; x++) {
                int v = ((x + shift) % im->w) * 255 / (im->w - 1);
                if (x < im->w / 4 && y < im->h / 4) v = 0;
                if (x >= im->w * 3 / 4 && y >= im->h * 3 / 4) v = 255;
                *at(im, x, y) = (unsigned char)v;
            }
        im->colors = 256;
        im->bits = 8;
    }
    fprintf(stderr, "imager: imgCaptureImage(%#lx, %s) = %d\n", (unsigned long)(uintptr_t)h,
            full ? "full" : "preview", rc);
    return rc;
}

int imgGetProfileList(const char *config, unsigned char *buffer, int bytes)
{
    static char names[100][PROFILE_SLOT];
    int max = bytes / (PROFILE_SLOT * 2), n = read_profiles(config, names, max < 100 ? max : 100);
    if (n < 0) n = 0;
    memset(buffer, 0, (size_t)bytes);
    for (int i = 0; i < n; i++) /* names as UTF-16: ASCII characters are enough here */
        for (int j = 0; names[i][j] && j < PROFILE_SLOT - 1; j++)
            buffer[(size_t)i * PROFILE_SLOT * 2 + j * 2] = (unsigned char)names[i][j];
    fprintf(stderr, "imager: imgGetProfileList(\"%s\") = %d\n", config ? config : "", n);
    return n;
}

int imgGetImagerType(void)
{
    int type = initialized ? 1 : 0; /* 0: Nonexistent */
    fprintf(stderr, "imager: imgGetImagerType() = %d\n", type);
    return type;
}

static int get_flag(const char *name, int value, int *out)
{
    int rc = initialized ? imgOk : imgErrorNotInitialized;
    if (rc == imgOk) *out = value;
    fprintf(stderr, "imager: imgGet%s() = %d, %d\n", name, rc, value);
    return rc;
}

static int set_flag(const char *name, int *value, int on)
{
    int rc = initialized ? imgOk : imgErrorNotInitialized;
    if (rc == imgOk) *value = on;
    fprintf(stderr, "imager: imgSet%s(%d) = %d\n", name, on, rc);
    return rc;
}

int imgGetAimer(int *state) { return get_flag("Aimer", aimer != 0, state); }
int imgSetAimer(int on) { return set_flag("Aimer", &aimer, on != 0); }
int imgGetIllumination(int *state) { return get_flag("Illumination", illumination != 0, state); }
int imgSetIllumination(int on) { return set_flag("Illumination", &illumination, on != 0); }
int imgGetExposureMode(int *mode) { return get_flag("ExposureMode", exposure_mode, mode); }
int imgSetExposureMode(int mode) { return set_flag("ExposureMode", &exposure_mode, mode); }

/* settings[0] names the field, settings[1] carries its value */
static int exposure_settings(const char *call, int *settings, int bytes, int set)
{
    int rc = !initialized ? imgErrorNotInitialized : imgOk;
    if (rc == imgOk && (bytes < 8 || settings[0] < 0 || settings[0] >= MAX_FIELDS)) rc = imgErrorInvalidParm;
    if (rc == imgOk) {
        if (set) exposure[settings[0]] = settings[1];
        else settings[1] = exposure[settings[0]];
    }
    fprintf(stderr, "imager: %s(field %d, %d) = %d\n", call, bytes >= 8 ? settings[0] : -1,
            bytes >= 8 ? settings[1] : 0, rc);
    return rc;
}

int imgGetExposureSettings(int *settings, int bytes) { return exposure_settings("imgGetExposureSettings", settings, bytes, 0); }
int imgSetExposureSettings(int *settings, int bytes) { return exposure_settings("imgSetExposureSettings", settings, bytes, 1); }

int imgConfigDebug(int on, int level, int output)
{
    fprintf(stderr, "imager: imgConfigDebug(%d, %d, %d) = 0\n", on, level, output);
    return imgOk;
}

/* ---- images ---- */

void *imgCreateHDIBExt(int w, int h, int colors, int bits)
{
    void *hdib = new_image(w, h);
    fprintf(stderr, "imager: imgCreateHDIBExt(%d, %d, %d, %d) = %#lx\n", w, h, colors, bits,
            (unsigned long)(uintptr_t)hdib);
    return hdib;
}

int imgRecreateHDIBExt(void *h, int w, int hgt, int colors, int bits)
{
    Image *im = image_of(h);
    int rc = !im ? imgErrorInvalidDIB : (w <= 0 || hgt <= 0) ? imgErrorInvalidParm : resize(im, w, hgt);
    if (rc == imgOk) im->colors = 256, im->bits = 8;
    fprintf(stderr, "imager: imgRecreateHDIBExt(%#lx, %d, %d, %d, %d) = %d\n", (unsigned long)(uintptr_t)h,
            w, hgt, colors, bits, rc);
    return rc;
}

void *imgCreateCopyHDIB(void *h)
{
    Image *im = image_of(h);
    void *copy = im ? new_image(im->w, im->h) : NULL;
    if (copy) {
        Image *c = image_of(copy);
        memcpy(c->px, im->px, (size_t)im->w * im->h);
        c->colors = im->colors;
        c->bits = im->bits;
    }
    fprintf(stderr, "imager: imgCreateCopyHDIB(%#lx) = %#lx\n", (unsigned long)(uintptr_t)h,
            (unsigned long)(uintptr_t)copy);
    return copy;
}

int imgUnloadHDIB(void *h)
{
    Image *im = image_of(h);
    if (im) {
        free(im->px);
        memset(im, 0, sizeof *im);
    }
    return log_result("imgUnloadHDIB", h, im ? imgOk : imgErrorInvalidDIB);
}

int imgHDIBIsValid(void *h) { return log_result("imgHDIBIsValid", h, image_of(h) ? imgOk : imgErrorInvalidDIB); }

static intptr_t query(const char *call, void *h, intptr_t value)
{
    fprintf(stderr, "imager: %s(%#lx) = %ld\n", call, (unsigned long)(uintptr_t)h, (long)value);
    return value;
}

void *imgBitsPtr(void *h) { Image *im = image_of(h); return (void *)query("imgBitsPtr", h, im ? (intptr_t)im->px : 0); }
/* the GDI stand-in takes the image handle as the handle of its bitmap */
void *imgBitmapHandle(void *h) { return (void *)query("imgBitmapHandle", h, image_of(h) ? (intptr_t)h : 0); }
int imgWidth(void *h) { Image *im = image_of(h); return (int)query("imgWidth", h, im ? im->w : 0); }
int imgHeight(void *h) { Image *im = image_of(h); return (int)query("imgHeight", h, im ? im->h : 0); }
int imgNumColors(void *h) { Image *im = image_of(h); return (int)query("imgNumColors", h, im ? im->colors : 0); }
int imgBitCount(void *h) { Image *im = image_of(h); return (int)query("imgBitCount", h, im ? im->bits : 0); }

/* ---- files (through libgd) ---- */

static void *load(const char *call, const char *file, gdImagePtr (*read)(FILE *))
{
    FILE *f = file ? fopen(file, "rb") : NULL;
    gdImagePtr g = f ? read(f) : NULL;
    void *h = g ? new_image(gdImageSX(g), gdImageSY(g)) : NULL;
    if (h) {
        Image *im = image_of(h);
        for (int y = 0; y < im->h; y++)
            for (int x = 0; x < im->w; x++) {
                int c = gdImageGetTrueColorPixel(g, x, y);
                *at(im, x, y) = (unsigned char)((gdTrueColorGetRed(c) * 299 + gdTrueColorGetGreen(c) * 587 +
                                                 gdTrueColorGetBlue(c) * 114) / 1000);
            }
    }
    if (g) gdImageDestroy(g);
    if (f) fclose(f);
    fprintf(stderr, "imager: %s(\"%s\") = %#lx\n", call, file ? file : "", (unsigned long)(uintptr_t)h);
    return h;
}

void *imgLoadBMP(const char *file) { return load("imgLoadBMP", file, gdImageCreateFromBmp); }
void *imgLoadJPG(const char *file) { return load("imgLoadJPG", file, gdImageCreateFromJpeg); }
void *imgLoadPNG(const char *file) { return load("imgLoadPNG", file, gdImageCreateFromPng); }

/* a gd image with a grey palette holding the image's pixels */
static gdImagePtr to_gd(Image *im)
{
    gdImagePtr g = gdImageCreate(im->w, im->h);
    if (!g) return NULL;
    for (int i = 0; i < 256; i++) gdImageColorAllocate(g, i, i, i);
    for (int y = 0; y < im->h; y++)
        for (int x = 0; x < im->w; x++) gdImageSetPixel(g, x, y, *at(im, x, y));
    return g;
}

static int save(const char *call, void *h, const char *file, int format, int quality)
{
    Image *im = image_of(h);
    int rc = !im ? imgErrorInvalidDIB : !file ? imgErrorInvalidParm : imgOk;
    FILE *f = rc == imgOk ? fopen(file, "wb") : NULL;
    if (rc == imgOk && !f) rc = imgErrorFileCreation;
    if (f) {
        gdImagePtr g = to_gd(im);
        if (!g) rc = imgErrorMemoryAllocation;
        else if (format == 0) gdImageBmp(g, f, 0);
        else if (format == 1) gdImageJpeg(g, f, quality);
        else gdImagePng(g, f);
        if (g) gdImageDestroy(g);
        if (ferror(f)) rc = imgErrorFileWrite;
        if (fclose(f) != 0 && rc == imgOk) rc = imgErrorFileWrite;
    }
    fprintf(stderr, "imager: %s(%#lx, \"%s\") = %d\n", call, (unsigned long)(uintptr_t)h, file ? file : "", rc);
    return rc;
}

int imgSaveBMP(void *h, const char *file) { return save("imgSaveBMP", h, file, 0, 0); }
int imgSaveJPG(void *h, const char *file, int quality) { return save("imgSaveJPG", h, file, 1, quality); }
int imgSavePNG(void *h, const char *file) { return save("imgSavePNG", h, file, 2, 0); }

/* ---- processing ---- */

/* Runs one operation on a valid image and logs it; an operation returns an ImgResult. */
#define OPERATION(name, params, args, check, ...)                                    \
    int name params                                                                 \
    {                                                                               \
        Image *im = image_of(h);                                                    \
        int rc = !im ? imgErrorInvalidDIB : (check) ? imgOk : imgErrorInvalidParm; \
        if (rc == imgOk) { __VA_ARGS__ }                                            \
        fprintf(stderr, "imager: %s(%#lx%s) = %d\n", #name, (unsigned long)(uintptr_t)h, args, rc); \
        return rc;                                                                  \
    }

#define EACH_PIXEL(expr) for (size_t i = 0, n = (size_t)im->w * im->h; i < n; i++) { int p = im->px[i]; im->px[i] = clamp(expr); (void)p; }

static char a[64]; /* the arguments of the call being logged */
#define ARGS(...) (snprintf(a, sizeof a, __VA_ARGS__), a)

OPERATION(imgInvert, (void *h), "", 1, EACH_PIXEL(255 - p))
OPERATION(imgThreshold, (void *h, int t), ARGS(", %d", t), t >= 1 && t <= 255, EACH_PIXEL(p >= t ? 255 : 0))
OPERATION(imgBrightness, (void *h, int level), ARGS(", %d", level), level >= -255 && level <= 255, EACH_PIXEL(p + level))
OPERATION(imgContrast, (void *h, int level), ARGS(", %d", level), level >= -255 && level <= 255,
          EACH_PIXEL(128 + (p - 128) * (level + 255) / 255.0))
OPERATION(imgClear, (void *h, int color), ARGS(", %d", color), color >= 0 && color <= 255, EACH_PIXEL(color))

static void swap_bytes(unsigned char *x, unsigned char *y) { unsigned char t = *x; *x = *y; *y = t; }

OPERATION(imgFlipHorizontal, (void *h), "", 1,
          for (int y = 0; y < im->h / 2; y++) for (int x = 0; x < im->w; x++) swap_bytes(at(im, x, y), at(im, x, im->h - 1 - y));)
OPERATION(imgFlipVertical, (void *h), "", 1,
          for (int y = 0; y < im->h; y++) for (int x = 0; x < im->w / 2; x++) swap_bytes(at(im, x, y), at(im, im->w - 1 - x, y));)

/* keeps the part of w x hg pixels whose top left corner is at (x, y) */
static int crop(Image *im, unsigned x, unsigned y, unsigned w, unsigned hg)
{
    Image old = *im;
    unsigned char *px = malloc((size_t)w * hg);
    if (!px) return imgErrorMemoryAllocation;
    im->px = px;
    im->w = (int)w;
    im->h = (int)hg;
    for (unsigned r = 0; r < hg; r++)
        for (unsigned c = 0; c < w; c++) *at(im, (int)c, (int)r) = *at(&old, (int)(x + c), (int)(y + r));
    free(old.px);
    return imgOk;
}

OPERATION(imgCrop, (void *h, uint32_t x, uint32_t y, uint32_t w, uint32_t hg), ARGS(", %u, %u, %u, %u", x, y, w, hg),
          w >= 1 && hg >= 1 && x < (uint32_t)im->w && y < (uint32_t)im->h && w <= im->w - x && hg <= im->h - y,
          rc = crop(im, x, y, w, hg);)

/* nearest-neighbour scaling to percent of the size */
OPERATION(imgScale, (void *h, int percent), ARGS(", %d", percent), percent >= 5 && percent <= 100,
          int w = im->w * percent / 100 > 0 ? im->w * percent / 100 : 1; int hg = im->h * percent / 100 > 0 ? im->h * percent / 100 : 1;
          Image old = *im; im->px = malloc((size_t)w * hg);
          if (!im->px) { im->px = old.px; rc = imgErrorMemoryAllocation; }
          else { im->w = w; im->h = hg;
                 for (int y = 0; y < hg; y++) for (int x = 0; x < w; x++) *at(im, x, y) = *at(&old, x * old.w / w, y * old.h / hg);
                 free(old.px); })

OPERATION(imgHistogramStretch, (void *h), "", 1,
          int lo = 255, hi = 0; for (size_t i = 0, n = (size_t)im->w * im->h; i < n; i++) { if (im->px[i] < lo) lo = im->px[i]; if (im->px[i] > hi) hi = im->px[i]; }
          if (hi > lo) EACH_PIXEL((p - lo) * 255.0 / (hi - lo)))

/* the gamma arrives as the two 32-bit halves of a double */
static double gamma_of(int lo, int hi)
{
    int32_t halves[2] = { lo, hi };
    double g;
    memcpy(&g, halves, sizeof g);
    return g;
}

OPERATION(imgGammaCorrection, (void *h, int lo, int hi), ARGS(", %g", gamma_of(lo, hi)), gamma_of(lo, hi) > 0,
          double g = gamma_of(lo, hi); EACH_PIXEL(255.0 * pow(p / 255.0, 1.0 / g)))

/* grey levels a value of n colours takes: 0, 255 / (n - 1), ..., 255 */
static int level(double v, int n) { int l = (int)lround(v * (n - 1) / 255.0); return l < 0 ? 0 : l > n - 1 ? n - 1 : l; }

static void set_colors(Image *im, int n) { im->colors = n; im->bits = n == 2 ? 1 : n == 16 ? 4 : 8; }

OPERATION(imgConvert, (void *h, int colors), ARGS(", %d", colors), colors == 2 || colors == 16 || colors == 256,
          EACH_PIXEL(level(p, colors) * 255 / (colors - 1)) set_colors(im, colors);)

/* Floyd-Steinberg error diffusion to n grey levels */
static void dither(Image *im, int n)
{
    int w = im->w;
    double *err = calloc((size_t)(w + 2) * 2, sizeof(double)), *cur = err + 1, *next = err + w + 3;
    for (int y = 0; y < im->h && err; y++) {
        for (int x = 0; x < w; x++) {
            unsigned char *p = at(im, x, y);
            double v = *p + cur[x];
            int q = level(v, n) * 255 / (n - 1);
            double e = v - q;
            *p = (unsigned char)q;
            cur[x + 1] += e * 7 / 16; next[x - 1] += e * 3 / 16; next[x] += e * 5 / 16; next[x + 1] += e / 16;
        }
        double *t = cur; cur = next; next = t;
        memset(next - 1, 0, (size_t)(w + 2) * sizeof(double));
    }
    free(err);
    set_colors(im, n);
}

OPERATION(imgDither2Color, (void *h), "", 1, dither(im, 2);)
OPERATION(imgDither16Color, (void *h), "", 1, dither(im, 16);)

/* 3 x 3 neighbourhood operations; the edge pixels repeat outwards */
static unsigned char px_clamped(Image *im, int x, int y)
{
    return *at(im, x < 0 ? 0 : x >= im->w ? im->w - 1 : x, y < 0 ? 0 : y >= im->h ? im->h - 1 : y);
}

static int cmp_byte(const void *x, const void *y) { return *(const unsigned char *)x - *(const unsigned char *)y; }

enum { N_MEAN, N_RANK, N_SHARPEN, N_DESPECKLE };

static int neighbourhood(Image *im, int kind, int param, int color)
{
    Image old = *im;
    old.px = malloc((size_t)im->w * im->h);
    if (!old.px) return imgErrorMemoryAllocation;
    memcpy(old.px, im->px, (size_t)im->w * im->h);
    for (int y = 0; y < im->h; y++)
        for (int x = 0; x < im->w; x++) {
            unsigned char v[9];
            int sum = 0, k = 0, odd = 0, self = px_clamped(&old, x, y);
            for (int dy = -1; dy <= 1; dy++)
                for (int dx = -1; dx <= 1; dx++) {
                    v[k] = px_clamped(&old, x + dx, y + dy);
                    sum += v[k];
                    if ((dx || dy) && abs(v[k] - color) >= 128) odd++;
                    k++;
                }
            unsigned char *p = at(im, x, y);
            if (kind == N_MEAN) *p = (unsigned char)((sum + 4) / 9);
            else if (kind == N_RANK) { qsort(v, 9, 1, cmp_byte); *p = v[param]; }
            else if (kind == N_SHARPEN) *p = clamp(self + (9.0 * self - sum) / param);
            /* a pixel far from the background with at most param such neighbours is a speckle */
            else if (abs(self - color) >= 128 && odd <= param) *p = (unsigned char)color;
        }
    free(old.px);
    return imgOk;
}

OPERATION(imgAverage, (void *h), "", 1, rc = neighbourhood(im, N_MEAN, 0, 0);)
OPERATION(imgRankFilter, (void *h, int rank), ARGS(", %d", rank), rank >= 0 && rank <= 8, rc = neighbourhood(im, N_RANK, rank, 0);)
OPERATION(imgSharpen, (void *h, int divide), ARGS(", %d", divide), divide >= 1, rc = neighbourhood(im, N_SHARPEN, divide, 0);)
OPERATION(imgDespeckle, (void *h, uint32_t t, int color), ARGS(", %u, %d", t, color), t <= 8 && color >= 0 && color <= 255,
          rc = neighbourhood(im, N_DESPECKLE, (int)t, color);)
/* the stand-in's noise filter is a 3 x 3 median */
OPERATION(imgInfinityFilter, (void *h), "", 1, rc = neighbourhood(im, N_RANK, 4, 0);)

/* white text on a black band along the top or the bottom, in the largest gd font that fits */
static int overlay(Image *im, const char *text, int alignment, int height)
{
    gdFontPtr fonts[] = { gdFontGetGiant(), gdFontGetLarge(), gdFontGetMediumBold(), gdFontGetSmall(), gdFontGetTiny() };
    gdFontPtr font = fonts[4];
    for (int i = 4; i >= 0; i--)
        if (fonts[i]->h <= height) font = fonts[i];
    gdImagePtr g = to_gd(im);
    if (!g) return imgErrorMemoryAllocation;
    int top = alignment == 0 ? 0 : im->h - font->h - 2;
    gdImageFilledRectangle(g, 0, top, im->w - 1, top + font->h + 1, 0);
    gdImageString(g, font, 2, top + 1, (unsigned char *)text, 255);
    for (int y = 0; y < im->h; y++)
        for (int x = 0; x < im->w; x++) *at(im, x, y) = (unsigned char)gdImageGetPixel(g, x, y);
    gdImageDestroy(g);
    return imgOk;
}

OPERATION(imgOverlayBuffer, (void *h, const char *text, int alignment, int height, uint32_t rop),
          ARGS(", \"%.20s\", %d, %d, %#x", text ? text : "", alignment, height, rop),
          text && (alignment == 0 || alignment == 1) && height > 0, rc = overlay(im, text, alignment, height);)

OPERATION(imgOverlayTimeDate, (void *h, int alignment, int height, uint32_t rop), ARGS(", %d, %d, %#x", alignment, height, rop),
          (alignment == 0 || alignment == 1) && height > 0,
          char now[32]; time_t t = time(NULL); strftime(now, sizeof now, "%Y-%m-%d %H:%M:%S", localtime(&t));
          rc = overlay(im, now, alignment, height);)
