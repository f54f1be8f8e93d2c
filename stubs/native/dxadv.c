/* Stand-in for the maker's DllDXADVFileAccess library (DXADV files DAE/DAD/DSE/DSD): the
 * functions that norviza's fkt_ReadDXADVFileInfo, DXADVGetMeasData(Ex) and
 * DXADVExportSettingCommand reach, over a plain-text stand-in file (FORMAT.md) whose [header]
 * has format=DXADV. DllDXADVtoDateTime also serves the other readers through
 * ConvertRecorderTimeInSecToDateTime. Arguments follow the DllImport declarations in
 * norviza/DllDXADVFileAccess.AlarmsAndEvents.vb and .Declarations.vb: ByVal Integer = int32_t,
 * ByRef Integer = int32_t *, ByRef Short = int16_t *, ByRef Byte = uint8_t *, ByRef Double =
 * double *, a VBByRefStr string = an ANSI buffer of the caller's FixedLengthString (its size is
 * given here). */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#include "recorderfile_common.h"

#define ADV_OK 0
#define ADV_ERROR 1
#define ADV_NOT_EXIST (-1)
#define ADV_UNSUPPORT (-4)

/* sizes of the FixedLengthString buffers that the callers pass */
#define ADV_SERIAL 16
#define ADV_HARDNAME 16
#define ADV_FILETEXT 50
#define ADV_USER 20
#define ADV_BATCHNAME 32
#define ADV_COMMENT 50
#define ADV_TITLE 20
#define ADV_TEXT 30
#define ADV_GRPNAME 16
#define ADV_CHNAME 32
#define ADV_TAG 32
#define ADV_UNIT 6
#define ADV_SIGNUSER 24
#define ADV_SIGNCOMMENT 40
#define ADV_OUTFILE 256

typedef struct {
    int32_t low, high;
} adv_int64;

static const char *const adv_formats[] = {"DXADV", NULL};

static int adv_code(int r) {
    return r == RF_NOT_EXIST ? ADV_NOT_EXIST : r == RF_UNSUPPORT ? ADV_UNSUPPORT : ADV_OK;
}

/* first hex digit: device (A DX1000, B DX2000, C MV1000, D MV2000); last: 1 event, 2 display */
static int adv_filetype(rf_file *f) {
    return (int)rf_geti(f, H, "fileType", 0xA2);
}

static int adv_datanum(rf_file *f) {
    return (int)rf_geti(f, H, "dataNum", rf_list_count(rf_get(f, H, "dataTime")));
}

EXPORT int DllDXADVOpenReadFile(const char *Filename, int32_t *Handle) {
    return adv_code(rf_open(Filename, adv_formats, Handle));
}

/* 0 or an unknown handle is ignored */
EXPORT void DllDXADVCloseFile(int32_t *Handle) {
    if (Handle != NULL) rf_close(*Handle);
}

EXPORT int DllDXADVGetCnctInfo(int32_t Handle, char *serialNo, adv_int64 *startDataNo, adv_int64 *endDataNo,
                               int32_t *startTime, int32_t *startmsec, int32_t *endTime, int32_t *endmsec,
                               int32_t *fileType, int32_t *timeChangeCnt, int32_t *startFactor, int32_t *endFactor,
                               uint8_t *guid, int32_t *fileNo) {
    rf_file *f = rf_get_file(Handle);
    int last;
    if (f == NULL) return ADV_ERROR;
    last = adv_datanum(f) - 1;
    rf_copycstr(serialNo, rf_get(f, H, "serialNo"), ADV_SERIAL);
    if (startDataNo) {
        startDataNo->low = (int32_t)rf_geti(f, H, "startDataNo", 0);
        startDataNo->high = 0;
    }
    if (endDataNo) {
        endDataNo->low = (int32_t)rf_geti(f, H, "endDataNo", last);
        endDataNo->high = 0;
    }
    SET(startTime, (int32_t)rf_geti(f, H, "startTime", rf_header_item(f, "dataTime", 0)));
    SET(startmsec, (int32_t)rf_geti(f, H, "startmsec", rf_header_item(f, "datamsec", 0)));
    SET(endTime, (int32_t)rf_geti(f, H, "endTime", rf_header_item(f, "dataTime", last)));
    SET(endmsec, (int32_t)rf_geti(f, H, "endmsec", rf_header_item(f, "datamsec", last)));
    SET(fileType, adv_filetype(f));
    SET(timeChangeCnt, (int32_t)rf_geti(f, H, "timeChangeCnt", 0));
    SET(startFactor, (int32_t)rf_geti(f, H, "startFactor", 0));
    SET(endFactor, (int32_t)rf_geti(f, H, "endFactor", 0));
    if (guid) memset(guid, 0, 16);
    SET(fileNo, (int32_t)rf_geti(f, H, "fileNo", 0));
    return ADV_OK;
}

