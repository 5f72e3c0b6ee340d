/*
 * Stand-in for the Windows DLLs user32, kernel32, shell32 and dnsapi, answering the declarations of
 * 011_SyteTra (WinAPI.vb; HotKeys in AdditionalClasses.vb; TS_DockedForm) under Mono on Linux.
 * SyteTra.dll.config maps those DLL names to this library (libwinapi.so beside SyteTra.dll).
 *
 * There is no Windows window manager here. SetWindowPos, MoveWindow and GetWindowRect move and
 * measure the X window that Mono's WinForms made for the handle (its frame, the parent of the
 * client window the handle names), through a connection of their own to the X display; Mono
 * takes the new place from the ConfigureNotify the server sends it. Z-order and show flags are
 * not carried out. The other window calls change nothing and return FALSE, the answer Windows
 * gives for a call it did not carry out.
 * RegisterHotKey grabs the key (F1-F24, A-Z, 0-9 with the MOD_ flags) on the root window through a
 * connection of its own, freezing the keyboard; a thread waits for the presses, ends each grab as it
 * reads the press (so the keys released after it reach the focused window, as on Windows) and posts
 * WM_HOTKEY (wParam the id) to the registering window as the ClientMessage that Mono takes for a
 * posted message (_SWF_PostMessageAtom: window, message, wParam, lParam). UnregisterHotKey releases the grab.
 * GetSystemMetrics reads the screen size from the X display.
 * SHAppBarMessage keeps the shell's list of app bars: a docked bar reserves its rectangle at its
 * screen edge, and a bar asking for a position on an edge gets the strip beside the bars already
 * there. GetCurrentThreadId gives the thread ID of the system. DnsQuery_W is not
 * answered (Dns.GetSrvRecords only calls it on Windows), so there is never a record list
 * for DnsRecordListFree to free.
 */
#define _GNU_SOURCE
#include <unistd.h>
#include <sys/syscall.h>
#include <stdlib.h>
#include <pthread.h>
#include <poll.h>
#include <string.h>

/* the few Xlib calls used (linked against libX11.so.6, no headers needed) */
typedef struct _XDisplay Display;
extern Display *XOpenDisplay(const char *name);
extern int XDefaultScreen(Display *dpy);
extern int XDisplayWidth(Display *dpy, int screen);
extern int XDisplayHeight(Display *dpy, int screen);
typedef unsigned long Window;
typedef int (*XErrorHandler)(Display *dpy, void *event);
extern XErrorHandler XSetErrorHandler(XErrorHandler handler);
extern int XQueryTree(Display *dpy, Window w, Window *root, Window *parent, Window **children, unsigned int *n);
extern int XFree(void *data);
extern int XGetGeometry(Display *dpy, Window w, Window *root, int *x, int *y, unsigned int *width,
                        unsigned int *height, unsigned int *border, unsigned int *depth);
extern int XTranslateCoordinates(Display *dpy, Window src, Window dest, int x, int y, int *dx, int *dy, Window *child);
extern int XMoveWindow(Display *dpy, Window w, int x, int y);
extern int XResizeWindow(Display *dpy, Window w, unsigned int width, unsigned int height);
extern int XSync(Display *dpy, int discard);
extern Window XDefaultRootWindow(Display *dpy);
extern unsigned char XKeysymToKeycode(Display *dpy, unsigned long keysym);
extern int XGrabKey(Display *dpy, int keycode, unsigned int modifiers, Window w, int owner_events, int pointer_mode, int keyboard_mode);
extern int XUngrabKey(Display *dpy, int keycode, unsigned int modifiers, Window w);
extern int XUngrabKeyboard(Display *dpy, unsigned long time);
extern unsigned long XInternAtom(Display *dpy, const char *name, int only_if_exists);
extern int XConnectionNumber(Display *dpy);
extern int XPending(Display *dpy);
extern int XFlush(Display *dpy);
typedef struct { int type; unsigned long serial; int send_event; Display *display; Window window, root, subwindow;
                 unsigned long time; int x, y, x_root, y_root; unsigned int state, keycode; int same_screen; } XKeyEvent;
typedef struct { int type; unsigned long serial; int send_event; Display *display; Window window;
                 unsigned long message_type; int format; long l[5]; } XClientMessageEvent;
typedef union { int type; XKeyEvent key; XClientMessageEvent client; long pad[24]; } XEvent;
extern int XNextEvent(Display *dpy, XEvent *e);
extern int XSendEvent(Display *dpy, Window w, int propagate, long mask, XEvent *e);

