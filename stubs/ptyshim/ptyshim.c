/* Stands in for: the modem-control lines of a real FTDI USB-serial port.
 * A pseudo-terminal refuses the modem ioctls (TIOCMGET/TIOCMSET/TIOCMBIS/TIOCMBIC,
 * TIOCSBRK/TIOCCBRK, TIOCGSERIAL/TIOCSSERIAL), which makes Mono's SerialPort.Open fail.
 * Preloaded (LD_PRELOAD), this library answers them from a per-descriptor line state
 * when the kernel refuses them, so SerialPort Open/Write/Read work on a pty.
 * A pty also drops the parity bit (PARENB) from its settings, and glibc's tcsetattr then
 * reports EINVAL; such a call is retried without parity (the bytes on a pty carry none).
 * It also stands in for the gdi32 calls of the trend window's zoom box (frmTrend.vb, mapped here by
 * src/app.config): SetROP2, GetStockObject, SelectObject and Rectangle draw nothing and report success.
 * Build: cc -shared -fPIC -O2 -o ptyshim.so ptyshim.c -ldl */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <string.h>
#include <sys/ioctl.h>
#include <termios.h>

static int (*real_ioctl)(int, unsigned long, ...);
static int lines[1024];   /* modem lines per fd */

int ioctl(int fd, unsigned long req, ...)
{
    va_list ap;
    void *arg;
    int rc, *p;

    va_start(ap, req);
    arg = va_arg(ap, void *);
    va_end(ap);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    rc = real_ioctl(fd, req, arg);
    if (rc == 0 || (errno != ENOTTY && errno != EINVAL) || fd < 0 || fd >= 1024)
        return rc;

    p = (int *)arg;
    switch (req) {
    case TIOCMGET:
        /* CTS, DSR and CD always up, as on a cable to a powered station */
        *p = lines[fd] | TIOCM_CTS | TIOCM_DSR | TIOCM_CD;
        return 0;
    case TIOCMSET: lines[fd] = *p; return 0;
    case TIOCMBIS: lines[fd] |= *p; return 0;
    case TIOCMBIC: lines[fd] &= ~*p; return 0;
    case TIOCSBRK:
    case TIOCCBRK:
        return 0;
    case TIOCGSERIAL:
        if (p) memset(p, 0, 72);   /* struct serial_struct is 72 bytes on Linux */
        return 0;
    case TIOCSSERIAL:
        return 0;
    }
    return rc;
}

int tcsetattr(int fd, int act, const struct termios *t)
{
    static int (*real_tcsetattr)(int, int, const struct termios *);
    struct termios t2;
    int rc;

    if (!real_tcsetattr)
        real_tcsetattr = (int (*)(int, int, const struct termios *))dlsym(RTLD_NEXT, "tcsetattr");
    rc = real_tcsetattr(fd, act, t);
    if (rc == 0 || errno != EINVAL || !t || !(t->c_cflag & PARENB))
        return rc;
    t2 = *t;
    t2.c_cflag &= ~(PARENB | PARODD | CMSPAR);
    return real_tcsetattr(fd, act, &t2);
}

int SetROP2(void *hdc, int mode) { return 1; }
int GetStockObject(int obj) { return obj + 1; }
int SelectObject(void *hdc, int obj) { return obj; }
int Rectangle(void *hdc, int left, int top, int right, int bottom) { return 1; }
