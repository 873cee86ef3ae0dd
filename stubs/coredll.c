/* Stand-in for the Windows CE device's coredll.dll: only the two functions that Form1 calls.
   Each call writes one line, the function's name, its argument and its answer, to the file
   named by COREDLL_LOG, or to standard error when that is unset. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>

static FILE *open_log(void)
{
    const char *path = getenv("COREDLL_LOG");
    FILE *log = path ? fopen(path, "a") : NULL;
    return log ? log : stderr;
}

static void close_log(FILE *log)
{
    if (log != stderr)
        fclose(log);
}

/* Loads the driver under lpszDevKey and hands back a new non-zero device handle. */
intptr_t ActivateDevice(const char *lpszDevKey, int32_t dwClientInfo)
{
    static intptr_t lastHandle = 0;
    intptr_t handle = ++lastHandle;
    FILE *log = open_log();
    fprintf(log, "ActivateDevice(%s, %d) = %ld\n", lpszDevKey, dwClientInfo, (long)handle);
    close_log(log);
    return handle;
}

/* Unloads the driver behind hDevice; a 4-byte BOOL, TRUE. */
int32_t DeactivateDevice(intptr_t hDevice)
{
    FILE *log = open_log();
    fprintf(log, "DeactivateDevice(%ld) = 1\n", (long)hDevice);
    close_log(log);
    return 1;
}
