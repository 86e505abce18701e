/* Stand-in for the Windows Ws2_32.dll: only the socket calls that the worker makes, built as
   libWs2_32.so, which Mono loads in its place. Each hands on to this machine's sockets, with
   Windows' option levels, option values and hostent layout translated. */
/* This machine's own declarations of the same names are moved aside, and its calls are made
   as system calls, so that no name here stands for two functions. */
#define gethostbyname system_gethostbyname
#define socket system_socket
#define setsockopt system_setsockopt
#define connect system_connect
#define send system_send
#define recv system_recv
#define htons system_htons
#define ntohl system_ntohl
#include <netdb.h>
#include <netinet/in.h>
#include <stdint.h>
#include <string.h>
#include <sys/socket.h>
#include <sys/syscall.h>
#include <sys/time.h>
#include <unistd.h>
#undef gethostbyname
#undef socket
#undef setsockopt
#undef connect
#undef send
#undef recv
#undef htons
#undef ntohl

#define WIN_SOL_SOCKET 0xFFFF
#define WIN_SO_SNDTIMEO 0x1005
#define WIN_SO_RCVTIMEO 0x1006
#define INVALID_SOCKET 0xFFFFFFFFu

struct win_hostent { char *h_name; char **h_aliases; short h_addrtype; short h_length; char **h_addr_list; };

struct wsadata { uint16_t wVersion, wHighVersion, iMaxSockets, iMaxUdpDg; char *lpVendorInfo; char szDescription[257]; char szSystemStatus[129]; };

int WSAStartup(uint16_t version, struct wsadata *data)
{
    memset(data, 0, sizeof *data);
    data->wVersion = data->wHighVersion = version;
    strcpy(data->szDescription, "Sockets of this machine");
    strcpy(data->szSystemStatus, "Running");
    return 0;
}

int WSACleanup(void) { return 0; }

struct win_hostent *gethostbyname(const char *name)
{
    static __thread struct win_hostent answer;
    static __thread char address[16];
    static __thread char *addresses[2];
    struct addrinfo hints = { 0 }, *found;
    hints.ai_family = AF_INET;
    hints.ai_socktype = SOCK_STREAM;
    if (getaddrinfo(name, NULL, &hints, &found) != 0) return NULL;
    memcpy(address, &((struct sockaddr_in *)found->ai_addr)->sin_addr, 4);
    freeaddrinfo(found);
    addresses[0] = address;
    addresses[1] = NULL;
    answer.h_name = (char *)name;
    answer.h_aliases = addresses + 1;
    answer.h_addrtype = AF_INET;
    answer.h_length = 4;
    answer.h_addr_list = addresses;
    return &answer;
}

uint32_t socket(int family, int type, int protocol)
{
    int s = (int)syscall(SYS_socket, family, type, protocol);
    return s < 0 ? INVALID_SOCKET : (uint32_t)s;
}

/* Windows gives a time-out as a DWORD of milliseconds; this machine takes a timeval. */
int setsockopt(uint32_t s, int level, int name, const char *value, int length)
{
    if (level == WIN_SOL_SOCKET && (name == WIN_SO_RCVTIMEO || name == WIN_SO_SNDTIMEO) && length >= 4) {
        uint32_t ms;
        memcpy(&ms, value, 4);
        struct timeval tv = { ms / 1000, (ms % 1000) * 1000 };
        return (int)syscall(SYS_setsockopt, (int)s, SOL_SOCKET, name == WIN_SO_RCVTIMEO ? SO_RCVTIMEO : SO_SNDTIMEO, &tv, sizeof tv);
    }
    return (int)syscall(SYS_setsockopt, (int)s, level == WIN_SOL_SOCKET ? SOL_SOCKET : level, name, value, length);
}

int connect(uint32_t s, const struct sockaddr *address, int length) { return (int)syscall(SYS_connect, (int)s, address, length); }
int send(uint32_t s, const char *data, int length, int flags) { return (int)syscall(SYS_sendto, (int)s, data, (size_t)length, flags | MSG_NOSIGNAL, NULL, 0); }
int recv(uint32_t s, char *data, int length, int flags) { return (int)syscall(SYS_recvfrom, (int)s, data, (size_t)length, flags, NULL, NULL); }
int closesocket(uint32_t s) { return close((int)s); }
uint16_t htons(uint16_t v) { return (uint16_t)((v >> 8) | (v << 8)); }
uint32_t ntohl(uint32_t v) { return __builtin_bswap32(v); }
