/* Stand-in for Windows' user32.dll: only the entry points the suite declares, under the names it
   declares them, for Mono on Linux. There is no remote control device here, so raw input
   registration succeeds and no raw input ever arrives. The window functions act on this machine's
   X11 desktop through Xlib: a window handle is the X window id of a top-level client window (the
   one holding the title), and minimising, maximising and restoring are asked of the window
   manager with the ICCCM and EWMH requests, as Windows' own desktop does them. */
#include "win32.h"
#include <X11/Xlib.h>
#include <X11/Xatom.h>
#include <X11/Xutil.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <time.h>

BOOL RegisterRawInputDevices(const void *devices, UINT count, UINT size)
{
    (void)devices; (void)count; (void)size;
    return 1;
}

/* No WM_INPUT is ever sent here, so there is never any data: the size asked for is 0. */
UINT GetRawInputData(HWND rawInput, UINT command, LPVOID data, UINT *size, UINT headerSize)
{
    (void)rawInput; (void)command; (void)data; (void)headerSize;
    if (size) *size = 0;
    return 0;
}

BOOL HideCaret(HWND hwnd) { (void)hwnd; return 1; }
BOOL ShowCaret(HWND hwnd) { (void)hwnd; return 1; }

/* ---- Windows on the X11 desktop ---- */

#define WM_CLOSE 0x10
#define SW_SHOWNORMAL 1
#define SW_SHOWMINIMIZED 2
#define SW_SHOWMAXIMIZED 3
#define SW_MINIMIZE 6
#define SW_SHOWMINNOACTIVE 7
#define WPF_RESTORETOMAXIMIZED 2

typedef struct { INT x, y; } POINT;
typedef struct { INT left, top, right, bottom; } RECT;
typedef struct {
    UINT length, flags, showCmd;
    POINT ptMinPosition, ptMaxPosition;
    RECT rcNormalPosition;
} WINDOWPLACEMENT;
typedef BOOL (*WNDENUMPROC)(HWND, intptr_t);

static Display *dpy;
static int xError;
static int (*previousHandler)(Display *, XErrorEvent *);

static int NoteError(Display *d, XErrorEvent *e) { (void)d; (void)e; xError = 1; return 0; }

/* The one connection, opened on first use; X errors (a window gone meanwhile) are noted, not fatal.
   The handler is only ours between Begin and End, so Mono's own stays in place for its windows. */
static Display *Begin(void)
{
    if (!dpy) dpy = XOpenDisplay(NULL);
    if (dpy) { XSync(dpy, False); previousHandler = XSetErrorHandler(NoteError); xError = 0; }
    return dpy;
}

static int End(void)
{
    XSync(dpy, False);
    XSetErrorHandler(previousHandler);
    return !xError;
}

static Atom A(const char *name) { return XInternAtom(dpy, name, False); }

/* A property of a window as an array of 32-bit items (or bytes for 8-bit ones); NULL if absent. */
static unsigned char *Property(Window w, const char *name, Atom type, unsigned long *count)
{
    Atom actual; int format; unsigned long n = 0, after; unsigned char *data = NULL;
    if (XGetWindowProperty(dpy, w, A(name), 0, 1 << 20, False, type, &actual, &format, &n, &after, &data) != Success
        || actual == None) {
        if (data) XFree(data);
        data = NULL; n = 0;
    }
    if (count) *count = n;
    return data;
}

static int HasAtom(Window w, const char *property, const char *atom)
{
    unsigned long n; int found = 0;
    Atom *atoms = (Atom *)Property(w, property, XA_ATOM, &n);
    for (unsigned long i = 0; i < n; i++) if (atoms[i] == A(atom)) found = 1;
    if (atoms) XFree(atoms);
    return found;
}

/* ICCCM WM_STATE: 1 normal, 3 iconic, 0 withdrawn; -1 when the window has none. */
static long WmState(Window w)
{
    unsigned long n; long state = -1;
    long *data = (long *)Property(w, "WM_STATE", A("WM_STATE"), &n);
    if (data && n > 0) state = data[0];
    if (data) XFree(data);
    return state;
}

