/* Stand-in for the drawing (GDI) functions of Windows CE's coredll.dll that the image control
 * calls. There is no screen behind them: device contexts, brushes, pens and bitmaps are handles
 * that it keeps, a device context remembers the object of each kind selected into it, and the
 * drawing calls change no pixels. One line per call goes to standard error. */
#include <stdint.h>
#include <stdio.h>

#define MAX_OBJECTS 256
#define GDI_TAG 0x60000

enum { GDI_NONE, GDI_DC, GDI_BRUSH, GDI_PEN, GDI_BITMAP, GDI_KINDS };

/* a device context's selected objects, by kind */
static struct { int kind; void *selected[GDI_KINDS]; } objects[MAX_OBJECTS];

static int index_of(void *h)
{
    uintptr_t i = (uintptr_t)h - GDI_TAG;
    return (i >= 1 && i <= MAX_OBJECTS && objects[i - 1].kind) ? (int)i - 1 : -1;
}

static void *create(int kind)
{
    for (int i = 0; i < MAX_OBJECTS; i++)
        if (!objects[i].kind) {
            objects[i].kind = kind;
            for (int k = 0; k < GDI_KINDS; k++) objects[i].selected[k] = NULL;
            return (void *)(uintptr_t)(GDI_TAG + i + 1);
        }
    return NULL;
}

static void *created(const char *call, void *h)
{
    fprintf(stderr, "coredll: %s = %p\n", call, h);
    return h;
}

void *CreateCompatibleDC(void *hdc) { return created("CreateCompatibleDC", create(GDI_DC)); }
void *CreateCompatibleBitmap(void *hdc, int w, int h) { return created("CreateCompatibleBitmap", create(GDI_BITMAP)); }
void *CreateSolidBrush(uint32_t color) { return created("CreateSolidBrush", create(GDI_BRUSH)); }
void *CreatePen(int style, int width, uint32_t color) { return created("CreatePen", create(GDI_PEN)); }

/* Selects the object into the DC and returns the one of its kind selected before; a handle this
 * stand-in did not make (an image's bitmap) counts as a bitmap. */
void *SelectObject(void *hdc, void *obj)
{
    int dc = index_of(hdc), o = index_of(obj);
    int kind = o >= 0 ? objects[o].kind : GDI_BITMAP;
    void *old = NULL;
    if (dc >= 0 && objects[dc].kind == GDI_DC && obj) {
        old = objects[dc].selected[kind];
        objects[dc].selected[kind] = obj;
    }
    fprintf(stderr, "coredll: SelectObject(%p, %p) = %p\n", hdc, obj, old);
    return old;
}

static int destroy(const char *call, void *h, int dc)
{
    int i = index_of(h), ok = i >= 0 && (objects[i].kind == GDI_DC) == dc;
    if (ok) objects[i].kind = GDI_NONE;
    fprintf(stderr, "coredll: %s(%p) = %d\n", call, h, ok);
    return ok;
}

int DeleteDC(void *hdc) { return destroy("DeleteDC", hdc, 1); }
int DeleteObject(void *obj) { return destroy("DeleteObject", obj, 0); }

int Rectangle(void *hdc, int left, int top, int right, int bottom)
{
    fprintf(stderr, "coredll: Rectangle(%p, %d, %d, %d, %d) = 1\n", hdc, left, top, right, bottom);
    return 1;
}

int BitBlt(void *dst, int x, int y, int w, int h, void *src, int xs, int ys, uint32_t rop)
{
    fprintf(stderr, "coredll: BitBlt(%p, %d, %d, %d, %d, %p, %d, %d, %#x) = 1\n", dst, x, y, w, h, src, xs, ys, rop);
    return 1;
}

int StretchBlt(void *dst, int x, int y, int w, int h, void *src, int xs, int ys, int ws, int hs, uint32_t rop)
{
    fprintf(stderr, "coredll: StretchBlt(%p, %d, %d, %d, %d, %p, %d, %d, %d, %d, %#x) = 1\n", dst, x, y, w, h, src,
            xs, ys, ws, hs, rop);
    return 1;
}
