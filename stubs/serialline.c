/* Stand-in for a serial line, loaded with LD_PRELOAD by stubs/run over the sensor stand-in's
 * pseudo-terminal. A pseudo-terminal has no modem lines and drops the parity bits of its
 * settings, so Mono's SerialPort.Open fails when it sets RTS, and again when it sets even or
 * odd parity (the C library reads the parity back and refuses). The modem-line requests that the terminal refuses with ENOTTY are
 * answered as done, and the parity bits that the terminal dropped are kept here and shown
 * again when the settings are read; every other call goes on to the C library. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <termios.h>

#define PARITY (PARENB | PARODD)
#define FILES 1024

static tcflag_t dropped[FILES];

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real)(int, unsigned long, void *);
    va_list ap;
    void *arg;
    int result;

    va_start(ap, request);
    arg = va_arg(ap, void *);
    va_end(ap);
    if (!real)
        real = (int (*)(int, unsigned long, void *))dlsym(RTLD_NEXT, "ioctl");
    result = real(fd, request, arg);
    if (result == -1 && errno == ENOTTY &&
        (request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC)) {
        if (request == TIOCMGET)
            *(int *)arg = 0;
        return 0;
    }
    return result;
}

int tcgetattr(int fd, struct termios *settings)
{
    static int (*real)(int, struct termios *);
    int result;

    if (!real)
        real = (int (*)(int, struct termios *))dlsym(RTLD_NEXT, "tcgetattr");
    result = real(fd, settings);
    if (result == 0 && fd >= 0 && fd < FILES)
        settings->c_cflag |= dropped[fd];
    return result;
}

int tcsetattr(int fd, int action, const struct termios *settings)
{
    static int (*real)(int, int, const struct termios *);
    static int (*get)(int, struct termios *);
    struct termios now;
    int result;

    if (!real) {
        real = (int (*)(int, int, const struct termios *))dlsym(RTLD_NEXT, "tcsetattr");
        get = (int (*)(int, struct termios *))dlsym(RTLD_NEXT, "tcgetattr");
    }
    /* The C library refuses the settings as a whole when it reads back less parity than was set. */
    result = real(fd, action, settings);
    if (fd >= 0 && fd < FILES && get(fd, &now) == 0) {
        dropped[fd] = settings->c_cflag & PARITY & ~now.c_cflag;
        if (result == -1 && errno == EINVAL && dropped[fd] && ((settings->c_cflag ^ now.c_cflag) & ~PARITY) == 0)
            result = 0;
    }
    return result;
}
