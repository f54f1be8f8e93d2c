/* Stand-in for the maker's GX file-access library DllGXFileAccess (GX files GEV/GDS/GSE/GSD): the
 * functions that norviza's fkt_ReadGXFileInfo and GXGetMeasDataEx reach, over a plain-text
 * stand-in file (FORMAT.md) whose [header] has format=GX. Arguments follow the Declare statements
 * in norviza/DllGXFileAccess.vb: ByVal Integer = int32_t, ByRef Integer = int32_t *,
 * ByRef GXFATime64 = a {low, high} pair (seconds since 1970 in low), ByVal String = an ANSI buffer
 * the function writes into up to its current length (the caller pre-sizes it with blanks). */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#include "recorderfile_common.h"

#define GX_OK 0
#define GX_NOT_EXIST (-1)
#define GX_ERROR (-2)
#define GX_UNSUPPORT (-4)

typedef struct {
    int32_t low;
    int32_t high;
} GXFATime64;

static const char *const gx_formats[] = {"GX", NULL};

static int gx_code(int r) {
    return r == RF_NOT_EXIST ? GX_NOT_EXIST : r == RF_UNSUPPORT ? GX_UNSUPPORT : GX_OK;
}

static void gx_time(GXFATime64 *t, int64_t v) {
    if (t == NULL) return;
    t->low = (int32_t)v;
    t->high = 0;
}

/* text into the caller's buffer: its length on entry is its capacity */
static void gx_text(char *dst, const char *src) {
    if (dst != NULL) rf_copystr(dst, src, (int)strlen(dst));
}

/* the value series of a channel section: dataMin (display files), else data */
static const char *gx_series(rf_file *f, const char *sec, const char *key) {
    const char *v = rf_get(f, sec, key);
    return v != NULL ? v : rf_get(f, sec, "data");
}

static int gx_datanum(rf_file *f) {
    return (int)rf_geti(f, H, "dataNum", rf_list_count(gx_series(f, "ch1", "dataMin")));
}

/* 1 display file (the default), 2 event file */
static int gx_filetype(rf_file *f) {
    return (int)rf_geti(f, H, "fileType", 1);
}

static int64_t gx_scan(rf_file *f) {
    return rf_geti(f, H, "scanInterval", 1000);
}

EXPORT int32_t DllGXFAOpenFile(const char *fileName, int32_t *handle) {
    return gx_code(rf_open(fileName, gx_formats, handle));
}

EXPORT int32_t DllGXFACloseFile(int32_t handle) {
    return rf_close(handle) == 0 ? GX_OK : GX_ERROR;
}

EXPORT int32_t DllGXFAGetCommonInfo(int32_t handle, char *modeCode, char *fileHeader, int32_t *dataNum, int32_t *scanInterval,
                                    int32_t *dstFlag, int32_t *timeZone, int32_t *logDigit, int32_t *crcStatus, int32_t *trigIdx,
                                    GXFATime64 *trigTimeSec, int32_t *trigTimeMsec) {
    rf_file *f = rf_get_file(handle);
    if (f == NULL) return GX_ERROR;
    gx_text(modeCode, rf_get(f, H, "modeCode"));
    gx_text(fileHeader, rf_get(f, H, "fileHeader"));
    SET(dataNum, gx_datanum(f));
    SET(scanInterval, (int32_t)gx_scan(f));
    SET(dstFlag, (int32_t)rf_geti(f, H, "dstFlag", 0));
    SET(timeZone, (int32_t)rf_geti(f, H, "timeZone", 0));
    SET(logDigit, (int32_t)rf_geti(f, H, "logDigit", 0));
    SET(crcStatus, (int32_t)rf_geti(f, H, "crcStatus", 0));
    SET(trigIdx, (int32_t)rf_geti(f, H, "trigIdx", 0));
    gx_time(trigTimeSec, rf_geti(f, H, "trigTimeSec", 0));
    SET(trigTimeMsec, (int32_t)rf_geti(f, H, "trigTimeMsec", 0));
    return GX_OK;
}

