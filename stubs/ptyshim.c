/* ptyshim.c - LD_PRELOAD shim so Mono's System.IO.Ports.SerialPort can open a
 * pseudo-terminal (e.g. a socat pty pair standing in for the decoder's USB
 * serial port). Mono sets DTR/RTS with the modem-control ioctls, which a pty
 * rejects with ENOTTY ("Inappropriate ioctl for device"), so Open() throws.
 * For TIOCMGET/TIOCMSET/TIOCMBIS/TIOCMBIC we call the real ioctl and, if it
 * fails, pretend success (TIOCMGET reports DTR|RTS|CTS|DSR|CD). All other
 * requests pass straight through. Test use only.
 * Build: gcc -shared -fPIC -O2 -o ptyshim.so ptyshim.c -ldl
 * Use:   LD_PRELOAD=/path/to/ptyshim.so mono Program.exe
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdarg.h>
#include <sys/ioctl.h>

int ioctl(int fd, unsigned long req, ...)
{
    static int (*real)(int, unsigned long, ...);
    va_list ap;
    void *arg;
    int rc;

    va_start(ap, req);
    arg = va_arg(ap, void *);
    va_end(ap);
    if (!real)
        real = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    rc = real(fd, req, arg);
    if (rc == -1 && (req == TIOCMGET || req == TIOCMSET ||
                     req == TIOCMBIS || req == TIOCMBIC)) {
        if (req == TIOCMGET && arg)
            *(int *)arg = TIOCM_DTR | TIOCM_RTS | TIOCM_CTS | TIOCM_DSR | TIOCM_CD;
        return 0;
    }
    return rc;
}
