/* Shared by the native stand-ins: appends one line a call to the file that RADIO_STANDIN_LOG
   names, and records nothing when it is unset. */
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>

static void record(const char *format, ...)
{
    const char *path = getenv("RADIO_STANDIN_LOG");
    FILE *log;
    va_list args;
    if (path == NULL || (log = fopen(path, "a")) == NULL)
        return;
    va_start(args, format);
    vfprintf(log, format, args);
    va_end(args);
    fputc('\n', log);
    fclose(log);
}
