/* Stand-in for a serial modem line under a pseudo-terminal: an LD_PRELOAD shim for Mono's
 * System.IO.Ports.SerialPort. A pty answers the modem-control ioctls that Mono's
 * MonoPosixHelper calls in SerialPort.Open and for DtrEnable/RtsEnable/CtsHolding/...
 * (TIOCMGET, TIOCMSET, TIOCMBIS, TIOCMBIC) with ENOTTY. This shim calls the real ioctl first;
 * only when one of those four fails with ENOTTY on a terminal (isatty) does it answer as a
 * modem line would: it keeps the DTR/RTS bits it was given per fd (DTR and RTS up at first use)
 * and reports CTS, DSR and CD set. Every other ioctl and every other fd is passed through.
 * Reads no settings. Build: make (or: gcc -shared -fPIC -O2 -o ptymodem.so ptymodem.c -ldl)
 * Use: LD_PRELOAD=/path/to/ptymodem.so mono program.exe */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <unistd.h>

#define MAXFD 4096
#define KEPT (TIOCM_DTR | TIOCM_RTS)
#define LINE_UP (TIOCM_CTS | TIOCM_DSR | TIOCM_CAR)

static int bits[MAXFD]; /* kept DTR/RTS bits + 1 (0 = not seen yet) */

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list ap;
    va_start(ap, request);
    void *arg = va_arg(ap, void *);
    va_end(ap);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");

    int rc = real_ioctl(fd, request, arg);
    if (rc == 0 || errno != ENOTTY || fd < 0 || fd >= MAXFD || arg == NULL)
        return rc;
    if (request != TIOCMGET && request != TIOCMSET && request != TIOCMBIS && request != TIOCMBIC)
        return rc;
    int saved = errno;
    if (!isatty(fd)) {
        errno = saved;
        return rc;
    }
    int cur = bits[fd] ? bits[fd] - 1 : KEPT;
    int *p = (int *)arg;
    switch (request) {
    case TIOCMGET: *p = cur | LINE_UP; break;
    case TIOCMSET: cur = *p & KEPT; break;
    case TIOCMBIS: cur |= *p & KEPT; break;
    case TIOCMBIC: cur &= ~(*p & KEPT); break;
    }
    bits[fd] = cur + 1;
    errno = 0;
    return 0;
}