static Display *display(void)
{
    static Display *dpy;
    if (!dpy) dpy = XOpenDisplay(getenv("DISPLAY"));
    return dpy;
}

/* An unknown window must not end the process (Xlib's default), so errors are counted while a call runs. */
static int x_failed;
static XErrorHandler x_previous;
static int x_ignore(Display *dpy, void *event) { (void)dpy; (void)event; x_failed = 1; return 0; }
static Display *x_begin(void)
{
    Display *dpy = display();
    if (dpy) { x_failed = 0; x_previous = XSetErrorHandler(x_ignore); }
    return dpy;
}
static int x_end(Display *dpy)
{
    XSync(dpy, 0);
    XSetErrorHandler(x_previous);
    return !x_failed;
}

/* The frame of a handle: Mono's handle is the client window; its parent is the window that is moved.
 * Without a window manager Mono gives a form's frame the size of its client area and the client
 * window the size of the whole form, so for a top-level window (frame on the root) the sizes
 * differ by dw, dh: the form's bounds are the frame's place with the client window's size. */
static Window frame(Display *dpy, Window w, int *dw, int *dh)
{
    Window root = 0, parent = 0, grand = 0, *children = 0, r;
    unsigned int n, fw = 0, fh = 0, hw = 0, hh = 0, b, d;
    int x, y;
    *dw = *dh = 0;
    if (!XQueryTree(dpy, w, &root, &parent, &children, &n)) return w;
    if (children) XFree(children);
    if (!parent || parent == root) return w;
    children = 0;
    if (XQueryTree(dpy, parent, &root, &grand, &children, &n) && grand == root) {
        XGetGeometry(dpy, parent, &r, &x, &y, &fw, &fh, &b, &d);
        XGetGeometry(dpy, w, &r, &x, &y, &hw, &hh, &b, &d);
        *dw = (int)hw - (int)fw; *dh = (int)hh - (int)fh;
    }
    if (children) XFree(children);
    return parent;
}

static int place(int hWnd, int move, int X, int Y, int size, int cx, int cy)
{
    Display *dpy = x_begin();
    if (!dpy) return 0;
    int dw, dh;
    Window f = frame(dpy, (Window)(unsigned int)hWnd, &dw, &dh);
    if (move) XMoveWindow(dpy, f, X, Y);
    if (size && cx - dw > 0 && cy - dh > 0) XResizeWindow(dpy, f, cx - dw, cy - dh);
    return x_end(dpy);
}

/* user32 */
int SetForegroundWindow(void *hWnd) { (void)hWnd; return 0; }
int ShowWindow(void *hWnd, int nCmdShow) { (void)hWnd; (void)nCmdShow; return 0; }
int SetWindowPos(int hWnd, int hWndInsertAfter, int X, int Y, int cx, int cy, int uFlags)
{
    (void)hWndInsertAfter;
    return place(hWnd, !(uFlags & 2 /* SWP_NOMOVE */), X, Y, !(uFlags & 1 /* SWP_NOSIZE */), cx, cy);
}
int MoveWindow(int hWnd, int X, int Y, int nWidth, int nHeight, int bRepaint)
{
    (void)bRepaint;
    return place(hWnd, 1, X, Y, 1, nWidth, nHeight);
}
typedef struct { int left, top, right, bottom; } RECT;
int GetWindowRect(int hWnd, RECT *rc)
{
    Display *dpy = x_begin();
    if (!dpy) return 0;
    int dw, dh, x = 0, y = 0;
    Window f = frame(dpy, (Window)(unsigned int)hWnd, &dw, &dh), root = 0, child;
    unsigned int w = 0, h = 0, border, depth;
    XGetGeometry(dpy, f, &root, &x, &y, &w, &h, &border, &depth);
    if (root) XTranslateCoordinates(dpy, f, root, 0, 0, &x, &y, &child);
    rc->left = x; rc->top = y; rc->right = x + (int)w + dw; rc->bottom = y + (int)h + dh;
    return x_end(dpy);
}

/* Hotkeys: their own connection (hk), used under hk_mx by the registering thread and the waiting one. */
#define MAX_KEYS 32
static Display *hk;
static pthread_mutex_t hk_mx = PTHREAD_MUTEX_INITIALIZER;
static struct { int hWnd, id, code; unsigned int mods, lparam; } keys[MAX_KEYS];
static int nkeys;
static const unsigned int lock_masks[] = { 0, 2 /* LockMask */, 16 /* Mod2Mask: NumLock */, 18 };

