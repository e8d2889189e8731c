/* Stand-in: preload library for the stand-in receiver's link, not a part of the program.
 * Mono opens a serial port by setting and reading its modem lines (DTR, RTS) with the ioctls
 * TIOCMGET, TIOCMSET, TIOCMBIS and TIOCMBIC. A pseudo-terminal has no modem lines and answers
 * them with ENOTTY, so Mono cannot open the stand-in receiver's port. Loaded with LD_PRELOAD,
 * this library answers those four ioctls on such a terminal as a real port would (TIOCMGET:
 * DTR, RTS, CTS and DSR set) and passes every other call on unchanged.
 * Build: gcc -shared -fPIC -o stubs/modemlines.so stubs/modemlines.c -ldl */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <unistd.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list ap;
    void *arg;
    int ret;

    va_start(ap, request);
    arg = va_arg(ap, void *);
    va_end(ap);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    ret = real_ioctl(fd, request, arg);
    if (ret == -1 && errno == ENOTTY && isatty(fd) &&
        (request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC)) {
        if (request == TIOCMGET)
            *(int *)arg = TIOCM_DTR | TIOCM_RTS | TIOCM_CTS | TIOCM_DSR;
        errno = 0;
        return 0;
    }
    return ret;
}
