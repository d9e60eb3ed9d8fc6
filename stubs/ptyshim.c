/* LD_PRELOAD shim for runs and tests on this machine, not part of the program: Mono's SerialPort
 * sets the DTR/RTS modem signals when it opens a port, and on a pseudo terminal (the stand-in
 * printers' ports, made with socat) the kernel refuses those ioctls with ENOTTY, so the port
 * cannot open. Here TIOCMGET, TIOCMSET, TIOCMBIS and TIOCMBIC succeed on a pseudo terminal
 * (TIOCMGET giving no signals); every other call is passed through unchanged.
 * Build: gcc -shared -fPIC -o stubs/ptyshim.so stubs/ptyshim.c -ldl */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list args;
    void *arg;
    int result;

    va_start(args, request);
    arg = va_arg(args, void *);
    va_end(args);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    result = real_ioctl(fd, request, arg);
    if (result == -1 && errno == ENOTTY &&
        (request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC)) {
        if (request == TIOCMGET)
            *(int *)arg = 0;
        return 0;
    }
    return result;
}
