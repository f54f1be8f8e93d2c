/* Stand-in for kernel32's ini-file calls (GetPrivateProfileStringA, WritePrivateProfileStringA),
 * which are Windows DLL functions and not to be had here. Mapped for "kernel32" with Mono
 * <dllmap> entries. Paths may use backslashes; sections and keys compare without case. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define MAXLINES 4096
#define LINELEN 1024

static void unix_path(const char *in, char *out, size_t n) {
    size_t i;
    for (i = 0; in[i] && i + 1 < n; i++) out[i] = in[i] == '\\' ? '/' : in[i];
    out[i] = 0;
}

static char *trim(char *s) {
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

/* reads the file into lines; returns the count, -1 when it cannot be opened */
static int read_lines(const char *file, char lines[][LINELEN]) {
    char path[LINELEN];
    FILE *f;
    int n = 0;
    unix_path(file, path, sizeof path);
    if (!(f = fopen(path, "r"))) return -1;
    while (n < MAXLINES && fgets(lines[n], LINELEN, f)) {
        lines[n][strcspn(lines[n], "\r\n")] = 0;
        n++;
    }
    fclose(f);
    return n;
}

static int is_section(const char *line, const char *section) {
    char buf[LINELEN], *s;
    strcpy(buf, line);
    s = trim(buf);
    if (*s != '[' || !strchr(s, ']')) return 0;
    if (section == NULL) return 1;
    *strchr(s, ']') = 0;
    return strcasecmp(trim(s + 1), section) == 0;
}

/* the key of a key=value line, or NULL */
static int key_of(const char *line, char *key) {
    const char *eq = strchr(line, '=');
    if (!eq || *line == ';') return 0;
    memcpy(key, line, eq - line);
    key[eq - line] = 0;
    strcpy(key, trim(key));
    return 1;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def, char *ret, int size, const char *file) {
    static char lines[MAXLINES][LINELEN];
    char k[LINELEN];
    const char *value = def ? def : "";
    int n = read_lines(file, lines), i, in = 0, len;
    for (i = 0; i < n; i++) {
        if (is_section(lines[i], NULL)) { in = is_section(lines[i], section); continue; }
        if (in && key_of(lines[i], k) && strcasecmp(k, key) == 0) {
            value = trim(strchr(lines[i], '=') + 1);
            break;
        }
    }
    if (size <= 0) return 0;
    len = (int)strlen(value);
    if (len > size - 1) len = size - 1;
    memcpy(ret, value, len);
    ret[len] = 0;
    return len;
}

/* key NULL deletes the section, value NULL deletes the key */
int WritePrivateProfileStringA(const char *section, const char *key, const char *value, const char *file) {
    static char lines[MAXLINES][LINELEN];
    char path[LINELEN], k[LINELEN];
    int n = read_lines(file, lines), i, in = 0, done = 0;
    FILE *f;
    if (n < 0) n = 0;
    unix_path(file, path, sizeof path);
    if (!(f = fopen(path, "w"))) return 0;
    for (i = 0; i < n; i++) {
        if (is_section(lines[i], NULL)) {
            if (in && !done && key && value) { fprintf(f, "%s=%s\n", key, value); done = 1; }
            in = is_section(lines[i], section);
            if (in && !key) continue;
        } else if (in) {
            if (!key) continue;
            if (key_of(lines[i], k) && strcasecmp(k, key) == 0) {
                if (value && !done) fprintf(f, "%s=%s\n", key, value);
                done = 1;
                continue;
            }
        }
        fprintf(f, "%s\n", lines[i]);
    }
    if (!done && key && value) {
        if (!in) fprintf(f, "[%s]\n", section);
        fprintf(f, "%s=%s\n", key, value);
    }
    fclose(f);
    return 1;
}
