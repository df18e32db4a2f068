/*
 * Stand-in for the modem lines of a real serial port: an LD_PRELOAD library that lets Mono's
 * SerialPort open a pseudo-terminal (the stand-in printer's port, stubs/printer.py).
 * Mono sets and reads the modem lines when it opens a port; a pseudo-terminal answers those
 * ioctls with ENOTTY, and Mono then fails the open. Every ioctl is passed on; just these four
 * are answered with success where the real call gives ENOTTY (TIOCMGET reports no lines set).
 * Build: cc -shared -fPIC -o ptyshim.so ptyshim.c -ldl
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <stddef.h>
#include <sys/ioctl.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list ap;
    void *arg;
    int ret;

    va_start(ap, request);
    arg = va_arg(ap, void *);
    va_end(ap);
    if (real_ioctl == NULL)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");

    ret = real_ioctl(fd, request, arg);
    if (ret == -1 && errno == ENOTTY &&
        (request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC)) {
        if (request == TIOCMGET)
            *(int *)arg = 0;
        return 0;
    }
    return ret;
}
