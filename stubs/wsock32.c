/*
 * Stand-in for wsock32.dll, a Windows DLL that is not to be had here. Only the entry points of
 * albeVex's public declarations are here:
 *   inet_addr   pelrobexDotNetLib.InetAddr: a dotted address in network byte order, INADDR_NONE
 *               (-1) where the text is none; handed on to the C library's inet_aton
 *   WSAStartup  cWinInet.WSAStartup: there is no Winsock to start, so it reports version 2.2 and
 *               success (0)
 * Built by stubs/NativeStubs.targets with gcc into libwsock32.so beside the program.
 */
#include <arpa/inet.h>

unsigned int inet_addr(const char *cp)
{
    struct in_addr addr;
    return inet_aton(cp, &addr) ? addr.s_addr : INADDR_NONE;
}

/* lpWSAData starts with wVersion and wHighVersion; the rest is left as the caller set it. */
int WSAStartup(unsigned short wVersionRequested, unsigned short *lpWSAData)
{
    (void)wVersionRequested;
    lpWSAData[0] = 0x0202;
    lpWSAData[1] = 0x0202;
    return 0;
}
