/*
 * Stand-in for user32.dll under Mono on Linux: the entry points the widgets call
 * (GetSystemMenu, GetMenuItemCount, EnableMenuItem, RemoveMenu, DrawMenuBar, SendMessage,
 * WinHelp, HideCaret, GetComboBoxInfo, ShowScrollBar), and those of WBitmap's window capture
 * (SetWindowsHookEx, CallNextHookEx, UnhookWindowsHookEx, WindowFromPoint, GetWindowRect,
 * GetWindowDC, ReleaseDC, InvalidateRect, UpdateWindow, RedrawWindow).
 *
 * Mono's windows are X11 windows drawn by managed code, so there is no native system menu,
 * caret or scroll bar to act on. This file keeps, per window handle, the state those calls set
 * and report: a system menu (the Windows default items), the caret hide count and which scroll
 * bars are shown. A window's device context is a libgdiplus bitmap of its pixels from the X
 * server (GetWindowDC), which the gdi32 stand-in's BitBlt copies from.
 */
#include <pthread.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

enum {
    MF_BYCOMMAND = 0x0000, MF_BYPOSITION = 0x0400, MF_GRAYED = 0x0001, MF_DISABLED = 0x0002,
    MF_SEPARATOR = 0x0800,
    SC_SIZE = 0xF000, SC_MOVE = 0xF010, SC_MINIMIZE = 0xF020, SC_MAXIMIZE = 0xF030,
    SC_CLOSE = 0xF060, SC_RESTORE = 0xF120,
    SB_HORZ = 0, SB_VERT = 1, SB_CTL = 2, SB_BOTH = 3,
    MAX_MENU_ITEMS = 32
};

typedef struct { unsigned id, flags; } MenuItem;
typedef struct { int count; MenuItem items[MAX_MENU_ITEMS]; } Menu;

typedef struct Window {
    void *hwnd;
    Menu *systemMenu;           /* created by the first GetSystemMenu(hwnd, FALSE) */
    int caretHidden;            /* HideCaret calls (hiding is cumulative) */
    int scrollShown[3];         /* SB_HORZ, SB_VERT, SB_CTL */
    struct Window *next;
} Window;

static Window *windows;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

/* The window's record, created on first use; NULL only for a NULL handle or out of memory. */
static Window *window(void *hwnd)
{
    Window *w;
    if (!hwnd) return NULL;
    for (w = windows; w; w = w->next)
        if (w->hwnd == hwnd) return w;
    w = calloc(1, sizeof *w);
    if (!w) return NULL;
    w->hwnd = hwnd;
    w->next = windows;
    windows = w;
    return w;
}

/* A menu handle is valid when some window's system menu is that menu. */
static Menu *menu(void *hMenu)
{
    for (Window *w = windows; w; w = w->next)
        if (hMenu && (void *)w->systemMenu == hMenu) return w->systemMenu;
    return NULL;
}

static void default_system_menu(Menu *m)
{
    static const MenuItem items[] = {
        { SC_RESTORE, 0 }, { SC_MOVE, 0 }, { SC_SIZE, 0 }, { SC_MINIMIZE, 0 },
        { SC_MAXIMIZE, 0 }, { 0, MF_SEPARATOR }, { SC_CLOSE, 0 }
    };
    m->count = (int)(sizeof items / sizeof items[0]);
    memcpy(m->items, items, sizeof items);
}

/* Index of an item by command id or by position, -1 when there is none. */
static int item_index(Menu *m, unsigned item, unsigned flags)
{
    if (flags & MF_BYPOSITION) return item < (unsigned)m->count ? (int)item : -1;
    for (int i = 0; i < m->count; i++)
        if (!(m->items[i].flags & MF_SEPARATOR) && m->items[i].id == item) return i;
    return -1;
}

