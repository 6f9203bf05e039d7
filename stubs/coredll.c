/* Stand-in for Windows CE's coredll, for running off the device: GetDiskFreeSpaceEx only,
   as DeviceMemoryInfo declares it, answered from statvfs of the path. */
#include <stdlib.h>
#include <string.h>
#include <sys/statvfs.h>

int GetDiskFreeSpaceEx(const char *path, long long *freeBytesAvailable,
                       long long *totalBytes, long long *totalFreeBytes)
{
    struct statvfs fs;
    char *unixPath = strdup(path);
    char *p;
    int ok;

    for (p = unixPath; *p; p++)
        if (*p == '\\')
            *p = '/';
    ok = statvfs(unixPath, &fs) == 0;
    free(unixPath);
    if (!ok)
        return 0; /* errno stays set for Marshal.GetLastWin32Error */
    *freeBytesAvailable = (long long)fs.f_bavail * fs.f_frsize;
    *totalBytes = (long long)fs.f_blocks * fs.f_frsize;
    *totalFreeBytes = (long long)fs.f_bfree * fs.f_frsize;
    return 1;
}
