/* Stand-in for the four Windows kernel32 functions that BelneZo declares, built as
 * libkernel32.so for Mono: environment variables, INI file reading and writing, and the
 * processor count and page size. It is not Windows' kernel32. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

/* Length without the terminating zero when it fits; else the size needed; 0 when unset. */
unsigned int GetEnvironmentVariableA(const char *name, char *buf, unsigned int size)
{
    const char *v = getenv(name);
    size_t n;
    if (!v)
        return 0;
    n = strlen(v);
    if (n + 1 > size)
        return (unsigned int)(n + 1);
    memcpy(buf, v, n + 1);
    return (unsigned int)n;
}

static char *unix_path(const char *file)
{
    char *p = strdup(file), *c;
    for (c = p; *c; c++)
        if (*c == '\\')
            *c = '/';
    return p;
}

static char *trim(char *s)
{
    char *e;
    while (*s == ' ' || *s == '\t')
        s++;
    e = s + strlen(s);
    while (e > s && (e[-1] == ' ' || e[-1] == '\t' || e[-1] == '\r' || e[-1] == '\n'))
        *--e = 0;
    return s;
}

/* A "[name]" line gives 1 and sets *in to whether it names section; else 0. */
static int section_line(char *line, const char *section, int *in)
{
    char *s = trim(line), *e = strchr(s, ']');
    if (*s != '[' || !e)
        return 0;
    *e = 0;
    *in = strcasecmp(s + 1, section) == 0;
    return 1;
}

/* The value when line is "key=value" for this key, else NULL. */
static char *key_value(char *line, const char *key)
{
    char *eq = strchr(line, '=');
    if (!eq)
        return NULL;
    *eq = 0;
    if (strcasecmp(trim(line), key) != 0) {
        *eq = '=';
        return NULL;
    }
    return trim(eq + 1);
}

unsigned int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                                      char *buf, unsigned int size, const char *file)
{
    char line[4096], *path = unix_path(file), *v;
    const char *found = def ? def : "";
    int in = 0;
    FILE *f = fopen(path, "r");
    free(path);
    while (f && fgets(line, sizeof line, f)) {
        if (section_line(line, section, &in) || !in)
            continue;
        if ((v = key_value(line, key))) {
            found = v;
            break;
        }
    }
    if (f)
        fclose(f);
    if (size == 0)
        return 0;
    strncpy(buf, found, size - 1);
    buf[size - 1] = 0;
    return (unsigned int)strlen(buf);
}

/* Replaces the key's line or adds it to the section, which is added at the end if missing. */
int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *file)
{
    char line[4096], copy[4096], *path = unix_path(file), *tmp = malloc(strlen(path) + 5);
    int in = 0, done = 0, seen = 0;
    FILE *f = fopen(path, "r"), *out;
    sprintf(tmp, "%s.new", path);
    out = fopen(tmp, "w");
    while (out && f && fgets(line, sizeof line, f)) {
        strcpy(copy, line);
        if (section_line(copy, section, &in) || !in || done) {
            /* Leaving the section without the key: add it at the section's end. */
            if (seen && !in && !done) {
                fprintf(out, "%s=%s\n", key, value);
                done = 1;
            }
            seen |= in;
            fputs(line, out);
        } else if (key_value(copy, key)) {
            fprintf(out, "%s=%s\n", key, value);
            done = 1;
        } else {
            fputs(line, out);
        }
    }
    if (out && !done && !seen)
        fprintf(out, "[%s]\n", section);
    if (out && !done)
        fprintf(out, "%s=%s\n", key, value);
    if (f)
        fclose(f);
    done = out && fclose(out) == 0 && rename(tmp, path) == 0;
    free(tmp);
    free(path);
    return done;
}

/* The nine 32-bit fields of SYSTEM_INFO as BelneZo declares it. */
typedef struct {
    unsigned int dwOemId, dwPageSize, lpMinimumApplicationAddress, lpMaximumApplicationAddress,
        dwActiveProcessorMask, dwNumberOfProcessors, dwProcessorType, dwAllocationGranularity,
        dwReserved;
} SYSTEM_INFO;

void GetSystemInfo(SYSTEM_INFO *info)
{
    long n = sysconf(_SC_NPROCESSORS_ONLN);
    memset(info, 0, sizeof *info);
    info->dwPageSize = (unsigned int)sysconf(_SC_PAGESIZE);
    info->dwNumberOfProcessors = (unsigned int)(n > 0 ? n : 1);
    info->dwAllocationGranularity = 65536;
}
