/*
 * Stand-in, off Windows, for the few Windows API functions the project calls through P/Invoke:
 * kernel32's ReadFile, WriteFile and SetFilePointer (Talmezo.Common.NativeFileReaderWriter),
 * shfolder's SHGetFolderPath (Teldelix.CommonDirs) and powrprof's SetSuspendState
 * (Teldelix.Shutdown). The dllmap entries in the .dll.config files beside the assemblies send
 * those DLLs here. Under Mono a FileStream's handle value is the Unix file descriptor.
 * SetSuspendState only reports what it was asked: nothing here suspends the machine.
 */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

#define CSIDL_DESKTOPDIRECTORY 0x10
#define E_FAIL ((int32_t)0x80004005)

int32_t ReadFile(intptr_t handle, void *bytes, int32_t numBytesToRead, int32_t *numBytesRead, void *overlapped)
{
    ssize_t n = read((int)handle, bytes, (size_t)numBytesToRead);
    *numBytesRead = n < 0 ? 0 : (int32_t)n;
    return n < 0 ? 0 : 1;
}

int32_t WriteFile(intptr_t handle, const void *bytes, int32_t numBytesToWrite, int32_t *numBytesWritten, void *overlapped)
{
    ssize_t n = write((int)handle, bytes, (size_t)numBytesToWrite);
    *numBytesWritten = n < 0 ? 0 : (int32_t)n;
    return n < 0 ? 0 : 1;
}

/* Returns the low 32 bits of the new position and puts the high ones in *hi, or -1 on failure. */
int32_t SetFilePointer(intptr_t handle, int32_t lo, int32_t *hi, int32_t origin)
{
    int64_t offset = hi ? ((int64_t)*hi << 32) | (uint32_t)lo : lo;
    int whence = origin == 1 ? SEEK_CUR : origin == 2 ? SEEK_END : SEEK_SET;
    off_t position = lseek((int)handle, (off_t)offset, whence);
    if (position < 0)
        return -1;
    if (hi)
        *hi = (int32_t)((int64_t)position >> 32);
    return (int32_t)position;
}

/* Only the user's desktop has a counterpart here; any other folder fails with an empty buffer. */
int32_t SHGetFolderPath(intptr_t hwndOwner, int32_t nFolder, intptr_t hToken, int32_t dwFlags, char *path)
{
    const char *desktop = getenv("XDG_DESKTOP_DIR");
    const char *home = getenv("HOME");
    path[0] = '\0';
    if (nFolder != CSIDL_DESKTOPDIRECTORY)
        return E_FAIL;
    if (desktop && *desktop)
        snprintf(path, 260, "%s", desktop);
    else if (home)
        snprintf(path, 260, "%s/Desktop", home);
    else
        return E_FAIL;
    return 0;
}

int32_t SetSuspendState(int32_t hibernate, int32_t forceCritical, int32_t disableWakeEvent)
{
    fprintf(stderr, "SetSuspendState hibernate=%d force=%d wake=%d\n", hibernate, forceCritical, disableWakeEvent);
    fflush(stderr);
    return 1;
}
