/* Stand-in for the Windows kernel32.dll named mutex: the name is bound as an abstract Unix
 * socket, which only one process can hold at a time and which goes when that process ends. */
#include <errno.h>
#include <stdio.h>
#include <string.h>
#include <sys/socket.h>
#include <sys/un.h>
#include <unistd.h>

#define ERROR_ALREADY_EXISTS 183

long CreateMutexA(void *attributes, int initialOwner, const char *name)
{
    int fd = socket(AF_UNIX, SOCK_STREAM, 0);
    if (fd < 0)
        return 0;
    if (name) {
        struct sockaddr_un addr;
        memset(&addr, 0, sizeof addr);
        addr.sun_family = AF_UNIX;
        int len = snprintf(addr.sun_path + 1, sizeof addr.sun_path - 1, "mutex:%s", name);
        if (bind(fd, (struct sockaddr *)&addr, sizeof addr.sun_family + 1 + len) < 0) {
            /* Held by another process: a handle to it, with the last error saying so. */
            errno = ERROR_ALREADY_EXISTS;
            return fd;
        }
    }
    errno = 0;
    return fd;
}
