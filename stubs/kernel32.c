/* Stand-in for the Windows DLL kernel32 under Mono: only GetTickCount, which both programs declare.
   Milliseconds from a monotonic clock, wrapping as an Int32 does. Built into libkernel32.so. */
#include <stdint.h>
#include <time.h>

int GetTickCount(void)
{
    struct timespec ts;
    clock_gettime(CLOCK_MONOTONIC, &ts);
    return (int)(uint32_t)((uint64_t)ts.tv_sec * 1000u + (uint64_t)ts.tv_nsec / 1000000u);
}
