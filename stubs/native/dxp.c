/* Stand-in for the maker's DllDXPFileAccess library (DXP files DBD/DBE): the functions that
 * norviza's fkt_ReadDXPFileInfo reaches (itself and through DXPGetFileElements and
 * DXPGetOperatingLogInf) and those of the measurement reader DXPGetMeasDataEx, over a plain-text
 * stand-in file (FORMAT.md) whose [header] has format=DXP. Arguments follow the Declare
 * statements in norviza/DllDXPFileAccess.vb: ByVal Integer = int32_t, ByRef Integer =
 * int32_t *, ByRef Double = double *, ByVal String = an ANSI buffer the function writes into (at
 * most the field size of the DllDXP_FNum_* constants). */
#include <stdio.h>
#include <stdlib.h>

#include "recorderfile_common.h"

/* DllDXP_FRet_* */
#define DXP_OK 0
#define DXP_ERROR 1
#define DXP_NOTSUPPORT 2
#define DXP_OPENERROR 7

/* buffer sizes, as the DllDXP_FNum_* constants give them */
#define DXP_SERIAL 16
#define DXP_HOSTNAME 64
#define DXP_COMMENT 32
#define DXP_MODELNAME 8
#define DXP_CHNAME 8
#define DXP_TAG 16
#define DXP_UNIT 6
#define DXP_GRPNAME 16
#define DXP_USERNAME 20
#define DXP_LEVEL 64
#define DXP_BATNAME 32
#define DXP_BATCOMMENT 32
#define DXP_OPELOGFILE 13

#define GETI(sec, key, def) ((int32_t)rf_geti(f, sec, key, def))

static const char *const dxp_formats[] = {"DXP", NULL};

static int dxp_validnum(rf_file *f) {
    return (int)rf_geti(f, H, "validNum", rf_list_count(rf_get(f, H, "time")));
}

EXPORT int DllDXPopenReadFile(const char *FileName, int32_t *fileType, int32_t *handle) {
    int h, r = rf_open(FileName, dxp_formats, &h);
    SET(handle, h);
    if (r == RF_NOT_EXIST) return DXP_OPENERROR;
    if (r == RF_UNSUPPORT) return DXP_NOTSUPPORT;
    SET(fileType, (int32_t)rf_geti(rf_get_file(h), H, "fileType", 10));
    return DXP_OK;
}

EXPORT void DllDXPcloseReadFile(int32_t handle) {
    rf_close(handle);
}

EXPORT int DllDXPgetCnctInfo(int32_t handle, char *serialNo, int32_t *startDataNo, int32_t *endDataNo,
                             int32_t *startTime, int32_t *start125ms, int32_t *endTime, int32_t *end125ms,
                             int32_t *fileType, int32_t *timeChange, int32_t *startFactor, int32_t *endFactor,
                             int32_t *batSerial, int32_t *dataSaveAbuNo, int32_t *dataSaveRelaNo, int32_t *convertFlag,
                             int32_t *saveType) {
    rf_file *f = rf_get_file(handle);
    int last;
    if (f == NULL) return DXP_ERROR;
    last = dxp_validnum(f) - 1;
    rf_copystr(serialNo, rf_get(f, H, "serialNo"), DXP_SERIAL);
    SET(startDataNo, GETI(H, "startDataNo", 0));
    SET(endDataNo, GETI(H, "endDataNo", last));
    SET(startTime, GETI(H, "startTime", rf_header_item(f, "time", 0)));
    SET(start125ms, GETI(H, "start125ms", rf_header_item(f, "time125ms", 0)));
    SET(endTime, GETI(H, "endTime", rf_header_item(f, "time", last)));
    SET(end125ms, GETI(H, "end125ms", rf_header_item(f, "time125ms", last)));
    SET(fileType, GETI(H, "fileType", 10));
    SET(timeChange, GETI(H, "timeChange", 0));
    SET(startFactor, GETI(H, "startFactor", 0));
    SET(endFactor, GETI(H, "endFactor", 0));
    SET(batSerial, GETI(H, "batSerial", 0));
    SET(dataSaveAbuNo, GETI(H, "dataSaveAbuNo", 0));
    SET(dataSaveRelaNo, GETI(H, "dataSaveRelaNo", 0));
    SET(convertFlag, GETI(H, "convertFlag", 0));
    SET(saveType, GETI(H, "saveType", 0));
    return DXP_OK;
}

