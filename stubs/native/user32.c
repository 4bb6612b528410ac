/* Stand-in for the Windows user32.dll functions that the program declares, on an X display:
 * a registered message is a number derived from its name, a posted message is an X
 * ClientMessage in the form that Mono's Windows Forms takes for its own posted messages, and a
 * window's text is the X name of its top-level window. */
#include <X11/Xlib.h>
#include <X11/Xatom.h>
#include <string.h>

#define HWND_BROADCAST 0xFFFF

unsigned int RegisterWindowMessageA(const char *name)
{
    unsigned int hash = 2166136261u;
    for (; *name; name++)
        hash = (hash ^ (unsigned char)*name) * 16777619u;
    return 0xC000 + hash % 0x4000; /* the range Windows gives registered messages */
}

static void post(Display *dpy, Atom atom, Window w, long msg, long wparam, long lparam, int all)
{
    XEvent ev;
    memset(&ev, 0, sizeof ev);
    ev.xclient.type = ClientMessage;
    ev.xclient.window = w;
    ev.xclient.message_type = atom;
    ev.xclient.format = 32;
    ev.xclient.data.l[0] = w;
    ev.xclient.data.l[1] = msg;
    ev.xclient.data.l[2] = wparam;
    ev.xclient.data.l[3] = lparam;
    XSendEvent(dpy, w, False, NoEventMask, &ev);
    if (all) {
        Window root, parent, *children;
        unsigned int n;
        if (XQueryTree(dpy, w, &root, &parent, &children, &n)) {
            for (unsigned int i = 0; i < n; i++)
                post(dpy, atom, children[i], msg, wparam, lparam, 1);
            if (children)
                XFree(children);
        }
    }
}

int PostMessageA(long hwnd, unsigned int msg, long wparam, long lparam)
{
    Display *dpy = XOpenDisplay(NULL);
    if (!dpy)
        return 0;
    Atom atom = XInternAtom(dpy, "_SWF_PostMessageAtom", False);
    if (hwnd == HWND_BROADCAST)
        post(dpy, atom, DefaultRootWindow(dpy), msg, wparam, lparam, 1);
    else
        post(dpy, atom, (Window)hwnd, msg, wparam, lparam, 0);
    XCloseDisplay(dpy);
    return 1;
}

long SetWindowTextA(long hwnd, const char *text)
{
    Display *dpy = XOpenDisplay(NULL);
    if (!dpy)
        return 0;
    Window root, parent, *children;
    unsigned int n;
    Window top = (Window)hwnd;
    /* A form's handle is its client window; the window manager reads the name of its parent. */
    if (XQueryTree(dpy, top, &root, &parent, &children, &n)) {
        if (children)
            XFree(children);
        if (parent != root)
            top = parent;
    }
    XStoreName(dpy, top, text);
    XChangeProperty(dpy, top, XInternAtom(dpy, "_NET_WM_NAME", False), XInternAtom(dpy, "UTF8_STRING", False),
                    8, PropModeReplace, (const unsigned char *)text, strlen(text));
    XCloseDisplay(dpy);
    return 1;
}
