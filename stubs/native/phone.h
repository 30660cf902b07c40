/* Stand-in for the phone (a device, not rebuilt here), shared by the native stand-ins in this
   folder: the phone keeps its state as plain text files in the folder named by PHONE_DIR (the
   current directory when it is unset). */
#include <stdio.h>
#include <stdlib.h>

static FILE *phone_open(const char *name, const char *mode)
{
    char path[4096];
    const char *dir = getenv("PHONE_DIR");
    if (dir && *dir)
        snprintf(path, sizeof path, "%s/%s", dir, name);
    else
        snprintf(path, sizeof path, "%s", name);
    return fopen(path, mode);
}
