/* Stand-in for the maker's DllDXFileAccess32.dll (DX files DEV/DDS and CX files CEV/CDS): the
 * functions that norviza's DX readers (fkt_ReadDXFileInfo, DXGetMeasDataEx, the group, alarm and
 * event readers) reach, over a plain-text stand-in file (FORMAT.md) whose [header] has
 * format=DX or format=CX. Arguments follow the Declare statements in
 * norviza/DllDXFileAccess.vb: ByVal Integer = int32_t, ByRef Integer = int32_t *,
 * ByRef Short = int16_t *, ByRef Byte = uint8_t *, ByRef Double = double *, ByVal String = an
 * ANSI buffer the function writes into (at most the field size of the API's constants). */
#include <stdio.h>
#include <stdlib.h>

#include "recorderfile_common.h"

#define DX_OK 0
#define DX_ERROR 1
#define DX_NOT_EXIST (-1)
#define DX_UNSUPPORT (-4)

/* buffer sizes, as the DllDX_FILE_*_NUM constants give them */
#define DX_HARDNAME 32
#define DX_SERIAL 16
#define DX_COMMENT 32
#define DX_NAME 16
#define DX_CHID 6
#define DX_TAG 16
#define DX_TAGID 8
#define DX_UNIT 8
#define DX_GRPNAME 16
#define DX_EVENT 16

static const char *const dx_formats[] = {"DX", "CX", NULL};

static int dx_code(int r) {
    return r == RF_NOT_EXIST ? DX_NOT_EXIST : r == RF_UNSUPPORT ? DX_UNSUPPORT : DX_OK;
}

/* 48 event file, 49 display file (default), 64/65 the extended ones */
static int dx_filetype(rf_file *f) {
    return (int)rf_geti(f, H, "fileType", 49);
}

static int dx_validnum(rf_file *f) {
    return (int)rf_geti(f, H, "validNum", rf_list_count(rf_get(f, H, "time")));
}

EXPORT int DllDXopenReadFile(const char *FileName, int32_t *handle) {
    return dx_code(rf_open(FileName, dx_formats, handle));
}

EXPORT int DllDXcloseReadFile(int32_t handle) {
    return rf_close(handle) == 0 ? DX_OK : DX_ERROR;
}

EXPORT int16_t DllDXgetTypeFile(const char *FileName) {
    rf_file *f;
    int r = rf_load(FileName, dx_formats, &f);
    if (r != RF_OK) return (int16_t)dx_code(r);
    r = dx_filetype(f);
    rf_free(f);
    return (int16_t)r;
}

EXPORT int16_t DllDXgetFileCnctInfoHandle(int32_t handle, uint8_t *fileId, int32_t *startDataNo, int32_t *endDataNo,
                                          int32_t *startDataTime, int32_t *start125ms, int32_t *endDataTime,
                                          int32_t *end125ms, int32_t *timeChange, int32_t *startFactor, int32_t *endFactor) {
    rf_file *f = rf_get_file(handle);
    int last;
    if (f == NULL) return DX_ERROR;
    last = dx_validnum(f) - 1;
    SET(fileId, (uint8_t)rf_geti(f, H, "fileId", 0));
    SET(startDataNo, (int32_t)rf_geti(f, H, "startDataNo", 0));
    SET(endDataNo, (int32_t)rf_geti(f, H, "endDataNo", last));
    SET(startDataTime, (int32_t)rf_geti(f, H, "startDataTime", rf_header_item(f, "time", 0)));
    SET(start125ms, (int32_t)rf_geti(f, H, "start125ms", rf_header_item(f, "time125ms", 0)));
    SET(endDataTime, (int32_t)rf_geti(f, H, "endDataTime", rf_header_item(f, "time", last)));
    SET(end125ms, (int32_t)rf_geti(f, H, "end125ms", rf_header_item(f, "time125ms", last)));
    SET(timeChange, (int32_t)rf_geti(f, H, "timeChange", 0));
    SET(startFactor, (int32_t)rf_geti(f, H, "startFactor", 0));
    SET(endFactor, (int32_t)rf_geti(f, H, "endFactor", 0));
    return DX_OK;
}

