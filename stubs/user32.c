/* Stand-in for Windows' user32, which cannot be had outside Windows.
 * ColorPanel (src/ColorPanel.vb) declares ReleaseCapture and SendMessageA from user32 to let
 * Windows run its own move loop for Moveable and DragMainForm. Under Mono there is no such
 * window manager, so these entry points move nothing: each call writes one line to standard
 * error with its name and arguments, so a run shows which window got WM_NCLBUTTONDOWN (0xA1)
 * with HTCAPTION (2). The build compiles this file into libuser32.so (stubs/user32.targets). */
#include <stdio.h>

void ReleaseCapture(void)
{
    fprintf(stderr, "ReleaseCapture()\n");
}

void SendMessageA(int hWnd, int wMsg, int wParam, int lParam)
{
    fprintf(stderr, "SendMessageA(hWnd=0x%X, wMsg=0x%X, wParam=%d, lParam=%d)\n", hWnd, wMsg, wParam, lParam);
}
