/* Stand-in for the Windows kernel32 and advapi32 functions that CreateVDir calls
 * (CreateProcessA, WaitForSingleObject, CloseHandle, RegOpenKeyExA, RegCloseKey).
 * The build makes libkernel32.so and libadvapi32.so from this file, beside CreateVDir.exe.
 * A process handle, and its thread handle, is the child's pid. A registry key is a folder
 * under the folder that the setting REGISTRY_ROOT names, HKEY_LOCAL_MACHINE being its folder HKLM. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <sys/wait.h>
#include <unistd.h>

typedef struct { int hProcess, hThread, dwProcessId, dwThreadId; } PROCESS_INFORMATION;

int CreateProcessA(int app, const char *cmdline, int pa, int ta, int inherit, int flags,
                   int env, int dir, void *startup, PROCESS_INFORMATION *pi)
{
    pid_t pid = fork();
    if (pid < 0)
        return 0;
    if (pid == 0) {
        execl("/bin/sh", "sh", "-c", cmdline, (char *)NULL);
        _exit(127);
    }
    pi->hProcess = pi->hThread = pi->dwProcessId = pid;
    pi->dwThreadId = 0;
    return 1;
}

/* WAIT_TIMEOUT (258) while the process runs, WAIT_OBJECT_0 (0) once it has ended; the caller polls
 * with a timeout of 0. */
int WaitForSingleObject(int handle, int milliseconds)
{
    int status;
    return waitpid(handle, &status, WNOHANG) == 0 ? 258 : 0;
}

int CloseHandle(int handle)
{
    int status;
    waitpid(handle, &status, WNOHANG);
    return 1;
}

int RegOpenKeyExA(unsigned int key, const char *subkey, int options, int sam, int *result)
{
    char path[4096];
    struct stat st;
    const char *root = getenv("REGISTRY_ROOT");
    if (key != 0x80000002u || root == NULL)
        return 6; /* ERROR_INVALID_HANDLE */
    snprintf(path, sizeof path, "%s/HKLM/%s", root, subkey);
    for (char *c = path; *c; c++)
        if (*c == '\\')
            *c = '/';
    if (stat(path, &st) != 0 || !S_ISDIR(st.st_mode))
        return 2; /* ERROR_FILE_NOT_FOUND */
    *result = 1;
    return 0;
}

/* The key handle that RegOpenKeyExA gives holds nothing to release. */
int RegCloseKey(int key)
{
    return 0;
}
