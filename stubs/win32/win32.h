/* Stand-in for the Windows host: the Windows types the user32 and kernel32 stand-ins use. */
#ifndef WIN32_STANDIN_H
#define WIN32_STANDIN_H
#include <stdint.h>
typedef int32_t BOOL;
typedef int32_t INT;
typedef uint32_t UINT;
typedef void *HWND;
typedef void *LPVOID;
#endif
