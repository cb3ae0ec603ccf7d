/* Stand-in for the handheld device's coredll, not the device library: only the four window
   calls that frmUpdate.ResizeForm makes, so that the form can open under Mono. It moves no
   window; it keeps the one style value it is given. Built to libcoredll.so beside the program. */
static int style;

void *GetCapture(void) { return 0; }
int GetWindowLong(void *hWnd, int nItem) { return style; }
void SetWindowLong(void *hWnd, int nItem, int nValue) { style = nValue; }
void *MoveWindow(void *hWnd, int x, int y, int width, int height, int repaint) { return 0; }
