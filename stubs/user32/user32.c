/*
 * Stands in for the Windows user32.dll entry points GallaNor declares, which Mono lacks. There are
 * no other windows here: finding a window finds none, sending a message reaches nobody (0), window
 * texts are empty. RegisterWindowMessage does the real thing within the process: each distinct
 * name gets its own message id from 0xC000 on, the same name the same id.
 */
#include <stdint.h>
#include <string.h>
#include <strings.h>
#include <pthread.h>

#define MAX_MESSAGES 512
#define NAME_LEN 128

static char names[MAX_MESSAGES][NAME_LEN];
static int count;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

unsigned int RegisterWindowMessageA(const char *name)
{
    unsigned int id = 0;
    if (name == NULL || name[0] == '\0') return 0;
    pthread_mutex_lock(&lock);
    for (int i = 0; i < count && id == 0; i++)
        if (strcasecmp(names[i], name) == 0) id = 0xC000u + (unsigned int)i;
    if (id == 0 && count < MAX_MESSAGES) {
        strncpy(names[count], name, NAME_LEN - 1);
        id = 0xC000u + (unsigned int)count++;
    }
    pthread_mutex_unlock(&lock);
    return id;
}

/* The same under its undecorated name (a C# declaration naming the entry point RegisterWindowMessage). */
unsigned int RegisterWindowMessage(const char *name) { return RegisterWindowMessageA(name); }

void *FindWindowA(const char *className, const char *windowName) { return NULL; }
void *GetDesktopWindow(void) { return NULL; }
void *GetWindow(void *hwnd, unsigned int cmd) { return NULL; }
int GetClassNameA(void *hwnd, char *buffer, int max) { if (buffer && max > 0) buffer[0] = '\0'; return 0; }
int GetWindowTextA(void *hwnd, char *buffer, int max) { if (buffer && max > 0) buffer[0] = '\0'; return 0; }
int GetWindowTextLengthA(void *hwnd) { return 0; }
intptr_t SendMessageA(void *hwnd, int msg, intptr_t wParam, intptr_t lParam) { return 0; }
intptr_t SendMessage(void *hwnd, int msg, intptr_t wParam, void *lParam) { return 0; }
intptr_t SendMessageW(void *hwnd, int msg, intptr_t wParam, void *lParam) { return 0; }
intptr_t SendMessageTimeoutA(void *hwnd, int msg, intptr_t wParam, intptr_t lParam, int flags, int timeout, intptr_t *result)
{
    if (result) *result = 0;
    return 0;
}

/* IxneLor (036): no monitor is found for a window, and a window's z-order is not changed. */
void *MonitorFromWindow(void *hwnd, unsigned int flags) { return NULL; }
int SetWindowPos(void *hwnd, void *after, int x, int y, int cx, int cy, unsigned int flags) { return 0; }

/* The main menu (039): no key is down (GetKeyState as for TalvaLor), no window is in the foreground, a window has no scroll bar,
 * the screen is at 96 dpi, system parameters and shutting Windows down are refused, and marking the
 * process DPI aware succeeds (there is no scaling to turn off). */
short GetAsyncKeyState(int key) { return 0; }
void *GetForegroundWindow(void) { return NULL; }
int GetScrollRange(void *hwnd, int bar, int *minPos, int *maxPos)
{
    if (minPos) *minPos = 0;
    if (maxPos) *maxPos = 0;
    return 0;
}
int GetScrollPos(void *hwnd, int bar) { return 0; }
int SystemParametersInfoA(unsigned int action, unsigned int param, void *pvParam, unsigned int winIni) { return 0; }
unsigned int GetDpiForSystem(void) { return 96; }
int ExitWindowsEx(unsigned int flags, unsigned int reason) { return 0; }
int SetProcessDPIAware(void) { return 1; }

/* TorriRix.WindowInfo: there are no top-level windows to enumerate (the callback is never called)
 * and no window has a title. */
int EnumWindows(void *enumProc, intptr_t lParam) { return 1; }
int GetWindowTextW(void *hwnd, uint16_t *buffer, int max) { if (buffer && max > 0) buffer[0] = 0; return 0; }
int GetWindowTextLengthW(void *hwnd) { return 0; }

/* TalvaLor's programmer: no window exists (IsWindow 0), a posted message reaches nobody (0), no key is
   held down (GetKeyState 0). */
int IsWindow(void *hwnd) { return 0; }
intptr_t PostMessageA(void *hwnd, int msg, int wParam, int lParam) { return 0; }
short GetKeyState(int key) { return 0; }
