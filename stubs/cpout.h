/* Stand-in helper shared by the stand-ins for Cp780Lib.dll and Coredll.dll:
 * writes one line of what the printer prints, appended to the file named by
 * CP780_OUT, or to standard output where it is unset. */
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>

static void cp_print(const char *fmt, ...)
{
    const char *path = getenv("CP780_OUT");
    FILE *out = path && *path ? fopen(path, "a") : stdout;
    va_list ap;

    if (!out)
        return;
    va_start(ap, fmt);
    vfprintf(out, fmt, ap);
    va_end(ap);
    fputc('\n', out);
    if (out == stdout)
        fflush(out);
    else
        fclose(out);
}
