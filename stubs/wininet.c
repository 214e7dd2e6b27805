/*
 * Stand-in for wininet's InternetTimeToSystemTime, which claTimeZone calls and Mono lacks.
 * It reads an RFC 822 / HTTP date such as "Thu, 2 Mar 2006 21:06:28 +0000" into a
 * SYSTEMTIME as written (the zone is left to the caller). Returns 1 when read, else 0.
 */
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <strings.h>
#include <time.h>

typedef struct { int16_t wYear, wMonth, wDayOfWeek, wDay, wHour, wMinute, wSecond, wMilliseconds; } SYSTEMTIME;

long InternetTimeToSystemTime(const char *lpszTime, SYSTEMTIME *pst, int dwReserved)
{
    static const char *months = "JanFebMarAprMayJunJulAugSepOctNovDec";
    const char *p = lpszTime ? strchr(lpszTime, ',') : NULL;
    char mon[4] = "";
    int day, year, h, m, s;
    (void)dwReserved;
    p = p ? p + 1 : lpszTime;
    if (!p || sscanf(p, " %d %3s %d %d:%d:%d", &day, mon, &year, &h, &m, &s) != 6) return 0;
    int mi = 0;
    while (mi < 12 && strncasecmp(months + 3 * mi, mon, 3) != 0) mi++;
    if (mi == 12) return 0;
    if (year < 100) year += year < 50 ? 2000 : 1900;

    struct tm tm = {0};
    tm.tm_year = year - 1900; tm.tm_mon = mi; tm.tm_mday = day;
    tm.tm_hour = h; tm.tm_min = m; tm.tm_sec = s;
    time_t t = timegm(&tm);
    gmtime_r(&t, &tm);
    pst->wYear = year; pst->wMonth = mi + 1; pst->wDay = day;
    pst->wHour = h; pst->wMinute = m; pst->wSecond = s; pst->wMilliseconds = 0;
    pst->wDayOfWeek = tm.tm_wday;
    return 1;
}
