/*
 * Stand-in for the kernel32.dll profile (INI file) calls that IniFile declares:
 * GetPrivateProfileStringA, GetPrivateProfileIntA and WritePrivateProfileStringA
 * (its all-null form is the flush that IniFile calls). Windows is not here, so this
 * library does the same work on INI files and is reached through a dllmap in each
 * program's .config. Sections and keys are found without regard to case, values are
 * trimmed, a missing key gives the default, an existing key is rewritten in place, a
 * new key goes to the end of its section and a new section or file is created.
 */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

/* The programs build paths with backslashes, as on Windows. */
static char *unix_path(const char *path)
{
    char *p = strdup(path), *c;
    for (c = p; *c; c++)
        if (*c == '\\')
            *c = '/';
    return p;
}

static char *read_file(const char *path, long *len)
{
    char *p = unix_path(path), *buf = NULL;
    FILE *f = fopen(p, "rb");
    free(p);
    *len = 0;
    if (!f)
        return NULL;
    fseek(f, 0, SEEK_END);
    *len = ftell(f);
    fseek(f, 0, SEEK_SET);
    buf = malloc(*len + 1);
    *len = (long)fread(buf, 1, *len, f);
    buf[*len] = 0;
    fclose(f);
    return buf;
}

/* Copies s[0..n) without the blanks around it. */
static void trimmed(const char *s, long n, const char **out, long *outn)
{
    while (n > 0 && isspace((unsigned char)*s)) { s++; n--; }
    while (n > 0 && isspace((unsigned char)s[n - 1])) n--;
    *out = s;
    *outn = n;
}

static int same(const char *a, long n, const char *b)
{
    return (long)strlen(b) == n && strncasecmp(a, b, n) == 0;
}

/*
 * Walks the lines of buf. For the key in the section it sets *vstart/*vlen to the trimmed
 * value and *line/*lineend to the whole line. *secend is where a new key of the section
 * goes (after its last non-blank line), or -1 when the section is missing.
 */
static int find_key(const char *buf, long len, const char *app, const char *key,
                    const char **vstart, long *vlen, long *line, long *lineend, long *secend)
{
    long pos = 0, start, end;
    int insec = 0;
    *secend = -1;
    if (len >= 3 && memcmp(buf, "\xEF\xBB\xBF", 3) == 0)
        pos = 3;
    while (pos < len) {
        const char *t;
        long tn;
        start = pos;
        while (pos < len && buf[pos] != '\n') pos++;
        end = pos;
        if (pos < len) pos++;
        trimmed(buf + start, end - start, &t, &tn);
        if (tn > 0 && t[0] == '[') {
            const char *name = t + 1;
            long nn = 0;
            while (nn < tn - 1 && name[nn] != ']') nn++;
            trimmed(name, nn, &name, &nn);
            insec = same(name, nn, app);
            if (insec)
                *secend = pos;
            continue;
        }
        if (!insec || tn == 0)
            continue;
        *secend = pos;
        if (t[0] == ';')
            continue;
        {
            const char *eq = memchr(t, '=', tn);
            const char *k;
            long kn;
            if (!eq)
                continue;
            trimmed(t, eq - t, &k, &kn);
            if (key && same(k, kn, key)) {
                trimmed(eq + 1, tn - (eq + 1 - t), vstart, vlen);
                *line = start;
                *lineend = pos;
                return 1;
            }
        }
    }
    return 0;
}

unsigned int GetPrivateProfileStringA(const char *app, const char *key, const char *def,
                                      char *ret, unsigned int size, const char *file)
{
    long len, vlen, line, lineend, secend;
    const char *v;
    char *buf = read_file(file, &len);
    if (size == 0)
        return 0;
    if (buf && app && find_key(buf, len, app, key, &v, &vlen, &line, &lineend, &secend)) {
        if (vlen > (long)size - 1) vlen = size - 1;
        memcpy(ret, v, vlen);
    } else {
        if (!def) def = "";
        trimmed(def, strlen(def), &v, &vlen);
        if (vlen > (long)size - 1) vlen = size - 1;
        memmove(ret, v, vlen);
    }
    ret[vlen] = 0;
    free(buf);
    return (unsigned int)vlen;
}

unsigned int GetPrivateProfileIntA(const char *app, const char *key, int def, const char *file)
{
    char value[64];
    if (GetPrivateProfileStringA(app, key, "", value, sizeof value, file) == 0)
        return (unsigned int)def;
    return (unsigned int)strtol(value, NULL, 10);
}

int WritePrivateProfileStringA(const char *app, const char *key, const char *value, const char *file)
{
    long len, vlen, line = 0, lineend = 0, secend;
    const char *v;
    const char *nl;
    char *buf, *p;
    FILE *f;
    int found;

    if (!app && !key && !value)
        return 1; /* flush: every write below goes straight to the file */
    if (!app || !key)
        return 0;
    buf = read_file(file, &len);
    if (!buf) {
        buf = calloc(1, 1);
        len = 0;
    }
    nl = (len == 0 || strstr(buf, "\r\n")) ? "\r\n" : "\n";
    found = find_key(buf, len, app, key, &v, &vlen, &line, &lineend, &secend);
    p = unix_path(file);
    f = fopen(p, "wb");
    free(p);
    if (!f) {
        free(buf);
        return 0;
    }
    if (found) {
        fwrite(buf, 1, line, f);
        if (value)
            fprintf(f, "%s=%s%s", key, value, nl);
        fwrite(buf + lineend, 1, len - lineend, f);
    } else if (!value) {
        fwrite(buf, 1, len, f);
    } else if (secend >= 0) {
        fwrite(buf, 1, secend, f);
        if (secend > 0 && buf[secend - 1] != '\n')
            fputs(nl, f);
        fprintf(f, "%s=%s%s", key, value, nl);
        fwrite(buf + secend, 1, len - secend, f);
    } else {
        fwrite(buf, 1, len, f);
        if (len > 0 && buf[len - 1] != '\n')
            fputs(nl, f);
        fprintf(f, "[%s]%s%s=%s%s", app, nl, key, value, nl);
    }
    fclose(f);
    free(buf);
    return 1;
}