EXPORT int DllDXgetInfoFile(int32_t handle, int32_t *measChNum, int32_t *mathChNum, int32_t *validNum, int32_t *blockNum,
                            int32_t *rate, int32_t *rate125ms, int32_t *triggerNo, int32_t *triggerTime,
                            int32_t *trigTime125ms, int32_t *alarmON, int32_t *alarmLevels, int32_t *eventNum,
                            char *hardName, int32_t *crcStatus, int32_t *alarmNum, int32_t *extChNum) {
    rf_file *f = rf_get_file(handle);
    if (f == NULL) return DX_ERROR;
    SET(measChNum, (int32_t)rf_geti(f, H, "measChNum", rf_count_channels(f, 0, 0)));
    SET(mathChNum, (int32_t)rf_geti(f, H, "mathChNum", rf_count_channels(f, 1, 0)));
    SET(validNum, dx_validnum(f));
    SET(blockNum, (int32_t)rf_geti(f, H, "blockNum", 1));
    SET(rate, (int32_t)rf_geti(f, H, "rate", 0));
    SET(rate125ms, (int32_t)rf_geti(f, H, "rate125ms", 0));
    SET(triggerNo, (int32_t)rf_geti(f, H, "triggerNo", 0));
    SET(triggerTime, (int32_t)rf_geti(f, H, "triggerTime", 0));
    SET(trigTime125ms, (int32_t)rf_geti(f, H, "trigTime125ms", 0));
    SET(alarmON, (int32_t)rf_geti(f, H, "alarmON", 0));
    SET(alarmLevels, (int32_t)rf_geti(f, H, "alarmLevels", 0));
    SET(eventNum, (int32_t)rf_geti(f, H, "eventNum", rf_count_sections(f, "event")));
    rf_copycstr(hardName, rf_get(f, H, "hardName"), DX_HARDNAME);
    SET(crcStatus, (int32_t)rf_geti(f, H, "crcStatus", 0));
    SET(alarmNum, (int32_t)rf_geti(f, H, "alarmNum", rf_count_sections(f, "alarm")));
    SET(extChNum, (int32_t)rf_geti(f, H, "extChNum", 0));
    return DX_OK;
}

