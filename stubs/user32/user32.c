/* Stand-in for Windows' user32.dll: the calls that src/WinAPIs.vb declares, on X11 top-level
   windows (a handle is the X window id). Built into stubs/bin/libuser32.so, which Mono loads for
   "user32.dll". Under Mono an icon handle is the icon's GDI+ bitmap and an hdc is the GDI+
   Graphics, so pictures go through libgdiplus. */
#include <stdlib.h>
#include <string.h>
#include <X11/Xlib.h>
#include <X11/Xatom.h>
#include <X11/Xutil.h>
#include <X11/extensions/Xcomposite.h>

typedef struct { int Left, Top, Right, Bottom; } RECT;

int GdipGetImageWidth(void *image, unsigned *width);
int GdipGetImageHeight(void *image, unsigned *height);
int GdipBitmapGetPixel(void *bitmap, int x, int y, unsigned *argb);
int GdipCreateBitmapFromScan0(int width, int height, int stride, int format, void *scan0, void **bitmap);
int GdipDrawImageI(void *graphics, void *image, int x, int y);
int GdipDisposeImage(void *image);
int GdipGetDC(void *graphics, void **hdc);
int GdipReleaseDC(void *graphics, void *hdc);

static Display *dpy;
static XErrorHandler saved;
static Window redirected;
static Atom change_state, active, state, hidden;

/* No X error ends the process: errors of these calls are dropped, and Mono's own handler
   comes back after each call. */
static int drop(Display *d, XErrorEvent *e) { return 0; }

/* Takes _NET_WM_STATE_HIDDEN off the window's _NET_WM_STATE; says whether it was there. */
static int unhide(Display *d, Window w) {
    Atom type, *atoms;
    int format;
    unsigned long count, left, i, kept = 0;
    if (XGetWindowProperty(d, w, state, 0, 64, False, XA_ATOM, &type, &format, &count, &left,
                           (unsigned char **)&atoms) != Success || !atoms)
        return 0;
    for (i = 0; i < count; i++)
        if (atoms[i] != hidden) atoms[kept++] = atoms[i];
    if (kept < count)
        XChangeProperty(d, w, state, XA_ATOM, 32, PropModeReplace, (unsigned char *)atoms, kept);
    XFree(atoms);
    return kept < count;
}

/* Minimizing is a window manager's work, and Xvfb has none. Here a window that asks to be
   iconified (WM_CHANGE_STATE to IconicState, as Mono asks for a minimized form) is unmapped
   and marked _NET_WM_STATE_HIDDEN, which Mono reads as minimized; asked to activate it
   (_NET_ACTIVE_WINDOW, as Mono asks when it restores the form), it is mapped again. */
static void manage(Display *d) {
    XEvent e;
    while (XPending(d)) {
        XNextEvent(d, &e);
        if (e.type != ClientMessage) continue;
        if (e.xclient.message_type == change_state && e.xclient.data.l[0] == IconicState) {
            unhide(d, e.xclient.window);
            /* First in the list: Mono reads the list as 32-bit items, which on 64 bits finds
               the first item alone. */
            XChangeProperty(d, e.xclient.window, state, XA_ATOM, 32, PropModePrepend,
                            (unsigned char *)&hidden, 1);
            XUnmapWindow(d, e.xclient.window);
        } else if (e.xclient.message_type == active && unhide(d, e.xclient.window))
            XMapWindow(d, e.xclient.window);
    }
}

static Display *begin(void) {
    if (!dpy) {
        dpy = XOpenDisplay(NULL);
        change_state = XInternAtom(dpy, "WM_CHANGE_STATE", False);
        active = XInternAtom(dpy, "_NET_ACTIVE_WINDOW", False);
        state = XInternAtom(dpy, "_NET_WM_STATE", False);
        hidden = XInternAtom(dpy, "_NET_WM_STATE_HIDDEN", False);
        XSelectInput(dpy, DefaultRootWindow(dpy), SubstructureNotifyMask);
    }
    saved = XSetErrorHandler(drop);
    manage(dpy);
    return dpy;
}

static int end(int result) {
    XSync(dpy, False);
    XSetErrorHandler(saved);
    return result;
}