EXPORT int DllDXADVGetCommonInfo(int32_t Handle, char *hardName, int32_t *dstFlag, int32_t *timeZone,
                                 int32_t *tagChannel, int32_t *logDigit, char *fileText, int32_t *langCode,
                                 int32_t *crcStatus) {
    rf_file *f = rf_get_file(Handle);
    if (f == NULL) return ADV_ERROR;
    rf_copycstr(hardName, rf_get(f, H, "hardName"), ADV_HARDNAME);
    SET(dstFlag, (int32_t)rf_geti(f, H, "dstFlag", 0));
    SET(timeZone, (int32_t)rf_geti(f, H, "timeZone", 0));
    SET(tagChannel, (int32_t)rf_geti(f, H, "tagChannel", 0));
    SET(logDigit, (int32_t)rf_geti(f, H, "logDigit", 0));
    rf_copycstr(fileText, rf_get(f, H, "fileText"), ADV_FILETEXT);
    SET(langCode, (int32_t)rf_geti(f, H, "langCode", 0));
    SET(crcStatus, (int32_t)rf_geti(f, H, "crcStatus", 0));
    return ADV_OK;
}

EXPORT int DllDXADVGetSampleDataInfo(int32_t Handle, int32_t *trigIdx, int32_t *trigTime, int32_t *trig_msec,
                                     int32_t *interval, int32_t *dataNum, int32_t *channelNum,
                                     int32_t *alarmEventNum, int32_t *alarmLevelNum) {
    rf_file *f = rf_get_file(Handle);
    if (f == NULL) return ADV_ERROR;
    SET(trigIdx, (int32_t)rf_geti(f, H, "trigIdx", 0));
    SET(trigTime, (int32_t)rf_geti(f, H, "trigTime", 0));
    SET(trig_msec, (int32_t)rf_geti(f, H, "trig_msec", 0));
    SET(interval, (int32_t)rf_geti(f, H, "interval", 0));
    SET(dataNum, adv_datanum(f));
    SET(channelNum, (int32_t)rf_geti(f, H, "channelNum", rf_count_sections(f, "ch")));
    SET(alarmEventNum, (int32_t)rf_geti(f, H, "alarmEventNum", rf_count_sections(f, "alarm")));
    SET(alarmLevelNum, (int32_t)rf_geti(f, H, "alarmLevelNum", 0));
    return ADV_OK;
}

EXPORT int DllDXADVGetGroupNumInfo(int32_t Handle, int32_t *groupNum, int32_t *chNumPerGroup) {
    rf_file *f = rf_get_file(Handle);
    int i, n, most = 0, all;
    if (f == NULL) return ADV_ERROR;
    all = rf_count_sections(f, "group");
    for (i = 1; i <= all; i++) {
        n = (int)rf_geti(f, rf_sec("group", i), "channelNum", 0);
        if (n > most) most = n;
    }
    SET(groupNum, (int32_t)rf_geti(f, H, "groupNum", all));
    SET(chNumPerGroup, (int32_t)rf_geti(f, H, "chNumPerGroup", most));
    return ADV_OK;
}

