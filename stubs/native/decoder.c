/* Stand-in for the handheld's barcode decoder DLL (decoder.dll) and its device functions
 * (pdtdevice.dll: LEDs, front speaker, serial number).
 * The barcodes it "sees" are the lines of the text file named by LANLETIX_SCANS, read one per
 * scan in order; when none is left a scan answers no-decode. LED, aimer and speaker calls are
 * kept. An asynchronous scan runs on its own thread and posts message 14055 to the window it
 * was given (coredll's PostMessage). One line per call goes to standard error. */
#include <ctype.h>
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>
#include <unistd.h>

int PostMessage(void *hwnd, int msg, intptr_t wparam, intptr_t lparam);

/* Result codes and engine ids: the values of the managed Result and EngineID enums. */
enum { RESULT_SUCCESS, RESULT_ERR_NOTCONNECTED, RESULT_ERR_NODECODE, RESULT_ERR_CANCEL,
       RESULT_ERR_NOTRIGGER, RESULT_ERR_BADREGION, RESULT_ERR_SMARTIMAGETOOLARGE };
#define ENGINE_IT5000_VGA 6
#define ROWS 480
#define COLS 752
#define MAX_MSG 4000
#define WM_DECODE_DONE 14055

typedef struct { int size, engineid, rows, cols, bitsperpixel, rotation, xoffset, yoffset, ydepth; } ImagerProperties;
typedef struct { int aspectRatio, offsetX, offsetY, width, height, resolution, format, reserved; } IntellImgDesc;
typedef struct { int result; char text[MAX_MSG]; int length; unsigned char codeId, aim, modifier; } Decode;

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static int connected, aimer, leds[2];
static char scan_file[1024];
static long scans_read;
static int last_decode_ms;
static Decode last, async_result;
static int async_pending, async_cancel;
static void *async_hwnd;

static long now_ms(void)
{
    struct timespec t;
    clock_gettime(CLOCK_MONOTONIC, &t);
    return t.tv_sec * 1000L + t.tv_nsec / 1000000;
}

/* The AIM symbology identifier that a decoder reports for this text (ISO/IEC 15424):
 * EAN-13 / UPC-A (]E0), EAN-8 (]E4), otherwise Code 128 (]C0). The code id is its letter in
 * lower case. */
static void identify(Decode *d)
{
    int digits = d->length > 0;
    for (int i = 0; i < d->length; i++)
        if (!isdigit((unsigned char)d->text[i])) digits = 0;
    d->aim = 'C'; d->modifier = '0';
    if (digits && (d->length == 12 || d->length == 13)) d->aim = 'E';
    else if (digits && d->length == 8) d->aim = 'E', d->modifier = '4';
    d->codeId = (unsigned char)tolower(d->aim);
}

/* Reads the next barcode of LANLETIX_SCANS; a new file name starts again at its first line.
 * Called with the lock held. */
static int next_scan(Decode *d)
{
    const char *name = getenv("LANLETIX_SCANS");
    memset(d, 0, sizeof *d);
    d->result = RESULT_ERR_NODECODE;
    if (!connected) return d->result = RESULT_ERR_NOTCONNECTED;
    if (!name) return d->result;
    if (strcmp(name, scan_file) != 0) {
        snprintf(scan_file, sizeof scan_file, "%s", name);
        scans_read = 0;
    }
    FILE *f = fopen(name, "r");
    if (!f) return d->result;
    char line[MAX_MSG + 1];
    long n = 0;
    while (fgets(line, sizeof line, f)) {
        line[strcspn(line, "\r\n")] = 0;
        if (!line[0] || n++ < scans_read) continue;
        scans_read = n;
        d->length = (int)strlen(line);
        memcpy(d->text, line, d->length);
        identify(d);
        d->result = RESULT_SUCCESS;
        break;
    }
    fclose(f);
    return d->result;
}

static int hand_out(const Decode *d, char *msg, unsigned char *codeId, unsigned char *aim,
                    unsigned char *modifier, int *length)
{
    if (d->result == RESULT_SUCCESS) {
        memcpy(msg, d->text, d->length);
        *codeId = d->codeId; *aim = d->aim; *modifier = d->modifier; *length = d->length;
    }
    return d->result;
}

int decConnect(void)
{
    pthread_mutex_lock(&lock);
    connected = 1;
    pthread_mutex_unlock(&lock);
    fprintf(stderr, "decoder: decConnect = %d\n", RESULT_SUCCESS);
    return RESULT_SUCCESS;
}

int decDisconnect(void)
{
    pthread_mutex_lock(&lock);
    int rc = connected ? RESULT_SUCCESS : RESULT_ERR_NOTCONNECTED;
    connected = 0;
    pthread_mutex_unlock(&lock);
    fprintf(stderr, "decoder: decDisconnect = %d\n", rc);
    return rc;
}

int decGetEngineID(int *id)
{
    *id = ENGINE_IT5000_VGA;
    fprintf(stderr, "decoder: decGetEngineID = %d\n", *id);
    return RESULT_SUCCESS;
}

int decGetImagerProperties(ImagerProperties *p)
{
    p->size = sizeof *p; p->engineid = ENGINE_IT5000_VGA; p->rows = ROWS; p->cols = COLS;
    p->bitsperpixel = 8; p->rotation = 0; p->xoffset = 0; p->yoffset = 0; p->ydepth = 8;
    fprintf(stderr, "decoder: decGetImagerProperties = engine %d, %dx%d\n", p->engineid, p->cols, p->rows);
    return RESULT_SUCCESS;
}

int decAimerOn(int on)
{
    aimer = on != 0;
    fprintf(stderr, "decoder: decAimerOn(%d)\n", aimer);
    return RESULT_SUCCESS;
}

