''' <summary>
''' MAPIHelper's expansion of recurring series, on blobs written as [MS-OXOCAL] lays them out.
''' </summary>
Public Class RecurrenceTests

    Private Shared Function Minutes(ByVal d As Date) As Integer
        ' Dates in the blob are whole minutes counted from 1 January 1601.
        Return CInt(DateDiff(DateInterval.Minute, #1/1/1601#, d))
    End Function

    ''' <summary>
    ''' An AppointmentRecurrencePattern blob: frequency, pattern type, period, the pattern-specific
    ''' DWORDs, the end type and count, the first and last day, and the modified occurrences with
    ''' their new starts and subjects.
    ''' </summary>
    Private Shared Function RecurrenceBlob(ByVal iFrequency As Short, ByVal iPatternType As Short, ByVal iPeriod As Integer, ByVal iSpecific() As Integer, ByVal iEndType As Integer, ByVal iCount As Integer, ByVal dtFirst As Date, ByVal dtLast As Date, ByVal dtStart As Date, ByVal dtEnd As Date, Optional ByVal dtDeleted() As Date = Nothing, Optional ByVal dtModified() As Date = Nothing, Optional ByVal dtNewStart() As Date = Nothing, Optional ByVal sNewSubject() As String = Nothing) As Byte()
        ' With no modified occurrences, an empty array makes every count below zero and skips both
        ' exception loops.
        dtModified = If(dtModified, {})
        Using ms As New MemoryStream, w As New BinaryWriter(ms)
            w.Write(&H3004S) : w.Write(&H3004S) : w.Write(iFrequency) : w.Write(iPatternType) : w.Write(0S)
            w.Write(0) : w.Write(iPeriod) : w.Write(0)
            ' The number of pattern-specific DWORDs depends on the pattern type: none for type 0
            ' in the first InlineData, one or two for the others.
            Array.ForEach(iSpecific, Sub(i) w.Write(i))
            w.Write(iEndType) : w.Write(iCount) : w.Write(1)
            ' Each modified date is listed twice: once among the deleted dates, together with the
            ' plain deletions, and again in the modified list. The deleted list is written first,
            ' each list as a count followed by its minutes.
            Dim dtAllDeleted As List(Of Date) = If(dtDeleted, {}).Concat(dtModified).ToList
            w.Write(dtAllDeleted.Count) : dtAllDeleted.ForEach(Sub(d) w.Write(Minutes(d)))
            w.Write(dtModified.Length) : Array.ForEach(dtModified, Sub(d) w.Write(Minutes(d)))
            w.Write(Minutes(dtFirst)) : w.Write(Minutes(dtLast))
            ' The series start and end are written as minutes after midnight. For 09:00 to 10:00
            ' these are 540 and 600.
            w.Write(&H3006) : w.Write(&H3009) : w.Write(CInt(dtStart.TimeOfDay.TotalMinutes)) : w.Write(CInt(dtEnd.TimeOfDay.TotalMinutes))
            w.Write(CShort(dtModified.Length))
            ' Each modified occurrence gets three values: its new start, its new end (the new
            ' start plus the series length) and its original start (the modified day plus the
            ' series start time). For the first weekday test this gives 26 Nov 10:00, 26 Nov 10:30
            ' and 26 Nov 08:00.
            Dim iModified()() As Integer = Enumerable.Range(0, dtModified.Length).Select(Function(i) New Integer() {Minutes(dtNewStart(i)), Minutes(dtNewStart(i).Add(dtEnd - dtStart)), Minutes(dtModified(i).Add(dtStart.TimeOfDay))}).ToArray
            For m As Integer = 0 To dtModified.Length - 1
                Array.ForEach(iModified(m), Sub(i) w.Write(i))
                ' The subject follows as a 16-bit 1, then its length plus one, then its length,
                ' then its ASCII bytes.
                w.Write(1S) : w.Write(CShort(sNewSubject(m).Length + 1)) : w.Write(CShort(sNewSubject(m).Length)) : w.Write(Text.Encoding.ASCII.GetBytes(sNewSubject(m)))
            Next
            w.Write(0)
            ' A second pass repeats the same three values for each exception, this time with the
            ' subject in UTF-16 and a trailing zero.
            For m As Integer = 0 To dtModified.Length - 1
                w.Write(4) : w.Write(0) : w.Write(0)
                Array.ForEach(iModified(m), Sub(i) w.Write(i))
                w.Write(CShort(sNewSubject(m).Length)) : w.Write(Text.Encoding.Unicode.GetBytes(sNewSubject(m))) : w.Write(0)
            Next
            w.Write(0)
            Return ms.ToArray
        End Using
    End Function

    ''' <summary>
    ''' A time-zone blob: UTC, or Central Europe (standard from the last Sunday of October, 03:00,
    ''' daylight from the last Sunday of March, 02:00).
    ''' </summary>
    Private Shared Function TimeZoneBlob(ByVal bCentralEurope As Boolean) As Byte()
        Using ms As New MemoryStream, w As New BinaryWriter(ms)
            ' The -60 offsets and the transition rows are written only for Central Europe. For UTC
            ' every field is zero, so no daylight change applies.
            w.Write(If(bCentralEurope, -60, 0)) : w.Write(0) : w.Write(If(bCentralEurope, -60, 0))
            For Each iTransition As Short() In {New Short() {0, 0, 10, 0, 5, 3, 0, 0, 0}, New Short() {0, 0, 3, 0, 5, 2, 0, 0, 0}}
                Array.ForEach(iTransition, Sub(i) w.Write(If(bCentralEurope, i, 0S)))
            Next
            Return ms.ToArray
        End Using
    End Function

    ''' <summary>
    ''' The start times (UTC) of the occurrences within the period.
    ''' </summary>
    Private Shared Function Occurrences(ByVal abBlob() As Byte, ByVal dtStart As Date, ByVal dtEnd As Date, ByVal dtFrom As Date, ByVal dtTo As Date, Optional ByVal bCentralEurope As Boolean = False) As String()
        ' Each call assigns a fresh Redemption.MAPIUtils to MAPIHelper's shared field before
        ' expanding.
        RaldaBex.MAPIHelper.rdoMAPIUtils = New Redemption.MAPIUtils
        ' The array gives the appointment's fields by position: the blob at 1, the time-zone blob
        ' at 2, the end at 5, the start at 7 and the subject at 8. The rows returned use the same
        ' positions.
        Dim oAppointment() As Object = {False, abBlob, TimeZoneBlob(bCentralEurope), "", 2, dtEnd, "", dtStart, "[X] Series", ""}
        Dim aRows() As Array = RaldaBex.MAPIHelper.AppointmentRecurrencePatternToAppointmentRows(oAppointment, dtFrom, dtTo)
        ' A Nothing result becomes an empty array, so a test expecting no occurrences still
        ' compares arrays.
        If aRows Is Nothing Then Return {}
        ' An occurrence that keeps the series subject shows only its time. An exception has its
        ' own subject appended, e.g. "2026-11-26 10:00 [X] Moved".
        Return aRows.Select(Function(r) CDate(r.GetValue(7)).ToString("yyyy-MM-dd HH:mm") & If(CStr(r.GetValue(8)) = "[X] Series", "", " " & CStr(r.GetValue(8)))).ToArray
    End Function

    ''' <summary>
    ''' The period is 23 to 29 November. Take the first row, which starts on 1 November with pattern
    ''' type 0 and period 2880: its expected dates are two days apart, 1, 3, … 23, 25, 27, 29, so
    ''' four fall in the period. The pattern-type-3 rows pair 27 January with 24 November (both the
    ''' fourth Tuesday of their month) and 30 January with 27 November (both the last Friday).
    ''' </summary>
    <Theory>
    <InlineData(&H200A, 0, 2880, "", "2026-11-01", "2026-11-23 2026-11-25 2026-11-27 2026-11-29")>
    <InlineData(&H200B, 1, 2, "20", "2026-11-10", "2026-11-24 2026-11-26")>
    <InlineData(&H200B, 1, 2, "3", "2026-11-09", "2026-11-23 2026-11-29")>
    <InlineData(&H200C, 2, 1, "25", "2026-01-25", "2026-11-25")>
    <InlineData(&H200C, 2, 1, "29", "2026-01-29", "2026-11-29")>
    <InlineData(&H200C, 3, 1, "4 4", "2026-01-27", "2026-11-24")>
    <InlineData(&H200C, 3, 1, "32 5", "2026-01-30", "2026-11-27")>
    <InlineData(&H200D, 2, 12, "25", "2025-11-25", "2026-11-25")>
    Public Sub EachFrequencyAndPatternTypeGivesItsOccurrencesInThePeriod(ByVal iFrequency As Integer, ByVal iPatternType As Integer, ByVal iPeriod As Integer, ByVal sSpecific As String, ByVal sFirst As String, ByVal sExpected As String)
        Dim dtFirst As Date = Date.Parse(sFirst)
        Dim iSpecific() As Integer = sSpecific.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) CInt(s)).ToArray
        ' The end type and the last date in 4500 put the end far past the period, so only the
        ' period limits the output. The series runs 09:00 to 10:00.
        Dim abBlob() As Byte = RecurrenceBlob(CShort(iFrequency), CShort(iPatternType), iPeriod, iSpecific, &H2023, 0, dtFirst, #12/31/4500#, dtFirst.AddHours(9), dtFirst.AddHours(10))
        ' The period ends at 23:59, so occurrences on the 29th still count.
        Dim saStarts() As String = Occurrences(abBlob, dtFirst.AddHours(9), dtFirst.AddHours(10), #11/23/2026#, #11/29/2026 11:59:00 PM#)
        ' With the UTC time-zone blob, every expected start keeps 09:00.
        Assert.Equal(sExpected.Split(" "c).Select(Function(s) s & " 09:00"), saStarts)
    End Sub

    <Fact>
    Public Sub EveryWeekdaySkipsDeletedOccurrencesAndTakesModifiedOnesFromTheirException()
        ' 24 November is deleted, and 26 November is moved to 10:00 as "[X] Moved". The expected
        ' list also lacks 28 and 29 November, the weekend.
        Dim abBlob() As Byte = RecurrenceBlob(&H200AS, 1S, 1, {&H3E}, &H2023, 0, #11/2/2026#, #12/31/4500#, #11/2/2026 8:00:00 AM#, #11/2/2026 8:30:00 AM#, {#11/24/2026#}, {#11/26/2026#}, {#11/26/2026 10:00:00 AM#}, {"[X] Moved"})
        Assert.Equal({"2026-11-23 08:00", "2026-11-25 08:00", "2026-11-26 10:00 [X] Moved", "2026-11-27 08:00"}, Occurrences(abBlob, #11/2/2026 8:00:00 AM#, #11/2/2026 8:30:00 AM#, #11/23/2026#, #11/29/2026 11:59:00 PM#))
    End Sub

    <Fact>
    Public Sub EachModifiedOccurrenceOfASeriesNotAtEightTakesItsOwnException()
        ' Nothing is deleted outright. Both modified days appear only through their exceptions,
        ' each matched by its original 09:30 start, and the filter keeps only the exception lines.
        Dim abBlob() As Byte = RecurrenceBlob(&H200AS, 1S, 1, {&H3E}, &H2023, 0, #11/2/2026#, #12/31/4500#, #11/2/2026 9:30:00 AM#, #11/2/2026 10:00:00 AM#, Nothing, {#11/24/2026#, #11/26/2026#}, {#11/24/2026 11:00:00 AM#, #11/26/2026 2:00:00 PM#}, {"[X] First", "[X] Second"})
        Assert.Equal({"2026-11-24 11:00 [X] First", "2026-11-26 14:00 [X] Second"}, Occurrences(abBlob, #11/2/2026 9:30:00 AM#, #11/2/2026 10:00:00 AM#, #11/24/2026#, #11/26/2026 11:59:00 PM#).Where(Function(s) s.Contains("[X]")))
    End Sub

    <Fact>
    Public Sub ASeriesEndsAfterItsCountOfOccurrencesFromItsStart()
        ' With a count of 3 from 1 November, the occurrences are the 1st, 2nd and 3rd. The period
        ' begins on the 2nd, so the first is counted but not shown, and nothing follows the 3rd.
        Dim abBlob() As Byte = RecurrenceBlob(&H200AS, 0S, 1440, {}, &H2022, 3, #11/1/2026#, #11/30/2026#, #11/1/2026 9:00:00 AM#, #11/1/2026 10:00:00 AM#)
        Assert.Equal({"2026-11-02 09:00", "2026-11-03 09:00"}, Occurrences(abBlob, #11/1/2026 9:00:00 AM#, #11/1/2026 10:00:00 AM#, #11/2/2026#, #11/30/2026#))
    End Sub

    <Fact>
    Public Sub OccurrencesOnTheOtherSideOfADaylightSavingTransitionKeepTheirLocalTime()
        ' Weekly on Monday at 09:00 in Central Europe: 07:00 UTC in summer time, 08:00 UTC after 25 October.
        Dim abBlob() As Byte = RecurrenceBlob(&H200BS, 1S, 1, {2}, &H2023, 0, #10/5/2026#, #12/31/4500#, #10/5/2026 7:00:00 AM#, #10/5/2026 8:00:00 AM#)
        ' 25 October 2026 is the last Sunday of October, so 19 October is before the change and 26
        ' October and 2 November are after it.
        Assert.Equal({"2026-10-19 07:00", "2026-10-26 08:00", "2026-11-02 08:00"}, Occurrences(abBlob, #10/5/2026 7:00:00 AM#, #10/5/2026 8:00:00 AM#, #10/19/2026#, #11/2/2026 11:59:00 PM#, True))
    End Sub

End Class
