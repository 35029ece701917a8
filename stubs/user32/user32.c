/* Stand-in for user32.dll off Windows: the five functions that projSDRMonitor declares,
   answered from the X server that DISPLAY names. Mono loads it as libuser32.so. */
#include <X11/Xlib.h>
#include <X11/Xutil.h>
#include <stdint.h>
#include <string.h>

typedef struct { int32_t left, top, right, bottom; } RECT;
typedef int (*WNDENUMPROC)(int32_t hwnd, int32_t lParam);

static int ignore_error(Display *display, XErrorEvent *error) { return 0; }

static Display *display(void) {
    static Display *d;
    if (!d && (d = XOpenDisplay(NULL)))
        XSetErrorHandler(ignore_error);
    return d;
}

/* Calls back with each child of the root window, top of the stacking order first. */
int EnumWindows(WNDENUMPROC callback, int32_t lParam) {
    Display *d = display();
    Window root, parent, *children;
    unsigned int count;
    if (!d || !XQueryTree(d, DefaultRootWindow(d), &root, &parent, &children, &count))
        return 0;
    for (unsigned int i = count; i > 0 && callback((int32_t)children[i - 1], lParam); i--)
        ;
    if (children)
        XFree(children);
    return 1;
}

int IsWindowVisible(intptr_t hwnd) {
    XWindowAttributes a;
    Display *d = display();
    return d && XGetWindowAttributes(d, (Window)hwnd, &a) && a.map_state == IsViewable;
}

int IsIconic(intptr_t hwnd) {
    Display *d = display();
    Atom wm_state, type;
    int format, iconic = 0;
    unsigned long items, after;
    unsigned char *data = NULL;
    if (!d)
        return 0;
    wm_state = XInternAtom(d, "WM_STATE", False);
    if (XGetWindowProperty(d, (Window)hwnd, wm_state, 0, 1, False, wm_state, &type, &format,
                           &items, &after, &data) == Success && data) {
        iconic = items == 1 && *(long *)data == IconicState;
        XFree(data);
    }
    return iconic;
}

int GetWindowText(intptr_t hwnd, char *buffer, int size) {
    Display *d = display();
    char *name = NULL;
    int length = 0;
    if (size <= 0)
        return 0;
    buffer[0] = '\0';
    if (d && XFetchName(d, (Window)hwnd, &name) && name) {
        size_t name_length = strlen(name);
        length = name_length < (size_t)size ? (int)name_length : size - 1;
        memcpy(buffer, name, length);
        buffer[length] = '\0';
        XFree(name);
    }
    return length;
}

int GetWindowRect(intptr_t hwnd, RECT *rect) {
    Display *d = display();
    XWindowAttributes a;
    Window child;
    int x, y;
    if (!d || !XGetWindowAttributes(d, (Window)hwnd, &a) ||
        !XTranslateCoordinates(d, (Window)hwnd, a.root, 0, 0, &x, &y, &child))
        return 0;
    rect->left = x;
    rect->top = y;
    rect->right = x + a.width;
    rect->bottom = y + a.height;
    return 1;
}