EXPORT int DllDXADVGetGroupInfo(int32_t Handle, int32_t groupIdx, char *name, int32_t *channelNum, int32_t *groupNo,
                                int32_t *validFlag) {
    rf_file *f = rf_get_file(Handle);
    const char *sec = rf_item_sec(f, "group", groupIdx);
    if (sec == NULL) return ADV_ERROR;
    rf_copycstr(name, rf_get(f, sec, "name"), ADV_GRPNAME);
    SET(channelNum, (int32_t)rf_geti(f, sec, "channelNum", 0));
    SET(groupNo, (int32_t)rf_geti(f, sec, "groupNo", groupIdx + 1));
    SET(validFlag, (int32_t)rf_geti(f, sec, "validFlag", 1));
    return ADV_OK;
}

EXPORT int DllDXADVGetMessageNum(int32_t Handle, int32_t *messageNum) {
    rf_file *f = rf_get_file(Handle);
    if (f == NULL) return ADV_ERROR;
    SET(messageNum, (int32_t)rf_geti(f, H, "messageNum", rf_count_sections(f, "message")));
    return ADV_OK;
}

EXPORT int DllDXADVGetChannelNumInfo(int32_t Handle, int32_t *totalNum, int32_t *measChNum, int32_t *mathChNum,
                                     int32_t *extChNum) {
    rf_file *f = rf_get_file(Handle);
    if (f == NULL) return ADV_ERROR;
    SET(totalNum, (int32_t)rf_geti(f, H, "totalNum", rf_count_sections(f, "ch")));
    SET(measChNum, (int32_t)rf_geti(f, H, "measChNum", rf_count_channels(f, 0, 0)));
    SET(mathChNum, (int32_t)rf_geti(f, H, "mathChNum", rf_count_channels(f, 1, 0)));
    SET(extChNum, (int32_t)rf_geti(f, H, "extChNum", rf_count_channels(f, 2, 0)));
    return ADV_OK;
}

EXPORT int DllDXADVGetLogNum(int32_t Handle, int32_t *logNum) {
    rf_file *f = rf_get_file(Handle);
    if (f == NULL) return ADV_ERROR;
    SET(logNum, (int32_t)rf_geti(f, H, "logNum", rf_count_sections(f, "log")));
    return ADV_OK;
}

EXPORT int DllDXADVGetSignatureNum(int32_t Handle, int32_t *signatureNum) {
    rf_file *f = rf_get_file(Handle);
    if (f == NULL) return ADV_ERROR;
    SET(signatureNum, (int32_t)rf_geti(f, H, "signatureNum", rf_count_sections(f, "signature")));
    return ADV_OK;
}

EXPORT int DllDXADVGetSignatureInfo(int32_t Handle, int32_t Index, int32_t *status, char *userName, char *comment,
                                    int32_t *signTime, int32_t *signmsec) {
    rf_file *f = rf_get_file(Handle);
    const char *sec = rf_item_sec(f, "signature", Index);
    if (sec == NULL) return ADV_ERROR;
    SET(status, (int32_t)rf_geti(f, sec, "status", -1));
    rf_copycstr(userName, rf_get(f, sec, "userName"), ADV_SIGNUSER);
    rf_copycstr(comment, rf_get(f, sec, "comment"), ADV_SIGNCOMMENT);
    SET(signTime, (int32_t)rf_geti(f, sec, "signTime", 0));
    SET(signmsec, (int32_t)rf_geti(f, sec, "signmsec", 0));
    return ADV_OK;
}

EXPORT int DllDXADVGetBatchInfo(int32_t Handle, int32_t *startAction, int32_t *stopAction, char *startUser,
                                char *stopUser, int32_t *batchValidFlag) {
    rf_file *f = rf_get_file(Handle);
    if (f == NULL) return ADV_ERROR;
    SET(startAction, (int32_t)rf_geti(f, H, "startAction", 0));
    SET(stopAction, (int32_t)rf_geti(f, H, "stopAction", 0));
    rf_copycstr(startUser, rf_get(f, H, "startUser"), ADV_USER);
    rf_copycstr(stopUser, rf_get(f, H, "stopUser"), ADV_USER);
    SET(batchValidFlag, (int32_t)rf_geti(f, H, "batchValidFlag", 0));
    return ADV_OK;
}

