/* Stand-in for inpout32.dll, the parallel port driver: no port is written, each write is recorded
   as "Out32 port value". */
#include "record.h"

void Out32(int port, int value)
{
    record("Out32 %d %d", port, value);
}
