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
