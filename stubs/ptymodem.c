/*
 * Serial line stand-in for the device stand-in (dwl_device.py): a pseudo-terminal has no modem
 * lines, and Mono's SerialPort sets DTR and RTS as it opens, which the terminal refuses with
 * "Inappropriate ioctl for device". Preloaded (LD_PRELOAD), this library lets TIOCMGET, TIOCMSET,
 * TIOCMBIS and TIOCMBIC succeed where the line refuses them. The line has no parity bit either:
 * Linux drops PARENB from its settings and tcsetattr then fails with EINVAL, so where a tcsetattr
 * that asks for PARENB fails so, it is made once more with PARENB and PARODD cleared. Every other
 * call is passed on.
 * Build: gcc -shared -fPIC -o stubs/ptymodem.so stubs/ptymodem.c -ldl
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <termios.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list args;
    void *arg;
    int ret;

    va_start(args, request);
    arg = va_arg(args, void *);
    va_end(args);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    ret = real_ioctl(fd, request, arg);
    if (ret == -1 && (errno == ENOTTY || errno == EINVAL) &&
        (request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC)) {
        if (request == TIOCMGET && arg)
            *(int *)arg = 0;
        return 0;
    }
    return ret;
}

int tcsetattr(int fd, int optional_actions, const struct termios *termios_p)
{
    static int (*real_tcsetattr)(int, int, const struct termios *);
    struct termios without_parity;
    int ret;

    if (!real_tcsetattr)
        real_tcsetattr = (int (*)(int, int, const struct termios *))dlsym(RTLD_NEXT, "tcsetattr");
    ret = real_tcsetattr(fd, optional_actions, termios_p);
    if (ret == -1 && errno == EINVAL && termios_p && (termios_p->c_cflag & PARENB)) {
        without_parity = *termios_p;
        without_parity.c_cflag &= ~(PARENB | PARODD);
        return real_tcsetattr(fd, optional_actions, &without_parity);
    }
    return ret;
}
