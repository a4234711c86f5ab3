/* Stand-in for a serial port's modem lines and line settings on a pseudo-terminal, loaded with
   LD_PRELOAD into the program that opens the port (tests/Tests.vbproj builds it with gcc).
   Mono's SerialPort.Open asks for the modem lines (TIOCMGET/TIOCMSET) and, for rates outside the
   standard ones such as 28800, for the serial settings (TIOCGSERIAL/TIOCSSERIAL); a pseudo-terminal
   refuses them with ENOTTY and Open throws. Here they succeed: the lines read as up, the serial
   settings as a 16550 UART's (baud_base 115200, all else zero). A pseudo-terminal also forces 8 data
   bits and no parity, so the data bits and parity asked for go into the spare slot c_cc[17] of its
   termios, and a custom rate's divisor into c_cc[18] (0 for a standard rate), where the device at
   the other end reads them. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <string.h>
#include <termios.h>
#include <sys/ioctl.h>
#include <linux/serial.h>

int tcsetattr(int fd, int act, const struct termios *t)
{
    /* Straight to the kernel: glibc's tcsetattr reports the 8 data bits and no parity that a
       pseudo-terminal forces as EINVAL. */
    struct termios k = *t;
    if (act < TCSANOW || act > TCSAFLUSH) {
        errno = EINVAL;
        return -1;
    }
    k.c_cc[17] = (k.c_cflag & (CSIZE | PARENB)) >> 4;
    k.c_cc[18] = 0;
    return ioctl(fd, TCSETS + act, &k);
}

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real)(int, unsigned long, ...);
    va_list ap;
    va_start(ap, request);
    void *arg = va_arg(ap, void *);
    va_end(ap);
    if (!real)
        real = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    int r = real(fd, request, arg);
    if (r == -1 && errno == ENOTTY) {
        struct serial_struct *ser = arg;
        struct termios t;
        switch (request) {
        case TIOCMGET:
            *(int *)arg = TIOCM_DTR | TIOCM_RTS | TIOCM_CTS | TIOCM_DSR | TIOCM_CD;
            return 0;
        case TIOCGSERIAL:
            memset(ser, 0, sizeof *ser);
            ser->baud_base = 115200;
            return 0;
        case TIOCSSERIAL:
            if ((ser->flags & ASYNC_SPD_MASK) == ASYNC_SPD_CUST && tcgetattr(fd, &t) == 0) {
                t.c_cc[18] = ser->custom_divisor;
                real(fd, TCSETS, &t);
            }
            return 0;
        case TIOCMSET: case TIOCMBIS: case TIOCMBIC:
            return 0;
        }
    }
    return r;
}
