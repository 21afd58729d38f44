/* Stand-in for the three kernel32 functions that showReport90 declares, not Windows' own:
   src/showReport90.vbproj builds it into libkernel32.so, which Mono loads for Lib "kernel32".
   The INI rules are those that ReadINI and WriteINI rest on. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <time.h>

unsigned int GetTickCount(void)
{
    struct timespec t;
    clock_gettime(CLOCK_MONOTONIC, &t);
    return (unsigned int)(t.tv_sec * 1000 + t.tv_nsec / 1000000);
}

static void trim(const char **s, size_t *n)
{
    while (*n && strchr(" \t\r", **s)) (*s)++, (*n)--;
    while (*n && strchr(" \t\r", (*s)[*n - 1])) (*n)--;
}

/* A name in the file matches whatever its case. */
static int same(const char *s, size_t n, const char *name)
{
    trim(&s, &n);
    return n == strlen(name) && strncasecmp(s, name, n) == 0;
}

/* A backslash in the path is a separator, as on Windows. The file's text, or NULL when it is missing. */
static char *slurp(const char *file, char *path)
{
    long n;
    char *t;
    FILE *f;
    snprintf(path, 4096, "%s", file);
    for (char *c = path; *c; c++) if (*c == '\\') *c = '/';
    if (!(f = fopen(path, "rb"))) return NULL;
    fseek(f, 0, SEEK_END);
    n = ftell(f);
    rewind(f);
    t = calloc(n + 1, 1);
    fread(t, 1, n, f);
    fclose(f);
    return t;
}

/* 2: the key's line is [*b, *e); 1: the section ends with its last non-blank line at *b = *e; 0: no section. */
static int find(const char *t, const char *sec, const char *key, size_t *b, size_t *e)
{
    int in = 0, found = 0;
    size_t p = 0;
    while (t[p]) {
        size_t s = p, n;
        const char *l = t + p, *c;
        while (t[p] && t[p] != '\n') p++;
        n = p - s;
        trim(&l, &n);
        if (n && *l == '[') {
            if (in) break;
            c = memchr(l, ']', n);
            if ((in = c && same(l + 1, c - l - 1, sec))) found = 1, *b = *e = p;
        } else if (in && n) {
            c = memchr(l, '=', n);
            if (c && same(l, c - l, key)) { *b = s; *e = p; return 2; }
            *b = *e = p;
        }
        if (t[p]) p++;
    }
    return found;
}

int GetPrivateProfileStringA(const char *sec, const char *key, const char *def, char *out, int size, const char *file)
{
    char path[4096], *t = slurp(file, path);
    const char *v = def ? def : "";
    size_t b, e, n = strlen(v);
    if (t && find(t, sec, key, &b, &e) == 2) {
        v = (char *)memchr(t + b, '=', e - b) + 1;
        n = t + e - v;
        trim(&v, &n);
    }
    if (n >= (size_t)size) n = size - 1;
    memcpy(out, v, n);
    out[n] = 0;
    free(t);
    return (int)n;
}

/* Replaces the key's value in place, else adds the key at the end of its section, else adds the section. */
int WritePrivateProfileStringA(const char *sec, const char *key, const char *val, const char *file)
{
    char path[4096], *t = slurp(file, path);
    size_t b, e, len;
    int r;
    FILE *f;
    if (!t) t = calloc(1, 1);
    len = strlen(t);
    r = find(t, sec, key, &b, &e);
    if (!(f = fopen(path, "wb"))) { free(t); return 0; }
    if (r == 0)
        fprintf(f, "%s%s[%s]\n%s=%s\n", t, len && t[len - 1] != '\n' ? "\n" : "", sec, key, val);
    else
        fprintf(f, "%.*s%s%s=%s%s", (int)b, t, r == 1 ? "\n" : "", key, val, t + e);
    fclose(f);
    free(t);
    return 1;
}
