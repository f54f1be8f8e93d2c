/* Stand-in for the maker's DllDXADVFileAccess library (DXADV files DAE/DAD/DSE/DSD) over the
 * plain-text stand-in file (FORMAT.md). So far only what the DX readers reach through
 * ConvertRecorderTimeInSecToDateTime; the DXADV readers' functions go here. */
#include "recorderfile_common.h"

EXPORT void DllDXADVtoDateTime(int32_t time, int32_t *pYear, int32_t *pMonth, int32_t *pDay, int32_t *pHour,
                               int32_t *pMinute, int32_t *pSecond) {
    rf_todatetime(time, pYear, pMonth, pDay, pHour, pMinute, pSecond);
}
