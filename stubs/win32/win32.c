/* Stand-in for the kernel32 and user32 calls that the installer makes off Windows:
   GetPrivateProfileStringA reads an ini file as Windows does; SendMessageA only answers,
   since Mono gives no window handle to send to. */
#include <ctype.h>
#include <stdio.h>
#include <string.h>
#include <strings.h>

static char *trim(char *s)
{
    char *end;
    while (isspace((unsigned char)*s)) s++;
    end = s + strlen(s);
    while (end > s && isspace((unsigned char)end[-1])) *--end = '\0';
    return s;
}

static unsigned copy_out(const char *value, char *out, unsigned size)
{
    unsigned len = (unsigned)strlen(value);
    if (size == 0) return 0;
    if (len > size - 1) len = size - 1;
    memcpy(out, value, len);
    out[len] = '\0';
    return len;
}

unsigned GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                                  char *out, unsigned size, const char *file)
{
    char path[4096], line[4096], found[4096], *p, *eq;
    int in_section = 0, hit = 0;
    FILE *f;

    snprintf(path, sizeof path, "%s", file ? file : "");
    for (p = path; *p; p++)
        if (*p == '\\') *p = '/';

    f = fopen(path, "r");
    if (f && section && key) {
        while (!hit && fgets(line, sizeof line, f)) {
            p = trim(line);
            if (*p == '[') {
                eq = strchr(p, ']');
                if (eq) *eq = '\0';
                in_section = strcasecmp(trim(p + 1), section) == 0;
            } else if (in_section && (eq = strchr(p, '=')) != NULL) {
                *eq = '\0';
                if (strcasecmp(trim(p), key) == 0) {
                    snprintf(found, sizeof found, "%s", trim(eq + 1));
                    hit = 1;
                }
            }
        }
    }
    if (f) fclose(f);
    if (hit) return copy_out(found, out, size);
    snprintf(found, sizeof found, "%s", def ? def : "");
    return copy_out(trim(found), out, size);
}

int SendMessageA(void *hwnd, int msg, void *wparam, void *lparam)
{
    (void)hwnd; (void)msg; (void)wparam; (void)lparam;
    return 0;
}
