/* Stand-in for the window, keyboard and sound functions of Windows CE's coredll.dll.
 * There is no window system: messages posted to a window go to the callback that the
 * Microsoft.WindowsCE.Forms stand-in (MessageWindow) hands over; key state comes from
 * keybd_event. One line per call goes to standard error. Strings arrive as UTF-8 (no CharSet set). */
#include <stdint.h>
#include <stdio.h>
#include <unistd.h>

#define KEYEVENTF_KEYUP 0x0002

typedef int (*post_callback)(void *hwnd, int msg, intptr_t wparam, intptr_t lparam);

static post_callback post_to_window;
static unsigned char key_down[256];
static __thread int last_error;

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
}

short GetAsyncKeyState(int vk)
{
    short state = (vk > 0 && vk < 256 && key_down[vk]) ? (short)0x8000 : 0;
    fprintf(stderr, "coredll: GetAsyncKeyState(%d) = %s\n", vk, state ? "down" : "up");
    return state;
}

/* No speaker here: the call reports whether the sound file could be read. */
int PlaySound(const char *file, void *module, int flags)
{
    int ok = file && access(file, R_OK) == 0;
    fprintf(stderr, "coredll: PlaySound(\"%s\", 0x%x) = %d\n", file ? file : "", flags, ok);
    return ok;
}
