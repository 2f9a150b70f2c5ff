/* Stand-in for Windows' user32.dll, which Mono lacks: the entry points that the client's Declares
 * bind, each returning without effect (no such window, no class name, a click that goes nowhere).
 * Built with: gcc -shared -fPIC -o stubs/libuser32.so stubs/user32.c */
#include <stdint.h>

int ShowWindow(void *hWnd, int nCmdShow) { return 0; }

int GetClassNameA(void *hWnd, char *lpClassName, int nMaxCount)
{
    if (lpClassName && nMaxCount > 0) lpClassName[0] = '\0';
    return 0;
}

void mouse_event(int dwFlags, int dx, int dy, int dwData, intptr_t dwExtraInfo) { }