EXPORT int DllDXPgetBasicInfo(int32_t handle, char *serialNo, char *hostName, int32_t *measChNum, int32_t *mathChNum,
                              int32_t *validNum, int32_t *preLastNo, int32_t *thisLastNo, int32_t *localLastNo,
                              int32_t *convertFlag, char *comment, int32_t *timeChange, int32_t *startFactor,
                              int32_t *endFactor, int32_t *tagFlag, int32_t *smplRate, int32_t *smplRate125ms,
                              int32_t *triggerNo, int32_t *triggerTime, int32_t *trgTime125ms, int32_t *alarmLevels,
                              int32_t *alarmNum, int32_t *messageNum, int32_t *batchFlag, int32_t *userFlag,
                              int32_t *tmPVEventNum, int32_t *ctrlModeNum, int32_t *groupNum, int32_t *chNumInGrp,
                              int32_t *loopNum, int32_t *logDigit, int32_t *circleTime, int32_t *circleTime125ms,
                              char *modelName, int32_t *crcStatus, int32_t *totalNum, int32_t *fdMode) {
    rf_file *f = rf_get_file(handle);
    int i, n, most = 0, groups;
    if (f == NULL) return DXP_ERROR;
    groups = rf_count_sections(f, "group");
    for (i = 1; i <= groups; i++) {
        n = rf_list_count(rf_get(f, rf_sec("group", i), "chIndx"));
        if (n > most) most = n;
    }
    rf_copystr(serialNo, rf_get(f, H, "serialNo"), DXP_SERIAL);
    rf_copystr(hostName, rf_get(f, H, "hostName"), DXP_HOSTNAME);
    SET(measChNum, GETI(H, "measChNum", rf_count_channels(f, 0, 0)));
    SET(mathChNum, GETI(H, "mathChNum", rf_count_channels(f, 1, 0)));
    SET(validNum, dxp_validnum(f));
    SET(preLastNo, GETI(H, "preLastNo", 0));
    SET(thisLastNo, GETI(H, "thisLastNo", 0));
    SET(localLastNo, GETI(H, "localLastNo", 0));
    SET(convertFlag, GETI(H, "convertFlag", 0));
    rf_copystr(comment, rf_get(f, H, "comment"), DXP_COMMENT);
    SET(timeChange, GETI(H, "timeChange", 0));
    SET(startFactor, GETI(H, "startFactor", 0));
    SET(endFactor, GETI(H, "endFactor", 0));
    SET(tagFlag, GETI(H, "tagFlag", 0));
    SET(smplRate, GETI(H, "smplRate", 0));
    SET(smplRate125ms, GETI(H, "smplRate125ms", 0));
    SET(triggerNo, GETI(H, "triggerNo", 0));
    SET(triggerTime, GETI(H, "triggerTime", 0));
    SET(trgTime125ms, GETI(H, "trgTime125ms", 0));
    SET(alarmLevels, GETI(H, "alarmLevels", 0));
    SET(alarmNum, GETI(H, "alarmNum", rf_count_sections(f, "alarm")));
    SET(messageNum, GETI(H, "messageNum", rf_count_sections(f, "event")));
    SET(batchFlag, GETI(H, "batchFlag", 0));
    SET(userFlag, GETI(H, "userFlag", 0));
    SET(tmPVEventNum, GETI(H, "tmPVEventNum", 0));
    SET(ctrlModeNum, GETI(H, "ctrlModeNum", 0));
    SET(groupNum, GETI(H, "groupNum", groups));
    SET(chNumInGrp, GETI(H, "chNumInGrp", most));
    SET(loopNum, GETI(H, "loopNum", 0));
    SET(logDigit, GETI(H, "logDigit", 0));
    SET(circleTime, GETI(H, "circleTime", 0));
    SET(circleTime125ms, GETI(H, "circleTime125ms", 0));
    rf_copystr(modelName, rf_get(f, H, "modelName"), DXP_MODELNAME);
    SET(crcStatus, GETI(H, "crcStatus", 0));
    SET(totalNum, GETI(H, "totalNum", dxp_validnum(f)));
    SET(fdMode, GETI(H, "fdMode", 0));
    return DXP_OK;
}

