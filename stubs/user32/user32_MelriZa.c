/*
 * Stands in for the user32.dll caret calls the displays (027 MelriZa) make when a measure box's or
 * LED's read-only text takes the focus. There are no Windows windows here (the text boxes are
 * Mono's own), so there is no system caret to hide or show: both fail, as on a window that is not
 * the caret's owner.
 * DestroyIcon is called on the handle of a window icon made from a bitmap; Mono's icon handles are
 * not user32 icons, so there is nothing here to destroy.
 */
int HideCaret(void *hwnd) { return 0; }
int ShowCaret(void *hwnd) { return 0; }
int DestroyIcon(void *hIcon) { return 0; }
