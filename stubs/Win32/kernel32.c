/* Stand-in for the INI file functions of Windows' kernel32.dll (GetPrivateProfileStringA,
   WritePrivateProfileStringA) that modWinApi declares. Mono loads it as libkernel32.so from
   LD_LIBRARY_PATH. Windows INI rules: section and key names compare without letter case, names
   and values are trimmed, paths may use backslashes. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

/* Where a key stands in the file text; offsets are -1 when not found. */
struct ini_pos {
    long sec;           /* just after the section's header line */
    long ins;           /* just after the section's last non-blank line */
    long key_beg, key_end;  /* the key's whole line, with its line end */
    const char *val;
    size_t val_len;
};

/* The path with its backslashes turned into '/'; the caller frees it. */
static char *unix_path(const char *path)
{
    char *p = strdup(path), *c;

    for (c = p; *c; c++)
        if (*c == '\\')
            *c = '/';
    return p;
}

/* The whole file as a string, or NULL when it can't be read; the caller frees it. */
static char *read_file(const char *path)
{
    FILE *f = fopen(path, "rb");
    char *buf;
    long len;

    if (!f)
        return NULL;
    fseek(f, 0, SEEK_END);
    len = ftell(f);
    rewind(f);
    buf = malloc(len + 1);
    len = (long)fread(buf, 1, len, f);
    buf[len] = 0;
    fclose(f);
    return buf;
}

/* The text between s and e without surrounding white space: its start, length in *n. */
static const char *trim(const char *s, const char *e, size_t *n)
{
    while (s < e && isspace((unsigned char)*s))
        s++;
    while (e > s && isspace((unsigned char)e[-1]))
        e--;
    *n = e - s;
    return s;
}

static int same_name(const char *s, size_t n, const char *name)
{
    return n == strlen(name) && strncasecmp(s, name, n) == 0;
}

static void find(const char *buf, const char *section, const char *key, struct ini_pos *p)
{
    const char *line = buf, *next, *e, *s, *c;
    int in = 0;
    size_t n, m;

    p->sec = p->ins = p->key_beg = p->key_end = -1;
    for (; *line; line = next) {
        e = strchr(line, '\n');
        next = e ? e + 1 : line + strlen(line);
        if (!e)
            e = next;
        s = trim(line, e, &n);
        if (n && *s == '[') {
            if (in)
                break;
            c = memchr(s, ']', n);
            if (c) {
                s = trim(s + 1, c, &m);
                if (same_name(s, m, section)) {
                    in = 1;
                    p->sec = p->ins = next - buf;
                }
            }
        } else if (in && n) {
            p->ins = next - buf;
            c = memchr(s, '=', n);
            if (c) {
                const char *k = trim(s, c, &m);
                if (same_name(k, m, key)) {
                    p->key_beg = line - buf;
                    p->key_end = next - buf;
                    p->val = trim(c + 1, s + n, &p->val_len);
                    return;
                }
            }
        }
    }
}

/* Copies the key's value, or lpDefault when the key is missing, NUL-terminated into
   lpReturnedString, cut to nSize - 1 characters; returns the number of characters copied. */
int GetPrivateProfileStringA(const char *lpAppName, const char *lpKeyName, const char *lpDefault,
                             char *lpReturnedString, int nSize, const char *lpFileName)
{
    const char *val = lpDefault ? lpDefault : "";
    size_t n = strlen(val);
    char *path, *buf = NULL;
    struct ini_pos p;

    if (!lpReturnedString || nSize <= 0)
        return 0;
    if (lpAppName && lpKeyName && lpFileName) {
        path = unix_path(lpFileName);
        buf = read_file(path);
        free(path);
        if (buf) {
            find(buf, lpAppName, lpKeyName, &p);
            if (p.key_beg >= 0) {
                val = p.val;
                n = p.val_len;
            }
        }
    }
    if (n > (size_t)nSize - 1)
        n = nSize - 1;
    memcpy(lpReturnedString, val, n);
    lpReturnedString[n] = 0;
    free(buf);
    return (int)n;
}

/* Sets key=value in the section, creating the file, the section and the key as needed; a NULL
   value deletes the key. Returns non-zero on success. */
int WritePrivateProfileStringA(const char *lpAppName, const char *lpKeyName, const char *lpString,
                               const char *lpFileName)
{
    char *path, *buf;
    const char *eol;
    struct ini_pos p;
    long cut_beg, cut_end;
    FILE *f;
    int ok;

    if (!lpAppName || !lpKeyName || !lpFileName)
        return 0;
    path = unix_path(lpFileName);
    buf = read_file(path);
    if (!buf)
        buf = strdup("");
    eol = (!*buf || strstr(buf, "\r\n")) ? "\r\n" : "\n";
    find(buf, lpAppName, lpKeyName, &p);
    if (!lpString && p.key_beg < 0) {
        free(path);
        free(buf);
        return 1;
    }

    f = fopen(path, "wb");
    free(path);
    if (!f) {
        free(buf);
        return 0;
    }
    if (p.key_beg >= 0) {
        cut_beg = p.key_beg;
        cut_end = p.key_end;
    } else {
        cut_beg = cut_end = p.sec >= 0 ? p.ins : (long)strlen(buf);
    }
    fwrite(buf, 1, cut_beg, f);
    if (lpString) {
        if (cut_beg > 0 && buf[cut_beg - 1] != '\n')
            fputs(eol, f);
        if (p.sec < 0)
            fprintf(f, "[%s]%s", lpAppName, eol);
        fprintf(f, "%s=%s%s", lpKeyName, lpString, eol);
    }
    fputs(buf + cut_end, f);
    ok = ferror(f) == 0;
    ok = fclose(f) == 0 && ok;
    free(buf);
    return ok;
}