/* groupIndx is 0-based: group 0 is [group1]; a group the file lacks gets a blank name */
EXPORT int DllDXPgetGroupInfo(int32_t handle, int32_t groupIndx, char *groupName, int32_t *channelNum) {
    rf_file *f = rf_get_file(handle);
    const char *sec = rf_item_sec(f, "group", groupIndx);
    if (f == NULL) return DXP_ERROR;
    rf_copystr(groupName, sec ? rf_get(f, sec, "groupName") : "", DXP_GRPNAME);
    if (sec == NULL) return DXP_ERROR;
    SET(channelNum, GETI(sec, "channelNum", rf_list_count(rf_get(f, sec, "chIndx"))));
    return DXP_OK;
}

EXPORT int DllDXPgetBatchInfo(int32_t handle, int32_t *startFlag, char *startUser, int32_t *endFlag, char *endUser,
                              int32_t *batchFlag, char *level1, char *level2, char *level3, char *batchName,
                              int32_t *batchNo, int32_t *commentNum) {
    rf_file *f = rf_get_file(handle);
    if (f == NULL) return DXP_ERROR;
    SET(startFlag, GETI(H, "startFlag", 0));
    rf_copystr(startUser, rf_get(f, H, "startUser"), DXP_USERNAME);
    SET(endFlag, GETI(H, "endFlag", 0));
    rf_copystr(endUser, rf_get(f, H, "endUser"), DXP_USERNAME);
    SET(batchFlag, GETI(H, "batchFlag", 0));
    rf_copystr(level1, rf_get(f, H, "level1"), DXP_LEVEL);
    rf_copystr(level2, rf_get(f, H, "level2"), DXP_LEVEL);
    rf_copystr(level3, rf_get(f, H, "level3"), DXP_LEVEL);
    rf_copystr(batchName, rf_get(f, H, "batchName"), DXP_BATNAME);
    SET(batchNo, GETI(H, "batchNo", 0));
    SET(commentNum, GETI(H, "commentNum", rf_count_sections(f, "comment")));
    return DXP_OK;
}

/* no is 0-based: comment 0 is [comment1] */
EXPORT int DllDXPgetBatchComment(int32_t handle, int32_t no, char *inputUser, int32_t *time, int32_t *time125ms,
                                 char *comment) {
    rf_file *f = rf_get_file(handle);
    const char *sec = rf_item_sec(f, "comment", no);
    if (sec == NULL) return DXP_ERROR;
    rf_copystr(inputUser, rf_get(f, sec, "inputUser"), DXP_USERNAME);
    SET(time, GETI(sec, "time", 0));
    SET(time125ms, GETI(sec, "time125ms", 0));
    rf_copystr(comment, rf_get(f, sec, "comment"), DXP_BATCOMMENT);
    return DXP_OK;
}

EXPORT int DllDXPgetOpeLogInf(int32_t handle, int32_t *opeLogNum) {
    rf_file *f = rf_get_file(handle);
    if (f == NULL) return DXP_ERROR;
    SET(opeLogNum, GETI(H, "opeLogNum", rf_count_sections(f, "opelog")));
    return DXP_OK;
}

/* no is 0-based: entry 0 is [opelog1] */
EXPORT int DllDXPgetEachOpeLoginf(int32_t handle, int32_t no, int32_t *opeLogTime, int32_t *opeLogTime125,
                                  int32_t *opeLogSerial, int32_t *configSerial, int32_t *dataNo, int32_t *inputType,
                                  int32_t *operateId, char *opeUserName, int32_t *errorNo, char *FileName) {
    rf_file *f = rf_get_file(handle);
    const char *sec = rf_item_sec(f, "opelog", no);
    if (sec == NULL) return DXP_ERROR;
    SET(opeLogTime, GETI(sec, "opeLogTime", 0));
    SET(opeLogTime125, GETI(sec, "opeLogTime125", 0));
    SET(opeLogSerial, GETI(sec, "opeLogSerial", 0));
    SET(configSerial, GETI(sec, "configSerial", 0));
    SET(dataNo, GETI(sec, "dataNo", 0));
    SET(inputType, GETI(sec, "inputType", 0));
    SET(operateId, GETI(sec, "operateId", 0));
    rf_copystr(opeUserName, rf_get(f, sec, "opeUserName"), DXP_USERNAME);
    SET(errorNo, GETI(sec, "errorNo", 0));
    rf_copystr(FileName, rf_get(f, sec, "FileName"), DXP_OPELOGFILE);
    return DXP_OK;
}

