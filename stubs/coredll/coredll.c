/* Stand-in for Windows CE's coredll.dll, with only CeRunAppAtEvent. The device's notification
   registrations live in a text file (NOTIFY_DB, else notify.txt), one "AppName<TAB>event" line each. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

int CeRunAppAtEvent(const char *app, int event)
{
    const char *path = getenv("NOTIFY_DB");
    char *buf, *line;
    size_t len = strlen(app), n = 0;
    FILE *f;
    if (!path)
        path = "notify.txt";
    if (event) {
        if (!(f = fopen(path, "a")))
            return 0;
        n = fprintf(f, "%s\t%d\n", app, event) > 0;
        return !fclose(f) && n;
    }
    buf = calloc(1, 1);
    if ((f = fopen(path, "r"))) {
        fseek(f, 0, SEEK_END);
        n = ftell(f);
        rewind(f);
        buf = realloc(buf, n + 1);
        n = fread(buf, 1, n, f);
        fclose(f);
    }
    buf[n] = 0;
    f = fopen(path, "w");
    for (line = strtok(buf, "\n"); f && line; line = strtok(NULL, "\n"))
        if (strncmp(line, app, len) || line[len] != '\t')
            fprintf(f, "%s\n", line);
    free(buf);
    return f && !fclose(f);
}