int decDecodeOnKey(int timeout, char *msg, unsigned char *codeId, unsigned char *aim,
                   unsigned char *modifier, int *length, int triggerVk)
{
    long start = now_ms();
    pthread_mutex_lock(&lock);
    next_scan(&last);
    int rc = hand_out(&last, msg, codeId, aim, modifier, length);
    last_decode_ms = (int)(now_ms() - start);
    pthread_mutex_unlock(&lock);
    fprintf(stderr, "decoder: decDecodeOnKey(timeout %d, trigger %d) = %d \"%.*s\"\n", timeout,
            triggerVk, rc, last.length, last.text);
    return rc;
}

int decGetLastDecodeTime(int *ms)
{
    *ms = last_decode_ms;
    fprintf(stderr, "decoder: decGetLastDecodeTime = %d ms\n", *ms);
    return RESULT_SUCCESS;
}

/* The region's grey image: columns of bars taken from the bits of the last barcode. An empty
 * region is a bad one. */
int decGetIntellImage(const IntellImgDesc *d, unsigned char *image, int *length)
{
    int width = d->width * d->resolution / 4 * 4, height = d->height * d->resolution;
    int rc = RESULT_SUCCESS;
    if (width <= 0 || height <= 0) {
        rc = RESULT_ERR_BADREGION;
    } else if (d->offsetX + d->width > COLS || d->offsetY + d->height > ROWS) {
        rc = RESULT_ERR_SMARTIMAGETOOLARGE;
    } else {
        pthread_mutex_lock(&lock);
        for (int x = 0; x < width; x++) {
            int bit = last.length ? (last.text[x / 8 % last.length] >> (x % 8)) & 1 : 0;
            for (int y = 0; y < height; y++) image[y * width + x] = bit ? 0 : 255;
        }
        pthread_mutex_unlock(&lock);
        *length = width * height;
    }
    fprintf(stderr, "decoder: decGetIntellImage(%d,%d %dx%d res %d) = %d\n", d->offsetX,
            d->offsetY, d->width, d->height, d->resolution, rc);
    return rc;
}

int decInitAsyncDecode(void *imageThread)
{
    int rc = connected ? RESULT_SUCCESS : RESULT_ERR_NOTCONNECTED;
    fprintf(stderr, "decoder: decInitAsyncDecode = %d\n", rc);
    return rc;
}

/* The scan thread: a short decode time during which a cancel wins, then the next barcode. */
static void *async_scan(void *arg)
{
    long start = now_ms();
    for (int i = 0; i < 5 && !async_cancel; i++) usleep(10000);
    pthread_mutex_lock(&lock);
    if (async_cancel) {
        memset(&async_result, 0, sizeof async_result);
        async_result.result = RESULT_ERR_CANCEL;
    } else {
        next_scan(&async_result);
        last = async_result;
    }
    last_decode_ms = (int)(now_ms() - start);
    void *hwnd = async_hwnd;
    pthread_mutex_unlock(&lock);
    fprintf(stderr, "decoder: asynchronous decode done = %d\n", async_result.result);
    PostMessage(hwnd, WM_DECODE_DONE, 0, 0);
    return NULL;
}

int decAsyncDecode(int timeout, void *hwnd)
{
    int rc = RESULT_SUCCESS;
    pthread_mutex_lock(&lock);
    if (!connected) {
        rc = RESULT_ERR_NOTCONNECTED;
    } else if (!async_pending) {
        pthread_t t;
        async_pending = 1; async_cancel = 0; async_hwnd = hwnd;
        pthread_create(&t, NULL, async_scan, NULL);
        pthread_detach(t);
    }
    pthread_mutex_unlock(&lock);
    fprintf(stderr, "decoder: decAsyncDecode(timeout %d, hwnd %p) = %d\n", timeout, hwnd, rc);
    return rc;
}

int decGetAsyncDecodeResult(char *msg, unsigned char *codeId, unsigned char *aim,
                            unsigned char *modifier, int *length)
{
    pthread_mutex_lock(&lock);
    int rc = hand_out(&async_result, msg, codeId, aim, modifier, length);
    async_pending = 0;
    pthread_mutex_unlock(&lock);
    fprintf(stderr, "decoder: decGetAsyncDecodeResult = %d \"%.*s\"\n", rc, async_result.length, async_result.text);
    return rc;
}

int decCancelAsyncDecode(void)
{
    async_cancel = 1;
    fprintf(stderr, "decoder: decCancelAsyncDecode = %d\n", RESULT_SUCCESS);
    return RESULT_SUCCESS;
}

/* pdtdevice.dll */

int SetLedStatus(int led, int flags)
{
    if (led >= 0 && led < 2) leds[led] = flags;
    fprintf(stderr, "pdtdevice: SetLedStatus(%s, %s)\n", led == 0 ? "DecodeFront" : "DecodeSide",
            flags ? "GREEN" : "LEDOFF");
    return 1;
}

int PlayFrontSpeaker(int frequency, int ms)
{
    fprintf(stderr, "pdtdevice: PlayFrontSpeaker(%d Hz, %d ms)\n", frequency, ms);
    return 1;
}

/* The device's serial number: LANLETIX_SERIAL, else the first 12 characters of the machine id. */
int GetSerialNumber(char *buffer, int size)
{
    const char *serial = getenv("LANLETIX_SERIAL");
    char id[64] = "";
    if (!serial) {
        FILE *f = fopen("/etc/machine-id", "r");
        if (f) { if (fgets(id, 13, f)) id[strcspn(id, "\r\n")] = 0; fclose(f); }
        serial = id;
    }
    snprintf(buffer, size, "%s", serial);
    fprintf(stderr, "pdtdevice: GetSerialNumber = \"%s\"\n", buffer);
    return (int)strlen(buffer);
}
