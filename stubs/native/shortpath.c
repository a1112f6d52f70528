/* Stand-in for kernel32's GetShortPathName on Linux, where paths have no short form: the canonical path of
   an existing path, as the Windows call gives. Returns its length, the size needed when the buffer is too
   small, or 0 when the path does not exist. */
#include <limits.h>
#include <stdlib.h>
#include <string.h>

int GetShortPathName(const char *path, char *shortPath, int length)
{
    char full[PATH_MAX];
    if (realpath(path, full) == NULL)
        return 0;
    int n = (int)strlen(full);
    if (n >= length)
        return n + 1;
    strcpy(shortPath, full);
    return n;
}
