/* Stand-in for Windows' kernel32.dll: only the entry points the suite declares. Linux has no
   thread execution state to keep the machine awake, so the state is kept here and the previous
   one returned, as Windows does. */
#include "win32.h"

static UINT executionState = 0x80000000u; /* ES_CONTINUOUS */

UINT SetThreadExecutionState(UINT flags)
{
    UINT previous = executionState;
    executionState = flags;
    return previous;
}
