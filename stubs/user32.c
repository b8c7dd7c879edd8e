/* Stand-in for user32.dll under Mono: GetAsyncKeyState reads the left mouse button from the X
   display that the program runs on. */
#include <X11/Xlib.h>

int GetAsyncKeyState(int vKey)
{
    static Display *display;
    Window root, child;
    int rootX, rootY, x, y;
    unsigned int mask;

    if (vKey != 1) return 0;
    if (!display) display = XOpenDisplay(NULL);
    if (!display || !XQueryPointer(display, DefaultRootWindow(display), &root, &child,
                                   &rootX, &rootY, &x, &y, &mask)) return 0;
    /* The held bit of a SHORT result, widened to an int as Windows returns it. */
    return mask & Button1Mask ? (short)0x8000 : 0;
}
