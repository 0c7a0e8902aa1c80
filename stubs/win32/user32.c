/* Stand-in for the user32.dll entry points that the parts bind with Declare/DllImport. There
   are no native windows under Mono's Windows Forms: window calls are plain and report success. */
#include <stdint.h>

intptr_t SetParent(intptr_t child, intptr_t parent) { (void)child; return parent; }
int MoveWindow(intptr_t hwnd, int x, int y, int w, int h, int repaint) {
    (void)hwnd; (void)x; (void)y; (void)w; (void)h; (void)repaint; return 1;
}