EXPORT int DllDXgetInfo2File(int32_t handle, int16_t *fileType, char *serialNo, int32_t *preLastNo, int32_t *thisLastNo,
                             int32_t *localLastNo, int32_t *convertFlag, char *comment, int32_t *timeChange,
                             int32_t *startFactor, int32_t *stopFactor, int32_t *userInfo, int32_t *startFlag,
                             char *startUser, int32_t *stopFlag, char *stopUser, int32_t *batchFlag, char *application,
                             char *supervisor, char *manager, char *batchName, int32_t *batchNo, char *btCmmntUser,
                             int32_t *btCmmntTime, int32_t *btCmmntTime125ms, char *btComment1, char *btComment2,
                             char *btComment3, int32_t *tagFlag, int32_t *logDigit, int32_t *circleTime,
                             int32_t *circleTime125ms) {
    rf_file *f = rf_get_file(handle);
    if (f == NULL) return DX_ERROR;
    SET(fileType, (int16_t)dx_filetype(f));
    rf_copycstr(serialNo, rf_get(f, H, "serialNo"), DX_SERIAL);
    SET(preLastNo, (int32_t)rf_geti(f, H, "preLastNo", 0));
    SET(thisLastNo, (int32_t)rf_geti(f, H, "thisLastNo", 0));
    SET(localLastNo, (int32_t)rf_geti(f, H, "localLastNo", 0));
    SET(convertFlag, (int32_t)rf_geti(f, H, "convertFlag", 0));
    rf_copycstr(comment, rf_get(f, H, "comment"), DX_COMMENT);
    SET(timeChange, (int32_t)rf_geti(f, H, "timeChange", 0));
    SET(startFactor, (int32_t)rf_geti(f, H, "startFactor", 0));
    SET(stopFactor, (int32_t)rf_geti(f, H, "stopFactor", 0));
    SET(userInfo, (int32_t)rf_geti(f, H, "userInfo", 0));
    SET(startFlag, (int32_t)rf_geti(f, H, "startFlag", 0));
    rf_copycstr(startUser, rf_get(f, H, "startUser"), DX_NAME);
    SET(stopFlag, (int32_t)rf_geti(f, H, "stopFlag", 0));
    rf_copycstr(stopUser, rf_get(f, H, "stopUser"), DX_NAME);
    SET(batchFlag, (int32_t)rf_geti(f, H, "batchFlag", 0));
    rf_copycstr(application, rf_get(f, H, "application"), DX_NAME);
    rf_copycstr(supervisor, rf_get(f, H, "supervisor"), DX_NAME);
    rf_copycstr(manager, rf_get(f, H, "manager"), DX_NAME);
    rf_copycstr(batchName, rf_get(f, H, "batchName"), DX_NAME);
    SET(batchNo, (int32_t)rf_geti(f, H, "batchNo", 0));
    rf_copycstr(btCmmntUser, rf_get(f, H, "btCmmntUser"), DX_NAME);
    SET(btCmmntTime, (int32_t)rf_geti(f, H, "btCmmntTime", 0));
    SET(btCmmntTime125ms, (int32_t)rf_geti(f, H, "btCmmntTime125ms", 0));
    rf_copycstr(btComment1, rf_get(f, H, "btComment1"), DX_COMMENT);
    rf_copycstr(btComment2, rf_get(f, H, "btComment2"), DX_COMMENT);
    rf_copycstr(btComment3, rf_get(f, H, "btComment3"), DX_COMMENT);
    SET(tagFlag, (int32_t)rf_geti(f, H, "tagFlag", 0));
    SET(logDigit, (int32_t)rf_geti(f, H, "logDigit", 0));
    SET(circleTime, (int32_t)rf_geti(f, H, "circleTime", 0));
    SET(circleTime125ms, (int32_t)rf_geti(f, H, "circleTime125ms", 0));
    return DX_OK;
}

/* chIndx is 0-based: channel 0 is [ch1] */
EXPORT int DllDXgetChDataInfoFile(int32_t handle, int32_t chIndx, int32_t *chType, int32_t *dataType, char *ChId,
                                  char *tag, char *TagID, char *Unit, int32_t *decPnt) {
    rf_file *f = rf_get_file(handle);
    char sec[64];
    snprintf(sec, sizeof sec, "ch%d", chIndx + 1);
    if (f == NULL || chIndx < 0 || !rf_has_section(f, sec)) return DX_ERROR;
    SET(chType, (int32_t)rf_geti(f, sec, "chType", 0));
    SET(dataType, (int32_t)rf_geti(f, sec, "dataType", 0));
    rf_copycstr(ChId, rf_get(f, sec, "ChId"), DX_CHID);
    rf_copycstr(tag, rf_get(f, sec, "tag"), DX_TAG);
    rf_copycstr(TagID, rf_get(f, sec, "TagID"), DX_TAGID);
    rf_copycstr(Unit, rf_get(f, sec, "Unit"), DX_UNIT);
    SET(decPnt, (int32_t)rf_geti(f, sec, "decPnt", 0));
    return DX_OK;
}

EXPORT int DllDXgetTimesFile(int32_t handle, int32_t dataNo, int32_t dataNum, int32_t *time, int32_t *time125ms,
                             int32_t *validNum) {
    rf_file *f = rf_get_file(handle);
    int64_t *t, *t125;
    int i, n;
    if (f == NULL || dataNo < 0) return DX_ERROR;
    if (dataNum < 0) dataNum = 0;
    t = calloc(dataNum + 1, sizeof(int64_t));
    t125 = calloc(dataNum + 1, sizeof(int64_t));
    n = rf_list_ints(rf_get(f, H, "time"), dataNo, dataNum, t);
    rf_list_ints(rf_get(f, H, "time125ms"), dataNo, dataNum, t125);
    for (i = 0; i < n; i++) {
        if (time) time[i] = (int32_t)t[i];
        if (time125ms) time125ms[i] = (int32_t)t125[i];
    }
    free(t);
    free(t125);
    SET(validNum, n);
    return DX_OK;
}