EXPORT int32_t DllGXFAGetConnectInfo(int32_t handle, int32_t *fileSerial, int32_t *fileType, uint8_t *guid, uint8_t *fileguid,
                                     char *hardwareID, int32_t *timeChangeFlag, GXFATime64 *startSerial, GXFATime64 *endSerial,
                                     GXFATime64 *startTimeSec, int32_t *startTimeMsec, GXFATime64 *endTimeSec,
                                     int32_t *endTimeMsec, int32_t *startFactor, int32_t *endFactor) {
    rf_file *f = rf_get_file(handle);
    int64_t first, start, last;
    if (f == NULL) return GX_ERROR;
    first = rf_geti(f, H, "startSerial", 1);
    start = rf_geti(f, H, "startTimeSec", 0) * 1000 + rf_geti(f, H, "startTimeMsec", 0);
    /* the last sample: (dataNum - 1) scan intervals after the first */
    last = start + (int64_t)(gx_datanum(f) - 1) * gx_scan(f);
    SET(fileSerial, (int32_t)rf_geti(f, H, "fileSerial", 0));
    SET(fileType, gx_filetype(f));
    if (guid) memset(guid, 0, 16);
    if (fileguid) memset(fileguid, 0, 16);
    gx_text(hardwareID, rf_get(f, H, "hardwareID"));
    SET(timeChangeFlag, (int32_t)rf_geti(f, H, "timeChangeFlag", 0));
    gx_time(startSerial, first);
    gx_time(endSerial, rf_geti(f, H, "endSerial", first + gx_datanum(f) - 1));
    gx_time(startTimeSec, start / 1000);
    SET(startTimeMsec, (int32_t)(start % 1000));
    gx_time(endTimeSec, rf_geti(f, H, "endTimeSec", last / 1000));
    SET(endTimeMsec, (int32_t)rf_geti(f, H, "endTimeMsec", last % 1000));
    SET(startFactor, (int32_t)rf_geti(f, H, "startFactor", 0));
    SET(endFactor, (int32_t)rf_geti(f, H, "endFactor", 0));
    return GX_OK;
}

EXPORT int32_t DllGXFAGetUserActionInfo(int32_t handle, int32_t *startAction, int32_t *stopAction, char *startUser,
                                        char *stopUser) {
    rf_file *f = rf_get_file(handle);
    if (f == NULL) return GX_ERROR;
    SET(startAction, (int32_t)rf_geti(f, H, "startAction", 0));
    SET(stopAction, (int32_t)rf_geti(f, H, "stopAction", 0));
    gx_text(startUser, rf_get(f, H, "startUser"));
    gx_text(stopUser, rf_get(f, H, "stopUser"));
    return GX_OK;
}

EXPORT int32_t DllGXFAGetChannelNumInfo(int32_t handle, int32_t *measNum, int32_t *mathNum, int32_t *commNum) {
    rf_file *f = rf_get_file(handle);
    if (f == NULL) return GX_ERROR;
    SET(measNum, (int32_t)rf_geti(f, H, "measNum", rf_count_channels(f, 1, 1)));
    SET(mathNum, (int32_t)rf_geti(f, H, "mathNum", rf_count_channels(f, 2, 1)));
    SET(commNum, (int32_t)rf_geti(f, H, "commNum", rf_count_channels(f, 3, 1)));
    return GX_OK;
}

/* chIdx is 0-based: channel 0 is [ch1] */
EXPORT int32_t DllGXFAGetChannelInfo(int32_t handle, int32_t chIdx, int32_t *chType, int32_t *dataType, int32_t *deciPos,
                                     int32_t *scaleFmt, int32_t *linearMin, int32_t *linearMax, int32_t *logMin,
                                     int32_t *logMax, int32_t *chColor, char *channelName, char *tagNo, char *tagComment,
                                     char *unit, int32_t *low, int32_t *high) {
    rf_file *f = rf_get_file(handle);
    const char *sec = rf_item_sec(f, "ch", chIdx);
    if (sec == NULL) return GX_ERROR;
    SET(chType, (int32_t)rf_geti(f, sec, "chType", 1));
    SET(dataType, (int32_t)rf_geti(f, sec, "dataType", 0));
    SET(deciPos, (int32_t)rf_geti(f, sec, "deciPos", 0));
    SET(scaleFmt, (int32_t)rf_geti(f, sec, "scaleFmt", 1));
    SET(linearMin, (int32_t)rf_geti(f, sec, "linearMin", 0));
    SET(linearMax, (int32_t)rf_geti(f, sec, "linearMax", 0));
    SET(logMin, (int32_t)rf_geti(f, sec, "logMin", 0));
    SET(logMax, (int32_t)rf_geti(f, sec, "logMax", 0));
    SET(chColor, (int32_t)rf_geti(f, sec, "chColor", 0));
    gx_text(channelName, rf_get(f, sec, "channelName"));
    gx_text(tagNo, rf_get(f, sec, "tagNo"));
    gx_text(tagComment, rf_get(f, sec, "tagComment"));
    gx_text(unit, rf_get(f, sec, "unit"));
    SET(low, 0);
    SET(high, 0);
    return GX_OK;
}