/* bRevert TRUE puts the default menu back and returns NULL, as Windows does. */
void *GetSystemMenu(void *hWnd, int bRevert)
{
    void *result = NULL;
    pthread_mutex_lock(&lock);
    Window *w = window(hWnd);
    if (w) {
        if (!w->systemMenu && (w->systemMenu = malloc(sizeof(Menu))))
            default_system_menu(w->systemMenu);
        if (bRevert) { if (w->systemMenu) default_system_menu(w->systemMenu); }
        else result = w->systemMenu;
    }
    pthread_mutex_unlock(&lock);
    return result;
}

int GetMenuItemCount(void *hMenu)
{
    pthread_mutex_lock(&lock);
    Menu *m = menu(hMenu);
    int count = m ? m->count : -1;
    pthread_mutex_unlock(&lock);
    return count;
}

/* Returns the item's previous MF_GRAYED/MF_DISABLED state, or -1 when the item does not exist. */
int EnableMenuItem(void *hMenu, unsigned uIDEnableItem, unsigned uEnable)
{
    int previous = -1;
    pthread_mutex_lock(&lock);
    Menu *m = menu(hMenu);
    int i = m ? item_index(m, uIDEnableItem, uEnable) : -1;
    if (i >= 0) {
        previous = (int)(m->items[i].flags & (MF_GRAYED | MF_DISABLED));
        m->items[i].flags = (m->items[i].flags & ~(unsigned)(MF_GRAYED | MF_DISABLED))
                          | (uEnable & (MF_GRAYED | MF_DISABLED));
    }
    pthread_mutex_unlock(&lock);
    return previous;
}

int RemoveMenu(void *hMenu, unsigned uPosition, unsigned uFlags)
{
    int removed = 0;
    pthread_mutex_lock(&lock);
    Menu *m = menu(hMenu);
    int i = m ? item_index(m, uPosition, uFlags) : -1;
    if (i >= 0) {
        memmove(&m->items[i], &m->items[i + 1], (size_t)(m->count - i - 1) * sizeof(MenuItem));
        m->count--;
        removed = 1;
    }
    pthread_mutex_unlock(&lock);
    return removed;
}

/* Nothing native to redraw: the menu state above is all there is. */
int DrawMenuBar(void *hWnd)
{
    return hWnd != NULL;
}

/* No window procedure is reachable from native code under Mono, so no message is handled here
 * and the result is 0 (for WM_NCHITTEST that is HTNOWHERE). */
intptr_t SendMessage(void *hWnd, unsigned msg, uintptr_t wParam, intptr_t lParam)
{
    (void)hWnd; (void)msg; (void)wParam; (void)lParam;
    return 0;
}

/* There is no WinHelp engine, so no help is shown: FALSE. */
int WinHelp(void *hWndMain, const char *lpszHelp, unsigned uCommand, const char *dwData)
{
    (void)hWndMain; (void)lpszHelp; (void)uCommand; (void)dwData;
    return 0;
}

int HideCaret(void *hWnd)
{
    pthread_mutex_lock(&lock);
    Window *w = window(hWnd);
    if (w) w->caretHidden++;
    pthread_mutex_unlock(&lock);
    return w != NULL;
}

/* COMBOBOXINFO in its native layout (stateButton is a 32-bit DWORD). */
typedef struct { int32_t left, top, right, bottom; } RECT;
typedef struct {
    int32_t cbSize;
    RECT rcItem, rcButton;
    int32_t stateButton;
    void *hwndCombo, *hwndItem, *hwndList;
} COMBOBOXINFO;

/* Mono's combo box draws its edit part and drop-down list with managed controls, not native
 * child windows, so the combo's own handle is the only window there is: it stands for the list
 * (ShowScrollBar then records the list's scroll bar against the combo). The rectangles and
 * button state are not known natively and stay zero; there is no native edit window. */
