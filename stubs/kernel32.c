/*
 * Stand-in for the Windows kernel32 functions that Form1 declares:
 * CreateToolhelp32Snapshot, Process32First, Process32Next and CloseHandle,
 * built to libkernel32.so and read from /proc. A snapshot holds one entry per
 * process: th32ProcessID is its id and szExeFile the file name of its
 * /proc/<id>/exe (empty where that can't be read).
 */
#include <ctype.h>
#include <dirent.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

#define MAX_PATH 260
#define INVALID_HANDLE_VALUE ((intptr_t)-1)

typedef struct {
    uint32_t dwSize;
    uint32_t cntUsage;
    uint32_t th32ProcessID;
    uintptr_t th32DefaultHeapID;
    uint32_t th32ModuleID;
    uint32_t cntThreads;
    uint32_t th32ParentProcessID;
    int32_t pcPriClassBase;
    uint32_t dwFlags;
    char szExeFile[MAX_PATH];
} PROCESSENTRY32;

typedef struct {
    int count, next;
    uint32_t pids[];
} Snapshot;

intptr_t CreateToolhelp32Snapshot(uint32_t dwFlags, uint32_t th32ProcessID)
{
    DIR *dir = opendir("/proc");
    struct dirent *e;
    Snapshot *snap;
    int size = 256;

    (void)dwFlags;
    (void)th32ProcessID;
    if (!dir)
        return INVALID_HANDLE_VALUE;
    snap = malloc(sizeof *snap + size * sizeof(uint32_t));
    if (!snap) {
        closedir(dir);
        return INVALID_HANDLE_VALUE;
    }
    snap->count = snap->next = 0;
    while ((e = readdir(dir)) != NULL) {
        Snapshot *bigger;
        if (!isdigit((unsigned char)e->d_name[0]))
            continue;
        if (snap->count == size) {
            bigger = realloc(snap, sizeof *snap + 2 * size * sizeof(uint32_t));
            if (!bigger)
                break;
            snap = bigger;
            size *= 2;
        }
        snap->pids[snap->count++] = (uint32_t)strtoul(e->d_name, NULL, 10);
    }
    closedir(dir);
    return (intptr_t)snap;
}

int Process32Next(intptr_t hSnapshot, PROCESSENTRY32 *lppe)
{
    Snapshot *snap = (Snapshot *)hSnapshot;
    char link[64], target[4096];
    const char *name;
    ssize_t n;
    uint32_t dwSize;

    if (snap->next >= snap->count)
        return 0;
    dwSize = lppe->dwSize;
    memset(lppe, 0, sizeof *lppe);
    lppe->dwSize = dwSize;
    lppe->th32ProcessID = snap->pids[snap->next++];
    snprintf(link, sizeof link, "/proc/%u/exe", lppe->th32ProcessID);
    n = readlink(link, target, sizeof target - 1);
    if (n > 0) {
        target[n] = '\0';
        name = strrchr(target, '/');
        name = name ? name + 1 : target;
        snprintf(lppe->szExeFile, MAX_PATH, "%.259s", name);
    }
    return 1;
}

int Process32First(intptr_t hSnapshot, PROCESSENTRY32 *lppe)
{
    ((Snapshot *)hSnapshot)->next = 0;
    return Process32Next(hSnapshot, lppe);
}

int CloseHandle(intptr_t hObject)
{
    free((Snapshot *)hObject);
    return 1;
}
