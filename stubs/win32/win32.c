/*
 * Stand-in for Windows' user32, gdi32 and kernel32, so that AldaTor's hotkeys and captures run
 * under Mono on X11. Only the entry points the program calls; each works on the real X display.
 * A hWnd is an X window id (Mono's X11 driver makes a control's Handle its X window), a window
 * stands for its own DC, a memory DC remembers the bitmap selected into it, and an HBITMAP is a
 * libgdiplus GpBitmap, which is what Mono's Image.FromHbitmap hands to libgdiplus.
 */
#include <X11/Xlib.h>
#include <X11/Xutil.h>
#include <pthread.h>
#include <poll.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <unistd.h>

typedef struct { int X, Y, Width, Height; } GpRect;
typedef struct { unsigned Width, Height; int Stride, PixelFormat; void *Scan0; uintptr_t Reserved; } GpBitmapData;
extern int GdipCreateBitmapFromScan0(int width, int height, int stride, int format, void *scan0, void **bitmap);
extern int GdipBitmapLockBits(void *bitmap, const GpRect *rect, unsigned flags, int format, GpBitmapData *data);
extern int GdipBitmapUnlockBits(void *bitmap, GpBitmapData *data);
extern int GdipDisposeImage(void *image);

#define PIXEL_FORMAT_32BPP_RGB 0x22009
#define IMAGE_LOCK_MODE_WRITE 2
#define WM_HOTKEY 0x312

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static Display *dpy;

/* The stand-in's own display connection; the caller holds lock. */
static Display *display(void)
{
    if (!dpy)
        dpy = XOpenDisplay(NULL);
    return dpy;
}

/* kernel32 */

static char *atoms[256];
static int atom_count;

unsigned short GlobalAddAtom(const char *name)
{
    int i;
    pthread_mutex_lock(&lock);
    for (i = 0; i < atom_count && strcasecmp(atoms[i], name) != 0; i++)
        ;
    if (i == atom_count && atom_count < 256)
        atoms[atom_count++] = strdup(name);
    pthread_mutex_unlock(&lock);
    return i < 256 ? 0xC000 + i : 0;
}

/* user32: windows */

uintptr_t GetDesktopWindow(void)
{
    uintptr_t root;
    pthread_mutex_lock(&lock);
    root = DefaultRootWindow(display());
    pthread_mutex_unlock(&lock);
    return root;
}

uintptr_t GetForegroundWindow(void)
{
    Window focus;
    int revert;
    pthread_mutex_lock(&lock);
    XGetInputFocus(display(), &focus, &revert);
    if (focus == None || focus == PointerRoot)
        focus = DefaultRootWindow(dpy);
    pthread_mutex_unlock(&lock);
    return focus;
}

/* The window's top-level frame: its ancestor just below the root (the root itself stays). */
static Window frame(Window w)
{
    Window root, parent, *children;
    unsigned n;

    display();
    while (XQueryTree(dpy, w, &root, &parent, &children, &n)) {
        if (children)
            XFree(children);
        if (parent == root || parent == None)
            break;
        w = parent;
    }
    return w;
}

/* As on Windows, the DC of a window covers its frame too. */
uintptr_t GetWindowDC(uintptr_t hWnd)
{
    pthread_mutex_lock(&lock);
    hWnd = frame(hWnd);
    pthread_mutex_unlock(&lock);
    return hWnd;
}

uintptr_t ReleaseDC(uintptr_t hWnd, uintptr_t hDC) { return 1; }

/* The rectangle of the window's frame, in screen coordinates. */
uintptr_t GetWindowRect(uintptr_t hWnd, int *rect)
{
    Window w, child;
    XWindowAttributes a;
    int ok;

    pthread_mutex_lock(&lock);
    w = frame(hWnd);
    ok = XGetWindowAttributes(dpy, w, &a);
    if (ok) {
        XTranslateCoordinates(dpy, w, a.root, -a.border_width, -a.border_width, &rect[0], &rect[1], &child);
        rect[2] = rect[0] + a.width + 2 * a.border_width;
        rect[3] = rect[1] + a.height + 2 * a.border_width;
    }
    pthread_mutex_unlock(&lock);
    return ok;
}

/* gdi32 */

typedef struct { void *selected; } MemoryDC;

uintptr_t CreateCompatibleDC(uintptr_t hDC) { return (uintptr_t)calloc(1, sizeof(MemoryDC)); }

int DeleteDC(uintptr_t hDC)
{
    free((MemoryDC *)hDC);
    return 1;
}

/* As on Windows, a zero width or height gives a 1 by 1 bitmap. */
uintptr_t CreateCompatibleBitmap(uintptr_t hDC, int width, int height)
{
    void *bitmap = NULL;
    if (width <= 0 || height <= 0)
        width = height = 1;
    GdipCreateBitmapFromScan0(width, height, 0, PIXEL_FORMAT_32BPP_RGB, NULL, &bitmap);
    return (uintptr_t)bitmap;
}

uintptr_t SelectObject(uintptr_t hDC, uintptr_t object)
{
    MemoryDC *dc = (MemoryDC *)hDC;
    void *previous = dc->selected;
    dc->selected = (void *)object;
    return (uintptr_t)previous;
}

int DeleteObject(uintptr_t object) { return GdipDisposeImage((void *)object) == 0; }

