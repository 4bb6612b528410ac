/* Stand-in for GetKernelModeProcesses.dll: lists this machine's loaded kernel modules, from
 * /proc/modules or else /sys/module. Strings are UTF-16, as the program's Unicode
 * declarations marshal them; each buffer holds 1024 characters. */
#include <dirent.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define MAX_DRIVERS 4096
#define BUFFER_CHARS 1024

static char *names[MAX_DRIVERS];
static unsigned long addresses[MAX_DRIVERS];
static int count;

static int by_name(const void *a, const void *b)
{
    return strcmp(*(char *const *)a, *(char *const *)b);
}

int GetKernelModeProcesses(void)
{
    char line[512], name[256];
    unsigned long address;
    while (count)
        free(names[--count]);
    FILE *f = fopen("/proc/modules", "r");
    if (f) {
        while (count < MAX_DRIVERS && fgets(line, sizeof line, f)) {
            if (sscanf(line, "%255s %*s %*s %*s %*s %lx", name, &address) < 1)
                continue;
            addresses[count] = address;
            names[count++] = strdup(name);
        }
        fclose(f);
        return 1;
    }
    DIR *d = opendir("/sys/module");
    if (!d)
        return 0;
    struct dirent *e;
    while (count < MAX_DRIVERS && (e = readdir(d)))
        if (e->d_name[0] != '.') {
            addresses[count] = 0;
            names[count++] = strdup(e->d_name);
        }
    closedir(d);
    qsort(names, count, sizeof *names, by_name);
    return 1;
}

int GetNumDrives(void)
{
    return count;
}

static void put(uint16_t *buffer, const char *text)
{
    int i = 0;
    for (; text[i] && i < BUFFER_CHARS - 1; i++)
        buffer[i] = (unsigned char)text[i];
    buffer[i] = 0;
}

int GetDriverInfo(int index, void **driverIndex, uint16_t *driverId, uint16_t *baseName, uint16_t *fileName)
{
    char text[BUFFER_CHARS];
    if (index < 0 || index >= count)
        return 0;
    *driverIndex = (void *)addresses[index];
    put(driverId, names[index]);
    snprintf(text, sizeof text, "%s.ko", names[index]);
    put(baseName, text);
    snprintf(text, sizeof text, "/sys/module/%s", names[index]);
    put(fileName, text);
    return 1;
}