int GetComboBoxInfo(void *hwndCombo, COMBOBOXINFO *pcbi)
{
    if (!hwndCombo || !pcbi || pcbi->cbSize != (int32_t)sizeof(COMBOBOXINFO)) return 0;
    memset(pcbi, 0, sizeof *pcbi);
    pcbi->cbSize = (int32_t)sizeof(COMBOBOXINFO);
    pcbi->hwndCombo = hwndCombo;
    pcbi->hwndList = hwndCombo;
    return 1;
}

int ShowScrollBar(void *hWnd, int wBar, int bShow)
{
    if (wBar < SB_HORZ || wBar > SB_BOTH) return 0;
    pthread_mutex_lock(&lock);
    Window *w = window(hWnd);
    if (w) {
        if (wBar == SB_BOTH) w->scrollShown[SB_HORZ] = w->scrollShown[SB_VERT] = bShow != 0;
        else w->scrollShown[wBar] = bShow != 0;
    }
    pthread_mutex_unlock(&lock);
    return w != NULL;
}

/* WBitmap's window capture. Mono's window handles are X11 window ids, so WindowFromPoint,
 * GetWindowRect and GetWindowDC ask the X server (a connection of this library's own). There is
 * no global mouse hook here: see SetWindowsHookEx. */
typedef unsigned long XWindow;
typedef struct _XDisplay Display;
Display *XOpenDisplay(const char *name);
XWindow XDefaultRootWindow(Display *display);
int XTranslateCoordinates(Display *display, XWindow src, XWindow dest, int src_x, int src_y,
                          int *dest_x, int *dest_y, XWindow *child);
int XGetGeometry(Display *display, XWindow d, XWindow *root, int *x, int *y, unsigned *width,
                 unsigned *height, unsigned *border, unsigned *depth);
int XQueryPointer(Display *display, XWindow w, XWindow *root, XWindow *child, int *root_x,
                  int *root_y, int *win_x, int *win_y, unsigned *mask);
typedef struct _XImage XImage;
XImage *XGetImage(Display *display, XWindow d, int x, int y, unsigned width, unsigned height,
                  unsigned long plane_mask, int format);
unsigned long XGetPixel(XImage *image, int x, int y);
int XDestroyImage(XImage *image);
enum { ZPixmap = 2 };

/* libgdiplus flat API (libgdiplus.so.0, the instance Mono's System.Drawing already loaded) */
int GdipCreateBitmapFromScan0(int width, int height, int stride, int format, void *scan0,
                              void **bitmap);
int GdipBitmapSetPixel(void *bitmap, int x, int y, uint32_t argb);
int GdipDisposeImage(void *image);
enum { PixelFormat32bppRGB = 0x00022009 };

enum { WH_MOUSE_LL = 14, HC_ACTION = 0, WM_LBUTTONDOWN = 0x0201 };
typedef struct { int32_t x, y; } POINT;
typedef struct { POINT pt; uint32_t mouseData, flags, time; uintptr_t dwExtraInfo; } MSLLHOOKSTRUCT;
typedef int (*HOOKPROC)(int nCode, uintptr_t wParam, intptr_t lParam);

static Display *x_display(void)
{
    static Display *display;
    pthread_mutex_lock(&lock);
    if (!display) display = XOpenDisplay(NULL);
    pthread_mutex_unlock(&lock);
    return display;
}

/* No global mouse hook exists here. A low-level mouse hook is told at once of one left-button
 * press at the pointer's position (the click that picks a window); the handle is the procedure. */
void *SetWindowsHookEx(int idHook, HOOKPROC lpfn, void *hMod, unsigned dwThreadId)
{
    (void)hMod; (void)dwThreadId;
    if (!lpfn) return NULL;
    if (idHook == WH_MOUSE_LL) {
        MSLLHOOKSTRUCT info = { { 0, 0 }, 0, 0, 0, 0 };
        Display *d = x_display();
        XWindow root, child;
        int wx, wy;
        unsigned mask;
        if (d) XQueryPointer(d, XDefaultRootWindow(d), &root, &child, &info.pt.x, &info.pt.y, &wx, &wy, &mask);
        lpfn(HC_ACTION, WM_LBUTTONDOWN, (intptr_t)&info);
    }
    return (void *)lpfn;
}

