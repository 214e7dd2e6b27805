/*
 * Stand-in for kernel32's GetTimeZoneInformation, which claTimeZone calls and Mono lacks.
 * It fills the TIME_ZONE_INFORMATION layout from the machine's own time zone (TZ,
 * localtime): Bias in minutes with UTC = local + Bias, DaylightBias, the months of the
 * daylight and standard changes (0 when the zone has no daylight saving), and the names.
 * Returns 2 while daylight time is in force, else 1.
 */
#include <stdint.h>
#include <string.h>
#include <time.h>

typedef struct { int16_t wYear, wMonth, wDayOfWeek, wDay, wHour, wMinute, wSecond, wMilliseconds; } SYSTEMTIME;
typedef struct {
    int32_t Bias;
    uint16_t StandardName[32];
    SYSTEMTIME StandardDate;
    int32_t StandardBias;
    uint16_t DaylightName[32];
    SYSTEMTIME DaylightDate;
    int32_t DaylightBias;
} TIME_ZONE_INFORMATION;

static void put_name(uint16_t *dst, const char *src)
{
    for (int i = 0; i < 31 && src && src[i]; i++) dst[i] = (unsigned char)src[i];
}

int GetTimeZoneInformation(TIME_ZONE_INFORMATION *tzi)
{
    time_t now = time(NULL);
    struct tm lt, day;
    tzset();
    localtime_r(&now, &lt);
    memset(tzi, 0, sizeof *tzi);

    /* noon of each day of the year: the smallest offset is standard time, the largest
       daylight time, and the days where it changes give the months */
    struct tm jan = lt;
    jan.tm_mon = 0; jan.tm_mday = 1; jan.tm_hour = 12; jan.tm_min = jan.tm_sec = 0; jan.tm_isdst = -1;
    time_t t0 = mktime(&jan);
    long std = lt.tm_gmtoff, dst = lt.tm_gmtoff;
    int prev = -1;
    for (int d = 0; d < 366; d++) {
        time_t t = t0 + (time_t)d * 86400;
        localtime_r(&t, &day);
        if (day.tm_gmtoff < std) std = day.tm_gmtoff;
        if (day.tm_gmtoff > dst) dst = day.tm_gmtoff;
        if (prev >= 0 && day.tm_isdst != prev) {
            SYSTEMTIME *s = day.tm_isdst > 0 ? &tzi->DaylightDate : &tzi->StandardDate;
            s->wMonth = day.tm_mon + 1;
            s->wDay = day.tm_mday;
            s->wDayOfWeek = day.tm_wday;
        }
        prev = day.tm_isdst > 0;
    }
    tzi->Bias = -(int32_t)(std / 60);
    tzi->DaylightBias = -(int32_t)((dst - std) / 60);
    put_name(tzi->StandardName, tzname[0]);
    put_name(tzi->DaylightName, tzname[1]);
    return lt.tm_isdst > 0 ? 2 : 1;
}
