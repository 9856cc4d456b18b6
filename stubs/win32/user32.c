/* Stand-in for Windows' user32.dll: only the entry points the suite declares, under the names it
   declares them, for Mono on Linux. There is no remote control device here, so raw input
   registration succeeds and no raw input ever arrives. */
#include "win32.h"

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

/* mouse_event, for the browser's remote mouse (008): the button flags it is given are pressed
   and released through XTest where the pointer is (LEFTDOWN 2, LEFTUP 4, RIGHTDOWN 8, RIGHTUP 16;
   moves, the wheel and the other buttons are not called for). */
#include <X11/Xlib.h>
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
