/*
 * Stand-in for ala32.dll, a Windows DLL that is not to be had here. modMain calls two of its
 * entry points at the start:
 *   IsVista                  1: the system is Vista or later (this one is treated as such)
 *   GetProcessIntegrityLevel the process's integrity level: TOKEN_HIGH (3) when elevated
 *                            (root), else TOKEN_MEDIUM (2)
 * Built by stubs/NativeStubs.targets with gcc into libala32.so beside the program.
 */
#include <unistd.h>

int IsVista(void) { return 1; }

int GetProcessIntegrityLevel(void) { return geteuid() == 0 ? 3 : 2; }
