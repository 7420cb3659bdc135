/* Stands in for kernel32.dll's GetPrivateProfileString (ANSI), which SysReports' GeneralLib.GetIniValue declares, so Mono's P/Invoke reads the INI file on Linux. */
#include <stdio.h>
#include <string.h>
#include <strings.h>

static void trim(char *s)
{
    char *p = s;
    size_t n;
    while (*p == ' ' || *p == '\t') p++;
    if (p != s) memmove(s, p, strlen(p) + 1);
    n = strlen(s);
    while (n > 0 && (s[n - 1] == ' ' || s[n - 1] == '\t' || s[n - 1] == '\r' || s[n - 1] == '\n')) s[--n] = 0;
}

/* Copies src into dst (size chars with the terminator) and returns the number of chars copied. */
static unsigned copy_out(char *dst, unsigned size, const char *src)
{
    size_t n = strlen(src);
    if (n > size - 1) n = size - 1;
    memcpy(dst, src, n);
    dst[n] = 0;
    return (unsigned)n;
}

/* The value of key in [app] of the INI file, else def; returns the length copied into ret. */
unsigned GetPrivateProfileString(const char *app, const char *key, const char *def,
                                 char *ret, unsigned size, const char *file)
{
    char path[4096], line[4096];
    int in_section = 0;
    FILE *f;
    size_t i;

    if (ret == NULL || size == 0) return 0;
    /* Windows takes "\" as the path separator. */
    snprintf(path, sizeof path, "%s", file ? file : "");
    for (i = 0; path[i]; i++) if (path[i] == '\\') path[i] = '/';
    f = fopen(path, "r");
    if (f != NULL && app != NULL && key != NULL) {
        while (fgets(line, sizeof line, f) != NULL) {
            char *eq;
            trim(line);
            if (line[0] == '[') {
                char *end = strchr(line, ']');
                if (end != NULL) *end = 0;
                trim(line + 1);
                in_section = strcasecmp(line + 1, app) == 0;
            } else if (in_section && line[0] != ';' && (eq = strchr(line, '=')) != NULL) {
                *eq = 0;
                trim(line);
                trim(eq + 1);
                if (strcasecmp(line, key) == 0) {
                    fclose(f);
                    return copy_out(ret, size, eq + 1);
                }
            }
        }
    }
    if (f != NULL) fclose(f);
    return copy_out(ret, size, def ? def : "");
}

unsigned GetPrivateProfileStringA(const char *app, const char *key, const char *def,
                                  char *ret, unsigned size, const char *file)
{
    return GetPrivateProfileString(app, key, def, ret, size, file);
}
