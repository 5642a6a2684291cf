/* Stand-in for the Windows kernel32 library, which Mono finds here as libkernel32.so: the Sleep
   function that ReportCreator declares (Program.vb) and its OpenOffice Writer report calls. */
#include <time.h>

void Sleep(unsigned int milliseconds)
{
    struct timespec wait = { milliseconds / 1000, (long)(milliseconds % 1000) * 1000000L };
    nanosleep(&wait, NULL);
}