Window FindWindow(const char *cls, const char *title) {
    Display *d = begin();
    Window root, parent, *children, found = 0;
    unsigned n, i;
    if (XQueryTree(d, DefaultRootWindow(d), &root, &parent, &children, &n)) {
        for (i = 0; i < n && !found; i++) {
            char *name = NULL;
            XClassHint hint = { NULL, NULL };
            if (XFetchName(d, children[i], &name) && (!title || !strcmp(name, title))
                && (!cls || (XGetClassHint(d, children[i], &hint) && !strcmp(hint.res_class, cls))))
                found = children[i];
            XFree(name);
            XFree(hint.res_name);
            XFree(hint.res_class);
        }
        XFree(children);
    }
    end(0);
    return found;
}

/* WM_SETICON (128): the icon's picture becomes the window's _NET_WM_ICON. */
long SendMessage(Window w, int msg, int wparam, void *icon) {
    Display *d = begin();
    unsigned width, height, x, y, argb;
    if (msg == 128 && !GdipGetImageWidth(icon, &width) && !GdipGetImageHeight(icon, &height)) {
        long *data = malloc((2 + width * height) * sizeof(long));
        data[0] = width;
        data[1] = height;
        for (y = 0; y < height; y++)
            for (x = 0; x < width; x++) {
                GdipBitmapGetPixel(icon, x, y, &argb);
                data[2 + y * width + x] = argb;
            }
        XChangeProperty(d, w, XInternAtom(d, "_NET_WM_ICON", False), XA_CARDINAL, 32,
                        PropModeReplace, (unsigned char *)data, 2 + width * height);
        free(data);
    }
    return end(0);
}

/* A window that is not mapped counts as minimized, at (-32000, -32000) as Windows reports. */
int GetWindowRect(Window w, RECT *rect) {
    Display *d = begin();
    XWindowAttributes a;
    Window child;
    int x = -32000, y = -32000;
    if (!XGetWindowAttributes(d, w, &a)) return end(0);
    if (a.map_state != IsUnmapped) XTranslateCoordinates(d, w, a.root, 0, 0, &x, &y, &child);
    rect->Left = x;
    rect->Top = y;
    rect->Right = x + a.width;
    rect->Bottom = y + a.height;
    return end(1);
}

int SetWindowPos(Window w, Window after, int x, int y, int cx, int cy, int flags) {
    XMoveResizeWindow(begin(), w, x, y, cx, cy);
    return end(1);
}

int SetForegroundWindow(Window w) {
    Display *d = begin();
    XRaiseWindow(d, w);
    XSetInputFocus(d, w, RevertToParent, CurrentTime);
    return end(1);
}

/* SW_MINIMIZE (6): with no window manager to iconify it, the window is unmapped. */
int ShowWindow(Window w, int command) {
    Display *d = begin();
    if (command == 6) XUnmapWindow(d, w);
    return end(1);
}

/* The window's picture, read from the pixmap that Composite keeps for it, also off screen. */
int PrintWindow(Window w, void *graphics, int flags) {
    Display *d = begin();
    XWindowAttributes a;
    XImage *image = NULL;
    void *bitmap;
    int x, y;
    if (w != redirected) XCompositeRedirectWindow(d, w, CompositeRedirectAutomatic);
    redirected = w;
    if (XGetWindowAttributes(d, w, &a) && a.map_state == IsViewable) {
        Pixmap pixmap = XCompositeNameWindowPixmap(d, w);
        image = XGetImage(d, pixmap, 0, 0, a.width, a.height, AllPlanes, ZPixmap);
        XFreePixmap(d, pixmap);
    }
    if (!image) return end(0);
    /* The blue, green, red, unused bytes of a 24-bit X image, made opaque, are 32bppARGB. */
    for (y = 0; y < image->height; y++)
        for (x = 0; x < image->width; x++)
            ((unsigned *)(image->data + y * image->bytes_per_line))[x] |= 0xff000000;
    if (!GdipCreateBitmapFromScan0(image->width, image->height, image->bytes_per_line, 0x26200a,
                                   image->data, &bitmap)) {
        /* libgdiplus will not draw on a Graphics whose hdc is out, so the hdc is handed back. */
        GdipReleaseDC(graphics, graphics);
        GdipDrawImageI(graphics, bitmap, 0, 0);
        GdipGetDC(graphics, &graphics);
        GdipDisposeImage(bitmap);
    }
    XDestroyImage(image);
    return end(1);
}