/* There are no other hooks to pass the event to. */
intptr_t CallNextHookEx(void *hhk, int nCode, uintptr_t wParam, intptr_t lParam)
{
    (void)hhk; (void)nCode; (void)wParam; (void)lParam;
    return 0;
}

int UnhookWindowsHookEx(void *hhk)
{
    return hhk != NULL;
}

/* The deepest mapped window that contains the screen point (the root window when no other does). */
void *WindowFromPoint(POINT pt)
{
    Display *d = x_display();
    if (!d) return NULL;
    XWindow root = XDefaultRootWindow(d), w = root, child = 0;
    int x, y;
    while (XTranslateCoordinates(d, root, w, pt.x, pt.y, &x, &y, &child) && child) w = child;
    return (void *)w;
}

/* The window's rectangle in screen coordinates, borders included. */
int GetWindowRect(void *hWnd, RECT *lpRect)
{
    Display *d = x_display();
    XWindow root, child;
    int x, y, left, top;
    unsigned width, height, border, depth;
    if (!d || !hWnd || !lpRect) return 0;
    if (!XGetGeometry(d, (XWindow)hWnd, &root, &x, &y, &width, &height, &border, &depth)) return 0;
    if (!XTranslateCoordinates(d, (XWindow)hWnd, root, 0, 0, &left, &top, &child)) return 0;
    lpRect->left = left - (int)border;
    lpRect->top = top - (int)border;
    lpRect->right = left + (int)(width + border);
    lpRect->bottom = top + (int)(height + border);
    return 1;
}

/* The window's device context: a libgdiplus bitmap holding the window's current pixels, read
 * from the X server, with 0,0 at the window's top-left corner (Mono's windows have no X border).
 * A pixel value is taken as 0xRRGGBB, as on a 24-bit TrueColor screen. NULL when the window
 * can't be read (not mapped, or not all on the screen). */
void *GetWindowDC(void *hWnd)
{
    Display *d = x_display();
    XWindow root;
    int x, y;
    unsigned width, height, border, depth;
    void *bitmap = NULL;
    if (!d || !hWnd
        || !XGetGeometry(d, (XWindow)hWnd, &root, &x, &y, &width, &height, &border, &depth))
        return NULL;
    XImage *image = XGetImage(d, (XWindow)hWnd, 0, 0, width, height, ~0UL, ZPixmap);
    if (!image) return NULL;
    if (GdipCreateBitmapFromScan0((int)width, (int)height, 0, PixelFormat32bppRGB, NULL,
                                  &bitmap) == 0)
        for (unsigned row = 0; row < height; row++)
            for (unsigned col = 0; col < width; col++)
                GdipBitmapSetPixel(bitmap, (int)col, (int)row,
                                   0xFF000000u | (uint32_t)XGetPixel(image, (int)col, (int)row));
    XDestroyImage(image);
    return bitmap;
}

/* Frees the bitmap GetWindowDC gave. */
int ReleaseDC(void *hWnd, void *hDC)
{
    (void)hWnd;
    return hDC != NULL && GdipDisposeImage(hDC) == 0;
}

/* Since nothing is drawn on a window through GetWindowDC, there is nothing to repaint. */
int InvalidateRect(void *hWnd, const RECT *lpRect, int bErase)
{
    (void)lpRect; (void)bErase;
    return hWnd != NULL;
}

int UpdateWindow(void *hWnd)
{
    return hWnd != NULL;
}

int RedrawWindow(void *hWnd, const RECT *lprcUpdate, void *hrgnUpdate, unsigned flags)
{
    (void)lprcUpdate; (void)hrgnUpdate; (void)flags;
    return hWnd != NULL;
}
