/* Stand-in for the DOSBox emulator, built into stubs/bin/DOSBox.exe: native, so that Mono names
   its process DOSBox. It opens a 640x400 window titled "null", the title that Mono reports for
   any process's main window, shows the [autoexec] lines of the DOSBox.conf in the folder it
   starts in, and an input line along its bottom edge. Enter starts a new line; "exit" ends it. */
#include <stdio.h>
#include <string.h>
#include <unistd.h>
#include <X11/Xlib.h>
#include <X11/Xutil.h>
#include <X11/keysym.h>

#define WIDTH 640
#define HEIGHT 400

int main(void) {
    char lines[24][81], input[81] = "", text[8];
    int count = 0, autoexec = 0, i;
    FILE *conf = fopen("DOSBox.conf", "r");
    while (conf && count < 24 && fgets(lines[count], sizeof lines[count], conf)) {
        lines[count][strcspn(lines[count], "\r\n")] = 0;
        if (lines[count][0] == '[') autoexec = !strcmp(lines[count], "[autoexec]");
        else if (autoexec && lines[count][0]) count++;
    }
    if (conf) fclose(conf);

    Display *d = XOpenDisplay(NULL);
    if (!d) return 1;
    int screen = DefaultScreen(d);
    Window w = XCreateSimpleWindow(d, RootWindow(d, screen), 0, 0, WIDTH, HEIGHT, 0, 0, BlackPixel(d, screen));
    Pixmap picture = XCreatePixmap(d, w, WIDTH, HEIGHT, DefaultDepth(d, screen));
    GC gc = XCreateGC(d, w, 0, NULL);
    XFontStruct *font = XLoadQueryFont(d, "fixed");
    XSetFont(d, gc, font->fid);
    XStoreName(d, w, "null");
    XSelectInput(d, w, KeyPressMask);
    XMapWindow(d, w);

    for (;;) {
        while (XPending(d)) {
            XEvent e;
            KeySym key;
            XNextEvent(d, &e);
            if (e.type != KeyPress) continue;
            int length = XLookupString(&e.xkey, text, sizeof text, &key, NULL), end = strlen(input);
            if (key == XK_Return) {
                if (!strcmp(input, "exit")) return 0;
                input[0] = 0;
            } else if (key == XK_BackSpace && end) input[end - 1] = 0;
            else if (length == 1 && text[0] >= ' ' && end < 80) {
                input[end] = text[0];
                input[end + 1] = 0;
            }
        }
        /* Drawn off screen first, so that no picture of the window is ever half drawn. The lines
           start 24 rows down: Board takes the top rows for the caption of a Windows frame. */
        XSetForeground(d, gc, BlackPixel(d, screen));
        XFillRectangle(d, picture, gc, 0, 0, WIDTH, HEIGHT);
        XSetForeground(d, gc, WhitePixel(d, screen));
        for (i = 0; i < count; i++)
            XDrawString(d, picture, gc, 8, 24 + 16 * i + font->ascent, lines[i], strlen(lines[i]));
        XDrawString(d, picture, gc, 8, HEIGHT - 5 - font->descent, input, strlen(input));
        XCopyArea(d, picture, w, gc, 0, 0, WIDTH, HEIGHT, 0, 0);
        XFlush(d);
        usleep(50000);
    }
}
