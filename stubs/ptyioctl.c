/* Stand-in serial line helper (LD_PRELOAD): a pseudo-terminal has no modem lines, and newer
 * kernels answer TIOCMGET/TIOCMSET/TIOCMBIS/TIOCMBIC on it with ENOTTY, which makes Mono's
 * SerialPort.Open fail. When the real call fails that way, these four answer success
 * (TIOCMGET: no lines set). Everything else goes to the real ioctl.
 * A pseudo-terminal also has no parity bit: the kernel drops PARENB, and glibc's tcsetattr then
 * fails with EINVAL, so Mono cannot open the port with parity. tcsetattr then sets the rest. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <termios.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, void *);
    va_list ap;
    void *arg;
    int rc;

    va_start(ap, request);
    arg = va_arg(ap, void *);
    va_end(ap);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, void *))dlsym(RTLD_NEXT, "ioctl");
    rc = real_ioctl(fd, request, arg);
    if (rc == -1 && errno == ENOTTY &&
        (request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC)) {
        if (request == TIOCMGET && arg)
            *(int *)arg = 0;
        errno = 0;
        return 0;
    }
    return rc;
}

int tcsetattr(int fd, int action, const struct termios *t)
{
    static int (*real_tcsetattr)(int, int, const struct termios *);
    struct termios no_parity;
    int rc;

    if (!real_tcsetattr)
        real_tcsetattr = (int (*)(int, int, const struct termios *))dlsym(RTLD_NEXT, "tcsetattr");
    rc = real_tcsetattr(fd, action, t);
    if (rc == -1 && errno == EINVAL && (t->c_cflag & PARENB)) {
        no_parity = *t;
        no_parity.c_cflag &= ~(PARENB | PARODD);
        rc = real_tcsetattr(fd, action, &no_parity);
    }
    return rc;
}