/* Data index: in a display file (fileType 49 or 65) 2 x channel index reads the channel's
 * dataMin series and the next index its dataMax series; in an event file the index is the
 * channel index and reads its data series. width 2 fills a Short buffer, 4 an Integer one. */
static int dx_data(int32_t handle, int32_t chIndx, int32_t startNo, int32_t dataNum, int32_t *startTime,
                   int32_t *start125ms, void *Data, int width, int32_t *validNum) {
    rf_file *f = rf_get_file(handle);
    const char *key = "data";
    char sec[64];
    int ch = chIndx, type;
    if (f == NULL || chIndx < 0 || startNo < 0) return DX_ERROR;
    type = dx_filetype(f);
    if (type == 49 || type == 65) {
        ch = chIndx / 2;
        key = chIndx % 2 ? "dataMax" : "dataMin";
    }
    snprintf(sec, sizeof sec, "ch%d", ch + 1);
    if (rf_series(f, sec, key, startNo, dataNum, "time", startTime, "time125ms", start125ms, Data, width, validNum) < 0)
        return DX_ERROR;
    return DX_OK;
}

EXPORT int DllDXgetMeasDataFile(int32_t handle, int32_t chIndx, int32_t startNo, int32_t dataNum, int32_t *startTime,
                                int32_t *start125ms, int16_t *Data, int32_t *validNum) {
    return dx_data(handle, chIndx, startNo, dataNum, startTime, start125ms, Data, 2, validNum);
}

EXPORT int DllDXgetMathDataFile(int32_t handle, int32_t chIndx, int32_t startNo, int32_t dataNum, int32_t *startTime,
                                int32_t *start125ms, int32_t *Data, int32_t *validNum) {
    return dx_data(handle, chIndx, startNo, dataNum, startTime, start125ms, Data, 4, validNum);
}

EXPORT int DllDXgetGroupNumFile(int32_t handle, int32_t *groupNum, int32_t *chNumInGro) {
    rf_file *f = rf_get_file(handle);
    int i, n, most = 0, all;
    if (f == NULL) return DX_ERROR;
    all = rf_count_sections(f, "group");
    for (i = 1; i <= all; i++) {
        n = rf_list_count(rf_get(f, rf_sec("group", i), "chIndx"));
        if (n > most) most = n;
    }
    SET(groupNum, (int32_t)rf_geti(f, H, "groupNum", all));
    SET(chNumInGro, (int32_t)rf_geti(f, H, "chNumInGro", most));
    return DX_OK;
}

/* groupIndx is 0-based: group 0 is [group1] */
EXPORT int DllDXgetGroupInfoFile(int32_t handle, int32_t groupIndx, char *groupName, int32_t *channelNum) {
    rf_file *f = rf_get_file(handle);
    char sec[64];
    snprintf(sec, sizeof sec, "group%d", groupIndx + 1);
    if (f == NULL || groupIndx < 0 || !rf_has_section(f, sec)) return DX_ERROR;
    rf_copystr(groupName, rf_get(f, sec, "groupName"), DX_GRPNAME);
    SET(channelNum, (int32_t)rf_geti(f, sec, "channelNum", rf_list_count(rf_get(f, sec, "chIndx"))));
    return DX_OK;
}

/* chIndxInGr is a slot of the group (0-based): chIndx gets item chIndxInGr of the group's chIndx
 * list, or -1 for a slot past its end; the display settings come back as 0 */
