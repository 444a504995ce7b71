/* Preloaded (LD_PRELOAD) stand-in that makes a terminal device (a pseudo-terminal, ttyS*, ttyUSB*, ttyACM*)
   behave as the Windows COM port the programs were written for. It touches only terminal devices:
   - the modem-control ioctls TIOCMGET, TIOCMSET, TIOCMBIS and TIOCMBIC succeed (TIOCMGET: no lines set);
   - a poll of that one descriptor for input with an infinite timeout returns at once as readable while
     FIONREAD says nothing is queued, so that a read of 0 bytes returns 0 as on Windows;
   - a read of a real count still waits for its bytes (the port is opened O_NONBLOCK). */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <poll.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <unistd.h>

static int real_ioctl(int fd, unsigned long request, void *arg)
{
    static int (*next)(int, unsigned long, ...);
    if (!next)
        next = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    return next(fd, request, arg);
}

static int is_tty(int fd)
{
    int saved = errno, tty = isatty(fd);
    errno = saved;
    return tty;
}

int ioctl(int fd, unsigned long request, ...)
{
    va_list ap;
    void *arg;
    va_start(ap, request);
    arg = va_arg(ap, void *);
    va_end(ap);
    if ((request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC) && is_tty(fd)) {
        if (request == TIOCMGET)
            *(int *)arg = 0;
        return 0;
    }
    return real_ioctl(fd, request, arg);
}

static int real_poll(struct pollfd *fds, nfds_t nfds, int timeout)
{
    static int (*next)(struct pollfd *, nfds_t, int);
    if (!next)
        next = (int (*)(struct pollfd *, nfds_t, int))dlsym(RTLD_NEXT, "poll");
    return next(fds, nfds, timeout);
}

static int nothing_queued(int fd)
{
    int queued;
    return is_tty(fd) && real_ioctl(fd, FIONREAD, &queued) == 0 && queued == 0;
}

int poll(struct pollfd *fds, nfds_t nfds, int timeout)
{
    if (nfds == 1 && timeout < 0 && (fds[0].events & POLLIN) && nothing_queued(fds[0].fd)) {
        fds[0].revents = POLLIN;
        return 1;
    }
    return real_poll(fds, nfds, timeout);
}

ssize_t read(int fd, void *buf, size_t count)
{
    static ssize_t (*next)(int, void *, size_t);
    struct pollfd wait = { fd, POLLIN, 0 };
    if (!next)
        next = (ssize_t (*)(int, void *, size_t))dlsym(RTLD_NEXT, "read");
    if (count > 0 && nothing_queued(fd))
        real_poll(&wait, 1, -1);
    return next(fd, buf, count);
}