static int WindowManagerRunning(void)
{
    unsigned long n, m; int running = 0, previousError = xError;
    Window *check = (Window *)Property(DefaultRootWindow(dpy), "_NET_SUPPORTING_WM_CHECK", XA_WINDOW, &n);
    /* The check window names itself while its window manager runs; the root's property outlives a
       window manager that was killed, naming a window that is gone */
    if (check && n > 0) {
        Window *self = (Window *)Property(check[0], "_NET_SUPPORTING_WM_CHECK", XA_WINDOW, &m);
        running = self && m > 0 && self[0] == check[0];
        if (self) XFree(self);
    }
    if (check) XFree(check);
    xError = previousError;
    return running;
}

/* The client window inside a top-level one: the one with WM_STATE (the window manager's frame
   holds it), or the top-level itself when no window manager has framed it. */
static Window FindClient(Window w, int depth)
{
    Window root, parent, *children = NULL, found = None;
    unsigned int n = 0;
    if (WmState(w) >= 0) return w;
    if (depth < 3 && XQueryTree(dpy, w, &root, &parent, &children, &n)) {
        for (unsigned int i = n; i-- > 0 && !found;) found = FindClient(children[i], depth + 1);
        if (children) XFree(children);
    }
    return found;
}

/* The top-level windows, topmost first (Windows' Z order), each as its client window. Under a
   window manager these are its clients; its own windows and unmanaged popups are left out. */
static Window *TopLevels(unsigned int *count)
{
    Window root, parent, *children = NULL, *list;
    unsigned int n = 0, k = 0;
    int managed = WindowManagerRunning();
    XQueryTree(dpy, DefaultRootWindow(dpy), &root, &parent, &children, &n);
    list = malloc((n + 1) * sizeof(Window));
    for (unsigned int i = n; i-- > 0;) {
        Window client = FindClient(children[i], 0);
        if (client || !managed) list[k++] = client ? client : children[i];
    }
    if (children) XFree(children);
    *count = k;
    return list;
}

/* The title in UTF-8 (Mono's "ANSI" here): _NET_WM_NAME when it holds UTF-8 text, else WM_NAME (a
   _NET_WM_NAME of another type, as xdotool writes it, gives no text). Freed by the caller. */
static char *Title(Window w)
{
    unsigned long n; char *title = NULL;
    unsigned char *name = Property(w, "_NET_WM_NAME", A("UTF8_STRING"), &n);
    if (name && n > 0) { title = strndup((char *)name, n); XFree(name); return title; }
    if (name) XFree(name);
    XTextProperty text; char **list = NULL; int listCount = 0;
    if (XGetWMName(dpy, w, &text)) {
        if (Xutf8TextPropertyToTextList(dpy, &text, &list, &listCount) >= Success && listCount > 0 && list)
            title = strdup(list[0]);
        if (list) XFreeStringList(list);
        XFree(text.value);
    }
    return title ? title : strdup("");
}

/* An EWMH request about a window, sent to the window manager on the root window. */
static void AskWindowManager(Window w, const char *message, long d0, long d1, long d2)
{
    XEvent e;
    memset(&e, 0, sizeof e);
    e.xclient.type = ClientMessage;
    e.xclient.window = w;
    e.xclient.message_type = A(message);
    e.xclient.format = 32;
    e.xclient.data.l[0] = d0; e.xclient.data.l[1] = d1; e.xclient.data.l[2] = d2;
    XSendEvent(dpy, DefaultRootWindow(dpy), False, SubstructureRedirectMask | SubstructureNotifyMask, &e);
}

static int Minimised(Window w) { return WmState(w) == IconicState || HasAtom(w, "_NET_WM_STATE", "_NET_WM_STATE_HIDDEN"); }
static int Maximised(Window w)
{
    return HasAtom(w, "_NET_WM_STATE", "_NET_WM_STATE_MAXIMIZED_VERT") && HasAtom(w, "_NET_WM_STATE", "_NET_WM_STATE_MAXIMIZED_HORZ");
}
static int ShowState(Window w) { return Minimised(w) ? SW_SHOWMINIMIZED : Maximised(w) ? SW_SHOWMAXIMIZED : SW_SHOWNORMAL; }

BOOL EnumWindows(WNDENUMPROC callback, intptr_t lParam)
{
    unsigned int n; Window *list;
    if (!Begin()) return 0;
    list = TopLevels(&n);
    End();
    for (unsigned int i = 0; i < n; i++) if (!callback((HWND)list[i], lParam)) break;
    free(list);
    return 1;
}

