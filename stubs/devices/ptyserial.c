/* Stand-in helper: Linux pseudo-terminals have no modem lines, so Mono's SerialPort cannot open
   them (set_signal: TIOCMGET gives ENOTTY). start-devices.sh maps System.dll's MonoPosixHelper to
   this library, which is linked to the real one: everything else resolves there, and this
   set_signal calls the real one and treats ENOTTY as done. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>

int set_signal(int fd, int signal, int value)
{
    static int (*real)(int, int, int);
    if (!real) real = (int (*)(int, int, int))dlsym(RTLD_NEXT, "set_signal");
    if (!real) return -1;
    int r = real(fd, signal, value);
    if (r == -1 && errno == ENOTTY) return 1;
    return r;
}