static void *hk_wait(void *arg)
{
    (void)arg;
    struct pollfd p = { XConnectionNumber(hk), POLLIN, 0 };
    for (;;) {
        pthread_mutex_lock(&hk_mx);
        while (XPending(hk)) {
            XEvent e, m;
            XNextEvent(hk, &e);
            if (e.type != 2 /* KeyPress */) continue;
            XUngrabKeyboard(hk, e.key.time); /* the key events after the press go to the focused window again */
            for (int i = 0; i < nkeys; i++)
                if ((int)e.key.keycode == keys[i].code && (e.key.state & ~18u) == keys[i].mods) {
                    memset(&m, 0, sizeof m);
                    m.client.type = 33; /* ClientMessage */
                    m.client.window = (Window)(unsigned int)keys[i].hWnd;
                    m.client.message_type = XInternAtom(hk, "_SWF_PostMessageAtom", 0);
                    m.client.format = 32;
                    m.client.l[0] = keys[i].hWnd; m.client.l[1] = 0x312 /* WM_HOTKEY */;
                    m.client.l[2] = keys[i].id; m.client.l[3] = keys[i].lparam;
                    XSendEvent(hk, m.client.window, 0, 0, &m);
                }
            XFlush(hk);
        }
        pthread_mutex_unlock(&hk_mx);
        poll(&p, 1, 100);
    }
    return NULL;
}

/* (un)grabs key i under the lock variants; returns FALSE when the server refuses (another client holds it) */
static int hk_grab(int i, int grab)
{
    Window root = XDefaultRootWindow(hk);
    x_failed = 0; x_previous = XSetErrorHandler(x_ignore);
    for (int k = 0; k < 4; k++)
        if (grab) XGrabKey(hk, keys[i].code, keys[i].mods | lock_masks[k], root, 0, 1 /* GrabModeAsync */, 0 /* GrabModeSync */);
        else XUngrabKey(hk, keys[i].code, keys[i].mods | lock_masks[k], root);
    return x_end(hk);
}

int RegisterHotKey(int hWnd, int id, int fsModifiers, int vk)
{
    unsigned long sym = vk >= 0x70 && vk <= 0x87 ? 0xFFBE + (vk - 0x70) /* F1-F24 */
                      : vk >= 'A' && vk <= 'Z' ? (unsigned long)(vk + 32) : vk >= '0' && vk <= '9' ? (unsigned long)vk : 0;
    int ok = 0;
    pthread_mutex_lock(&hk_mx);
    if (!hk && (hk = XOpenDisplay(getenv("DISPLAY")))) {
        pthread_t t;
        pthread_create(&t, NULL, hk_wait, NULL);
        pthread_detach(t);
    }
    if (hk && sym && nkeys < MAX_KEYS) {
        int i = nkeys, taken = 0;
        keys[i].hWnd = hWnd; keys[i].id = id; keys[i].code = XKeysymToKeycode(hk, sym);
        keys[i].mods = (fsModifiers & 1 ? 8 /* Mod1: Alt */ : 0) | (fsModifiers & 2 ? 4 /* Control */ : 0)
                     | (fsModifiers & 4 ? 1 /* Shift */ : 0) | (fsModifiers & 8 ? 64 /* Mod4: Win */ : 0);
        keys[i].lparam = (unsigned int)(fsModifiers & 0xFFFF) | (unsigned int)vk << 16;
        for (int k = 0; k < nkeys; k++)
            taken |= (keys[k].hWnd == hWnd && keys[k].id == id) || (keys[k].code == keys[i].code && keys[k].mods == keys[i].mods);
        if (!taken && keys[i].code && hk_grab(i, 1)) { nkeys++; ok = 1; }
    }
    pthread_mutex_unlock(&hk_mx);
    return ok;
}
int UnregisterHotKey(int hWnd, int id)
{
    int ok = 0;
    pthread_mutex_lock(&hk_mx);
    for (int i = 0; i < nkeys; i++)
        if (keys[i].hWnd == hWnd && keys[i].id == id) {
            hk_grab(i, 0);
            keys[i--] = keys[--nkeys];
            ok = 1;
        }
    pthread_mutex_unlock(&hk_mx);
    return ok;
}

