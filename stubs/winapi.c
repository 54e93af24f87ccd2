/* Stand-in for the two Windows DLL functions QuickFind calls, built as libuser32.so and
 * libshell32.so (Mono maps DllImport "user32" / "shell32" to those names; put them on
 * LD_LIBRARY_PATH). The only code here not in Visual Basic, because it replaces native DLLs.
 *
 * GetAsyncKeyState(vKey): a key counts as held down while its virtual-key code is listed in the
 *   text file named by USER32_KEYS (codes separated by blanks, e.g. "17 81" holds Ctrl+Q).
 * SHObjectProperties(hwnd, type, name, page): shows no properties sheet; it prints the file name
 *   and appends it as one line to the file named by SHELL32_LOG (default /tmp/shell32.log). */
#include <stdio.h>
#include <stdlib.h>

int GetAsyncKeyState(int vKey)
{
    const char *name = getenv("USER32_KEYS");
    FILE *f = name ? fopen(name, "r") : NULL;
    int code;
    int down = 0;
    if (!f) return 0;
    while (!down && fscanf(f, "%d", &code) == 1) down = (code == vKey);
    fclose(f);
    return down ? 0x8000 : 0;
}

/* UTF-16 text (as Mono passes a Unicode string) written as UTF-8. */
static void put_utf16(FILE *f, const unsigned short *s)
{
    for (; s && *s; s++) {
        unsigned int c = *s;
        if (c >= 0xD800 && c < 0xDC00 && s[1] >= 0xDC00 && s[1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (*++s - 0xDC00);
        if (c < 0x80) fputc(c, f);
        else if (c < 0x800) fprintf(f, "%c%c", 0xC0 | c >> 6, 0x80 | (c & 0x3F));
        else if (c < 0x10000) fprintf(f, "%c%c%c", 0xE0 | c >> 12, 0x80 | (c >> 6 & 0x3F), 0x80 | (c & 0x3F));
        else fprintf(f, "%c%c%c%c", 0xF0 | c >> 18, 0x80 | (c >> 12 & 0x3F), 0x80 | (c >> 6 & 0x3F), 0x80 | (c & 0x3F));
    }
}

int SHObjectProperties(void *hwnd, unsigned int type, const unsigned short *name, const unsigned short *page)
{
    const char *log = getenv("SHELL32_LOG");
    FILE *f = fopen(log ? log : "/tmp/shell32.log", "a");
    fputs("properties: ", stdout);
    put_utf16(stdout, name);
    fputc('\n', stdout);
    fflush(stdout);
    if (!f) return 0;
    put_utf16(f, name);
    fputc('\n', f);
    fclose(f);
    return 1;
}
