/* Stand-in for the two INI calls that the updater takes from kernel32.dll (a Windows DLL):
 * GetPrivateProfileStringA and WritePrivateProfileStringA, with Windows' file naming (backslashes,
 * names in any case). Mono routes kernel32.dll here through the dllmap line in App.config. */
#include <ctype.h>
#include <dirent.h>
#include <libgen.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>

/* The file's path with '/' for '\', and the name found in its folder in any case. */
static void resolve(const char *name, char *out, size_t size) {
    struct stat st;
    snprintf(out, size, "%s", name);
    for (char *p = out; *p; p++) if (*p == '\\') *p = '/';
    if (stat(out, &st) == 0) return;
    char dir[4096], base[1024];
    snprintf(dir, sizeof dir, "%s", out); snprintf(base, sizeof base, "%s", out);
    char *d = dirname(dir), *b = basename(base);
    DIR *h = opendir(d);
    if (!h) return;
    for (struct dirent *e; (e = readdir(h));)
        if (strcasecmp(e->d_name, b) == 0) { snprintf(out, size, "%s/%s", d, e->d_name); break; }
    closedir(h);
}

static char *load(const char *path) {
    FILE *f = fopen(path, "rb");
    if (!f) return NULL;
    fseek(f, 0, SEEK_END); long n = ftell(f); fseek(f, 0, SEEK_SET);
    char *s = malloc(n + 1);
    n = (long)fread(s, 1, n, f); s[n] = 0; fclose(f);
    return s;
}

/* Span of s[a..b) with the spaces at both ends left out. */
static void trim(const char *s, int *a, int *b) {
    while (*a < *b && isspace((unsigned char)s[*a])) (*a)++;
    while (*b > *a && isspace((unsigned char)s[*b - 1])) (*b)--;
}

static int same(const char *s, int a, int b, const char *name) {
    return (int)strlen(name) == b - a && strncasecmp(s + a, name, b - a) == 0;
}

/* Finds the key in the section. Sets *sec_end to where the section's last line ends (-1: no such
 * section), *line..*line_end to the key's line and *val..*val_end to its value; returns 1 if found. */
static int find(const char *s, const char *section, const char *key, int *sec_end,
                int *line, int *line_end, int *val, int *val_end) {
    int in = 0, n = (int)strlen(s);
    *sec_end = -1;
    for (int p = 0; p < n;) {
        int e = p; while (e < n && s[e] != '\n') e++;
        int a = p, b = e; trim(s, &a, &b);
        if (a < b && s[a] == '[') {
            int c = b; while (c > a && s[c - 1] != ']') c--;
            int x = a + 1, y = c > a ? c - 1 : b; trim(s, &x, &y);
            in = same(s, x, y, section);
            if (in) *sec_end = e < n ? e + 1 : e;
        } else if (in && a < b) {
            *sec_end = e < n ? e + 1 : e;
            const char *eq = memchr(s + a, '=', b - a);
            if (eq) {
                int k = a, ke = (int)(eq - s); trim(s, &k, &ke);
                if (same(s, k, ke, key)) {
                    *line = p; *line_end = e < n ? e + 1 : e;
                    *val = (int)(eq - s) + 1; *val_end = b; trim(s, val, val_end);
                    return 1;
                }
            }
        }
        p = e + 1;
    }
    return 0;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def, char *buf, int size,
                             const char *file) {
    char path[4096];
    if (!buf || size <= 0) return 0;
    resolve(file ? file : "", path, sizeof path);
    char *s = load(path);
    const char *v = def ? def : "";
    int len = (int)strlen(v), se, l, le, va, ve;
    if (s && section && key && find(s, section, key, &se, &l, &le, &va, &ve)) { v = s + va; len = ve - va; }
    if (len > size - 1) len = size - 1;
    memcpy(buf, v, len); buf[len] = 0;
    free(s);
    return len;
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value, const char *file) {
    char path[4096];
    if (!section || !key || !file) return 0;
    resolve(file, path, sizeof path);
    char *s = load(path);
    if (!s) s = calloc(1, 1);
    const char *nl = strstr(s, "\r\n") || !*s ? "\r\n" : "\n";
    size_t n = strlen(s), cap = n + strlen(section) + strlen(key) + (value ? strlen(value) : 0) + 16;
    char *out = malloc(cap), *o = out;
    int se, l, le, va, ve;
    if (find(s, section, key, &se, &l, &le, &va, &ve)) {
        o += sprintf(o, "%.*s%s=%s%s%s", l, s, key, value ? value : "", nl, s + le);
    } else if (se >= 0) {
        int end = se;
        o += sprintf(o, "%.*s", end, s);
        if (end > 0 && s[end - 1] != '\n') o += sprintf(o, "%s", nl);
        o += sprintf(o, "%s=%s%s%s", key, value ? value : "", nl, s + end);
    } else {
        o += sprintf(o, "%s", s);
        if (n > 0 && s[n - 1] != '\n') o += sprintf(o, "%s", nl);
        o += sprintf(o, "[%s]%s%s=%s%s", section, nl, key, value ? value : "", nl);
    }
    FILE *f = fopen(path, "wb");
    int ok = f && fwrite(out, 1, o - out, f) == (size_t)(o - out);
    if (f) fclose(f);
    free(s); free(out);
    return ok;
}
