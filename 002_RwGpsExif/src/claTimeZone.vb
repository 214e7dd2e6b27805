' Converts times between local time and UTC, and parses internet date strings into local Date
' values, using Windows time zone data read through kernel32 and wininet. GetTlocMoinsUtc computes
' the local-minus-UTC offset in seconds from GetTimeZoneInformation, and GetUtcTime and
' GetTimeHere subtract or add that offset. InternetTimeToVbLocalTime picks an ISO 8601 or an RFC
' 822 parser. Each parser turns the text into a UTC Date by undoing its stated offset, then hands
' that Date to GetTimeHere. The offset is read afresh on each call and is the one in effect now,
' not the one at the date being converted.
Option Compare Text
Option Explicit On
Imports System.Runtime.InteropServices

Public Class claTimeZone

    'GetTimeZoneInformation return values
    Public Const TIME_ZONE_ID_INVALID As Integer = -1
    Public Const TIME_ZONE_ID_UNKNOWN As Integer = 0
    Public Const TIME_ZONE_ID_STANDARD As Integer = 1
    ''' <summary>
    ''' GetTlocMoinsUtc adds the daylight bias only for TIME_ZONE_ID_DAYLIGHT; the UNKNOWN and
    ''' STANDARD results use the standard bias alone.
    ''' </summary>
    Public Const TIME_ZONE_ID_DAYLIGHT As Integer = 2

    ''' <summary>
    ''' Fixed 32-character Unicode name buffers keep the structure laid out field for field like the
    ''' Win32 one.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Public Structure TIME_ZONE_INFORMATION
        ''' <summary>
        ''' Minutes to add to local time to get UTC, so a zone five hours behind UTC holds 300.
        ''' </summary>
        Public Bias As Integer
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=32)> Dim StandardName As String
        Public StandardDate As SYSTEMTIME
        Public StandardBias As Integer
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=32)> Dim DaylightName As String
        ''' <summary>
        ''' GetTlocMoinsUtc treats a wMonth of 0 here as a zone with no daylight saving.
        ''' </summary>
        Public DaylightDate As SYSTEMTIME
        Public DaylightBias As Integer
    End Structure

    ''' <summary>
    ''' Eight 16-bit fields in Win32 order; the code here reads all of them except wDayOfWeek and
    ''' wMilliseconds.
    ''' </summary>
    Public Structure SYSTEMTIME
        Public wYear As Short
        Public wMonth As Short
        Public wDayOfWeek As Short
        Public wDay As Short
        Public wHour As Short
        Public wMinute As Short
        Public wSecond As Short
        Public wMilliseconds As Short
    End Structure

    ''' <summary>
    ''' A 64-bit file time split into its low and high 32-bit halves.
    ''' </summary>
    Public Structure FILETIME
        Public dwLowDateTime As Integer
        Public dwHighDateTime As Integer
    End Structure

    'Subroutine for the .NET framework btn click event
    Private Sub btnNetSub()
        Dim MyMessage As String
        With TimeZone.CurrentTimeZone
            MyMessage = "Daylight Name: " & .DaylightName & vbCrLf
            MyMessage = MyMessage & "Standard Name: " & .StandardName & vbCrLf
            MyMessage = MyMessage & "IsDaylightSavingTime: " & .IsDaylightSavingTime(Now)
        End With
        MsgBox(MyMessage)
    End Sub

    'Subroutine for the Windows API btn click event
    Private Sub btnAPISub()
        Dim MyMessage As String
        Dim DaylightState As Integer
        Dim TimeZoneInfo As TIME_ZONE_INFORMATION
        ' Only -1 signals failure; every other return value has the names filled in and is shown
        ' the same way.
        DaylightState = GetTimeZoneInformation(TimeZoneInfo)
        If DaylightState = TIME_ZONE_ID_INVALID Then
            MsgBox("Error")
        Else
            MyMessage = "Daylight Name: " & TimeZoneInfo.DaylightName & vbCrLf
            MyMessage = MyMessage & "Standard Name: " & TimeZoneInfo.StandardName
            MsgBox(MyMessage)
        End If
    End Sub

    ''' <summary>
    ''' Rfc822TimeToLocalVbTime fills pst through this call and does not check its return value.
    ''' </summary>
    Private Declare Function InternetTimeToSystemTime Lib "wininet.dll" (ByVal lpszTime As String, ByRef pst As SYSTEMTIME, ByVal dwReserved As Integer) As Long

    Public Declare Function GetTimeZoneInformation Lib "kernel32" (ByRef lpTimeZoneInformation As TIME_ZONE_INFORMATION) As Integer

    Public Declare Function FileTimeToLocalFileTime Lib "kernel32" (ByVal lpFileTime As FILETIME, ByVal lpLocalFileTime As FILETIME) As Long

    Public Declare Function LocalFileTimeToFileTime Lib "kernel32" (ByVal lpLocalFileTime As FILETIME, ByVal lpFileTime As FILETIME) As Long

    Public Declare Function FileTimeToSystemTime Lib "kernel32" (ByVal lpFileTime As FILETIME, ByVal lpSystemTime As SYSTEMTIME) As Long

    Public Declare Function SystemTimeToFileTime Lib "kernel32" (ByVal lpSystemTime As SYSTEMTIME, ByVal lpFileTime As FILETIME) As Long

    Public Function GetUtcTime(Optional ByVal StartingDate As Object = Nothing) As Date

        Dim Decale As Long
        Decale = GetTlocMoinsUtc()
        ' With no date, the current local time is converted; a given date is shifted by today's
        ' offset, whatever its own date.
        If StartingDate Is Nothing Then
            GetUtcTime = DateAdd("s", -Decale, Now())
        Else
            GetUtcTime = DateAdd("s", -Decale, StartingDate)
        End If

    End Function

    Friend Shared Function GetTlocMoinsUtc() As Long

        Dim DecaleStandard, TlocMoinsUtc As Long
        Dim lpTimeZoneInformation As TIME_ZONE_INFORMATION
        Dim Resultat As Long
        Resultat = GetTimeZoneInformation(lpTimeZoneInformation)
        ' Bias holds minutes, with UTC = local + Bias, so negating it and multiplying by 60 gives
        ' local minus UTC in seconds. Example: a Bias of 300 gives -18000; in daylight time with a
        ' DaylightBias of -60 the result becomes -18000 + 3600 = -14400.
        DecaleStandard = -lpTimeZoneInformation.Bias * 60
        TlocMoinsUtc = DecaleStandard
        ' DaylightBias is added only for a daylight result in a zone that defines a daylight start
        ' month; StandardBias is never applied.
        If Resultat = TIME_ZONE_ID_DAYLIGHT Then
            If lpTimeZoneInformation.DaylightDate.wMonth <> 0 Then
                TlocMoinsUtc = DecaleStandard - (lpTimeZoneInformation.DaylightBias * 60)
            End If
        End If
        GetTlocMoinsUtc = TlocMoinsUtc

    End Function

    Public Function GetTimeHere(ByVal UtcTime As Date) As Date
        Dim Decale As Long
        Decale = GetTlocMoinsUtc()
        ' Adding local-minus-UTC turns UTC into local time, e.g. -14400 s moves 12:00 UTC to
        ' 08:00.
        GetTimeHere = DateAdd("s", Decale, UtcTime)
    End Function

    Public Function InternetTimeToVbLocalTime(ByVal DateString As String) As Date
        DateString = Trim$(DateString)
        ' After "yyyy-mm-dd" an ISO 8601 string has "T" at position 11, and under Option Compare
        ' Text a lowercase "t" also matches. Any other text goes to the RFC 822 parser.
        If Mid$(DateString, 11, 1) = "T" Then
            InternetTimeToVbLocalTime = Iso8601TimeToLocalVbTime(DateString)
        Else
            InternetTimeToVbLocalTime = Rfc822TimeToLocalVbTime(DateString)
        End If
    End Function

    Private Function Iso8601TimeToLocalVbTime(ByVal sIso8601 As String) As Date
        Dim sYear As String, sMonth As String, sDay As String, _
            sHour As String, sMin As String, sSec As String
        Dim lOffset As Long
        Dim dResult As Date
        Dim sTimeZone As String
        Dim isAheadOfUtc As Boolean

        ' Fields are read at fixed positions, so the text must be zero-padded yyyy-mm-ddThh:mm:ss,
        ' and CInt throws on non-digits.
        sYear = Left$(sIso8601, 4)
        sMonth = Mid$(sIso8601, 6, 2)
        sDay = Mid$(sIso8601, 9, 2)
        sHour = Mid$(sIso8601, 12, 2)
        sMin = Mid$(sIso8601, 15, 2)
        sSec = Mid$(sIso8601, 18, 2)
        ' Everything after the seconds is the zone. A string ending at the seconds is taken as
        ' UTC, as Rfc822TimeToLocalVbTime does.
        sTimeZone = Mid$(sIso8601, 20) 'ex: "-06:00" or "+08:30"
        If sTimeZone = "" Then sTimeZone = "Z"

        ' The two parts are joined as text and converted back to a Date, so this round trip uses
        ' the current culture.
        dResult = DateSerial(CInt(sYear), CInt(sMonth), CInt(sDay)) & " " & TimeSerial(CInt(sHour), CInt(sMin), CInt(sSec))
        sTimeZone = Replace(sTimeZone, "Z", "+00:00") 'if zulu (ie GMT0)

        isAheadOfUtc = CBool(IIf(Left$(sTimeZone, 1) = "+", True, False))
        ' The offset is taken from the two characters that start five from the end plus the last
        ' two, so the zone must read +hh:mm. Example: "-06:00" gives 6*60 + 0 = 360 minutes.
        lOffset = CLng(Mid$(sTimeZone, (Len(sTimeZone) - 4), 2)) * 60 + CLng(Right$(sTimeZone, 2))

        ' Subtracting an offset ahead of UTC and adding one behind it gives UTC: 20:16:35-06:00
        ' becomes 02:16:35 the next day.
        If isAheadOfUtc Then
            dResult = DateAdd("n", -lOffset, dResult)
        Else
            dResult = DateAdd("n", lOffset, dResult)
        End If

        Iso8601TimeToLocalVbTime = GetTimeHere(dResult)

    End Function

    Private Function Rfc822TimeToLocalVbTime(ByVal sRfc822 As String) As Date
        Dim sTimeZone As String, sTimeDifference As String
        Dim sPlusMinus As String
        Dim lPos As Integer
        Dim lOffset As Long
        Dim dResult As Date
        Dim isAheadOfUtc As Boolean

        sTimeZone = sRfc822

        ' A textual UTC zone becomes a numeric +0000, and it is matched in any case.
        If InStr(1, sTimeZone, "Utc", vbTextCompare) > 0 Then
            sTimeZone = Replace$(sTimeZone, "Utc", "+0000", 1, -1, vbTextCompare)
        End If

        '2007-02-28T20:16:35-06:00
        '20:16:35-06:00
        '20:16:35-6:00
        '20:16:35-6
        If Len(Trim$(sTimeZone)) = 25 Then
            sTimeZone = sTimeZone & " +0000" '20:16:35 +0000
        End If


        ' A day-name prefix is added when there is no comma, which also puts a space in the text
        ' for the zone lookup and the offset parse below.
        If InStr(1, sTimeZone, ",", vbTextCompare) = 0 Then 'wedged in form letter format
            sTimeZone = "Thu, " & sTimeZone
        End If

        ' The zone names of RFC 822 become their offsets, e.g. "GMT" gives "+0000".
        Dim sNames() As String = Split("UT GMT EST EDT CST CDT MST MDT PST PDT")
        Dim sOffsets() As String = Split("+0000 +0000 -0500 -0400 -0600 -0500 -0700 -0600 -0800 -0700")
        ' The last space-separated token is looked up in upper case, e.g. "... 21:06:28 EST"
        ' becomes "... 21:06:28 -0500". A token that is not listed is left as it is.
        Dim iName As Integer = Array.IndexOf(sNames, UCase$(Mid$(sTimeZone, InStrRev(sTimeZone, " ") + 1)))
        If iName >= 0 Then sTimeZone = Left$(sTimeZone, InStrRev(sTimeZone, " ")) & sOffsets(iName)
        Dim lpSystemTime As SYSTEMTIME
        InternetTimeToSystemTime(sTimeZone, lpSystemTime, 0)

        ' The Date is rebuilt from the filled fields and, as on the ISO path, passes through text
        ' in the current culture.
        dResult = DateSerial(CInt(lpSystemTime.wYear), CInt(lpSystemTime.wMonth), CInt(lpSystemTime.wDay)) & " " & TimeSerial(CInt(lpSystemTime.wHour), CInt(lpSystemTime.wMinute), CInt(lpSystemTime.wSecond))

        'last 5 characters if it is in the form +xx:yy or -xx:yy
        Dim sCompressed As String
        sCompressed = Replace$(sTimeZone, ":", "") 'colons removed for easier parsing
        ' With the colons removed, the sign is the fifth character from the end, so "-05:00" and
        ' "-0500" both give "-". Any other character counts as ahead of UTC.
        sPlusMinus = Mid$(sCompressed, Len(sCompressed) - 4, 1)
        isAheadOfUtc = CBool(IIf(sPlusMinus = "-", False, True))

        lPos = InStrRev(sTimeZone, " ")
        If lPos > 0 Then
            ' Starting one character past the space skips the sign. The hours are the first two
            ' digits and the minutes the last two characters of the whole string. Example: "-0500"
            ' gives 5*60 + 0 = 300 minutes, so 21:06:28 EST becomes 02:06:28 UTC the next day. A
            ' last token that is not digits makes CLng throw.
            sTimeDifference = Mid$(sTimeZone, lPos + 2)
            sTimeDifference = Replace(sTimeDifference, ":", "")
            sTimeDifference = Replace(sTimeDifference, " ", "")
            lOffset = CLng(Left$(sTimeDifference, 2)) * 60 + CLng(Right$(sTimeZone, 2))
        Else
            ' This branch is reached only when the input had a comma but no space.
            lOffset = 0 'Thu, 2 Mar 2006 21:06:28 +0000
        End If

        If isAheadOfUtc Then
            dResult = DateAdd("n", -lOffset, dResult)
        Else
            dResult = DateAdd("n", lOffset, dResult)
        End If

        Rfc822TimeToLocalVbTime = GetTimeHere(dResult)

    End Function

    ''' <summary>
    ''' Milliseconds and day of week are not used, and a field out of range makes Date.Parse throw.
    ''' </summary>
    Public Function Conv_SYSTEMTIMEToDate(ByVal Systemtime1 As claTimeZone.SYSTEMTIME) As Date
        Dim DaResult As Date
        ' The text is built month/day/year, e.g. "3/2/2006 21:06:28". Minutes and seconds are
        ' padded to two digits and the hour is not.
        ' It is read in the invariant culture, which takes that order whatever the machine's.
        DaResult = Date.Parse(Format(Systemtime1.wMonth, "") & "/" & Format(Systemtime1.wDay, "") & "/" & Format(Systemtime1.wYear, "") & " " & Format(Systemtime1.wHour, "") & ":" & Format(Systemtime1.wMinute, "00") & ":" & Format(Systemtime1.wSecond, "00"), Globalization.CultureInfo.InvariantCulture)
        Conv_SYSTEMTIMEToDate = DaResult
    End Function

End Class
