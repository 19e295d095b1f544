/* Stand-in for the Windows user32.dll under Mono: PostMessageA and FindWindowA, the two calls
 * that NNPing and the Network Notepad stand-in make. A window handle here is the X window of a
 * Mono control; a posted message travels as the X11 ClientMessage that Mono's Windows Forms reads
 * as a posted message (type _SWF_PostMessageAtom, data.l = {hwnd, msg, wParam, lParam}).
 * Built as libuser32.so, which Mono loads for "user32.dll" when it is on LD_LIBRARY_PATH. */
#include <pthread.h>
#include <unistd.h>
#include <string.h>
#include <X11/Xlib.h>
#include <X11/Xutil.h>

static Display *display;
static pthread_mutex_t display_lock = PTHREAD_MUTEX_INITIALIZER;

static Display *open_display(void)
{
    if (display == NULL)
        display = XOpenDisplay(NULL);
    return display;
}

int PostMessageA(int hwnd, int msg, int wParam, int lParam)
{
    XEvent event;
    Status sent = 0;

    pthread_mutex_lock(&display_lock);
    if (open_display() != NULL) {
        memset(&event, 0, sizeof event);
        event.xclient.type = ClientMessage;
        event.xclient.window = (Window)(unsigned int)hwnd;
        event.xclient.message_type = XInternAtom(display, "_SWF_PostMessageAtom", False);
        event.xclient.format = 32;
        event.xclient.data.l[0] = (unsigned int)hwnd;
        event.xclient.data.l[1] = msg;
        event.xclient.data.l[2] = wParam;
        event.xclient.data.l[3] = lParam;
        sent = XSendEvent(display, (Window)(unsigned int)hwnd, False, NoEventMask, &event);
        XSync(display, False);
    }
    pthread_mutex_unlock(&display_lock);
    /* Mono's Windows Forms reorders queued events when its event queue grows, so messages are
     * paced to let the receiver read each one before the next arrives. */
    usleep(2000);
    return sent != 0;
}

/* Searches the tree under window, each window before its children, for the first window whose
 * title is name; returns that window's first child, or 0. Called with display_lock held. */
static int find_in_tree(Window window, const char *name)
{
    Window root, parent, *children = NULL;
    unsigned int count = 0, i;
    char *title;
    int found = 0, matches = 0;

    if (XFetchName(display, window, &title) && title != NULL) {
        matches = strcmp(title, name) == 0;
        XFree(title);
    }
    if (!XQueryTree(display, window, &root, &parent, &children, &count))
        return 0;
    if (matches && count > 0)
        found = (int)children[0];
    for (i = 0; i < count && found == 0 && !matches; i++)
        found = find_in_tree(children[i], name);
    if (children != NULL)
        XFree(children);
    return found;
}

/* Returns the handle of the window whose title is lpWindowName, searched for through the whole
 * window tree, so that it is found also inside a window manager's frame: the first child of that
 * window, which is what Mono hands out as the form's Handle. The class name is ignored. */
int FindWindowA(const char *lpClassName, const char *lpWindowName)
{
    int found = 0;

    (void)lpClassName;
    pthread_mutex_lock(&display_lock);
    if (open_display() != NULL && lpWindowName != NULL)
        found = find_in_tree(DefaultRootWindow(display), lpWindowName);
    pthread_mutex_unlock(&display_lock);
    return found;
}
