/*
 * Stand-in for the Windows kernel32.dll call WritePrivateProfileStringA, which Mono cannot load here.
 * 035 BaseFunction declares it (Declare ... Lib "kernel32") for SaveSettingIniFile; this library is built
 * as libkernel32.so next to Pelbenor.PingTai.BaseFunction.dll, and Pelbenor.PingTai.BaseFunction.dll.config
 * maps "kernel32" to it for Mono.
 *
 * It does what the Windows call does with an ini file:
 *   key and value given  -> the key in the section is replaced, or added at the end of the section;
 *                           a missing section is added at the end of the file, a missing file is created;
 *   value NULL           -> the key is removed;
 *   key NULL             -> the whole section is removed;
 *   section NULL         -> nothing to write (Windows flushes its cache): returns nonzero, or 0 when a key is given.
 * Section and key names match without regard to case or surrounding blanks. Lines end with CR LF.
 * Backslashes in the path are read as '/', and a leading drive letter ("C:") is dropped.
 * Returns nonzero on success, 0 on failure.
 */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

typedef struct { char **v; size_t n, cap; } lines_t;

static void push(lines_t *l, size_t at, char *s)
{
    if (l->n == l->cap) {
        l->cap = l->cap ? l->cap * 2 : 16;
        l->v = realloc(l->v, l->cap * sizeof(char *));
    }
    memmove(l->v + at + 1, l->v + at, (l->n - at) * sizeof(char *));
    l->v[at] = s;
    l->n++;
}

static void drop(lines_t *l, size_t at)
{
    free(l->v[at]);
    memmove(l->v + at, l->v + at + 1, (l->n - at - 1) * sizeof(char *));
    l->n--;
}

/* The text between the first and last non-blank characters of [s, e). */
static void trim(const char **s, const char **e)
{
    while (*s < *e && isspace((unsigned char)**s)) (*s)++;
    while (*e > *s && isspace((unsigned char)(*e)[-1])) (*e)--;
}

static int same(const char *s, const char *e, const char *name)
{
    size_t len = strlen(name);
    const char *ns = name, *ne = name + len;
    trim(&ns, &ne);
    return (size_t)(e - s) == (size_t)(ne - ns) && strncasecmp(s, ns, (size_t)(e - s)) == 0;
}

/* Section header "[name]": returns 1 and the name's bounds. */
static int header(const char *line, const char **s, const char **e)
{
    const char *a = line, *b = line + strlen(line);
    trim(&a, &b);
    if (b - a < 2 || *a != '[') return 0;
    const char *close = memchr(a, ']', (size_t)(b - a));
    if (!close) return 0;
    *s = a + 1;
    *e = close;
    trim(s, e);
    return 1;
}

/* "key=value" line whose key is name. */
static int is_key(const char *line, const char *name)
{
    const char *eq = strchr(line, '=');
    if (!eq) return 0;
    const char *s = line, *e = eq;
    trim(&s, &e);
    return same(s, e, name);
}

static char *join_key(const char *key, const char *value)
{
    const char *ks = key, *ke = key + strlen(key);
    trim(&ks, &ke);
    size_t kl = (size_t)(ke - ks), vl = strlen(value);
    char *s = malloc(kl + vl + 2);
    memcpy(s, ks, kl);
    s[kl] = '=';
    memcpy(s + kl + 1, value, vl + 1);
    return s;
}

static char *unix_path(const char *path)
{
    char *p = strdup(path), *q;
    for (q = p; *q; q++) if (*q == '\\') *q = '/';
    if (isalpha((unsigned char)p[0]) && p[1] == ':') memmove(p, p + 2, strlen(p + 2) + 1);
    return p;
}

static void read_lines(FILE *f, lines_t *l)
{
    char *buf = NULL;
    size_t cap = 0;
    ssize_t got;
    while ((got = getline(&buf, &cap, f)) >= 0) {
        while (got > 0 && (buf[got - 1] == '\n' || buf[got - 1] == '\r')) buf[--got] = 0;
        push(l, l->n, strdup(buf));
    }
    free(buf);
}

static int write_profile(const char *section, const char *key, const char *value, const char *file)
{
    if (section == NULL) return key == NULL;
    if (file == NULL || *file == 0) return 0;

    char *path = unix_path(file);
    lines_t l = { NULL, 0, 0 };
    FILE *f = fopen(path, "r");
    if (f) { read_lines(f, &l); fclose(f); }

    /* the first section with this name */
    size_t start = l.n, end = l.n, i;
    for (i = 0; i < l.n; i++) {
        const char *s, *e;
        if (header(l.v[i], &s, &e) && same(s, e, section)) { start = i; break; }
    }
    if (start < l.n) {
        for (end = start + 1; end < l.n; end++) {
            const char *s, *e;
            if (header(l.v[end], &s, &e)) break;
        }
    }

    int changed = 0;
    if (key == NULL) {
        if (start < l.n) {
            for (i = end; i > start; i--) drop(&l, i - 1);
            changed = 1;
        }
    } else if (value == NULL) {
        if (start < l.n) {
            for (i = start + 1; i < end; i++) {
                if (is_key(l.v[i], key)) { drop(&l, i); changed = 1; break; }
            }
        }
    } else if (start == l.n) {
        size_t hl = strlen(section);
        char *h = malloc(hl + 3);
        h[0] = '[';
        memcpy(h + 1, section, hl);
        h[hl + 1] = ']';
        h[hl + 2] = 0;
        push(&l, l.n, h);
        push(&l, l.n, join_key(key, value));
        changed = 1;
    } else {
        size_t last = start;
        for (i = start + 1; i < end; i++) {
            if (is_key(l.v[i], key)) break;
            const char *s = l.v[i], *e = s + strlen(s);
            trim(&s, &e);
            if (s < e) last = i;
        }
        if (i < end) {
            /* the key keeps the spelling it has in the file */
            *strchr(l.v[i], '=') = 0;
            char *line = join_key(l.v[i], value);
            free(l.v[i]);
            l.v[i] = line;
        } else {
            push(&l, last + 1, join_key(key, value));
        }
        changed = 1;
    }

    int ok = 1;
    if (changed) {
        f = fopen(path, "w");
        if (!f) ok = 0;
        else {
            for (i = 0; i < l.n; i++) fprintf(f, "%s\r\n", l.v[i]);
            if (fclose(f) != 0) ok = 0;
        }
    }
    for (i = 0; i < l.n; i++) free(l.v[i]);
    free(l.v);
    free(path);
    return ok;
}

/*
 * A VB Declare passes its String arguments so that the callee may change them, and Mono copies each one
 * back by reading as many bytes of the buffer as the string had characters; a UTF-8 buffer with Chinese
 * text then ends inside a character and the copy-back throws. So that the call returns, each buffer is
 * left holding whole characters (and blanks) within that many bytes. The ini file is written first.
 */
static void settle(char *s)
{
    if (s == NULL) return;
    size_t chars = 0, i;
    for (i = 0; s[i]; i++) if (((unsigned char)s[i] & 0xC0) != 0x80) chars++;
    if (i == chars) return;
    size_t keep = 0, at = 0;
    while (at < chars) {
        size_t len = 1;
        while (((unsigned char)s[at + len] & 0xC0) == 0x80) len++;
        if (at + len > chars) break;
        at += len;
        keep = at;
    }
    memset(s + keep, ' ', chars - keep);
    s[chars] = 0;
}

int WritePrivateProfileStringA(char *section, char *key, char *value, char *file)
{
    int result = write_profile(section, key, value, file);
    settle(section);
    settle(key);
    settle(value);
    settle(file);
    return result;
}
