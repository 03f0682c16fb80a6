/*
 * Stand-in fix for opening a pseudo-terminal as a serial port under Mono 6.8, loaded with
 * LD_PRELOAD. Mono's SerialPort sets and reads the modem lines (TIOCMGET, TIOCMSET, TIOCMBIS,
 * TIOCMBIC), which a pseudo-terminal refuses ("Inappropriate ioctl for device"); those calls
 * succeed here instead, reporting every modem line off. All other calls pass through.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list args;
    void *arg;
    int result;

    va_start(args, request);
    arg = va_arg(args, void *);
    va_end(args);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    result = real_ioctl(fd, request, arg);
    if (result == -1 && (errno == ENOTTY || errno == EINVAL) &&
        (request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC)) {
        if (request == TIOCMGET && arg)
            *(int *)arg = 0;
        errno = 0;
        return 0;
    }
    return result;
}
