/*
 * Stands in for the Windows gdi32.dll entry point GallaNor's FontModule.FontScale calls, which Mono's
 * libgdiplus lacks. A screen here has no display scaling: its logical and native heights (VERTRES 10,
 * DESKTOPVERTRES 117) are the same, so the scale the caller computes from them is 1; other
 * capabilities are 0 (none).
 */
#include <stdint.h>

int GetDeviceCaps(void *hdc, int index)
{
    (void)hdc;
    return (index == 10 || index == 117) ? 1 : 0;
}
