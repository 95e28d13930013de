/* Stand-in for user32.dll on Linux: the window functions the add-in declares, on the X11 windows
   that Mono's WinForms hands out as handles. ClipCursor only records the rectangle, which
   GetClipCursor reads back: the cursor is not confined. */
#include <X11/Xlib.h>

typedef struct { int left, top, right, bottom; } RECT;
static Display *dpy;
static RECT clip;

static int ignore(Display *x, XErrorEvent *e) { (void)x, (void)e; return 0; }
static Display *display(void) { return dpy ? dpy : (dpy = XOpenDisplay(NULL)); }

unsigned long GetDesktopWindow(void) { return display() ? DefaultRootWindow(dpy) : 0; }

int GetWindowRect(unsigned long hwnd, RECT *r)
{
    XWindowAttributes a;
    Window child;
    int ok;
    if (!display() || !r) return 0;
    XErrorHandler old = XSetErrorHandler(ignore); /* a stale handle must not end the process */
    ok = XGetWindowAttributes(dpy, hwnd, &a) && XTranslateCoordinates(dpy, hwnd, a.root, 0, 0, &r->left, &r->top, &child);
    XSetErrorHandler(old);
    if (ok) r->right = r->left + a.width, r->bottom = r->top + a.height;
    return ok;
}

int ClipCursor(const RECT *r)
{
    clip = r ? *r : (RECT){ 0, 0, 0, 0 };
    return 1;
}

int GetClipCursor(RECT *r)
{
    if (!r) return 0;
    *r = clip;
    return 1;
}