/* Copies the source window's pixels, clipped to the window, into the bitmap selected into hdcDest. */
int BitBlt(uintptr_t hdcDest, int x, int y, int width, int height, uintptr_t hdcSrc, int xSrc, int ySrc, int rop)
{
    void *bitmap = ((MemoryDC *)hdcDest)->selected;
    XWindowAttributes a;
    XImage *image;
    GpRect rect;
    GpBitmapData data;
    int row, col;

    /* A window the program has just hidden lingers until the window manager takes its frame away. */
    usleep(100000);
    pthread_mutex_lock(&lock);
    if (!bitmap || !XGetWindowAttributes(display(), hdcSrc, &a)) {
        pthread_mutex_unlock(&lock);
        return 0;
    }
    if (xSrc < 0) { x -= xSrc; width += xSrc; xSrc = 0; }
    if (ySrc < 0) { y -= ySrc; height += ySrc; ySrc = 0; }
    if (xSrc + width > a.width) width = a.width - xSrc;
    if (ySrc + height > a.height) height = a.height - ySrc;
    image = width > 0 && height > 0 ? XGetImage(dpy, hdcSrc, xSrc, ySrc, width, height, AllPlanes, ZPixmap) : NULL;
    pthread_mutex_unlock(&lock);
    if (!image)
        return 0;

    rect.X = x; rect.Y = y; rect.Width = width; rect.Height = height;
    if (GdipBitmapLockBits(bitmap, &rect, IMAGE_LOCK_MODE_WRITE, PIXEL_FORMAT_32BPP_RGB, &data) == 0) {
        for (row = 0; row < height; row++)
            for (col = 0; col < width; col++)
                ((uint32_t *)((char *)data.Scan0 + row * data.Stride))[col] = 0xFF000000 | XGetPixel(image, col, row);
        GdipBitmapUnlockBits(bitmap, &data);
    }
    XDestroyImage(image);
    return 1;
}

/* user32: hotkeys, grabbed on the root window and posted to the registering window as WM_HOTKEY */

typedef struct { Window window; int id, modifiers, vk; KeyCode keycode; unsigned mask; } Hotkey;
static Hotkey hotkeys[64];
static int hotkey_count;
static pthread_t listener;

static unsigned x_mask(int modifiers)
{
    return (modifiers & 1 ? Mod1Mask : 0) | (modifiers & 2 ? ControlMask : 0) |
           (modifiers & 4 ? ShiftMask : 0) | (modifiers & 8 ? Mod4Mask : 0);
}

static void post_hotkey(Hotkey *h)
{
    XEvent ev;
    memset(&ev, 0, sizeof ev);
    ev.xclient.type = ClientMessage;
    ev.xclient.window = h->window;
    ev.xclient.message_type = XInternAtom(dpy, "_SWF_PostMessageAtom", False);
    ev.xclient.format = 32;
    ev.xclient.data.l[0] = h->window;
    ev.xclient.data.l[1] = WM_HOTKEY;
    ev.xclient.data.l[2] = h->id;
    ev.xclient.data.l[3] = (h->vk << 16) | h->modifiers;
    XSendEvent(dpy, h->window, False, NoEventMask, &ev);
    XFlush(dpy);
}

static void *listen_hotkeys(void *unused)
{
    struct pollfd fd;
    XEvent ev;
    int i;

    fd.fd = ConnectionNumber(dpy);
    fd.events = POLLIN;
    for (;;) {
        pthread_mutex_lock(&lock);
        while (XPending(dpy)) {
            XNextEvent(dpy, &ev);
            if (ev.type != KeyPress)
                continue;
            for (i = 0; i < hotkey_count; i++)
                if (hotkeys[i].keycode == ev.xkey.keycode && hotkeys[i].mask == (ev.xkey.state & (Mod1Mask | ControlMask | ShiftMask | Mod4Mask)))
                    post_hotkey(&hotkeys[i]);
        }
        pthread_mutex_unlock(&lock);
        poll(&fd, 1, 100);
    }
    return NULL;
}

int RegisterHotKey(uintptr_t hWnd, int id, int modifiers, int vk)
{
    Hotkey *h;
    int ok = 0;

    pthread_mutex_lock(&lock);
    if (display() && hotkey_count < 64) {
        h = &hotkeys[hotkey_count++];
        h->window = hWnd;
        h->id = id;
        h->modifiers = modifiers;
        h->vk = vk;
        h->keycode = XKeysymToKeycode(dpy, vk);
        h->mask = x_mask(modifiers);
        XGrabKey(dpy, h->keycode, h->mask, DefaultRootWindow(dpy), True, GrabModeAsync, GrabModeAsync);
        XFlush(dpy);
        if (!listener)
            pthread_create(&listener, NULL, listen_hotkeys, NULL);
        ok = 1;
    }
    pthread_mutex_unlock(&lock);
    return ok;
}

int UnregisterHotKey(uintptr_t hWnd, int id)
{
    int i, ok = 0;

    pthread_mutex_lock(&lock);
    for (i = 0; i < hotkey_count; i++)
        if (hotkeys[i].window == hWnd && hotkeys[i].id == id) {
            XUngrabKey(dpy, hotkeys[i].keycode, hotkeys[i].mask, DefaultRootWindow(dpy));
            XFlush(dpy);
            hotkeys[i--] = hotkeys[--hotkey_count];
            ok = 1;
        }
    pthread_mutex_unlock(&lock);
    return ok;
}
