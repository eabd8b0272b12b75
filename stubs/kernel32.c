/* Stand-in for GetShortPathNameA of the Windows DLL kernel32, built into libkernel32.so beside
   RENTAREN.exe. This system has no short 8.3 names, so a path's short form is the path itself:
   it is copied into the buffer and its length returned. A buffer too small for it and its
   terminating null gets nothing, and the length it needs is returned. */
#include <string.h>

unsigned int GetShortPathNameA(const char *longPath, char *shortPath, unsigned int bufferLength)
{
    size_t length = strlen(longPath);
    if (length + 1 > bufferLength)
        return (unsigned int)(length + 1);
    memcpy(shortPath, longPath, length + 1);
    return (unsigned int)length;
}
