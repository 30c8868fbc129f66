/*
 * Stand-in for the few user32 calls the add-in makes, for running under Mono where there is no
 * user32. ElvoVio.dll.config maps "user32" and "user32.dll" to this library. There are no windows
 * here: calls that ask for a window get none, calls that act on one do nothing. GetActiveWindow
 * is the exception: it reports a window, because the pane's timer closes every open drop-down
 * once a second while the host has no active window.
 */
#include <stdint.h>

intptr_t GetActiveWindow(void) { return 1; }

intptr_t GetForegroundWindow(void) { return 0; }

int SetForegroundWindow(intptr_t hWnd) { (void)hWnd; return 0; }

intptr_t SendMessage(intptr_t hWnd, int msg, intptr_t wParam, void *lParam)
{
    (void)hWnd; (void)msg; (void)wParam; (void)lParam;
    return 0;
}

intptr_t SendMessageA(intptr_t hWnd, int msg, intptr_t wParam, void *lParam)
{
    return SendMessage(hWnd, msg, wParam, lParam);
}

intptr_t SendMessageW(intptr_t hWnd, int msg, intptr_t wParam, void *lParam)
{
    return SendMessage(hWnd, msg, wParam, lParam);
}

/* No window, so no title: the buffer gets an empty string and the length is 0. */
int GetWindowTextA(intptr_t hWnd, char *text, int max)
{
    (void)hWnd;
    if (text && max > 0) text[0] = 0;
    return 0;
}

int GetWindowText(intptr_t hWnd, char *text, int max)
{
    return GetWindowTextA(hWnd, text, max);
}

int GetWindowTextW(intptr_t hWnd, uint16_t *text, int max)
{
    (void)hWnd;
    if (text && max > 0) text[0] = 0;
    return 0;
}
