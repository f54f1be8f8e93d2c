/* Stand-in for the maker's recorder-file access DLLs: the shared parser, handle table and
 * look-ups (see recorderfile_common.h and FORMAT.md). */
#define _GNU_SOURCE
#include "recorderfile_common.h"

#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <time.h>

#define RF_MAX_HANDLES 256

static rf_file *rf_handles[RF_MAX_HANDLES];

static char *rf_trim(char *s) {
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

static FILE *rf_fopen(const char *path) {
    FILE *fp;
    char *p, *c;
    if (path == NULL || *path == 0) return NULL;
    fp = fopen(path, "r");
    if (fp != NULL) return fp;
    /* the callers join paths with backslashes */
    p = strdup(path);
    for (c = p; *c; c++)
        if (*c == '\\') *c = '/';
    fp = fopen(p, "r");
    free(p);
    return fp;
}

int rf_load(const char *path, const char *const *formats, rf_file **out) {
    FILE *fp;
    char *line = NULL, *s, *eq, *sec = NULL;
    size_t cap = 0;
    rf_file *f;
    const char *fmt;
    int first = 1, ok = 0, i;

    *out = NULL;
    fp = rf_fopen(path);
    if (fp == NULL) return RF_NOT_EXIST;
    f = calloc(1, sizeof(rf_file));
    while (getline(&line, &cap, fp) >= 0) {
        s = line;
        if (first && (unsigned char)s[0] == 0xEF && (unsigned char)s[1] == 0xBB && (unsigned char)s[2] == 0xBF) s += 3;
        s = rf_trim(s);
        if (*s == 0 || *s == ';' || *s == '#') continue;
        if (*s == '[' && s[strlen(s) - 1] == ']') {
            s[strlen(s) - 1] = 0;
            free(sec);
            sec = strdup(rf_trim(s + 1));
        } else if (sec != NULL && (eq = strchr(s, '=')) != NULL) {
            *eq = 0;
            f->items = realloc(f->items, (f->n + 1) * sizeof(rf_item));
            f->items[f->n].sec = strdup(sec);
            f->items[f->n].key = strdup(rf_trim(s));
            f->items[f->n].val = strdup(rf_trim(eq + 1));
            f->n++;
        }
        /* a real recorder file (or any other) does not start with [header]: stop reading */
        if (first && (sec == NULL || strcasecmp(sec, "header") != 0)) break;
        first = 0;
    }
    free(line);
    free(sec);
    fclose(fp);
    fmt = rf_get(f, "header", "format");
    for (i = 0; fmt != NULL && formats[i] != NULL; i++)
        if (strcasecmp(fmt, formats[i]) == 0) ok = 1;
    if (!ok) {
        rf_free(f);
        return RF_UNSUPPORT;
    }
    *out = f;
    return RF_OK;
}

void rf_free(rf_file *f) {
    int i;
    if (f == NULL) return;
    for (i = 0; i < f->n; i++) {
        free(f->items[i].sec);
        free(f->items[i].key);
        free(f->items[i].val);
    }
    free(f->items);
    free(f);
}

int rf_open(const char *path, const char *const *formats, int *handle) {
    rf_file *f;
    int r, h;
    if (handle != NULL) *handle = 0;
    r = rf_load(path, formats, &f);
    if (r != RF_OK) return r;
    for (h = 1; h < RF_MAX_HANDLES; h++)
        if (rf_handles[h] == NULL) {
            rf_handles[h] = f;
            if (handle != NULL) *handle = h;
            return RF_OK;
        }
    rf_free(f);
    return RF_NOT_EXIST;
}

rf_file *rf_get_file(int handle) {
    if (handle <= 0 || handle >= RF_MAX_HANDLES) return NULL;
    return rf_handles[handle];
}

int rf_close(int handle) {
    rf_file *f = rf_get_file(handle);
    if (f == NULL) return -1;
    rf_free(f);
    rf_handles[handle] = NULL;
    return 0;
}

const char *rf_get(rf_file *f, const char *sec, const char *key) {
    int i;
    if (f == NULL) return NULL;
    for (i = 0; i < f->n; i++)
        if (strcasecmp(f->items[i].sec, sec) == 0 && strcasecmp(f->items[i].key, key) == 0) return f->items[i].val;
    return NULL;
}

int64_t rf_geti(rf_file *f, const char *sec, const char *key, int64_t def) {
    const char *v = rf_get(f, sec, key);
    return (v == NULL || *v == 0) ? def : strtoll(v, NULL, 0);
}

double rf_getd(rf_file *f, const char *sec, const char *key, double def) {
    const char *v = rf_get(f, sec, key);
    return (v == NULL || *v == 0) ? def : strtod(v, NULL);
}

int rf_has_section(rf_file *f, const char *sec) {
    int i;
    if (f == NULL) return 0;
    for (i = 0; i < f->n; i++)
        if (strcasecmp(f->items[i].sec, sec) == 0) return 1;
    return 0;
}

const char *rf_sec(const char *prefix, int n) {
    static char buf[64];
    snprintf(buf, sizeof buf, "%s%d", prefix, n);
    return buf;
}

int rf_count_sections(rf_file *f, const char *prefix) {
    int n = 0;
    while (rf_has_section(f, rf_sec(prefix, n + 1))) n++;
    return n;
}

const char *rf_item_sec(rf_file *f, const char *prefix, int idx) {
    static char buf[64];
    if (f == NULL || idx < 0) return NULL;
    snprintf(buf, sizeof buf, "%s%d", prefix, idx + 1);
    return rf_has_section(f, buf) ? buf : NULL;
}

int rf_count_channels(rf_file *f, int chType, int def) {
    int i, n = 0, all = rf_count_sections(f, "ch");
    for (i = 1; i <= all; i++)
        if (rf_geti(f, rf_sec("ch", i), "chType", def) == chType) n++;
    return n;
}

int32_t rf_header_item(rf_file *f, const char *key, int n) {
    return (int32_t)rf_list_int(rf_get(f, H, key), n, 0);
}

int rf_list_count(const char *list) {
    int n = 1;
    if (list == NULL || *list == 0) return 0;
    for (; *list; list++)
        if (*list == ',') n++;
    return n;
}

int64_t rf_list_int(const char *list, int n, int64_t def) {
    int64_t v;
    if (n < 0 || rf_list_ints(list, n, 1, &v) != 1) return def;
    return v;
}

int rf_list_ints(const char *list, int start, int num, int64_t *out) {
    int i = 0, got = 0;
    const char *p = list;
    if (list == NULL || *list == 0 || start < 0) return 0;
    while (*p && got < num) {
        if (i >= start) out[got++] = strtoll(p, NULL, 0);
        p = strchr(p, ',');
        if (p == NULL) break;
        p++;
        i++;
    }
    return got;
}

int rf_series(rf_file *f, const char *sec, const char *key, int32_t startNo, int32_t dataNum, const char *timeKey,
              int32_t *startTime, const char *subKey, int32_t *startSub, void *Data, int width, int32_t *validNum) {
    const char *list = rf_get(f, sec, key);
    int64_t *v;
    int i, n;
    if (list == NULL) list = rf_get(f, sec, "data");
    if (list == NULL) return -1;
    if (dataNum < 0) dataNum = 0;
    v = calloc(dataNum + 1, sizeof(int64_t));
    n = rf_list_ints(list, startNo, dataNum, v);
    for (i = 0; Data != NULL && i < n; i++) {
        if (width == 2)
            ((int16_t *)Data)[i] = (int16_t)v[i];
        else
            ((int32_t *)Data)[i] = (int32_t)v[i];
    }
    free(v);
    SET(startTime, rf_header_item(f, timeKey, startNo));
    SET(startSub, rf_header_item(f, subKey, startNo));
    SET(validNum, n);
    return 0;
}

/* src into size bytes of dst: at most max bytes of text (never cut inside a UTF-8 character),
 * then fill up to size bytes */
static void rf_filltext(char *dst, const char *src, int size, int max, char fill) {
    int n;
    if (dst == NULL || size < 1) return;
    if (src == NULL) src = "";
    n = (int)strlen(src);
    if (n > max) {
        n = max;
        while (n > 0 && ((unsigned char)src[n] & 0xC0) == 0x80) n--;
    }
    memcpy(dst, src, n);
    memset(dst + n, fill, size - n);
}

void rf_copystr(char *dst, const char *src, int size) {
    rf_filltext(dst, src, size, size, ' ');
}

void rf_copycstr(char *dst, const char *src, int size) {
    rf_filltext(dst, src, size, size - 1, 0);
}

void rf_todatetime(int32_t t, int32_t *y, int32_t *mo, int32_t *d, int32_t *h, int32_t *mi, int32_t *s) {
    time_t tt = (time_t)t;
    struct tm tmv;
    gmtime_r(&tt, &tmv);
    if (y) *y = tmv.tm_year + 1900;
    if (mo) *mo = tmv.tm_mon + 1;
    if (d) *d = tmv.tm_mday;
    if (h) *h = tmv.tm_hour;
    if (mi) *mi = tmv.tm_min;
    if (s) *s = tmv.tm_sec;
}
