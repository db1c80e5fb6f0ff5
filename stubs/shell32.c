/*
 * Stand-in for shell32.dll under Mono on Linux: ExtractIcon (as ExtractIconA and ExtractIconW,
 * for the Ansi and Unicode declarations).
 *
 * An icon handle (HICON) is a Windows object; Mono's Icon.FromHandle cannot take one here, and
 * no native icon objects exist to hand out. The answer is therefore the one Windows gives for a
 * file with no icon at that index: NULL (and 0 icons when the index -1 asks for the count). The
 * caller then shows its generic image.
 */
#include <stddef.h>

void *ExtractIconA(void *hInst, const char *lpszExeFileName, unsigned nIconIndex)
{
    (void)hInst; (void)lpszExeFileName; (void)nIconIndex;
    return NULL;
}

void *ExtractIconW(void *hInst, const void *lpszExeFileName, unsigned nIconIndex)
{
    (void)hInst; (void)lpszExeFileName; (void)nIconIndex;
    return NULL;
}
