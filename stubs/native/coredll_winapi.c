/* Stand-in for the window, keyboard and sound functions of Windows CE's coredll.dll.
 * There is no window system: messages posted to a window go to the callback that the
 * Microsoft.WindowsCE.Forms stand-in (MessageWindow) hands over; key state comes from
 * keybd_event, and a registered hot key posts WM_HOTKEY to its window. One line per call
 * goes to standard error. Strings arrive as UTF-8 (no CharSet set). */
#include <stdint.h>
#include <stdio.h>
#include <unistd.h>

#define WM_HOTKEY 0x0312
#define MOD_KEYUP 0x1000
#define KEYEVENTF_KEYUP 0x0002
#define MAX_HOTKEYS 32

typedef int (*post_callback)(void *hwnd, int msg, intptr_t wparam, intptr_t lparam);

static post_callback post_to_window;
static unsigned char key_down[256];
static __thread int last_error;
static struct { void *hwnd; int id, mods, vk, used; } hotkeys[MAX_HOTKEYS];

void SetPostMessageCallback(post_callback callback)
{
    post_to_window = callback;
    fprintf(stderr, "coredll: SetPostMessageCallback\n");
}

int PostMessage(void *hwnd, int msg, intptr_t wparam, intptr_t lparam)
{
    int ok = post_to_window ? post_to_window(hwnd, msg, wparam, lparam) : 0;
    if (!ok) last_error = 1400; /* ERROR_INVALID_WINDOW_HANDLE */
    fprintf(stderr, "coredll: PostMessage(%p, %d, %ld, %ld) = %d\n", hwnd, msg, (long)wparam, (long)lparam, ok);
    return ok;
}

int GetLastError(void)
{
    fprintf(stderr, "coredll: GetLastError = %d\n", last_error);
    return last_error;
}

void *GetForegroundWindow(void)
{
    fprintf(stderr, "coredll: GetForegroundWindow = 0 (no window system)\n");
    return NULL;
}

void keybd_event(unsigned char vk, unsigned char scan, int flags, intptr_t *extra)
{
    int up = (flags & KEYEVENTF_KEYUP) != 0;
    key_down[vk] = !up;
    fprintf(stderr, "coredll: keybd_event(vk %d, %s)\n", vk, up ? "up" : "down");
    for (int i = 0; i < MAX_HOTKEYS; i++)
        if (hotkeys[i].used && hotkeys[i].vk == vk && (!up || (hotkeys[i].mods & MOD_KEYUP)))
            PostMessage(hotkeys[i].hwnd, WM_HOTKEY, hotkeys[i].id,
                        (intptr_t)((vk << 16) | (up ? MOD_KEYUP : 0)));
}

short GetAsyncKeyState(int vk)
{
    short state = (vk > 0 && vk < 256 && key_down[vk]) ? (short)0x8000 : 0;
    fprintf(stderr, "coredll: GetAsyncKeyState(%d) = %s\n", vk, state ? "down" : "up");
    return state;
}

int RegisterHotKey(void *hwnd, int id, int mods, int vk)
{
    int ok = 0;
    for (int i = 0; i < MAX_HOTKEYS && !ok; i++)
        if (!hotkeys[i].used || (hotkeys[i].hwnd == hwnd && hotkeys[i].id == id)) {
            hotkeys[i].hwnd = hwnd; hotkeys[i].id = id; hotkeys[i].mods = mods;
            hotkeys[i].vk = vk; hotkeys[i].used = ok = 1;
        }
    fprintf(stderr, "coredll: RegisterHotKey(%p, id %d, mods 0x%x, vk %d) = %d\n", hwnd, id, mods, vk, ok);
    return ok;
}

int UnregisterHotKey(void *hwnd, int id)
{
    int ok = 0;
    for (int i = 0; i < MAX_HOTKEYS; i++)
        if (hotkeys[i].used && hotkeys[i].hwnd == hwnd && hotkeys[i].id == id)
            hotkeys[i].used = 0, ok = 1;
    fprintf(stderr, "coredll: UnregisterHotKey(%p, id %d) = %d\n", hwnd, id, ok);
    return ok;
}

/* No speaker here: the call reports whether the sound file could be read. */
int PlaySound(const char *file, void *module, int flags)
{
    int ok = file && access(file, R_OK) == 0;
    fprintf(stderr, "coredll: PlaySound(\"%s\", 0x%x) = %d\n", file ? file : "", flags, ok);
    return ok;
}
