/*
 * Stands in for the Windows shell32.dll entry point the main menu (039) calls to open a web page or
 * a document with its associated program. No such associations exist here: ShellExecute opens
 * nothing and answers 2 (file not found), as Windows does for a file it cannot open.
 * The memory interface (024) asks SHGetFileInfo for the shell's icon and type name of a drive, folder or
 * file: the shell knows none here, so it answers 0 (no information) and fills nothing.
 */
#include <stdint.h>

intptr_t ShellExecuteA(void *hwnd, const char *operation, const char *file, const char *parameters, const char *directory, int showCmd)
{
    return 2;
}

intptr_t SHGetFileInfo(const char *path, unsigned int attributes, void *info, unsigned int size, unsigned int flags)
{
    return 0;
}