/* Shown, as Windows means it: a minimised window is still visible; a withdrawn or unmapped one is not. */
BOOL IsWindowVisible(HWND hwnd)
{
    XWindowAttributes a; long state; int visible = 0;
    if (!Begin()) return 0;
    state = WmState((Window)hwnd);
    if (state == NormalState || state == IconicState) visible = 1;
    else if (state < 0 && XGetWindowAttributes(dpy, (Window)hwnd, &a)) visible = a.map_state != IsUnmapped;
    return End() && visible;
}

INT GetWindowTextLengthA(HWND hwnd)
{
    char *title; INT length;
    if (!Begin()) return 0;
    title = Title((Window)hwnd);
    length = End() ? (INT)strlen(title) : 0;
    free(title);
    return length;
}

/* Copies at most cch - 1 bytes (never half a UTF-8 character) and a terminating null. */
INT GetWindowTextA(HWND hwnd, char *text, INT cch)
{
    char *title; size_t length;
    if (cch <= 0 || !text || !Begin()) return 0;
    title = Title((Window)hwnd);
    if (!End()) title[0] = 0;
    length = strlen(title);
    if (length > (size_t)cch - 1) {
        length = (size_t)cch - 1;
        while (length > 0 && ((unsigned char)title[length] & 0xC0) == 0x80) length--;
    }
    memcpy(text, title, length);
    text[length] = 0;
    free(title);
    return (INT)length;
}

/* The first top-level window, topmost first, whose title and class (WM_CLASS name or class)
   match, ignoring case; a NULL argument matches any. */
HWND FindWindowA(const char *className, const char *windowName)
{
    unsigned int n; Window *list, found = None;
    if (!Begin()) return NULL;
    list = TopLevels(&n);
    for (unsigned int i = 0; i < n && !found; i++) {
        int match = 1;
        if (windowName) { char *title = Title(list[i]); match = strcasecmp(title, windowName) == 0; free(title); }
        if (match && className) {
            XClassHint hint = { NULL, NULL };
            match = XGetClassHint(dpy, list[i], &hint)
                && ((hint.res_name && !strcasecmp(hint.res_name, className)) || (hint.res_class && !strcasecmp(hint.res_class, className)));
            if (hint.res_name) XFree(hint.res_name);
            if (hint.res_class) XFree(hint.res_class);
        }
        if (match) found = list[i];
    }
    free(list);
    End();
    return (HWND)found;
}

/* Fails (0) when the window is gone. The normal position is where the window is now on the screen. */
BOOL GetWindowPlacement(HWND hwnd, WINDOWPLACEMENT *placement)
{
    Window w = (Window)hwnd, child; XWindowAttributes a; int x = 0, y = 0;
    if (!Begin()) return 0;
    if (!XGetWindowAttributes(dpy, w, &a)) { End(); return 0; }
    XTranslateCoordinates(dpy, w, DefaultRootWindow(dpy), 0, 0, &x, &y, &child);
    placement->showCmd = ShowState(w);
    placement->flags = placement->showCmd == SW_SHOWMINIMIZED && Maximised(w) ? WPF_RESTORETOMAXIMIZED : 0;
    placement->ptMinPosition.x = placement->ptMinPosition.y = -1;
    placement->ptMaxPosition.x = placement->ptMaxPosition.y = -1;
    placement->rcNormalPosition.left = x;
    placement->rcNormalPosition.top = y;
    placement->rcNormalPosition.right = x + a.width;
    placement->rcNormalPosition.bottom = y + a.height;
    return End();
}

/* Asks the window manager for the state showCmd names, then waits (up to a second) until it has
   taken it, so that the call is done when it returns, as on Windows. */
