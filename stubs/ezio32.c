/* Stand-in for GoDEX's Windows driver DLL (Ezio32.dll) and the printer on its USB port.
   Each call appends one line, what the printer receives, to the file that the environment
   variable EZIO32_OUT names. Build: gcc -shared -fPIC -o src/bin/Debug/net48/libEzio32.so stubs/ezio32.c */
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>

static int put(const char *format, ...)
{
    const char *path = getenv("EZIO32_OUT");
    FILE *out = path ? fopen(path, "a") : NULL;
    va_list args;
    if (!out)
        return 0;
    va_start(args, format);
    vfprintf(out, format, args);
    va_end(args);
    fputc('\n', out);
    fclose(out);
    return 1;
}

int openport(const char *port) { return put("openport %s", port); }

int closeport(void) { return put("closeport"); }

int sendcommand(const char *command) { return put("%s", command); }

int setup(int length, int darkness, int speed, int mode, int gap, int blacktop)
{
    return put("setup %d,%d,%d,%d,%d,%d", length, darkness, speed, mode, gap, blacktop);
}

int ecTextOut(int x, int y, int height, const char *font, const char *text)
{
    return put("ecTextOut %d,%d,%d,%s,%s", x, y, height, font, text);
}