EXPORT int32_t DllGXFAGetChannelCalibInfo(int32_t handle, int32_t chIdx, int32_t *validFlag, int32_t *elementNum) {
    rf_file *f = rf_get_file(handle);
    const char *sec = rf_item_sec(f, "ch", chIdx);
    if (sec == NULL) return GX_ERROR;
    SET(validFlag, (int32_t)rf_geti(f, sec, "validFlag", 0));
    SET(elementNum, (int32_t)rf_geti(f, sec, "elementNum", 0));
    return GX_OK;
}

/* the counts of header items; a missing key gives the number of numbered sections, or 0 */
static int32_t gx_num(int32_t handle, const char *key, const char *prefix, int32_t *out) {
    rf_file *f = rf_get_file(handle);
    if (f == NULL) return GX_ERROR;
    SET(out, (int32_t)rf_geti(f, H, key, prefix != NULL ? rf_count_sections(f, prefix) : 0));
    return GX_OK;
}

EXPORT int32_t DllGXFAGetGroupNum(int32_t handle, int32_t *groupNum) {
    return gx_num(handle, "groupNum", "group", groupNum);
}

EXPORT int32_t DllGXFAGetAlarmNum(int32_t handle, int32_t *alarmNum) {
    return gx_num(handle, "alarmNum", "alarm", alarmNum);
}

EXPORT int32_t DllGXFAGetMessageNum(int32_t handle, int32_t *messageNum) {
    return gx_num(handle, "messageNum", "event", messageNum);
}

EXPORT int32_t DllGXFAGetImageNum(int32_t handle, int32_t *imageNum) {
    return gx_num(handle, "imageNum", NULL, imageNum);
}

EXPORT int32_t DllGXFAGetLogNum(int32_t handle, int32_t *logNum) {
    return gx_num(handle, "logNum", NULL, logNum);
}

EXPORT int32_t DllGXFAGetSignatureNum(int32_t handle, int32_t *signatureNum) {
    return gx_num(handle, "signatureNum", NULL, signatureNum);
}

EXPORT int32_t DllGXFAGetProcessType(int32_t handle, int32_t *processType) {
    return gx_num(handle, "processType", NULL, processType);
}

EXPORT int32_t DllGXFAGetBatchCommentNum(int32_t handle, int32_t *batchCommentNum) {
    return gx_num(handle, "batchCommentNum", "batchComment", batchCommentNum);
}

EXPORT int32_t DllGXFAGetBatchTextNum(int32_t handle, int32_t *batchTextNum) {
    return gx_num(handle, "batchTextNum", "batchText", batchTextNum);
}

/* groupIdx is 0-based: group 0 is [group1] */
EXPORT int32_t DllGXFAGetGroupInfo(int32_t handle, int32_t groupIdx, int32_t *grpValidFlag, int32_t *grpNo,
                                   int32_t *chNumInGrp, char *groupName) {
    rf_file *f = rf_get_file(handle);
    const char *sec = rf_item_sec(f, "group", groupIdx);
    if (sec == NULL) return GX_ERROR;
    SET(grpValidFlag, (int32_t)rf_geti(f, sec, "grpValidFlag", 1));
    SET(grpNo, (int32_t)rf_geti(f, sec, "grpNo", groupIdx + 1));
    SET(chNumInGrp, (int32_t)rf_geti(f, sec, "chNumInGrp", rf_list_count(rf_get(f, sec, "chIdxInFile"))));
    gx_text(groupName, rf_get(f, sec, "groupName"));
    return GX_OK;
}

/* chIdxInFile of slot chIdxInGrp is item chIdxInGrp of the group's chIdxInFile list (-1: empty
 * slot); the display settings are all 0 */
