/* Stand-in for kernel32's GetTickCount, the one Windows call the test app makes.
   Under Mono, kernel32.dll is looked up in the process itself, so this library is
   loaded with LD_PRELOAD. It gives the milliseconds of a monotonic clock. */
#include <time.h>

int GetTickCount(void)
{
	struct timespec ts;
	clock_gettime(CLOCK_MONOTONIC, &ts);
	return (int)(ts.tv_sec * 1000 + ts.tv_nsec / 1000000);
}
