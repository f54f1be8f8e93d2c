/* Stand-in for the maker's DllMXFileAccess library (MX files MXD/MXS/MXC): the functions that
 * norviza's fkt_ReadMXFileInfo and MXGetMeasDataEx reach, over a plain-text stand-in file
 * (FORMAT.md) whose [header] has format=MX. Arguments follow the Declare statements in
 * norviza/DllMXFileAccess.Reader.vb: ByVal Integer = int32_t, ByRef Integer = int32_t *,
 * ByVal String = an ANSI buffer the function writes into (at most the DllMX_FILE_*_BUF_NUM size). */
#include <stdio.h>
#include <stdlib.h>

#include "recorderfile_common.h"

#define MX_OK 0
#define MX_ERROR 1
#define MX_NOT_EXIST (-1)
#define MX_UNSUPPORT (-4)

/* buffer sizes, as the DllMX_FILE_*_BUF_NUM constants give them */
#define MX_HARDNAME 32
#define MX_SERIAL 16
#define MX_CHID 8
#define MX_TAG 16
#define MX_UNIT 8

static const char *const mx_formats[] = {"MX", NULL};

static int mx_code(int r) {
    return r == RF_NOT_EXIST ? MX_NOT_EXIST : r == RF_UNSUPPORT ? MX_UNSUPPORT : MX_OK;
}

EXPORT int DllMXopenReadFile(const char *FileName, int32_t *handle) {
    return mx_code(rf_open(FileName, mx_formats, handle));
}

EXPORT int DllMXcloseReadFile(int32_t handle) {
    return rf_close(handle) == 0 ? MX_OK : MX_ERROR;
}

EXPORT int DllMXgetInfoFile(int32_t handle, char *hardName, char *serialNo, int32_t *measChNum, int32_t *mathChNum,
                            int32_t *validNum, int32_t *scanInterval, int32_t *startTime, int32_t *startMsec,
                            int32_t *endTime, int32_t *endMsec) {
    rf_file *f = rf_get_file(handle);
    int n;
    if (f == NULL) return MX_ERROR;
    n = (int)rf_geti(f, H, "validNum", rf_list_count(rf_get(f, H, "time")));
    rf_copystr(hardName, rf_get(f, H, "hardName"), MX_HARDNAME);
    rf_copystr(serialNo, rf_get(f, H, "serialNo"), MX_SERIAL);
    SET(measChNum, (int32_t)rf_geti(f, H, "measChNum", rf_count_channels(f, 0, 0)));
    SET(mathChNum, (int32_t)rf_geti(f, H, "mathChNum", rf_count_channels(f, 1, 0)));
    SET(validNum, n);
    SET(scanInterval, (int32_t)rf_geti(f, H, "scanInterval", 0));
    SET(startTime, (int32_t)rf_geti(f, H, "startTime", rf_header_item(f, "time", 0)));
    SET(startMsec, (int32_t)rf_geti(f, H, "startMsec", rf_header_item(f, "timeMsec", 0)));
    SET(endTime, (int32_t)rf_geti(f, H, "endTime", rf_header_item(f, "time", n - 1)));
    SET(endMsec, (int32_t)rf_geti(f, H, "endMsec", rf_header_item(f, "timeMsec", n - 1)));
    return MX_OK;
}

/* chIndx is 0-based: channel 0 is [ch1] */
EXPORT int DllMXgetChDataInfoFile(int32_t handle, int32_t chIndx, int32_t *chType, char *ChId, char *tag, char *Unit,
                                  int32_t *decPnt) {
    rf_file *f = rf_get_file(handle);
    char sec[64];
    snprintf(sec, sizeof sec, "ch%d", chIndx + 1);
    if (f == NULL || chIndx < 0 || !rf_has_section(f, sec)) return MX_ERROR;
    SET(chType, (int32_t)rf_geti(f, sec, "chType", 0));
    rf_copystr(ChId, rf_get(f, sec, "ChId"), MX_CHID);
    rf_copystr(tag, rf_get(f, sec, "tag"), MX_TAG);
    rf_copystr(Unit, rf_get(f, sec, "Unit"), MX_UNIT);
    SET(decPnt, (int32_t)rf_geti(f, sec, "decPnt", 0));
    return MX_OK;
}

/* copies up to dataNum items of a list from item startNo on into an int32 buffer */
static int mx_ints(const char *list, int32_t startNo, int32_t dataNum, int32_t *out) {
    int64_t *v;
    int i, n;
    if (dataNum < 0) dataNum = 0;
    v = calloc(dataNum + 1, sizeof(int64_t));
    n = rf_list_ints(list, startNo, dataNum, v);
    for (i = 0; out != NULL && i < n; i++) out[i] = (int32_t)v[i];
    free(v);
    return n;
}

EXPORT int DllMXgetTimesFile(int32_t handle, int32_t dataNo, int32_t dataNum, int32_t *time, int32_t *timeMsec,
                             int32_t *validNum) {
    rf_file *f = rf_get_file(handle);
    int n;
    if (f == NULL || dataNo < 0) return MX_ERROR;
    n = mx_ints(rf_get(f, H, "time"), dataNo, dataNum, time);
    mx_ints(rf_get(f, H, "timeMsec"), dataNo, dataNum, timeMsec);
    SET(validNum, n);
    return MX_OK;
}

/* dataMin and dataMax of channel chIndx; a channel with only data gives it in both */
EXPORT int DllMXgetMeasDataFile(int32_t handle, int32_t chIndx, int32_t startNo, int32_t dataNum, int32_t *dataMin,
                                int32_t *dataMax, int32_t *validNum) {
    rf_file *f = rf_get_file(handle);
    const char *lmin, *lmax;
    char sec[64];
    int n;
    snprintf(sec, sizeof sec, "ch%d", chIndx + 1);
    if (f == NULL || chIndx < 0 || startNo < 0 || !rf_has_section(f, sec)) return MX_ERROR;
    lmin = rf_get(f, sec, "dataMin");
    lmax = rf_get(f, sec, "dataMax");
    if (lmin == NULL) lmin = rf_get(f, sec, "data");
    if (lmax == NULL) lmax = rf_get(f, sec, "data");
    if (lmin == NULL || lmax == NULL) return MX_ERROR;
    n = mx_ints(lmin, startNo, dataNum, dataMin);
    mx_ints(lmax, startNo, dataNum, dataMax);
    SET(validNum, n);
    return MX_OK;
}