/* chIndx is 0-based: channel 0 is [ch1] */
EXPORT int DllDXPgetChDataInfo2(int32_t handle, int32_t chIndx, int32_t *chType, int32_t *dataType, char *name,
                                char *tag, char *Unit, int32_t *decPnt, double *min, double *max, int32_t *Color,
                                int32_t *yAxis, int32_t *linScl, int32_t *logMin, int32_t *logMax, int32_t *cc1_opt) {
    rf_file *f = rf_get_file(handle);
    const char *sec = rf_item_sec(f, "ch", chIndx);
    if (sec == NULL) return DXP_ERROR;
    SET(chType, GETI(sec, "chType", 0));
    SET(dataType, GETI(sec, "dataType", 0));
    rf_copystr(name, rf_get(f, sec, "name"), DXP_CHNAME);
    rf_copystr(tag, rf_get(f, sec, "tag"), DXP_TAG);
    rf_copystr(Unit, rf_get(f, sec, "Unit"), DXP_UNIT);
    SET(decPnt, GETI(sec, "decPnt", 0));
    SET(min, rf_getd(f, sec, "min", 0));
    SET(max, rf_getd(f, sec, "max", 0));
    SET(Color, GETI(sec, "Color", 0));
    SET(yAxis, GETI(sec, "yAxis", 0));
    SET(linScl, GETI(sec, "linScl", 0));
    SET(logMin, GETI(sec, "logMin", 0));
    SET(logMax, GETI(sec, "logMax", 0));
    SET(cc1_opt, GETI(sec, "cc1_opt", 0));
    return DXP_OK;
}

/* dataNum sample times from sample dataNo on: seconds and 125 ms steps */
EXPORT int DllDXPgetTimes(int32_t handle, int32_t dataNo, int32_t dataNum, int32_t *time, int32_t *time125ms,
                          int32_t *validNum) {
    rf_file *f = rf_get_file(handle);
    int n, all;
    if (f == NULL || dataNo < 0) return DXP_ERROR;
    all = rf_list_count(rf_get(f, H, "time"));
    for (n = 0; n < dataNum && dataNo + n < all; n++) {
        if (time) time[n] = rf_header_item(f, "time", dataNo + n);
        if (time125ms) time125ms[n] = rf_header_item(f, "time125ms", dataNo + n);
    }
    SET(validNum, n);
    return DXP_OK;
}

/* Data index: in a display file (fileType bit 0x2) 2 x channel index reads the channel's dataMin
 * series and the next index its dataMax series; otherwise the index is the channel index and
 * reads its data series. width 2 fills a Short buffer, 4 an Integer one. */
static int dxp_data(int32_t handle, int32_t chIndx, int32_t startNo, int32_t dataNum, int32_t *startTime,
                    int32_t *start125ms, void *Data, int width, int32_t *validNum) {
    rf_file *f = rf_get_file(handle);
    const char *key = "data", *sec;
    int ch = chIndx;
    if (f == NULL || chIndx < 0 || startNo < 0) return DXP_ERROR;
    if (GETI(H, "fileType", 10) & 0x2) {
        ch = chIndx / 2;
        key = chIndx % 2 ? "dataMax" : "dataMin";
    }
    sec = rf_item_sec(f, "ch", ch);
    if (sec == NULL) return DXP_ERROR;
    if (rf_series(f, sec, key, startNo, dataNum, "time", startTime, "time125ms", start125ms, Data, width, validNum) < 0)
        return DXP_ERROR;
    return DXP_OK;
}

EXPORT int DllDXPgetMeasData(int32_t handle, int32_t chIndx, int32_t startNo, int32_t dataNum, int32_t *startTime,
                             int32_t *start125ms, int16_t *Data, int32_t *validNum) {
    return dxp_data(handle, chIndx, startNo, dataNum, startTime, start125ms, Data, 2, validNum);
}

EXPORT int DllDXPgetMathData(int32_t handle, int32_t chIndx, int32_t startNo, int32_t dataNum, int32_t *startTime,
                             int32_t *start125ms, int32_t *Data, int32_t *validNum) {
    return dxp_data(handle, chIndx, startNo, dataNum, startTime, start125ms, Data, 4, validNum);
}

EXPORT void DllDXPtoDateTime(int32_t time, int32_t *pYear, int32_t *pMonth, int32_t *pDay, int32_t *pHour,
                             int32_t *pMinute, int32_t *pSecond) {
    rf_todatetime(time, pYear, pMonth, pDay, pHour, pMinute, pSecond);
}
