/*
 * STAND-IN for the handheld serial port's modem lines. Mono's SerialPort sets RTS/DTR and reads
 * DSR with modem-line ioctls, which a pseudo-terminal (the printer stand-in's line) refuses with
 * "Inappropriate ioctl for device". Loaded with LD_PRELOAD, this answers TIOCMGET with DSR, CTS
 * and CD up and TIOCMBIS/TIOCMBIC/TIOCMSET with success on such a line; every other call is
 * passed on unchanged.
 */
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
    int saved, r;

    va_start(ap, request);
    arg = va_arg(ap, void *);
    va_end(ap);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    r = real_ioctl(fd, request, arg);
    if (r == -1 && (errno == ENOTTY || errno == EINVAL)) {
        saved = errno;
        if (isatty(fd)) {
            switch (request) {
            case TIOCMGET:
                *(int *)arg = TIOCM_DSR | TIOCM_CTS | TIOCM_CD;
                return 0;
            case TIOCMBIS:
            case TIOCMBIC:
            case TIOCMSET:
                return 0;
            }
        }
        errno = saved;
    }
    return r;
}
