/* Stand-in for the maker's recorder-file access DLLs (DllDXFileAccess32.dll and its family):
 * the part shared by every format. A stand-in recorder file is plain text, described in
 * FORMAT.md; this part loads it into a list of (section, key, value), keeps the opened files in
 * a table of int handles and offers the look-ups that the per-format files (dx.c, ...) use. */
#ifndef RECORDERFILE_COMMON_H
#define RECORDERFILE_COMMON_H

#include <stdint.h>

#define EXPORT __attribute__((visibility("default")))

/* the file-level section, and an output set only where the caller passed one */
#define H "header"
#define SET(p, v) \
    do {          \
        if (p) *(p) = (v); \
    } while (0)

/* results of rf_open; each API maps them to its own error codes */
#define RF_OK 0
#define RF_NOT_EXIST 1
#define RF_UNSUPPORT 2

typedef struct {
    char *sec, *key, *val;
} rf_item;

typedef struct {
    rf_item *items;
    int n;
} rf_file;

/* loads path when its [header] has format= one of formats (a NULL-ended list);
 * *out gets the file, or NULL with RF_NOT_EXIST / RF_UNSUPPORT */
int rf_load(const char *path, const char *const *formats, rf_file **out);
void rf_free(rf_file *f);

/* handle table: rf_open loads the file and gives a handle > 0 (0 when it fails) */
int rf_open(const char *path, const char *const *formats, int *handle);
rf_file *rf_get_file(int handle);
int rf_close(int handle); /* 0, or -1 for an unknown handle */

/* look-ups; sections and keys compare without case. sec may be built with rf_sec. */
const char *rf_get(rf_file *f, const char *sec, const char *key);
int64_t rf_geti(rf_file *f, const char *sec, const char *key, int64_t def);
double rf_getd(rf_file *f, const char *sec, const char *key, double def);
int rf_has_section(rf_file *f, const char *sec);
/* "ch" and 3 give "ch3" in a static buffer */
const char *rf_sec(const char *prefix, int n);
/* number of sections prefix1, prefix2, ... (stops at the first gap) */
int rf_count_sections(rf_file *f, const char *prefix);
/* the section of the API's 0-based item idx (prefix1 for 0), in a static buffer of its own,
 * or NULL when the file has no such section */
const char *rf_item_sec(rf_file *f, const char *prefix, int idx);
/* number of [chN] sections whose chType is chType (def where a section has no chType) */
int rf_count_channels(rf_file *f, int chType, int def);
/* item n of the header's comma list key, 0 where it has none */
int32_t rf_header_item(rf_file *f, const char *key, int n);

/* comma lists: item count, the n-th (0-based) item as a number, and a run of items */
int rf_list_count(const char *list);
int64_t rf_list_int(const char *list, int n, int64_t def);
/* copies up to num items from item start on into out; returns how many */
int rf_list_ints(const char *list, int start, int num, int64_t *out);

/* series key (else "data") of section sec, items from startNo on, into a Short (width 2) or
 * Integer (width 4) buffer, with item startNo of the header lists timeKey and subKey: the body of
 * the DX, DXP and DXADV data calls; -1 when the section has no such series, else 0 */
int rf_series(rf_file *f, const char *sec, const char *key, int32_t startNo, int32_t dataNum, const char *timeKey,
              int32_t *startTime, const char *subKey, int32_t *startSub, void *Data, int width, int32_t *validNum);

/* text into a caller's buffer of size bytes (ANSI, in/out), as into a fixed-length string:
 * the text, cut to size bytes (never inside a UTF-8 character), then blanks up to size bytes,
 * no NUL (the caller's string keeps its own end); nothing when dst is NULL or size < 1 */
void rf_copystr(char *dst, const char *src, int size);

/* text as the DLLs write it, a C string: at most size - 1 bytes (never inside a UTF-8 character),
 * then NULs to the end of the caller's buffer, so no text of an earlier call stays behind */
void rf_copycstr(char *dst, const char *src, int size);

/* seconds since 1970 into calendar fields, without any time-zone shift */
void rf_todatetime(int32_t t, int32_t *y, int32_t *mo, int32_t *d, int32_t *h, int32_t *mi, int32_t *s);

#endif
