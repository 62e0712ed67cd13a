/* Stand-in for the two Kernel32.dll counters that HighResTimer calls, which Mono does not have:
   a monotonic counter in nanoseconds and its frequency. App.config's dllmap points Kernel32.dll here. */
#include <stdint.h>
#include <time.h>

int QueryPerformanceCounter(int64_t *count)
{
    struct timespec now;
    clock_gettime(CLOCK_MONOTONIC, &now);
    *count = (int64_t)now.tv_sec * 1000000000 + now.tv_nsec;
    return 1;
}

int QueryPerformanceFrequency(int64_t *frequency)
{
    *frequency = 1000000000;
    return 1;
}
