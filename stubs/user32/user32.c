/* Stand-in for Windows' user32.dll: GetAsyncKeyState reads a key's state from the X server's keymap.
   Only the Escape key (VK_ESCAPE) is mapped, as FensaLia asks for no other. */
#include <X11/Xlib.h>
#include <X11/keysym.h>

short GetAsyncKeyState(int vKey)
{
    static Display *display;
    char keys[32];
    KeyCode code;

    if (vKey != 0x1B)
        return 0;
    if (display == NULL && (display = XOpenDisplay(NULL)) == NULL)
        return 0;
    code = XKeysymToKeycode(display, XK_Escape);
    XQueryKeymap(display, keys);
    return (keys[code / 8] & (1 << (code % 8))) ? (short)0x8000 : 0;
}
