/* Stand-in for the three Windows user32 functions that BelneZo declares, built as
 * libuser32.so for Mono on X11, where a window handle is an X window id. It is not Windows'
 * user32. */
#include <X11/Xlib.h>
#include <X11/Xutil.h>

typedef struct {
    int left, top, right, bottom;
} RECT;

#define GWL_HWNDPARENT (-8)

static Display *display(void)
{
    static Display *dpy;
    if (!dpy)
        dpy = XOpenDisplay(NULL);
    return dpy;
}

/* The window's rectangle in root coordinates. */
int GetWindowRect(int hwnd, RECT *rect)
{
    Display *dpy = display();
    XWindowAttributes a;
    Window child;
    int x, y;
    if (!dpy || !XGetWindowAttributes(dpy, hwnd, &a))
        return 0;
    XTranslateCoordinates(dpy, hwnd, a.root, 0, 0, &x, &y, &child);
    rect->left = x;
    rect->top = y;
    rect->right = x + a.width;
    rect->bottom = y + a.height;
    return 1;
}

/* Reparents the window and returns the old parent. */
int SetParent(int child, int parent)
{
    Display *dpy = display();
    Window root, old, *kids;
    unsigned int n;
    if (!dpy || !XQueryTree(dpy, child, &root, &old, &kids, &n))
        return 0;
    if (kids)
        XFree(kids);
    XReparentWindow(dpy, child, parent, 0, 0);
    XFlush(dpy);
    return (int)old;
}

/* The child of the root that holds the window: the one a window manager sees. */
static Window toplevel(Display *dpy, Window w)
{
    Window root, parent, *kids;
    unsigned int n;
    while (XQueryTree(dpy, w, &root, &parent, &kids, &n)) {
        if (kids)
            XFree(kids);
        if (parent == root || parent == 0)
            break;
        w = parent;
    }
    return w;
}

/* GWL_HWNDPARENT makes the given window the owner of the window's top level (transient-for);
 * styles mean nothing on X. */
int SetWindowLongA(int hwnd, int index, int value)
{
    Display *dpy = display();
    Window old = 0, top;
    if (!dpy || index != GWL_HWNDPARENT)
        return 0;
    top = toplevel(dpy, hwnd);
    XGetTransientForHint(dpy, top, &old);
    XSetTransientForHint(dpy, top, value);
    XFlush(dpy);
    return (int)old;
}
