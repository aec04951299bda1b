/* Stand-in for the Windows user32, dwmapi and shlwapi calls declared in src/frmMain.vb.
   Answers them from the X server's top-level windows; a window handle is the X window id.
   Mono reaches it through the <dllmap> lines in the app's .config. */
#include <X11/Xlib.h>
#include <X11/Xatom.h>
#include <X11/Xutil.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

static Display *dpy;
static int tried;
static XErrorHandler prev;

/* Errors on our connection (a window gone meanwhile) just fail the call; others go on. */
static int onerr(Display *d, XErrorEvent *e) { return d == dpy ? 0 : prev(d, e); }

static Display *D(void)
{
    if (!tried && (tried = 1) && (dpy = XOpenDisplay(NULL)))
        prev = XSetErrorHandler(onerr);
    return dpy;
}

/* Property data (NUL-terminated for format 8), or NULL; free with XFree. */
static void *prop(Window w, const char *name, Atom type, unsigned long *n)
{
    Atom t; int f; unsigned long after; unsigned char *p = NULL;
    if (XGetWindowProperty(dpy, w, XInternAtom(dpy, name, False), 0, 65536, False, type,
                           &t, &f, n, &after, &p) != Success || !p) return NULL;
    if (*n) return p;
    XFree(p);
    return NULL;
}

/* UTF-8 title from _NET_WM_NAME, else WM_NAME; malloc'd or NULL. */
static char *title(Window w)
{
    unsigned long n; XTextProperty tp; char **l, *s = NULL, *p; int c;
    if ((p = prop(w, "_NET_WM_NAME", XInternAtom(dpy, "UTF8_STRING", False), &n))) {
        s = strdup(p);
        XFree(p);
    } else if (XGetWMName(dpy, w, &tp)) {
        if (Xutf8TextPropertyToTextList(dpy, &tp, &l, &c) >= Success && c > 0) {
            s = strdup(l[0]);
            XFreeStringList(l);
        }
        XFree(tp.value);
    }
    return s;
}

/* Top-level windows: the window manager's client list, else the root's children. */
static Window *list(unsigned long *n)
{
    Window r, p, *w = prop(DefaultRootWindow(dpy), "_NET_CLIENT_LIST", XA_WINDOW, n);
    unsigned int k = 0;
    if (w) return w;
    if (!XQueryTree(dpy, DefaultRootWindow(dpy), &r, &p, &w, &k)) w = NULL;
    *n = k;
    return w;
}

int EnumWindows(int (*cb)(int, int), int lParam)
{
    unsigned long n = 0, i = 0;
    Window *w;
    if (!D()) return 0;
    w = list(&n);
    while (i < n && cb((int)w[i], lParam)) i++;
    if (w) XFree(w);
    return i == n;
}

/* The class name is not compared (the callers pass none). */
intptr_t FindWindowA(const char *cls, const char *name)
{
    unsigned long n = 0, i;
    Window *w, found = 0;
    char *t;
    if (!D() || !name) return 0;
    w = list(&n);
    for (i = 0; i < n && !found; i++) {
        if ((t = title(w[i])) && !strcmp(t, name)) found = w[i];
        free(t);
    }
    if (w) XFree(w);
    return found;
}

int GetWindowTextA(int h, char *buf, int max)
{
    char *t;
    int k = 0;
    if (max <= 0) return 0;
    if (D() && (t = title(h))) {
        k = strlen(t) < (size_t)max ? (int)strlen(t) : max - 1;
        memcpy(buf, t, k);
        free(t);
    }
    buf[k] = 0;
    return k;
}

int IsWindowVisible(int h)
{
    XWindowAttributes a;
    return D() && XGetWindowAttributes(dpy, h, &a) && a.map_state == IsViewable;
}

/* Owner = WM_TRANSIENT_FOR (dialogs); top-level windows have no parent otherwise. */
static int owner(int h)
{
    Window o = 0;
    return D() && XGetTransientForHint(dpy, h, &o) ? (int)o : 0;
}

int GetParent(int h) { return owner(h); }

int GetWindow(int h, int cmd) { return cmd == 4 ? owner(h) : 0; } /* GW_OWNER */

/* GWL_EXSTYLE: WS_EX_TOOLWINDOW for windows kept off the taskbar, else WS_EX_APPWINDOW. */
int GetWindowLongA(int h, int index)
{
    unsigned long n, k;
    Atom *a;
    int s = 0x40000;
    if (index != -20 || !D()) return 0;
    if ((a = prop(h, "_NET_WM_STATE", XA_ATOM, &n))) {
        for (k = 0; k < n; k++)
            if (a[k] == XInternAtom(dpy, "_NET_WM_STATE_SKIP_TASKBAR", False)) s = 0x80;
        XFree(a);
    }
    return s;
}

/* DWMWA_EXTENDED_FRAME_BOUNDS (9): left, top, right, bottom in root coordinates,
   widened by the border and the window manager's frame (_NET_FRAME_EXTENTS) when there is one. */
int DwmGetWindowAttribute(intptr_t h, int attr, int *r, int cb)
{
    XWindowAttributes a;
    Window c;
    int x, y;
    unsigned long n;
    long *e;
    if (attr != 9 || cb != 16) return (int)0x80070057; /* E_INVALIDARG */
    if (!D() || !XGetWindowAttributes(dpy, h, &a) ||
        !XTranslateCoordinates(dpy, h, DefaultRootWindow(dpy), 0, 0, &x, &y, &c))
        return (int)0x80004005; /* E_FAIL */
    x -= a.border_width; y -= a.border_width;
    r[0] = x; r[1] = y; r[2] = x + a.width + 2 * a.border_width; r[3] = y + a.height + 2 * a.border_width;
    if ((e = prop(h, "_NET_FRAME_EXTENTS", XA_CARDINAL, &n))) {
        if (n == 4) { r[0] -= e[0]; r[2] += e[1]; r[1] -= e[2]; r[3] += e[3]; }
        XFree(e);
    }
    return 0;
}

/* Natural order: digit runs by numeric value, other characters ASCII case-insensitively.
   Mono 6.8 passes a VB "Declare Unicode" String (VBByRefStr) as UTF-8, not UTF-16, so the
   characters are bytes; byte order of UTF-8 is code point order. */
typedef unsigned char ch;
#define DIG(c) ((c) >= '0' && (c) <= '9')
static int low(int c) { return c >= 'A' && c <= 'Z' ? c + 32 : c; }

int StrCmpLogicalW(const ch *a, const ch *b)
{
    const ch *x, *y;
    int d;
    for (;;) {
        if (DIG(*a) && DIG(*b)) {
            while (*a == '0') a++;
            while (*b == '0') b++;
            for (x = a, y = b, d = 0; DIG(*x) && DIG(*y); x++, y++)
                if (!d) d = *x - *y;
            if (DIG(*x)) return 1;
            if (DIG(*y)) return -1;
            if (d) return d > 0 ? 1 : -1;
            a = x; b = y;
        } else {
            if (low(*a) != low(*b)) return low(*a) < low(*b) ? -1 : 1;
            if (!*a) return 0;
            a++; b++;
        }
    }
}
