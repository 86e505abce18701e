/* Stand-in for the Windows shell32.dll: only ShellExecuteExA, built as libshell32.so, which
   Mono loads in its place. It starts lpFile with lpParameters (a .NET .exe through mono) and,
   where fMask asks, hands the child's process handle back through kernel32's stand-in. The
   verb runas marks the child as elevated with STUB_ELEVATED=1, which the firewall's stand-in
   reads. The structure is the program's own declaration of it, with 32-bit handles. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <fcntl.h>
#include <stdio.h>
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

void *StubProcessHandle(pid_t pid, int exit_code_pipe);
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
    int exit_code[2];
    Dl_info self;
    char fd[16];
    if (pipe2(exit_code, O_CLOEXEC) != 0 || !dladdr((void *)ShellExecuteExA, &self)) { SetLastError((uint32_t)errno); free(parameters); return 0; }
    fcntl(exit_code[0], F_SETFL, O_NONBLOCK);
    pid_t pid = fork();
    if (pid == 0) {
        snprintf(fd, sizeof fd, "%d", exit_code[1]);
        fcntl(exit_code[1], F_SETFD, 0);
        setenv("STUB_EXIT_FD", fd, 1);
        setenv("LD_PRELOAD", self.dli_fname, 1);
        if (info->lpVerb && strcmp(info->lpVerb, "runas") == 0) setenv("STUB_ELEVATED", "1", 1);
        if (info->lpDirectory && *info->lpDirectory && chdir(info->lpDirectory) != 0) _exit(127);
        execvp(argv[0], argv);
        _exit(127);
    }
    free(parameters);
    close(exit_code[1]);
    if (pid < 0) { SetLastError((uint32_t)errno); close(exit_code[0]); return 0; }
    info->hInstApp = 42;
    if (info->fMask & SEE_MASK_NOCLOSEPROCESS) info->hProcess = (int32_t)(intptr_t)StubProcessHandle(pid, exit_code[0]);
    else close(exit_code[0]);
    return 1;
}

/* In a child that ShellExecuteExA started, where this library is preloaded: this machine keeps
   8 bits of an exit code and Windows 32, so the child hands Mono's whole exit code back over
   the pipe that STUB_EXIT_FD names. */
__attribute__((destructor)) static void hand_back_exit_code(void)
{
    const char *fd = getenv("STUB_EXIT_FD");
    int32_t (*code)(void) = (int32_t (*)(void))dlsym(RTLD_DEFAULT, "mono_environment_exitcode_get");
    if (fd && code) {
        int32_t value = code();
        if (write(atoi(fd), &value, sizeof value) != sizeof value) return;
    }
}
