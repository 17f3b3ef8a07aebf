/* Stand-in for the Win32 screen calls (User32.dll GetDC/ReleaseDC, gdi32.dll GetDeviceCaps) that
   LMTabCtl makes. Mono on Linux has neither DLL; LMTabCtl.dll.config maps both names to this
   library. The screen is a plain 96 dpi device. */
#define LOGPIXELSX 88
#define LOGPIXELSY 90

int GetDC(void *hwnd) { (void)hwnd; return 1; }

int ReleaseDC(void *hwnd, void *hdc) { (void)hwnd; return hdc != 0; }

int GetDeviceCaps(void *hdc, int index)
{
    (void)hdc;
    return (index == LOGPIXELSX || index == LOGPIXELSY) ? 96 : 0;
}