EXPORT int DllDXgetGroupChInfoFile(int32_t handle, int32_t groupIndx, int32_t chIndxInGr, int32_t *chIndx, int32_t *show,
                                   double *min, double *max, int32_t *minPos, int32_t *maxPos, int32_t *tripASw,
                                   int32_t *tripBSw, double *tripA, double *tripB, int32_t *Color, int32_t *yaxisShow,
                                   int32_t *yAxis) {
    rf_file *f = rf_get_file(handle);
    const char *sec = rf_item_sec(f, "group", groupIndx);
    if (sec == NULL || chIndxInGr < 0) return DX_ERROR;
    SET(chIndx, (int32_t)rf_list_int(rf_get(f, sec, "chIndx"), chIndxInGr, -1));
    SET(show, 0);
    SET(min, 0.0);
    SET(max, 0.0);
    SET(minPos, 0);
    SET(maxPos, 0);
    SET(tripASw, 0);
    SET(tripBSw, 0);
    SET(tripA, 0.0);
    SET(tripB, 0.0);
    SET(Color, 0);
    SET(yaxisShow, 0);
    SET(yAxis, 0);
    return DX_OK;
}

/* alarmNo is 0-based: alarm 0 is [alarm1] */
EXPORT int DllDXgetAlarmInfoFile(int32_t handle, int32_t alarmNo, int32_t *chNo, int32_t *Level, int32_t *kind,
                                 int32_t *startNo, int32_t *startTime, int32_t *startTime125, int32_t *endNo,
                                 int32_t *endTime, int32_t *endTime125) {
    rf_file *f = rf_get_file(handle);
    const char *sec = rf_item_sec(f, "alarm", alarmNo);
    if (sec == NULL) return DX_ERROR;
    SET(chNo, (int32_t)rf_geti(f, sec, "chNo", 0));
    SET(Level, (int32_t)rf_geti(f, sec, "Level", 0));
    SET(kind, (int32_t)rf_geti(f, sec, "kind", 0));
    SET(startNo, (int32_t)rf_geti(f, sec, "startNo", 0));
    SET(startTime, (int32_t)rf_geti(f, sec, "startTime", 0));
    SET(startTime125, (int32_t)rf_geti(f, sec, "startTime125", 0));
    SET(endNo, (int32_t)rf_geti(f, sec, "endNo", 0));
    SET(endTime, (int32_t)rf_geti(f, sec, "endTime", 0));
    SET(endTime125, (int32_t)rf_geti(f, sec, "endTime125", 0));
    return DX_OK;
}

/* EventNo is 0-based: event 0 is [event1] */
EXPORT int DllDXgetEventInfoFile(int32_t handle, int32_t EventNo, int32_t *dataNo, int32_t *eventTime,
                                 int32_t *eventTime125, char *eventStr, int32_t *mssgNo, int32_t *userInfo,
                                 char *userName) {
    rf_file *f = rf_get_file(handle);
    const char *sec = rf_item_sec(f, "event", EventNo);
    if (sec == NULL) return DX_ERROR;
    SET(dataNo, (int32_t)rf_geti(f, sec, "dataNo", 0));
    SET(eventTime, (int32_t)rf_geti(f, sec, "eventTime", 0));
    SET(eventTime125, (int32_t)rf_geti(f, sec, "eventTime125", 0));
    rf_copycstr(eventStr, rf_get(f, sec, "eventStr"), DX_EVENT);
    SET(mssgNo, (int32_t)rf_geti(f, sec, "mssgNo", 0));
    SET(userInfo, (int32_t)rf_geti(f, sec, "userInfo", 0));
    rf_copycstr(userName, rf_get(f, sec, "userName"), DX_NAME);
    return DX_OK;
}

EXPORT void DllDXtoDateTime(int32_t time, int32_t *pYear, int32_t *pMonth, int32_t *pDay, int32_t *pHour,
                            int32_t *pMinute, int32_t *pSecond) {
    rf_todatetime(time, pYear, pMonth, pDay, pHour, pMinute, pSecond);
}