EXPORT int32_t DllGXFAGetGroupChInfo(int32_t handle, int32_t groupIdx, int32_t chIdxInGrp, int32_t *chIdxInFile,
                                     int32_t *chShow, int32_t *chMin, int32_t *chMax, int32_t *zoneMin, int32_t *zoneMax,
                                     int32_t *tripShow01, int32_t *tripColor01, int32_t *tripValue01, int32_t *tripShow02,
                                     int32_t *tripColor02, int32_t *tripValue02, int32_t *tripShow03, int32_t *tripColor03,
                                     int32_t *tripValue03, int32_t *tripShow04, int32_t *tripColor04, int32_t *tripValue04,
                                     int32_t *chColor, int32_t *yAxisShow, int32_t *yAxisType) {
    rf_file *f = rf_get_file(handle);
    const char *sec = rf_item_sec(f, "group", groupIdx);
    int32_t *zero[] = {chShow, chMin, chMax, zoneMin, zoneMax, tripShow01, tripColor01, tripValue01, tripShow02,
                       tripColor02, tripValue02, tripShow03, tripColor03, tripValue03, tripShow04, tripColor04,
                       tripValue04, chColor, yAxisShow, yAxisType};
    size_t i;
    if (sec == NULL || chIdxInGrp < 0) return GX_ERROR;
    SET(chIdxInFile, (int32_t)rf_list_int(rf_get(f, sec, "chIdxInFile"), chIdxInGrp, -1));
    for (i = 0; i < sizeof zero / sizeof zero[0]; i++) SET(zero[i], 0);
    return GX_OK;
}

/* msgIdx is 0-based: message 0 is [event1] */
EXPORT int32_t DllGXFAGetMessageInfo(int32_t handle, int32_t msgIdx, int32_t *msgNo, int32_t *msgSerial, int32_t *dataIndex,
                                     int32_t *action, GXFATime64 *msgGroupID, GXFATime64 *actTimeSec, int32_t *actTimeMsec,
                                     GXFATime64 *dataTimeSec, int32_t *dataTimeMsec, char *messageUser, char *message,
                                     int32_t reserved) {
    rf_file *f = rf_get_file(handle);
    const char *sec = rf_item_sec(f, "event", msgIdx);
    (void)reserved;
    if (sec == NULL) return GX_ERROR;
    SET(msgNo, (int32_t)rf_geti(f, sec, "msgNo", 0));
    SET(msgSerial, (int32_t)rf_geti(f, sec, "msgSerial", 0));
    SET(dataIndex, (int32_t)rf_geti(f, sec, "dataIndex", 0));
    SET(action, (int32_t)rf_geti(f, sec, "action", 0));
    gx_time(msgGroupID, rf_geti(f, sec, "msgGroupID", 0));
    gx_time(actTimeSec, rf_geti(f, sec, "actTimeSec", 0));
    SET(actTimeMsec, (int32_t)rf_geti(f, sec, "actTimeMsec", 0));
    gx_time(dataTimeSec, rf_geti(f, sec, "dataTimeSec", 0));
    SET(dataTimeMsec, (int32_t)rf_geti(f, sec, "dataTimeMsec", 0));
    gx_text(messageUser, rf_get(f, sec, "messageUser"));
    gx_text(message, rf_get(f, sec, "message"));
    return GX_OK;
}

EXPORT int32_t DllGXFAGetBatchInfo(int32_t handle, int32_t *batchUsedFlag, char *batchName, int32_t *lotNo, int32_t *lotNoDigit) {
    rf_file *f = rf_get_file(handle);
    if (f == NULL) return GX_ERROR;
    SET(batchUsedFlag, (int32_t)rf_geti(f, H, "batchUsedFlag", 0));
    gx_text(batchName, rf_get(f, H, "batchName"));
    SET(lotNo, (int32_t)rf_geti(f, H, "lotNo", 0));
    SET(lotNoDigit, (int32_t)rf_geti(f, H, "lotNoDigit", 0));
    return GX_OK;
}

/* commentIdx is 0-based: comment 0 is [batchComment1] */
EXPORT int32_t DllGXFAGetBatchComment(int32_t handle, int32_t commentIdx, GXFATime64 *batchTimeSec, int32_t *batchTimeMsec,
                                      char *batchUser, char *batchComment) {
    rf_file *f = rf_get_file(handle);
    const char *sec = rf_item_sec(f, "batchComment", commentIdx);
    if (sec == NULL) return GX_ERROR;
    gx_time(batchTimeSec, rf_geti(f, sec, "batchTimeSec", 0));
    SET(batchTimeMsec, (int32_t)rf_geti(f, sec, "batchTimeMsec", 0));
    gx_text(batchUser, rf_get(f, sec, "batchUser"));
    gx_text(batchComment, rf_get(f, sec, "batchComment"));
    return GX_OK;
}

