/*
 * user32.c - a stand-in for the Windows DLL user32.dll, for Mono on Linux.
 * Mono resolves Lib "user32" to libuser32.so beside the program; stubs/NativeStubs.targets builds
 * this file there. Only the entry points that torteBex's frmMsgBox calls are here.
 */

#define SM_CYCAPTION  4
#define SM_CXBORDER   5
#define SM_CYBORDER   6
#define SM_CXDLGFRAME 7
#define SM_CYDLGFRAME 8

/* The window-frame metrics of a Windows dialog at 96 dpi. Like Windows, an index it does not
   know gives 0 (the screen sizes belong to the X server; callers take them from Screen). */
int GetSystemMetrics(int nIndex)
{
    switch (nIndex) {
    case SM_CYCAPTION:  return 19;
    case SM_CXBORDER:
    case SM_CYBORDER:   return 1;
    case SM_CXDLGFRAME:
    case SM_CYDLGFRAME: return 3;
    default:            return 0;
    }
}

/* Called only to set or clear topmost (SWP_NOMOVE | SWP_NOSIZE). The window manager here offers
   no Z-order call for it, so this does nothing and reports success (nonzero) as Windows does. */
int SetWindowPos(void *hwnd, int hWndInsertAfter, int x, int y, int cx, int cy, int wFlags)
{
    (void)hwnd; (void)hWndInsertAfter; (void)x; (void)y; (void)cx; (void)cy; (void)wFlags;
    return 1;
}