BOOL SetWindowPlacement(HWND hwnd, const WINDOWPLACEMENT *placement)
{
    Window w = (Window)hwnd; XWindowAttributes a; int wanted;
    struct timespec pause = { 0, 10000000 };
    if (!Begin()) return 0;
    if (!XGetWindowAttributes(dpy, w, &a)) { End(); return 0; }
    switch (placement->showCmd) {
    case SW_SHOWMINIMIZED: case SW_MINIMIZE: case SW_SHOWMINNOACTIVE:
        wanted = SW_SHOWMINIMIZED;
        XIconifyWindow(dpy, w, DefaultScreen(dpy));
        break;
    case SW_SHOWMAXIMIZED:
        wanted = SW_SHOWMAXIMIZED;
        if (Minimised(w)) XMapWindow(dpy, w);
        AskWindowManager(w, "_NET_WM_STATE", 1, A("_NET_WM_STATE_MAXIMIZED_VERT"), A("_NET_WM_STATE_MAXIMIZED_HORZ"));
        break;
    default:
        wanted = SW_SHOWNORMAL;
        if (Minimised(w)) XMapWindow(dpy, w);
        AskWindowManager(w, "_NET_WM_STATE", 0, A("_NET_WM_STATE_MAXIMIZED_VERT"), A("_NET_WM_STATE_MAXIMIZED_HORZ"));
        break;
    }
    XFlush(dpy);
    for (int i = 0; i < 100 && WindowManagerRunning() && ShowState(w) != wanted; i++) {
        nanosleep(&pause, NULL);
        XSync(dpy, False);
    }
    return End();
}

/* Only WM_CLOSE is posted by the suite: the X11 delete-window request, or, for a window that does
   not take it, the end of its client, as a window manager's close button does. */
BOOL PostMessageA(HWND hwnd, UINT msg, intptr_t wParam, intptr_t lParam)
{
    Window w = (Window)hwnd;
    (void)wParam; (void)lParam;
    if (msg != WM_CLOSE || !Begin()) return 0;
    if (HasAtom(w, "WM_PROTOCOLS", "WM_DELETE_WINDOW")) {
        XEvent e;
        memset(&e, 0, sizeof e);
        e.xclient.type = ClientMessage;
        e.xclient.window = w;
        e.xclient.message_type = A("WM_PROTOCOLS");
        e.xclient.format = 32;
        e.xclient.data.l[0] = A("WM_DELETE_WINDOW");
        e.xclient.data.l[1] = CurrentTime;
        XSendEvent(dpy, w, False, NoEventMask, &e);
    } else {
        XKillClient(dpy, w);
    }
    return End();
}

/* Not a user32 entry point: the AppActivate stand-in's helper. Brings to the front the shown
   top-level window titled title (ignoring case), else the first whose title begins with it, as
   the VB runtime's AppActivate does; returns 0 when there is none. */
BOOL StandInAppActivate(const char *title)
{
    unsigned int n; Window *list, found = None;
    size_t length = strlen(title);
    if (!Begin()) return 0;
    list = TopLevels(&n);
    End();
    for (int pass = 0; pass < 2 && !found; pass++)
        for (unsigned int i = 0; i < n && !found; i++) {
            char *name;
            if (!IsWindowVisible((HWND)list[i])) continue;
            Begin(); name = Title(list[i]); End();
            if (pass == 0 ? !strcasecmp(name, title) : !strncasecmp(name, title, length)) found = list[i];
            free(name);
        }
    free(list);
    if (!found) return 0;
    Begin();
    if (WindowManagerRunning()) {
        AskWindowManager(found, "_NET_ACTIVE_WINDOW", 2, CurrentTime, 0);
    } else {
        XMapRaised(dpy, found);
        XSetInputFocus(dpy, found, RevertToParent, CurrentTime);
    }
    End();
    return 1;
}

/* mouse_event, for the browser's remote mouse (008): the button flags it is given are pressed
   and released through XTest where the pointer is (LEFTDOWN 2, LEFTUP 4, RIGHTDOWN 8, RIGHTUP 16;
   moves, the wheel and the other buttons are not called for). */
#include <X11/extensions/XTest.h>

void mouse_event(UINT flags, UINT dx, UINT dy, UINT data, LPVOID extraInfo)
{
    static const UINT masks[4] = { 0x0002, 0x0004, 0x0008, 0x0010 };
    static const unsigned int buttons[4] = { 1, 1, 3, 3 };
    Display *display = XOpenDisplay(NULL);
    int i;
    (void)dx; (void)dy; (void)data; (void)extraInfo;
    if (!display) return;
    for (i = 0; i < 4; i++)
        if (flags & masks[i]) XTestFakeButtonEvent(display, buttons[i], (i % 2) == 0, CurrentTime);
    XSync(display, False);
    XCloseDisplay(display);
}
