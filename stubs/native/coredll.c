/* Stand-in for the phone's coredll.dll (a device), laid out as coredll.dll and Coredll.dll.
   SetCapture records a handle and returns the one before, GetCapture returns it, and
   SetForegroundWindow answers TRUE for a non-zero handle. SetSystemTime writes the time that it is
   given to clock.txt and never touches this machine's clock. LoadLibrary answers a non-zero handle
   and FreeLibrary takes it back. LocalAlloc, LocalFree and LocalReAlloc are zeroed calloc, free
   and realloc. */
#include "phone.h"

typedef struct {
    unsigned short wYear, wMonth, wDayOfWeek, wDay, wHour, wMinute, wSecond, wMilliseconds;
} SYSTEMTIME;

static void *capture;

void *SetCapture(void *hWnd)
{
    void *before = capture;
    capture = hWnd;
    return before;
}

void *GetCapture(void)
{
    return capture;
}

int SetForegroundWindow(void *hWnd)
{
    return hWnd != NULL;
}

int SetSystemTime(const SYSTEMTIME *time)
{
    FILE *clock = phone_open("clock.txt", "w");
    if (!clock)
        return 0;
    fprintf(clock, "%04u-%02u-%02u %02u:%02u:%02u.%03u\n", time->wYear, time->wMonth, time->wDay,
            time->wHour, time->wMinute, time->wSecond, time->wMilliseconds);
    fclose(clock);
    return 1;
}

void *LoadLibrary(const char *lpLibFileName)
{
    return (void *)1;
}

void FreeLibrary(void *hLibModule)
{
}

void *LocalAlloc(unsigned int uFlags, unsigned int uBytes)
{
    return calloc(1, uBytes);
}

void *LocalFree(void *hMem)
{
    free(hMem);
    return NULL;
}

void *LocalReAlloc(void *hMem, unsigned int uBytes, unsigned int uFlags)
{
    return realloc(hMem, uBytes);
}
