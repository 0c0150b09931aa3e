/*
 * STAND-IN for the Windows user32 functions that src/modWindow.vb and src/modInterface.vb declare
 * (and the host stand-in's PostMessage). Windows DLLs are not to be had under Mono; Mono loads this
 * libuser32.so for `Lib "user32"` from the exe's folder or LD_LIBRARY_PATH. Each function does its
 * work on the X display named by $DISPLAY. A window handle here is an X window id, as a form's
 * Handle is under Mono's X11 driver.
 */
#include <X11/Xlib.h>
#include <X11/Xutil.h>
#include <X11/cursorfont.h>
#include <stdint.h>
#include <string.h>
#include <unistd.h>

#define WM_NCLBUTTONDOWN 0xA1
#define HTCAPTION 2
#define IDC_HAND 32649
#define HWND_TOPMOST (-1)
#define HWND_BOTTOM 1
#define SWP_NOSIZE 0x1
#define SWP_NOMOVE 0x2

static Display *display(void)
{
    static Display *dpy;
    if (!dpy) dpy = XOpenDisplay(NULL);
    return dpy;
}

/* The window's ancestor that is a child of the root: the one that moves and stacks. */
static Window toplevel(Display *dpy, Window w)
{
    Window root, parent, *children;
    unsigned int n;
    while (XQueryTree(dpy, w, &root, &parent, &children, &n)) {
        if (children) XFree(children);
        if (parent == root || parent == None) break;
        w = parent;
    }
    return w;
}

/* Mono's WinForms turns this ClientMessage into a message for the form's WndProc. */
int PostMessage(int hwnd, int msg, int wparam, int lparam)
{
    Display *dpy = display();
    XEvent ev;
    if (!dpy || !hwnd) return 0;
    memset(&ev, 0, sizeof ev);
    ev.xclient.type = ClientMessage;
    ev.xclient.window = (Window)(unsigned int)hwnd;
    ev.xclient.message_type = XInternAtom(dpy, "_SWF_PostMessageAtom", False);
    ev.xclient.format = 32;
    ev.xclient.data.l[0] = (unsigned int)hwnd;
    ev.xclient.data.l[1] = msg;
    ev.xclient.data.l[2] = wparam;
    ev.xclient.data.l[3] = lparam;
    if (!XSendEvent(dpy, (Window)(unsigned int)hwnd, False, NoEventMask, &ev)) return 0;
    XSync(dpy, False);
    return 1;
}

/* WM_NCLBUTTONDOWN with HTCAPTION: the window follows the pointer while button 1 is down. */
int SendMessage(intptr_t hwnd, int msg, int wparam, int lparam)
{
    Display *dpy = display();
    Window root, child, top;
    int x, y, wx, wy, startx, starty, left, topy;
    unsigned int mask, width, height, border, depth;
    if (!dpy || msg != WM_NCLBUTTONDOWN || wparam != HTCAPTION) return 0;
    if (!XQueryPointer(dpy, DefaultRootWindow(dpy), &root, &child, &startx, &starty, &wx, &wy, &mask)
        || !(mask & Button1Mask)) return 0;
    top = toplevel(dpy, (Window)hwnd);
    XGetGeometry(dpy, top, &root, &left, &topy, &width, &height, &border, &depth);
    while (XQueryPointer(dpy, root, &root, &child, &x, &y, &wx, &wy, &mask) && (mask & Button1Mask)) {
        XMoveWindow(dpy, top, left + x - startx, topy + y - starty);
        XSync(dpy, False);
        usleep(10000);
    }
    return 0;
}

int ReleaseCapture(void)
{
    Display *dpy = display();
    if (!dpy) return 0;
    XUngrabPointer(dpy, CurrentTime);
    XSync(dpy, False);
    return 1;
}

int SetWindowPos(intptr_t hwnd, int after, int x, int y, int cx, int cy, int flags)
{
    Display *dpy = display();
    Window top;
    if (!dpy || !hwnd) return 0;
    top = toplevel(dpy, (Window)hwnd);
    if (after == HWND_TOPMOST) XRaiseWindow(dpy, top);
    else if (after == HWND_BOTTOM) XLowerWindow(dpy, top);
    if (!(flags & SWP_NOMOVE)) XMoveWindow(dpy, top, x, y);
    if (!(flags & SWP_NOSIZE) && cx > 0 && cy > 0) XResizeWindow(dpy, top, cx, cy);
    XSync(dpy, False);
    return 1;
}

static int matches(Display *dpy, Window w, const char *cls, const char *title)
{
    int ok = 1;
    if (cls) {
        XClassHint hint = { NULL, NULL };
        ok = XGetClassHint(dpy, w, &hint)
             && ((hint.res_class && !strcmp(hint.res_class, cls)) || (hint.res_name && !strcmp(hint.res_name, cls)));
        if (hint.res_name) XFree(hint.res_name);
        if (hint.res_class) XFree(hint.res_class);
    }
    if (ok && title) {
        char *name = NULL;
        ok = XFetchName(dpy, w, &name) && name && !strcmp(name, title);
        if (name) XFree(name);
    }
    return ok;
}

/* Top-level windows in Z order from the top, below `after` when given; 0 when none matches. */
int FindWindowEx(int parent, int after, const char *cls, const char *title)
{
    Display *dpy = display();
    Window root, par, *children, found = 0;
    unsigned int n;
    int i;
    if (!dpy || !XQueryTree(dpy, DefaultRootWindow(dpy), &root, &par, &children, &n)) return 0;
    for (i = (int)n - 1; i >= 0; i--) {
        if (after) {
            if (children[i] == (Window)(unsigned int)after) after = 0;
            continue;
        }
        if (matches(dpy, children[i], cls, title)) { found = children[i]; break; }
    }
    if (children) XFree(children);
    return (int)found;
}

int LoadCursorA(int instance, int name)
{
    Display *dpy = display();
    if (!dpy || name != IDC_HAND) return 0;
    return (int)XCreateFontCursor(dpy, XC_hand2);
}

/* Defines the cursor on the window under the pointer; returns the one set before. */
int SetCursor(int cursor)
{
    static int previous;
    Display *dpy = display();
    Window root, child, w;
    int x, y, wx, wy, old = previous;
    unsigned int mask;
    if (!dpy) return 0;
    w = DefaultRootWindow(dpy);
    while (XQueryPointer(dpy, w, &root, &child, &x, &y, &wx, &wy, &mask) && child) w = child;
    if (w != DefaultRootWindow(dpy)) XDefineCursor(dpy, w, (Cursor)(unsigned int)cursor);
    XFlush(dpy);
    previous = cursor;
    return old;
}