EXPORT int DllDXADVGetBatchNames(int32_t Handle, char *batchName, int32_t *batchLotNo, int32_t *batchLotNoDigit) {
    rf_file *f = rf_get_file(Handle);
    if (f == NULL) return ADV_ERROR;
    rf_copycstr(batchName, rf_get(f, H, "batchName"), ADV_BATCHNAME);
    SET(batchLotNo, (int32_t)rf_geti(f, H, "batchLotNo", 0));
    SET(batchLotNoDigit, (int32_t)rf_geti(f, H, "batchLotNoDigit", 0));
    return ADV_OK;
}

/* commentNo 0..2 is [batchComment1..3]; a missing slot gives blanks and 0 */
EXPORT int DllDXADVGetBatchComment(int32_t Handle, int32_t commentNo, int32_t *cmtTime, int32_t *cmtmsec,
                                   char *userName, char *comment) {
    rf_file *f = rf_get_file(Handle);
    char sec[64];
    if (f == NULL || commentNo < 0 || commentNo > 2) return ADV_ERROR;
    snprintf(sec, sizeof sec, "batchComment%d", commentNo + 1);
    SET(cmtTime, (int32_t)rf_geti(f, sec, "cmtTime", 0));
    SET(cmtmsec, (int32_t)rf_geti(f, sec, "cmtmsec", 0));
    rf_copycstr(userName, rf_get(f, sec, "userName"), ADV_USER);
    rf_copycstr(comment, rf_get(f, sec, "comment"), ADV_COMMENT);
    return ADV_OK;
}

/* returns the count itself */
EXPORT int DllDXADVGetBatchDescriptionNum(int32_t Handle) {
    rf_file *f = rf_get_file(Handle);
    if (f == NULL) return 0;
    return rf_count_sections(f, "batchDescription");
}

EXPORT int DllDXADVGetBatchDescription(int32_t Handle, int32_t textIdx, char *title, char *text) {
    rf_file *f = rf_get_file(Handle);
    const char *sec = rf_item_sec(f, "batchDescription", textIdx);
    if (sec == NULL) return ADV_ERROR;
    rf_copycstr(title, rf_get(f, sec, "title"), ADV_TITLE);
    rf_copycstr(text, rf_get(f, sec, "text"), ADV_TEXT);
    return ADV_OK;
}

/* chIdx is 0-based: channel 0 is [ch1] */
EXPORT int DllDXADVGetChannelInfo(int32_t Handle, int32_t chIdx, int32_t *chType, int32_t *dataType, char *name,
                                  char *tag, char *unit, int32_t *decPnt, double *min, double *max, int32_t *color,
                                  int32_t *yAxis, int32_t *linScl, int32_t *logMin, int32_t *logMax) {
    rf_file *f = rf_get_file(Handle);
    const char *sec = rf_item_sec(f, "ch", chIdx);
    if (sec == NULL) return ADV_ERROR;
    SET(chType, (int32_t)rf_geti(f, sec, "chType", 0));
    SET(dataType, (int32_t)rf_geti(f, sec, "dataType", 0));
    rf_copycstr(name, rf_get(f, sec, "name"), ADV_CHNAME);
    rf_copycstr(tag, rf_get(f, sec, "tag"), ADV_TAG);
    rf_copycstr(unit, rf_get(f, sec, "unit"), ADV_UNIT);
    SET(decPnt, (int32_t)rf_geti(f, sec, "decPnt", 0));
    SET(min, rf_getd(f, sec, "min", 0));
    SET(max, rf_getd(f, sec, "max", 0));
    SET(color, (int32_t)rf_geti(f, sec, "color", 0));
    SET(yAxis, (int32_t)rf_geti(f, sec, "yAxis", 0));
    SET(linScl, (int32_t)rf_geti(f, sec, "linScl", 0));
    SET(logMin, (int32_t)rf_geti(f, sec, "logMin", 0));
    SET(logMax, (int32_t)rf_geti(f, sec, "logMax", 0));
    return ADV_OK;
}

