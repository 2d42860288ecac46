/*
 * Stands in for the Windows shell32.dll entry point the main menu (039) calls to open a web page or
 * a document with its associated program. No such associations exist here: ShellExecute opens
 * nothing and answers 2 (file not found), as Windows does for a file it cannot open.
 */
#include <stdint.h>

intptr_t ShellExecuteA(void *hwnd, const char *operation, const char *file, const char *parameters, const char *directory, int showCmd)
{
    return 2;
}
