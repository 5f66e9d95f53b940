/* Stand-in for Windows kernel32's GetPrivateProfileString and WritePrivateProfileString,
   so the INI calls of the code run on Linux (.NET finds libkernel32.so beside the program).
   Sections and keys match without regard to case, spaces around keys and values are
   trimmed, and '\' in a path is taken as '/'.
   Build: gcc -shared -fPIC -O2 -o stubs/kernel32/libkernel32.so stubs/kernel32/kernel32.c */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static char *unix_path(const char *p)
{
    char *s = strdup(p), *c;
    for (c = s; *c; c++)
        if (*c == '\\') *c = '/';
    return s;
}

/* The whole file, NUL-terminated; an empty text when it cannot be read. */
static char *read_file(const char *path, long *len)
{
    char *p = unix_path(path), *buf;
    FILE *f = fopen(p, "rb");
    free(p);
    *len = 0;
    if (f && fseek(f, 0, SEEK_END) == 0 && (*len = ftell(f)) < 0) *len = 0;
    buf = malloc(*len + 1);
    if (f) {
        rewind(f);
        *len = (long)fread(buf, 1, *len, f);
        fclose(f);
    }
    buf[*len] = 0;
    return buf;
}

static int is_space(char c) { return c == ' ' || c == '\t' || c == '\r'; }

static void trim(const char **b, const char **e)
{
    while (*b < *e && is_space(**b)) (*b)++;
    while (*e > *b && is_space((*e)[-1])) (*e)--;
}

static int same(const char *b, const char *e, const char *name)
{
    trim(&b, &e);
    return (size_t)(e - b) == strlen(name) && strncasecmp(b, name, e - b) == 0;
}

/* Finds the key line [*ls, *le) of section/key (returns 2), or else the section (returns 1,
   *ins = the end of its last non-blank line), or neither (returns 0). */
static int scan(const char *buf, long len, const char *section, const char *key,
                long *ls, long *le, long *ins)
{
    long p = 0, q;
    int in_sec = 0, found = 0;
    for (; p < len; p = q + 1) {
        const char *b = buf + p, *e, *eq;
        for (q = p; q < len && buf[q] != '\n'; q++) ;
        e = buf + q;
        trim(&b, &e);
        if (b < e && *b == '[') {
            const char *c = memchr(b, ']', e - b);
            if (in_sec) break;
            in_sec = c && same(b + 1, c, section);
            if (in_sec) { found = 1; *ins = q < len ? q + 1 : len; }
        } else if (in_sec && b < e) {
            *ins = q < len ? q + 1 : len;
            eq = memchr(b, '=', e - b);
            if (eq && same(b, eq, key)) {
                *ls = p;
                *le = q < len ? q + 1 : len;
                return 2;
            }
        }
    }
    return found;
}

int GetPrivateProfileString(const char *section, const char *key, const char *def,
                            char *ret, int size, const char *path)
{
    long len, ls, le, ins;
    char *buf = read_file(path, &len);
    const char *v = def ? def : "", *e = v + strlen(v);
    int n;
    if (size <= 0) { free(buf); return 0; }
    if (section && key && scan(buf, len, section, key, &ls, &le, &ins) == 2) {
        v = (const char *)memchr(buf + ls, '=', le - ls) + 1;
        e = buf + le - (buf[le - 1] == '\n');
        trim(&v, &e);
    }
    n = (int)(e - v) < size - 1 ? (int)(e - v) : size - 1;
    memcpy(ret, v, n);
    ret[n] = 0;
    free(buf);
    return n;
}

long WritePrivateProfileString(const char *section, const char *key, const char *val,
                               const char *path)
{
    long len, ls, le, ins;
    char *buf, *p;
    const char *nl;
    FILE *f;
    int r;
    if (!section || !key) return 0;
    buf = read_file(path, &len);
    r = scan(buf, len, section, key, &ls, &le, &ins);
    nl = memchr(buf, '\r', len) ? "\r\n" : "\n"; /* keep the file's line ends */
    if (r == 1) ls = le = ins;
    if (r == 0) ls = le = len;
    p = unix_path(path);
    f = fopen(p, "wb");
    free(p);
    if (!f) { free(buf); return 0; }
    fwrite(buf, 1, ls, f);
    if (r < 2 && ls > 0 && buf[ls - 1] != '\n') fputs(nl, f);
    if (r == 0) fprintf(f, "[%s]%s", section, nl);
    if (val) fprintf(f, "%s=%s%s", key, val, nl); /* no value: the key is removed, as Windows does */
    fwrite(buf + le, 1, len - le, f);
    fclose(f);
    free(buf);
    return 1;
}
