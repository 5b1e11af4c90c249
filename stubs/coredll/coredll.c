/*
 * Stand-in for coredll, the Windows CE device's system library, for StockWatch under Mono.
 * Built as libcoredll.so beside StockWatch.exe, where Mono finds it for DllImport "coredll".
 * It holds only what mProcess calls: LocalAlloc and LocalFree allocate and free for real, and
 * ShellExecuteEx prints the file it is asked to open and hands it to xdg-open where there is one.
 */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <spawn.h>

extern char **environ;

#define LMEM_ZEROINIT 0x40

/* The start of mProcess.CSHELLEXECUTEEX in its sequential layout, up to lpFile. */
typedef struct {
    uint32_t cbSize;
    uint32_t fMask;
    void *hwnd;
    const uint16_t *lpVerb;
    const uint16_t *lpFile;
} SHELLEXECUTEINFO;

void *LocalAlloc(int32_t flags, int32_t size)
{
    return (flags & LMEM_ZEROINIT) ? calloc(1, size) : malloc(size);
}

void LocalFree(void *ptr)
{
    free(ptr);
}

/* Returns 1 when the file was handed on (or printed), 0 when there is no file. */
int32_t ShellExecuteEx(SHELLEXECUTEINFO *info)
{
    char file[4096];
    char *argv[] = { "xdg-open", file, NULL };
    pid_t pid;
    size_t n = 0;
    const uint16_t *w;
    if (info == NULL || info->lpFile == NULL)
        return 0;
    /* UTF-16 to UTF-8, one code unit at a time (surrogate pairs are not joined). */
    for (w = info->lpFile; *w && n + 4 < sizeof file; w++) {
        if (*w < 0x80) {
            file[n++] = (char)*w;
        } else if (*w < 0x800) {
            file[n++] = (char)(0xC0 | (*w >> 6));
            file[n++] = (char)(0x80 | (*w & 0x3F));
        } else {
            file[n++] = (char)(0xE0 | (*w >> 12));
            file[n++] = (char)(0x80 | ((*w >> 6) & 0x3F));
            file[n++] = (char)(0x80 | (*w & 0x3F));
        }
    }
    file[n] = 0;
    printf("ShellExecuteEx: %s\n", file);
    fflush(stdout);
    /* Where xdg-open is missing, the spawn fails and the printed line is all that is done. */
    posix_spawnp(&pid, "xdg-open", NULL, NULL, argv, environ);
    return 1;
}
