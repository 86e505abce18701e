/* Stand-in for the Windows shell32.dll: only ShellExecuteExA, built as libshell32.so, which
   Mono loads in its place. It starts lpFile with lpParameters (a .NET .exe through mono) and,
   where fMask asks, hands the child's process handle back through kernel32's stand-in. The
   verb runas marks the child as elevated with STUB_ELEVATED=1, which the firewall's stand-in
   reads. The structure is the program's own declaration of it, with 32-bit handles. */
#include <errno.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

#define SEE_MASK_NOCLOSEPROCESS 0x40
#define ERROR_FILE_NOT_FOUND 2

struct shellexecuteinfo {
    int32_t cbSize, fMask, hwnd;
    const char *lpVerb, *lpFile, *lpParameters, *lpDirectory;
    int32_t nShow, hInstApp, lpIDList;
    const char *lpClass;
    int32_t hkeyClass, dwHotKey, hIcon, hProcess;
};

void *StubProcessHandle(pid_t pid);
void SetLastError(uint32_t code);

int ShellExecuteExA(struct shellexecuteinfo *info)
{
    if (!info->lpFile || access(info->lpFile, F_OK) != 0) { SetLastError(ERROR_FILE_NOT_FOUND); return 0; }
    char *argv[64];
    int argc = 0;
    size_t n = strlen(info->lpFile);
    if (n > 4 && strcmp(info->lpFile + n - 4, ".exe") == 0) argv[argc++] = "mono";
    argv[argc++] = (char *)info->lpFile;
    char *parameters = strdup(info->lpParameters ? info->lpParameters : "");
    for (char *p = strtok(parameters, " "); p && argc < 63; p = strtok(NULL, " ")) argv[argc++] = p;
    argv[argc] = NULL;
    pid_t pid = fork();
    if (pid == 0) {
        if (info->lpVerb && strcmp(info->lpVerb, "runas") == 0) setenv("STUB_ELEVATED", "1", 1);
        if (info->lpDirectory && *info->lpDirectory && chdir(info->lpDirectory) != 0) _exit(127);
        execvp(argv[0], argv);
        _exit(127);
    }
    free(parameters);
    if (pid < 0) { SetLastError((uint32_t)errno); return 0; }
    info->hInstApp = 42;
    info->hProcess = (info->fMask & SEE_MASK_NOCLOSEPROCESS) ? (int32_t)(intptr_t)StubProcessHandle(pid) : 0;
    return 1;
}