int GetSystemMetrics(int nIndex)
{
    Display *dpy = display();
    switch (nIndex) {
    case 0: case 1: /* SM_CXSCREEN, SM_CYSCREEN */
        if (!dpy) return 0;
        return nIndex == 0 ? XDisplayWidth(dpy, XDefaultScreen(dpy)) : XDisplayHeight(dpy, XDefaultScreen(dpy));
    case 2: case 3: return 17;  /* SM_CXVSCROLL, SM_CYHSCROLL */
    case 5: case 6: return 1;   /* SM_CXBORDER, SM_CYBORDER */
    case 36: case 37: return 4; /* SM_CXDOUBLECLK, SM_CYDOUBLECLK */
    default: return 0;          /* SM_SWAPBUTTON and the rest */
    }
}

/* shell32: the app bar list. APPBARDATA as TS_DockedForm declares it: five Integers and a RECT */
typedef struct { int cbSize, hWnd, uCallbackMessage, uEdge; RECT rc; int lParam; } APPBARDATA;
enum { ABM_NEW, ABM_REMOVE, ABM_QUERYPOS, ABM_SETPOS, ABM_GETSTATE, ABM_GETTASKBARPOS, ABM_ACTIVATE,
       ABM_GETAUTOHIDEBAR, ABM_SETAUTOHIDEBAR, ABM_WINDOWPOSCHANGED };
#define MAX_BARS 32
static struct { int hWnd, edge; RECT rc; } bars[MAX_BARS];
static int nbars, autohide[4];

static int find_bar(int hWnd)
{
    for (int i = 0; i < nbars; i++) if (bars[i].hWnd == hWnd) return i;
    return -1;
}

/* Shrinks rc so that it leaves out the strips the other docked bars reserve. */
static void query_pos(APPBARDATA *d)
{
    RECT *rc = &d->rc;
    for (int i = 0; i < nbars; i++) {
        RECT r = bars[i].rc;
        if (bars[i].hWnd == d->hWnd || bars[i].edge > 3) continue;
        if (r.left >= rc->right || r.right <= rc->left || r.top >= rc->bottom || r.bottom <= rc->top) continue;
        switch (bars[i].edge) {
        case 0: if (r.right > rc->left) rc->left = r.right; break;
        case 1: if (r.bottom > rc->top) rc->top = r.bottom; break;
        case 2: if (r.left < rc->right) rc->right = r.left; break;
        case 3: if (r.top < rc->bottom) rc->bottom = r.top; break;
        }
    }
}

int SHAppBarMessage(int dwMessage, APPBARDATA *d)
{
    int i = find_bar(d->hWnd), e = d->uEdge;
    switch (dwMessage) {
    case ABM_NEW:
        if (i >= 0 || nbars == MAX_BARS) return 0;
        bars[nbars].hWnd = d->hWnd; bars[nbars].edge = 5;
        bars[nbars].rc = (RECT){0, 0, 0, 0};
        nbars++;
        return 1;
    case ABM_REMOVE:
        for (int k = 0; k < 4; k++) if (autohide[k] == d->hWnd) autohide[k] = 0;
        if (i < 0) return 0;
        bars[i] = bars[--nbars];
        return 1;
    case ABM_QUERYPOS:
        if (i < 0) return 0;
        query_pos(d);
        return 1;
    case ABM_SETPOS:
        if (i < 0) return 0;
        query_pos(d);
        bars[i].edge = e; bars[i].rc = d->rc;
        return 1;
    case ABM_GETAUTOHIDEBAR:
        return e >= 0 && e < 4 ? autohide[e] : 0;
    case ABM_SETAUTOHIDEBAR:
        if (e < 0 || e > 3) return 0;
        if (d->lParam) {
            if (autohide[e] && autohide[e] != d->hWnd) return 0;
            autohide[e] = d->hWnd;
        } else if (autohide[e] == d->hWnd) autohide[e] = 0;
        return 1;
    case ABM_ACTIVATE: case ABM_WINDOWPOSCHANGED:
        return 1;
    default: /* ABM_GETSTATE: no taskbar state; ABM_GETTASKBARPOS: no taskbar */
        return 0;
    }
}

/* kernel32 */
int GetCurrentThreadId(void) { return (int)syscall(SYS_gettid); }

/* dnsapi */
void DnsRecordListFree(void *pRecordList, int FreeType) { (void)pRecordList; (void)FreeType; }
