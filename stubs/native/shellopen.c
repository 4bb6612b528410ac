/* Stand-in for the Windows shell's file associations, preloaded into Mono (LD_PRELOAD). Mono's
 * Process.Start runs a URL or a document as a program and never reaches the desktop opener, so
 * this makes a URL, or a help file (.chm, whose name Windows matches without regard to case),
 * look like a program, and runs the opener (xdg-open, found on the PATH) for it instead. */
#define _GNU_SOURCE
#include <ctype.h>
#include <dirent.h>
#include <dlfcn.h>
#include <libgen.h>
#include <limits.h>
#include <stdio.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>
#include <unistd.h>

/* The URL in a path such as "/current/dir/http://host/page", or NULL. */
static const char *url_in(const char *path)
{
    const char *sep = strstr(path, "://");
    if (!sep)
        return NULL;
    const char *start = sep;
    while (start > path && isalpha((unsigned char)start[-1]))
        start--;
    return start < sep ? start : NULL;
}

/* Finds a help file whose name matches path's but for case; its path goes to found. */
static int help_file(const char *path, char *found)
{
    char dir[PATH_MAX], name[PATH_MAX];
    size_t n = strlen(path);
    if (n < 5 || n >= PATH_MAX || strcasecmp(path + n - 4, ".chm") != 0)
        return 0;
    strcpy(dir, path);
    strcpy(name, path);
    DIR *d = opendir(dirname(dir));
    if (!d)
        return 0;
    const char *base = basename(name);
    struct dirent *e;
    int ok = 0;
    while (!ok && (e = readdir(d)))
        if (strcasecmp(e->d_name, base) == 0)
            ok = snprintf(found, PATH_MAX, "%s/%s", dir, e->d_name) < PATH_MAX;
    closedir(d);
    return ok;
}

/* What the opener is to open for this path, or NULL when the path is not associated. */
static const char *associated(const char *path, char *found)
{
    const char *url = url_in(path);
    if (url)
        return url;
    return help_file(path, found) ? found : NULL;
}

int access(const char *path, int mode)
{
    static int (*real)(const char *, int);
    char found[PATH_MAX];
    if (!real)
        real = (int (*)(const char *, int))dlsym(RTLD_NEXT, "access");
    if (associated(path, found))
        return 0;
    return real(path, mode);
}

int stat(const char *path, struct stat *buf)
{
    static int (*real)(const char *, struct stat *);
    char found[PATH_MAX];
    if (!real)
        real = (int (*)(const char *, struct stat *))dlsym(RTLD_NEXT, "stat");
    const char *target = associated(path, found);
    if (target == found)
        return real(found, buf);
    if (target) {
        memset(buf, 0, sizeof *buf);
        buf->st_mode = S_IFREG | 0755;
        return 0;
    }
    return real(path, buf);
}

int execve(const char *path, char *const argv[], char *const envp[])
{
    static int (*real)(const char *, char *const[], char *const[]);
    char found[PATH_MAX];
    if (!real)
        real = (int (*)(const char *, char *const[], char *const[]))dlsym(RTLD_NEXT, "execve");
    const char *target = associated(path, found);
    if (target) {
        char *const open[] = {"xdg-open", (char *)target, NULL};
        return execvpe("xdg-open", open, envp);
    }
    return real(path, argv, envp);
}
