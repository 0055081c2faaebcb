/* Stand-in for the modem control lines of a serial port on the simulator's pty (serial-only readers of 054, DeskID_ISO).
 * A pty has no DTR/RTS lines, so TIOCMGET/TIOCMSET/TIOCMBIS/TIOCMBIC fail there and Mono's SerialPort.Open gives up.
 * Loaded with LD_PRELOAD into the program that opens the pty; it keeps the line states per descriptor instead. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

static int lines[1024];

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real)(int, unsigned long, ...);
    va_list ap;
    va_start(ap, request);
    void *arg = va_arg(ap, void *);
    va_end(ap);
    if (!real) real = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    int rc = real(fd, request, arg);
    if (rc == -1 && errno == ENOTTY && fd >= 0 && fd < 1024 && arg != 0) {
        int *bits = (int *)arg;
        switch (request) {
        case TIOCMGET: *bits = lines[fd]; return 0;
        case TIOCMSET: lines[fd] = *bits; return 0;
        case TIOCMBIS: lines[fd] |= *bits; return 0;
        case TIOCMBIC: lines[fd] &= ~*bits; return 0;
        }
    }
    return rc;
}