/* dataNum values of channel chIdx from startIdx on: an event file (last hex digit of fileType
 * 1) reads "data", a display file "dataMin" (holdData 0) or "dataMax" (holdData 1), falling back
 * to "data"; width 2 fills a Short buffer, 4 an Integer one. dataTime/datamsec: time of startIdx. */
static int adv_data(int32_t Handle, int32_t chIdx, int32_t startIdx, int32_t holdData, int32_t dataNum, void *data,
                    int width, int32_t *dataTime, int32_t *datamsec) {
    rf_file *f = rf_get_file(Handle);
    const char *sec = rf_item_sec(f, "ch", chIdx), *key = "data";
    if (sec == NULL || startIdx < 0) return ADV_ERROR;
    if ((adv_filetype(f) & 0xF) != 1) key = holdData ? "dataMax" : "dataMin";
    if (rf_series(f, sec, key, startIdx, dataNum, "dataTime", dataTime, "datamsec", datamsec, data, width, NULL) < 0)
        return ADV_ERROR;
    return ADV_OK;
}

EXPORT int DllDXADVGetShortData(int32_t Handle, int32_t chIdx, int32_t startIdx, int32_t holdData, int32_t dataNum,
                                int16_t *data, int32_t *dataTime, int32_t *datamsec) {
    return adv_data(Handle, chIdx, startIdx, holdData, dataNum, data, 2, dataTime, datamsec);
}

EXPORT int DllDXADVGetLongData(int32_t Handle, int32_t chIdx, int32_t startIdx, int32_t holdData, int32_t dataNum,
                               int32_t *data, int32_t *dataTime, int32_t *datamsec) {
    return adv_data(Handle, chIdx, startIdx, holdData, dataNum, data, 4, dataTime, datamsec);
}

/* one status byte per sample from the channel's "alarm" list (missing: 0) */
EXPORT int DllDXADVGetAlarmData(int32_t Handle, int32_t chIdx, int32_t startIdx, int32_t dataNum, uint8_t *alarm) {
    rf_file *f = rf_get_file(Handle);
    const char *sec = rf_item_sec(f, "ch", chIdx);
    int i;
    if (sec == NULL || startIdx < 0) return ADV_ERROR;
    for (i = 0; alarm != NULL && i < dataNum; i++)
        alarm[i] = (uint8_t)rf_list_int(rf_get(f, sec, "alarm"), startIdx + i, 0);
    return ADV_OK;
}

/* writes the lines line1, line2, ... of [settings] to outFileName (blank-padded: trimmed;
 * backslashes taken as slashes); returns the number of lines, or -1 when it cannot write */
EXPORT int DllDXADVExportSettingCommand(int32_t Handle, char *outFileName) {
    rf_file *f = rf_get_file(Handle);
    char path[ADV_OUTFILE + 1], key[32], *c;
    const char *line;
    FILE *fp;
    int n = 0;
    if (f == NULL || outFileName == NULL) return -1;
    snprintf(path, sizeof path, "%s", outFileName);
    for (c = path + strlen(path); c > path && (c[-1] == ' ' || c[-1] == 0); c--) c[-1] = 0;
    fp = fopen(path, "w");
    if (fp == NULL) {
        for (c = path; *c; c++)
            if (*c == '\\') *c = '/';
        fp = fopen(path, "w");
    }
    if (fp == NULL) return -1;
    for (;;) {
        snprintf(key, sizeof key, "line%d", n + 1);
        line = rf_get(f, "settings", key);
        if (line == NULL) break;
        fprintf(fp, "%s\r\n", line);
        n++;
    }
    fclose(fp);
    return n;
}

EXPORT void DllDXADVtoDateTime(int32_t time, int32_t *pYear, int32_t *pMonth, int32_t *pDay, int32_t *pHour,
                               int32_t *pMinute, int32_t *pSecond) {
    rf_todatetime(time, pYear, pMonth, pDay, pHour, pMinute, pSecond);
}
