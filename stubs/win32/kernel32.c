/* Stand-in for Windows' kernel32.dll Sleep, for Mono on Linux. */
#include <time.h>

void Sleep(unsigned int dwMilliseconds) {
    struct timespec ts = { dwMilliseconds / 1000, (long)(dwMilliseconds % 1000) * 1000000L };
    nanosleep(&ts, NULL);
}
