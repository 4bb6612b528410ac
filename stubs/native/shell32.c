/* Stand-in for the Windows shell32.dll functions that the program calls: there are no icons in
 * files here, and the "properties" verb reports on stderr the file that it was asked for (and
 * appends it to the file that OPENED_LOG names, as stubs/bin/xdg-open does). */
#include <stdio.h>
#include <stdint.h>
#include <stdlib.h>

typedef struct {
    int cbSize, fMask, hwnd;
    const uint16_t *lpVerb, *lpFile, *lpParameters, *lpDirectory;
    int nShow, hInstApp, lpIDList;
    const char *lpClass;
    int hkeyClass, dwHotKey, hIcon, hProcess;
} SHELLEXECUTEINFO;

void *ExtractIconA(void *instance, const char *file, int index)
{
    return NULL;
}

static void print_utf16(FILE *out, const uint16_t *s)
{
    for (; s && *s; s++) {
        unsigned c = *s;
        if (c >= 0xD800 && c < 0xDC00 && s[1] >= 0xDC00 && s[1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (*++s - 0xDC00);
        if (c < 0x80)
            fputc(c, out);
        else if (c < 0x800)
            fprintf(out, "%c%c", 0xC0 | c >> 6, 0x80 | (c & 0x3F));
        else if (c < 0x10000)
            fprintf(out, "%c%c%c", 0xE0 | c >> 12, 0x80 | (c >> 6 & 0x3F), 0x80 | (c & 0x3F));
        else
            fprintf(out, "%c%c%c%c", 0xF0 | c >> 18, 0x80 | (c >> 12 & 0x3F), 0x80 | (c >> 6 & 0x3F), 0x80 | (c & 0x3F));
    }
}

static void report(FILE *out, SHELLEXECUTEINFO *sei)
{
    print_utf16(out, sei->lpVerb);
    fputc(' ', out);
    print_utf16(out, sei->lpFile);
    fputc('\n', out);
    fflush(out);
}

int ShellExecuteEx(SHELLEXECUTEINFO *sei)
{
    fputs("ShellExecuteEx: ", stderr);
    report(stderr, sei);
    const char *log = getenv("OPENED_LOG");
    FILE *f = log && *log ? fopen(log, "a") : NULL;
    if (f) {
        report(f, sei);
        fclose(f);
    }
    return 1;
}
