/* Stand-in for the Windows desktop: the four user32 functions that src/Icons/Form1.vb calls.
   The desktop holds $DESKTOP_ICONS icons; moving one prints "icon <index> <x> <y>". */
#include <stdio.h>
#include <stdlib.h>
#include <strings.h>
#include <X11/Xlib.h>

enum { PROGMAN = 1, DEFVIEW, LISTVIEW };

static int is(const char *cls, const char *name) { return cls && !strcasecmp(cls, name); }

int FindWindow(const char *cls, const char *title) { return is(cls, "Progman") ? PROGMAN : 0; }

int FindWindowEx(int parent, int after, const char *cls, const char *title)
{
    if (after) return 0;
    if (parent == PROGMAN && is(cls, "SHELLDLL_DefView")) return DEFVIEW;
    if (parent == DEFVIEW && is(cls, "SysListView32")) return LISTVIEW;
    return 0;
}

int SendMessageA(int hwnd, int msg, int wParam, int lParam)
{
    const char *icons = getenv("DESKTOP_ICONS");
    if (hwnd != LISTVIEW) return 0;
    if (msg == 0x1004) return icons ? atoi(icons) : 0; /* LVM_GETITEMCOUNT */
    if (msg == 0x100F) { /* LVM_SETITEMPOSITION */
        printf("icon %d %d %d\n", wParam, (short)(lParam & 0xFFFF), (short)((lParam >> 16) & 0xFFFF));
        fflush(stdout);
    }
    return 0;
}

int GetAsyncKeyState(int key)
{
    static Display *display;
    Window root, child;
    int rx, ry, x, y;
    unsigned int mask;
    if (key != 1 || (!display && !(display = XOpenDisplay(NULL)))) return 0;
    XQueryPointer(display, DefaultRootWindow(display), &root, &child, &rx, &ry, &x, &y, &mask);
    return mask & Button1Mask ? 0x8000 : 0;
}
