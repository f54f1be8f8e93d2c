/* Stand-in for the maker's DllDL850FileAccess library (DL850 waveform files WDF): the functions
 * that norviza's fkt_ReadDL850FileInfo reaches, over a plain-text stand-in file (FORMAT.md) whose
 * [header] has format=DL850. Arguments follow the Declare statements in
 * norviza/DllDL850FileAccess.vb: ByRef Integer = int32_t *, ByRef Double = double *,
 * ByVal String = an ANSI buffer the function writes into. */
#include <stddef.h>

#include "recorderfile_common.h"

#define DL850_OK 0
#define DL850_ERROR 1
#define DL850_NOT_EXIST (-1)
#define DL850_UNSUPPORT (-4)

/* buffer sizes, as the DllDL850_FILE_*_BUF_NUM constants give them */
#define DL850_HARDNAME 32
#define DL850_SERIAL 16

static const char *const dl850_formats[] = {"DL850", NULL};

EXPORT int DllDL850openReadFile(const char *FileName, int32_t *handle) {
    int r = rf_open(FileName, dl850_formats, handle);
    return r == RF_NOT_EXIST ? DL850_NOT_EXIST : r == RF_UNSUPPORT ? DL850_UNSUPPORT : DL850_OK;
}

EXPORT int DllDL850closeReadFile(int32_t handle) {
    return rf_close(handle) == 0 ? DL850_OK : DL850_ERROR;
}

/* the end time defaults to the start plus (validNum - 1) sample intervals */
EXPORT int DllDL850getInfoFile(int32_t handle, char *hardName, char *serialNo, int32_t *chNum, int32_t *validNum,
                               double *sampleRate, int32_t *startTime, int32_t *startMsec, int32_t *endTime,
                               int32_t *endMsec) {
    rf_file *f = rf_get_file(handle);
    int64_t n, t, ms, endms;
    double rate;
    if (f == NULL) return DL850_ERROR;
    n = rf_geti(f, H, "validNum", 0);
    rate = rf_getd(f, H, "sampleRate", 0);
    t = rf_geti(f, H, "startTime", 0);
    ms = rf_geti(f, H, "startMsec", 0);
    endms = t * 1000 + ms + (rate > 0 && n > 1 ? (int64_t)((n - 1) * 1000 / rate) : 0);
    rf_copystr(hardName, rf_get(f, H, "hardName"), DL850_HARDNAME);
    rf_copystr(serialNo, rf_get(f, H, "serialNo"), DL850_SERIAL);
    SET(chNum, (int32_t)rf_geti(f, H, "chNum", rf_count_sections(f, "ch")));
    SET(validNum, (int32_t)n);
    SET(sampleRate, rate);
    SET(startTime, (int32_t)t);
    SET(startMsec, (int32_t)ms);
    SET(endTime, (int32_t)rf_geti(f, H, "endTime", endms / 1000));
    SET(endMsec, (int32_t)rf_geti(f, H, "endMsec", endms % 1000));
    return DL850_OK;
}