/* textIdx is 0-based: text 0 is [batchText1] */
EXPORT int32_t DllGXFAGetBatchText(int32_t handle, int32_t textIdx, char *batchTitle, char *batchText) {
    rf_file *f = rf_get_file(handle);
    const char *sec = rf_item_sec(f, "batchText", textIdx);
    if (sec == NULL) return GX_ERROR;
    gx_text(batchTitle, rf_get(f, sec, "batchTitle"));
    gx_text(batchText, rf_get(f, sec, "batchText"));
    return GX_OK;
}

/* Samples beginIdx .. beginIdx+num-1 of channel chIdx (no further than dataNum) as int32 (out32)
 * or bytes (out8). A sample is one value of keyMin in an event file (fileType 2) and the pair
 * keyMin, keyMax in a display file. A missing series gives 0s when zeroOk, else an error. */
static int32_t gx_read(int32_t handle, int32_t chIdx, int32_t beginIdx, int32_t num, const char *keyMin, const char *keyMax,
                       int zeroOk, int32_t *out32, uint8_t *out8, int32_t *realNum) {
    rf_file *f = rf_get_file(handle);
    const char *sec = rf_item_sec(f, "ch", chIdx);
    const char *lmin, *lmax;
    int i, n, rng, w = 0;
    int64_t v;
    if (sec == NULL || beginIdx < 0 || num < 0) return GX_ERROR;
    if (zeroOk) {
        lmin = lmax = rf_get(f, sec, keyMin);
    } else {
        lmin = gx_series(f, sec, keyMin);
        lmax = gx_series(f, sec, keyMax);
        if (lmin == NULL) return GX_ERROR;
    }
    n = gx_datanum(f) - beginIdx;
    if (n > num) n = num;
    if (n < 0) n = 0;
    rng = gx_filetype(f) == 2 ? 1 : 2;
    for (i = 0; i < n; i++) {
        v = rf_list_int(lmin, beginIdx + i, 0);
        if (out32) out32[w] = (int32_t)v;
        if (out8) out8[w] = (uint8_t)v;
        w++;
        if (rng == 2) {
            v = rf_list_int(lmax, beginIdx + i, 0);
            if (out32) out32[w] = (int32_t)v;
            if (out8) out8[w] = (uint8_t)v;
            w++;
        }
    }
    SET(realNum, n);
    return GX_OK;
}

EXPORT int32_t DllGXFAGetShortData(int32_t handle, int32_t chIdx, int32_t beginIdx, int32_t num, int32_t *data, int32_t *realNum) {
    return gx_read(handle, chIdx, beginIdx, num, "dataMin", "dataMax", 0, data, NULL, realNum);
}

EXPORT int32_t DllGXFAGetLongData(int32_t handle, int32_t chIdx, int32_t beginIdx, int32_t num, int32_t *data, int32_t *realNum) {
    return gx_read(handle, chIdx, beginIdx, num, "dataMin", "dataMax", 0, data, NULL, realNum);
}

EXPORT int32_t DllGXFAGetAlarmData(int32_t handle, int32_t chIdx, int32_t beginIdx, int32_t num, uint8_t *data, int32_t *realNum) {
    return gx_read(handle, chIdx, beginIdx, num, "alarm", "alarm", 1, NULL, data, realNum);
}

EXPORT int32_t DllGXFAGetStatus(int32_t handle, int32_t chIdx, int32_t beginIdx, int32_t num, int32_t *data, int32_t *realNum) {
    return gx_read(handle, chIdx, beginIdx, num, "status", "status", 1, data, NULL, realNum);
}

/* Only one 32-bit BOOL crosses (Boolean is not blittable): data[0] = the value of sample beginIdx
 * (its min in a display file), realNum = 1 sample. */
EXPORT int32_t DllGXFAGetBoolData(int32_t handle, int32_t chIdx, int32_t beginIdx, int32_t num, int32_t *data, int32_t *realNum) {
    int32_t pair[2] = {0, 0}, n = 0, r;
    r = gx_read(handle, chIdx, beginIdx, num > 0 ? 1 : 0, "dataMin", "dataMax", 0, pair, NULL, &n);
    if (r != GX_OK) return r;
    SET(data, pair[0] != 0 ? 1 : 0);
    SET(realNum, n);
    return GX_OK;
}
