Imports System.Runtime.InteropServices

Module MAPIHelper

#Region "FUNC to Parse Recurring Events data (AppointmentRecurrencePattern)"

    'PR_CHANGE_KEY (PT_BINARY): 0x30E20102

    Public Const RDO_ALLDAYEVENT As Integer = 0
    ''' <summary>
    ''' Column positions in the appointment row array. Rows are written at 7 for start, 5 for end, 8
    ''' for subject, 6 for location and 3 for body.
    ''' </summary>
    Public Const RDO_APPOINTMENTRECUR As Integer = 1
    Public Const RDO_TIMEZONESTRUCT As Integer = 2
    Public Const RDO_BODY As Integer = 3
    Public Const RDO_BUSYSTATUS As Integer = 4
    Public Const RDO_END As Integer = 5
    Public Const RDO_LOCATION As Integer = 6
    Public Const RDO_START As Integer = 7
    Public Const RDO_SUBJECT As Integer = 8
    Public Const RDO_ENTRYID As Integer = 9
    Public Const RDO_BLA_ATNAME As Integer = 10

    ''' <summary>
    ''' Origin of every minute count in this module.
    ''' </summary>
    Public dt16010101 As Date = #1/1/1601#

    ''' <summary>
    ''' Values of EndType. NEVER_END is also accepted as never-ending.
    ''' </summary>
    Public Const END_AFTER_DATE As Integer = &H2021
    Public Const END_AFTER_N_OCCURRENCES As Integer = &H2022
    Public Const END_NEVER_END As Integer = &H2023
    Public Const NEVER_END As Integer = &H7FFFFFFF

    Public rdoMAPIUtils As Redemption.MAPIUtils

    ''' <summary>
    ''' Counts at or above this limit are not parsed.
    ''' </summary>
    Public Const _MaxExceptions As Integer = 500
    ''' <summary>
    ''' Reserved blocks of this size or larger are not read.
    ''' </summary>
    Public Const _MaxReservedBlock As ULong = &HFFFFUL

#Region "Structures [MS-OXCICAL]"

    '=====================================================================================================
    'recurrence pattern [MS-OXCICAL]
    '=====================================================================================================
    '[Structure]RecurrencePattern Structure
    '=====================================================================================================
    Structure RecurrencePatternStruct
        Dim ReaderVersion As Short '(2 bytes): This field MUST be 0x3004.
        Dim WriterVersion As Short '(2 bytes): This field MUST be 0x3004.
        Dim RecurFrequency As Short '(2 bytes): This field MUST be one of the following values:
        Dim PatternType As Short '(2 bytes): This field MUST be one of the following values:
        Dim CalendarType As Short '(2 bytes): This field represents the following single-valued properties.
        Dim FirstDateTime As Integer '(4 bytes): The start time for the first instance of this recurrence pattern.
        Dim Period As Integer '(4 bytes):
        Dim SlidingFlag As Integer '(4 bytes): This field MUST be set to 0x00000000.
        Dim PatternTypeSpecific As PatternTypeSpecificStruct  '(variable): The PatternTypeSpecific field contains information that pertains to the value of the PatternType field according to the 
        Dim EndType As Integer '(4 bytes): This field represents the following single-valued properties:
        Dim OccurrenceCount As Integer '(4 bytes):
        Dim FirstDOW As Integer '(4 bytes):
        Dim DeletedInstanceCount As Integer  '(4 bytes): This field MUST be set to the number of occurrences to be excluded from this recurring series. DeletedInstanceCount MUST be less than or equal to 500.
        Dim DeletedInstanceDates() As Integer '(variable): DeletedInstanceDates (variable): An array of DeletedInstanceCount values of type DWORD, where each DWORD represents the midnight start time of a deleted instance, expressed as the number of minutes since the beginning of January 1, 1601, in UTC.
        Dim ModifiedInstanceCount As Integer '(4 bytes): This field MUST be set to the number of exceptional occurrences contained in this recurring series. ModifiedInstanceCount MUST be less than or
        Dim ModifiedInstanceDates() As Integer
        Dim StartDate As Integer '(4 bytes): Midnight of the start date for this recurring series of
        Dim EndDate As Integer '(4 bytes): Midnight of the end date for this recurring series of
        Dim JunkDataSize As Integer
        Dim JunkData As Byte()
    End Structure
    Enum CalendarType
        CAL_DEFAULT
        CAL_GREGORIAN
        CAL_GREGORIAN_US
        CAL_JAPAN
        CAL_TAIWAN
        CAL_KOREA
        CAL_HIJRI
        CAL_THAI
        CAL_HEBREW
        CAL_GREGORIAN_ME_FRENCH
        CAL_GREGORIAN_ARABIC
        CAL_GREGORIAN_XLIT_ENGLISH
        CAL_GREGORIAN_XLIT_FRENCH
        CAL_LUNAR_JAPANESE = 14
        CAL_CHINESE_LUNAR
        CAL_SAKA
        CAL_LUNAR_KOREAN = 20
    End Enum
    Enum RecurFrequency
        ''' <summary>
        ''' The values run on consecutively: Daily 0x200A, Weekly 0x200B, Monthly 0x200C, Yearly
        ''' 0x200D.
        ''' </summary>
        Daily = &H200A
        Weekly
        Monthly
        Yearly
    End Enum
    Enum PatternType
        Day
        Week
        Month
        MonthNth
        MonthEnd
        HjMonth = 10
        HjMonthNth
        HjMonthEnd
    End Enum
    Enum FirstDOW
        Sunday
        Monday
        Tuesday
        Wednesday
        Thursday
        Friday
        Saturday
    End Enum
    Enum WeekRecurrencePattern
        ''' <summary>
        ''' Bit i corresponds to .NET DayOfWeek value i, which lets the day masks be indexed by
        ''' DayOfWeek.
        ''' </summary>
        Sunday = 1
        Monday = 2
        Tuesday = 4
        Wednesday = 8
        Thursday = 16
        Friday = 32
        Saturday = 64
    End Enum
    Enum RecurrencePatternN
        ''' <summary>
        ''' Last is 5. MonthNth treats it separately and counts back from the end of the month.
        ''' </summary>
        First = 1
        Second
        Third
        Fourth
        Last
    End Enum
    <StructLayout(LayoutKind.Explicit)> Structure PatternTypeSpecificStruct
        ''' <summary>
        ''' WeekRecurrencePattern, MonthRecurrencePattern and MonthNthRecurrencePattern overlap at
        ''' offset 0. Only the member that matches PatternType holds a meaningful value.
        ''' </summary>
        <FieldOffset(0)> Dim WeekRecurrencePattern As Integer
        <FieldOffset(0)> Dim MonthRecurrencePattern As Integer
        <FieldOffset(0)> Dim MonthNthRecurrencePattern As MonthNthRecurrencePatternStruct
    End Structure

    Structure MonthNthRecurrencePatternStruct
        Dim DayOfWeek As Integer
        Dim N As Integer
    End Structure
    '=====================================================================================================
    'Recurrence exceptions [MS-OXCICAL]
    '===================================================================================================== 
    '[Structure]AppointmentRecurrencePattern Structure
    '=====================================================================================================
    Structure AppointmentRecurrencePatternStruct
        ''' <summary>
        ''' Parsed fields, in the order they are read. They are followed by any unread tail kept as
        ''' JunkData.
        ''' </summary>
        Dim RecurrencePattern As RecurrencePatternStruct
        Dim ReaderVersion2 As Integer '(4 bytes): This field MUST be 0x00003006.
        Dim WriterVersion2 As Integer '(4 bytes): This field MUST be 0x00003008.
        Dim StartTimeOffset As Integer '(4 bytes): An integer, expressed in minutes, indicating the offset of the current instance from the instance's original start date.
        Dim EndTimeOffset As Integer '(4 bytes): An integer, expressed in minutes, indicating the offset of the current instance from the instance's original end date.
        Dim ExceptionCount As Short '(2 bytes): This field MUST be set to the number of exceptions contained in this recurring appointment series.
        Dim ExceptionInfo() As ExceptionInfoStruct 'ExceptionInfo (variable)
        Dim ReservedBlock1Size As Integer '(4 bytes): This field MUST be set to 0x00000000.
        Dim ReservedBlock1() As Byte
        Dim ExtendedException() As ExtendedExceptionStruct '(variable)
        Dim ReservedBlock2Size As Integer
        Dim ReservedBlock2() As Byte
        Dim JunkDataSize As Integer
        Dim JunkData As Byte()
    End Structure
    '=====================================================================================================
    '[Structure]ExceptionInfo Structure
    '=====================================================================================================
    Structure ExceptionInfoStruct
        Dim StartDateTime As Integer '(4 bytes): The start time for this instance.
        Dim EndDateTime As Integer '(4 bytes): The end time for this instance.
        Dim OriginalStartDate As Integer '(4 bytes): The midnight of the start date for this instance.
        Dim OverrideFlags As Short '(2 bytes): 
        Dim SubjectLength As Short '(2 bytes): This field MUST be set to the number of bytes in the
        Dim SubjectLength2 As Short '(2 bytes): This field MUST be set to one more than the value of the
        Dim Subject As String '(variable): Subject (variable): For an ANSI string, this field MUST contain a one-byte character string of length
        Dim MeetingType As Integer '(4 bytes)
        Dim ReminderDelta As Integer '(4 bytes)
        Dim ReminderSet As Integer '(4 bytes)
        Dim LocationLength As Short '(2 bytes) 
        Dim LocationLength2 As Short '(2 bytes): This field MUST be set to one more than the value of the LocationLength field.
        Dim Location As String '(variable): This field MUST contain a one-byte character string of length LocationLength2 and which is additionally NULL-terminated. 
        Dim BusyStatus As Integer '(4 bytes):
        Dim Attachment As Integer '(4 bytes):
        Dim SubType As Integer '(4 bytes): This field MUST be set to zero when the override occurs for
        Dim AppointmentColor As Integer '(4 bytes)
    End Structure
    '=====================================================================================================
    '[Structure]ExtendedException Structure
    '=====================================================================================================
    Structure ExtendedExceptionStruct
        Dim ChangeHighlight As ChangeHighlightStruct
        Dim ReservedBlockEE1Size As Integer '(4 bytes): This field MUST be set to 0x00000000.
        Dim ReservedBlockEE1() As Byte
        Dim StartDateTime As Integer '(4 bytes): The start time for this exception.
        Dim EndDateTime As Integer '(4 bytes): The end time for this exception.
        Dim OriginalStartDate As Integer '(4 bytes): The start UTC of the original instance.
        Dim WideCharSubjectLength As Short '(2 bytes): This field MUST be set to the number of bytes in the WideCharSubject field (for a Unicode string sent to a recipient
        Dim WideCharSubject As String '(variable): For Unicode strings, this field contains a Unicode string (2 bytes per character) without a Byte Order Mark (BOM). This string MUST be NULL-terminated.
        Dim WideCharLocationLength As Short
        Dim WideCharLocation As String
        Dim ReservedBlockEE2Size As Integer '(4 bytes): This field MUST be set to 0x00000000.
        Dim ReservedBlockEE2() As Byte
    End Structure
    '=====================================================================================================
    '[Structure]ChangeHighlight Structure
    '=====================================================================================================
    Structure ChangeHighlightStruct
        Dim ChangeHighlightSize As Integer
        Dim ChangeHighlightValue As Integer
        Dim Reserved As Byte()
    End Structure
    Public Const ARO_SUBJECT As ULong = &H1 'This field MUST be set on an All Day Event Change or Subject Change
    Public Const ARO_MEETINGTYPE As ULong = &H2
    Public Const ARO_REMINDERDELTA As ULong = &H4
    Public Const ARO_REMINDER As ULong = &H8 'ReminderSet property value here means the antecedent value
    Public Const ARO_LOCATION As ULong = &H10 'This field MUST be set on a Location Change
    Public Const ARO_BUSYSTATUS As ULong = &H20 'This field MUST be set on a Busy Status Change
    Public Const ARO_ATTACHMENT As ULong = &H40
    Public Const ARO_SUBTYPE As ULong = &H80 'This field MUST be set on an All-Day Event Change
    Public Const ARO_APPTCOLOR As ULong = &H100
    Public Const ARO_EXCEPTIONAL_BODY As ULong = &H200
    Public Const dispidApptRecur As ULong = &H8216
    '=====================================================================================================
    '[Structure]TimeZone Structure
    '=====================================================================================================
    Structure TimeZoneStruct
        Dim lBias As Integer '(32 bits): Time zone bias in minutes.
        Dim lStandardBias As Integer '(32 bits): Time zone bias in minutes from the lBias field for standard time periods.
        Dim lDaylightBias As Integer  '(32 bits): Time zone bias in minutes from the lBias field for standard time periods.
        Dim wStandardYear As Short '(16 bits): This field MUST be set to 0x0000.
        Dim stStandardDate As SystemTime 'SystemTime (variable): See SystemTime Structure for details. This field MUST be empty if no standard transition date is specified.
        Dim wDaylightDate As Short '(16 bits): This field MUST be set to 0x0000.
        Dim stDaylightDate As SystemTime 'SystemTime (variable): See SystemTime Structure for details. This field MUST be empty if no standard transition date is specified.
        Dim JunkDataSize As Integer
        Dim JunkData As Byte()
    End Structure
    '=====================================================================================================
    '[Structure]SystemTime Structure
    '=====================================================================================================
    Structure SystemTime
        Dim wYear As Short '(16 bits): The year.
        Dim wMonth As Short '(16 bits): The month (1 to 12).
        Dim wDayOfWeek As Short '(16 bits): This field MUST be ignored on import to the embedded TimeZone data.
        Dim wDay As Short '(16 bits): Identifies which occurrence of the day of week within the month the daylight saving time change takes effect.
        Dim wHour As Short '(16 bits): The hour (0 to 23).
        Dim wMinute As Short '(16 bits): The minute (0 to 59).
        Dim wSecond As Short '(16 bits): This field MUST be empty.
        Dim wMilliseconds As Short '(16 bits): This field MUST be empty.
    End Structure
    '=====================================================================================================
    '[Structure]RecurrenceInfo Structure
    '=====================================================================================================
    Structure RecurrenceInfoStruct
        ''' <summary>
        ''' Working state for one expansion. Every u* value is a count of minutes since dt16010101,
        ''' and nOcurrences of -1 means unlimited.
        ''' </summary>
        Dim oAppointment As Array
        Dim arpPattern As AppointmentRecurrencePatternStruct
        Dim tzTimeZone As TimeZoneStruct
        Dim nCurrentYear As Integer
        Dim dtStandardDate As Date
        Dim dtDaylightDate As Date
        Dim uPeriodStartDate As Integer
        Dim uPeriodEndDate As Integer
        Dim uPatternStartDate As Integer
        Dim uPatternEndDate As Integer
        Dim uAppointmentStartDate As Integer
        Dim uAppointmentEndDate As Integer
        Dim uRecurrenceDate As Integer
        Dim nOcurrences As Integer
        Dim aDeletedRecurrences() As Integer
        Dim aModifiedRecurrences() As Integer
        Dim aExceptionalRecurrences() As Integer
    End Structure

#End Region

#Region "Enums"


#End Region


#Region "FUNC"

    ' siehe http://www.codeproject.com/Articles/34210/Outlook-CDO-AppointmentItem-Recurrence-Pattern-Cha#_comments_top

    Function AppointmentRecurrencePatternToAppointmentRows(ByVal oAppointment As Array, ByVal dtPeriodStartDate As Date, ByVal dtPeriodEndDate As Date) As Array()
        'Parse appointment recurring events as appointments row array
        Dim riRecurrenceInfo As New RecurrenceInfoStruct
        ' Expands one recurring appointment into one row per occurrence inside the period.
        ' oAppointment is indexed by the RDO_* constants: 1 holds the recurrence blob, 2 the
        ' time-zone blob, 7 the series start and 5 the series end. The result is Nothing when the
        ' frequency is not recognised or no occurrence lands in the period.
        riRecurrenceInfo.oAppointment = oAppointment
        'Parse AppointmentRecurrencePatternStruct structure
        Dim u_recurrence_pattern(oAppointment(RDO_APPOINTMENTRECUR).Length - 1) As Byte
        Array.Copy(oAppointment(RDO_APPOINTMENTRECUR), u_recurrence_pattern, oAppointment(RDO_APPOINTMENTRECUR).Length)
        riRecurrenceInfo.arpPattern = BinToAppointmentRecurrencePatternStruct(u_recurrence_pattern)
        'Parse TimeZoneStruct structure
        Dim u_timezone_data(oAppointment(RDO_TIMEZONESTRUCT).Length - 1) As Byte
        Array.Copy(oAppointment(RDO_TIMEZONESTRUCT), u_timezone_data, oAppointment(RDO_TIMEZONESTRUCT).Length)
        riRecurrenceInfo.tzTimeZone = BinToTimeZoneStruct(u_timezone_data)
        'Set standard-daylight saving dates and biases
        SetDaylightSavingInfo(riRecurrenceInfo, dt16010101.AddMinutes(riRecurrenceInfo.arpPattern.RecurrencePattern.StartDate))
        '----------------------------------------------------------
        riRecurrenceInfo.uPeriodStartDate = CInt(DateDiff(DateInterval.Minute, dt16010101, dtPeriodStartDate))
        ' Minute counts are stored as Integer. 2^31 minutes is about 4083 years, so CInt overflows
        ' for dates past roughly year 5684.
        riRecurrenceInfo.uPeriodEndDate = CInt(DateDiff(DateInterval.Minute, dt16010101, dtPeriodEndDate))
        '----------------------------------------------------------
        riRecurrenceInfo.uPatternStartDate = riRecurrenceInfo.arpPattern.RecurrencePattern.StartDate
        ' A midnight end date is stretched to 23:59 of the same day. Example: 1440 * D becomes
        ' 1440 * D + 1439.
        riRecurrenceInfo.uPatternEndDate = riRecurrenceInfo.arpPattern.RecurrencePattern.EndDate
        'The recurrence pattern is active throughout the day specified in the pattern, meaning an end date at midnight covers the whole day
        If riRecurrenceInfo.uPatternEndDate Mod _MinutesOfDay = 0 Then riRecurrenceInfo.uPatternEndDate += 1439
        'Range Of Recurrence -------------------------------------
        If riRecurrenceInfo.uPeriodStartDate < riRecurrenceInfo.uPatternStartDate Then riRecurrenceInfo.uPeriodStartDate = riRecurrenceInfo.uPatternStartDate
        ' nOcurrences stays 0 for an EndType not listed here, so every expansion loop runs zero
        ' times and the result is Nothing.
        Select Case riRecurrenceInfo.arpPattern.RecurrencePattern.EndType
            Case END_AFTER_DATE 'Recur until the specified end date. 
                If riRecurrenceInfo.uPeriodEndDate > riRecurrenceInfo.uPatternEndDate Then riRecurrenceInfo.uPeriodEndDate = riRecurrenceInfo.uPatternEndDate
                ' -1 means no count limit. The loops test nOcurrences <> 0 and decrement it, so a
                ' negative value never reaches zero and only the end date stops the walk.
                riRecurrenceInfo.nOcurrences = -1
            Case END_AFTER_N_OCCURRENCES 'Recur the specified number of times and then stop. 
                ' The count covers the whole series from its start, not only the occurrences
                ' inside the period.
                riRecurrenceInfo.nOcurrences = riRecurrenceInfo.arpPattern.RecurrencePattern.OccurrenceCount
            Case END_NEVER_END, NEVER_END 'Recur forever with no end specified. 
                riRecurrenceInfo.nOcurrences = -1
        End Select
        ' The walk starts at the pattern start, not the period start, so weekday alignment and
        ' occurrence counting run from the first instance of the series. Occurrences before the
        ' period still use up nOcurrences and are dropped later by TryToAddANewRecurrenceRow.
        riRecurrenceInfo.uRecurrenceDate = riRecurrenceInfo.uPatternStartDate
        'Deleted and modified recurrences
        riRecurrenceInfo.aDeletedRecurrences = Nothing
        riRecurrenceInfo.aModifiedRecurrences = Nothing
        ' Both outputs are cleared beforehand because the helper only appends and leaves an empty
        ' list as Nothing.
        GetDeletedAndModifiedRecurrences(riRecurrenceInfo.arpPattern.RecurrencePattern, riRecurrenceInfo.aDeletedRecurrences, riRecurrenceInfo.aModifiedRecurrences)
        riRecurrenceInfo.aExceptionalRecurrences = Nothing
        GetExceptionalRecurrences(riRecurrenceInfo.arpPattern, riRecurrenceInfo.aExceptionalRecurrences)
        'StartDate & EndDate
        riRecurrenceInfo.uAppointmentStartDate = CInt(DateDiff(DateInterval.Minute, dt16010101, CDate(oAppointment(RDO_START))))
        ' A midnight end time is stretched to 23:59 below, in the same way as the pattern end.
        riRecurrenceInfo.uAppointmentEndDate = CInt(DateDiff(DateInterval.Minute, dt16010101, CDate(oAppointment(RDO_END))))
        'The appointment is active throughout the day, meaning 00:00 to 23:59
        If riRecurrenceInfo.uAppointmentEndDate Mod _MinutesOfDay = 0 Then riRecurrenceInfo.uAppointmentEndDate += 1439

        ' Yearly shares the monthly path, where Period is used as a month count.
        Select Case riRecurrenceInfo.arpPattern.RecurrencePattern.RecurFrequency
            Case RecurFrequency.Daily
                AppointmentRecurrencePatternToAppointmentRows = AppointmentRecurrencePatternDailyRecurrencesToAppointmentRows(riRecurrenceInfo)
            Case RecurFrequency.Weekly
                AppointmentRecurrencePatternToAppointmentRows = AppointmentRecurrencePatternWeeklyRecurrencesToAppointmentRows(riRecurrenceInfo)
            Case RecurFrequency.Monthly, RecurFrequency.Yearly
                AppointmentRecurrencePatternToAppointmentRows = AppointmentRecurrencePatternMonthlyRecurrencesToAppointmentRows(riRecurrenceInfo)
            Case Else : AppointmentRecurrencePatternToAppointmentRows = Nothing
        End Select
    End Function
    ''' <summary>
    ''' Little-endian cursor over a byte array. A read moves the cursor only when it succeeds.
    ''' </summary>
    Class CBinaryParser
        Dim m_cbBin As Integer
        Dim m_bArray As Byte()
        Dim m_lpEnd As Integer
        Dim m_lpCur As Integer
        Public Sub New(ByVal cbBin As Integer, ByVal bArray As Byte())
            m_cbBin = cbBin
            m_bArray = bArray
            m_lpCur = 0
            m_lpEnd = cbBin
        End Sub
        ''' <summary>
        ''' Advance does no bounds check. RemainingBytes reports 0 once the cursor passes the end.
        ''' </summary>
        Public Sub Advance(ByVal cbAdvance As Integer)
            m_lpCur += cbAdvance
        End Sub
        Public Function GetCurrentOffset() As Integer
            GetCurrentOffset = m_lpCur
        End Function
        Public Function RemainingBytes() As Integer
            If m_lpCur < m_lpEnd Then
                RemainingBytes = m_lpEnd - m_lpCur
            Else
                RemainingBytes = 0
            End If
        End Function
        Public Sub GetBYTE(ByRef pByte As Byte)
            ' On a short buffer the target keeps its previous value and the cursor does not move,
            ' so every later read fails the same way.
            If m_lpCur + 1 <= m_lpEnd Then
                pByte = m_bArray(m_lpCur)
                m_lpCur += 1
            End If
        End Sub
        Public Sub GetWORD(ByRef pWord As Short)
            If m_lpCur + 2 <= m_lpEnd Then
                ' The low byte comes first. A value with bit 15 set is mapped to a negative Short
                ' by two's complement, for example 0xFFFE becomes -2.
                Dim u_pWord As UShort = CUShort(m_bArray(m_lpCur) Or CUShort(m_bArray(m_lpCur + 1)) << 8)
                If u_pWord And &H8000 Then
                    pWord = -((Not u_pWord) + 1)
                Else
                    pWord = u_pWord
                End If
                m_lpCur += 2
            End If
        End Sub
        Public Sub GetDWORD(ByRef pDWord As Integer)
            If m_lpCur + 4 <= m_lpEnd Then
                Dim u_pDWord As UInteger = m_bArray(m_lpCur) Or CUInt(m_bArray(m_lpCur + 1)) << 8 Or CUInt(m_bArray(m_lpCur + 2)) << 16 Or CUInt(m_bArray(m_lpCur + 3)) << 24
                ' Only bit 31 can match this mask because the upper 32 bits are zero. For example
                ' 0xFFFFFFFF becomes -1 and 0x80000000 becomes -2147483648.
                If u_pDWord And &HFFFFFFFF80000000UL Then
                    pDWord = -((Not u_pDWord) + 1)
                Else
                    pDWord = u_pDWord
                End If
                m_lpCur += 4
            End If
        End Sub
        Public Sub GetLARGE_INTEGER(ByRef pLarge_Integer As Long)
            If m_lpCur + 8 <= m_lpEnd Then
                pLarge_Integer = BitConverter.ToInt64(m_bArray, m_lpCur)
                m_lpCur += 8
            End If
        End Sub
        ''' <summary>
        ''' For a nonpositive count or a block that does not fit, ppBytes is left as it was.
        ''' </summary>
        Public Sub GetBYTES(ByVal cbBytes As Integer, ByRef ppBytes As Byte())
            If cbBytes > 0 And m_lpCur + cbBytes <= m_lpEnd Then
                ReDim ppBytes(cbBytes - 1)
                For i As Integer = 0 To cbBytes - 1
                    ppBytes(i) = m_bArray(m_lpCur)
                    m_lpCur += 1
                Next
            End If
        End Sub
        ''' <summary>
        ''' Reads one byte per character through Chr, which uses the current ANSI code page. ppStr
        ''' is reset first, so a rejected length yields an empty string rather than the caller's old
        ''' value.
        ''' </summary>
        Public Sub GetStringA(ByVal cbChar As Integer, ByRef ppStr As String)
            ppStr = ""
            If cbChar > 0 And m_lpCur + cbChar <= m_lpEnd Then
                For cbChar = cbChar To 1 Step -1
                    ppStr = ppStr & Chr(m_bArray(m_lpCur))
                    m_lpCur += 1
                Next
            End If
        End Sub
        ''' <summary>
        ''' cbWChar counts characters. Each character is two bytes with the low byte first.
        ''' </summary>
        Public Sub GetStringW(ByVal cbWChar As Integer, ByRef ppStr As String)
            ppStr = ""
            If cbWChar > 0 And m_lpCur + cbWChar * 2 <= m_lpEnd Then
                For cbWChar = cbWChar To 1 Step -1
                    ppStr = ppStr & ChrW(m_bArray(m_lpCur) Or CShort(m_bArray(m_lpCur + 1)) << 8)
                    m_lpCur += 2
                Next
            End If
        End Sub
    End Class
    Function BinToRecurrencePatternStruct(ByVal bArray() As Byte, ByRef lpcbBytesRead As Integer) As RecurrencePatternStruct
        If bArray Is Nothing Then Return Nothing

        ' Passing -1 in lpcbBytesRead turns this into a standalone parse: trailing bytes are kept
        ' as JunkData and no offset is reported. Any other value is overwritten with the number of
        ' bytes consumed, which lets the appointment parser carry on from there.
        If lpcbBytesRead <> -1 Then lpcbBytesRead = 0
        'Get cbBin
        Dim cbBin As ULong = bArray.Length
        '
        Dim lpBin_Parser As CBinaryParser
        Dim lpRP As New RecurrencePatternStruct
        With lpRP
            lpBin_Parser = New CBinaryParser(cbBin, bArray)
            lpBin_Parser.GetWORD(.ReaderVersion)
            lpBin_Parser.GetWORD(.WriterVersion)
            lpBin_Parser.GetWORD(.RecurFrequency)
            lpBin_Parser.GetWORD(.PatternType)
            lpBin_Parser.GetWORD(.CalendarType)
            lpBin_Parser.GetDWORD(.FirstDateTime)
            lpBin_Parser.GetDWORD(.Period)
            lpBin_Parser.GetDWORD(.SlidingFlag)
            ' The size of PatternTypeSpecific depends on PatternType: 0 bytes for Day, 4 for the
            ' Week and Month kinds, 8 for MonthNth. Every later field shifts if this branch and
            ' the stored PatternType disagree.
            Select Case .PatternType
                Case PatternType.Day
                Case PatternType.Week 'Weekly recurrences, however, are twice-weekly, thrice-weekly, fortnightly, and so on, depending on the period specified in the Period field.
                    lpBin_Parser.GetDWORD(.PatternTypeSpecific.WeekRecurrencePattern)
                Case PatternType.Month, PatternType.MonthEnd, PatternType.HjMonth, PatternType.HjMonthEnd
                    lpBin_Parser.GetDWORD(.PatternTypeSpecific.MonthRecurrencePattern)
                Case PatternType.MonthNth, PatternType.HjMonthNth
                    lpBin_Parser.GetDWORD(.PatternTypeSpecific.MonthNthRecurrencePattern.DayOfWeek)
                    lpBin_Parser.GetDWORD(.PatternTypeSpecific.MonthNthRecurrencePattern.N)
            End Select
            lpBin_Parser.GetDWORD(.EndType)
            lpBin_Parser.GetDWORD(.OccurrenceCount)
            lpBin_Parser.GetDWORD(.FirstDOW)
            '.DeletedInstanceCount---------------------------------------------------------------------
            Dim u_DeletedInstanceCount As Integer
            lpBin_Parser.GetDWORD(.DeletedInstanceCount)
            ' Dates are read only for a nonzero count below _MaxExceptions. When the count is
            ' rejected, the dates are not consumed but the count is kept.
            If .DeletedInstanceCount <> 0 And .DeletedInstanceCount < _MaxExceptions Then
                ReDim .DeletedInstanceDates(.DeletedInstanceCount - 1)
                If .DeletedInstanceDates IsNot Nothing Then
                    For u_DeletedInstanceCount = 0 To .DeletedInstanceCount - 1
                        lpBin_Parser.GetDWORD(.DeletedInstanceDates(u_DeletedInstanceCount))
                    Next
                End If
            End If
            '.ModifiedInstanceCount
            Dim u_ModifiedInstanceCount As Integer
            lpBin_Parser.GetDWORD(.ModifiedInstanceCount)
            ' Modified dates are read only when their count does not exceed DeletedInstanceCount,
            ' because every modified instance also appears among the deleted dates.
            If .ModifiedInstanceCount <> 0 And .ModifiedInstanceCount <= .DeletedInstanceCount And .ModifiedInstanceCount < _MaxExceptions Then
                ReDim .ModifiedInstanceDates(.ModifiedInstanceCount - 1)
                If .ModifiedInstanceDates IsNot Nothing Then
                    For u_ModifiedInstanceCount = 0 To .ModifiedInstanceCount - 1
                        lpBin_Parser.GetDWORD(.ModifiedInstanceDates(u_ModifiedInstanceCount))
                    Next
                End If
            End If
            lpBin_Parser.GetDWORD(.StartDate)
            lpBin_Parser.GetDWORD(.EndDate)
            If lpcbBytesRead = -1 And lpBin_Parser.RemainingBytes > 0 Then
                .JunkDataSize = lpBin_Parser.RemainingBytes
                lpBin_Parser.GetBYTES(.JunkDataSize, .JunkData)
            End If
            If lpcbBytesRead <> -1 Then lpcbBytesRead = lpBin_Parser.GetCurrentOffset

            BinToRecurrencePatternStruct = lpRP
        End With
    End Function

    Function BinToAppointmentRecurrencePatternStruct(ByVal bArray() As Byte) As AppointmentRecurrencePatternStruct
        Dim i As Integer
        If bArray Is Nothing Then Return Nothing
        'Get cbBin
        Dim cbBin As ULong = bArray.Length
        '
        Dim lpARP As New AppointmentRecurrencePatternStruct
        Dim lpBin_Parser As CBinaryParser
        Dim lpBinReadLen As Integer
        With lpARP
            lpBinReadLen = 0
            ' The recurrence pattern is parsed on its own first. Its byte count then positions
            ' this second parser at ReaderVersion2.
            .RecurrencePattern = BinToRecurrencePatternStruct(bArray, lpBinReadLen)
            lpBin_Parser = New CBinaryParser(cbBin, bArray)
            lpBin_Parser.Advance(lpBinReadLen)
            lpBin_Parser.GetDWORD(.ReaderVersion2)
            lpBin_Parser.GetDWORD(.WriterVersion2)
            lpBin_Parser.GetDWORD(.StartTimeOffset)
            lpBin_Parser.GetDWORD(.EndTimeOffset)
            lpBin_Parser.GetWORD(.ExceptionCount)
            ' ExceptionInfo is read only when ExceptionCount equals ModifiedInstanceCount and is
            ' below _MaxExceptions. The extended exceptions use the same test, so the two arrays
            ' stay index-aligned.
            If .ExceptionCount > 0 And .ExceptionCount = .RecurrencePattern.ModifiedInstanceCount And .ExceptionCount < _MaxExceptions Then
                ReDim .ExceptionInfo(.ExceptionCount - 1)
                If .ExceptionInfo IsNot Nothing Then
                    For i = 0 To .ExceptionCount - 1
                        lpBin_Parser.GetDWORD(.ExceptionInfo(i).StartDateTime)
                        lpBin_Parser.GetDWORD(.ExceptionInfo(i).EndDateTime)
                        lpBin_Parser.GetDWORD(.ExceptionInfo(i).OriginalStartDate)
                        lpBin_Parser.GetWORD(.ExceptionInfo(i).OverrideFlags)
                        ' Optional fields are present only when their OverrideFlags bit is set,
                        ' and they appear in bit order. Fields that are absent keep 0 or Nothing.
                        If .ExceptionInfo(i).OverrideFlags And ARO_SUBJECT Then
                            lpBin_Parser.GetWORD(.ExceptionInfo(i).SubjectLength)
                            lpBin_Parser.GetWORD(.ExceptionInfo(i).SubjectLength2)
                            ' The ANSI subject is read only when SubjectLength is exactly
                            ' SubjectLength2 + 1 and SubjectLength2 is nonzero. SubjectLength2
                            ' bytes are then read. When the test fails, the string bytes are not
                            ' consumed.
                            If .ExceptionInfo(i).SubjectLength2 And (.ExceptionInfo(i).SubjectLength2 + 1 = .ExceptionInfo(i).SubjectLength) Then
                                lpBin_Parser.GetStringA(.ExceptionInfo(i).SubjectLength2, .ExceptionInfo(i).Subject)
                            End If
                        End If
                        If .ExceptionInfo(i).OverrideFlags And ARO_MEETINGTYPE Then lpBin_Parser.GetDWORD(.ExceptionInfo(i).MeetingType)
                        If .ExceptionInfo(i).OverrideFlags And ARO_REMINDERDELTA Then lpBin_Parser.GetDWORD(.ExceptionInfo(i).ReminderDelta)
                        If .ExceptionInfo(i).OverrideFlags And ARO_REMINDER Then lpBin_Parser.GetDWORD(.ExceptionInfo(i).ReminderSet)
                        If .ExceptionInfo(i).OverrideFlags And ARO_LOCATION Then
                            lpBin_Parser.GetWORD(.ExceptionInfo(i).LocationLength)
                            lpBin_Parser.GetWORD(.ExceptionInfo(i).LocationLength2)
                            ' Same length rule as the subject: LocationLength must equal
                            ' LocationLength2 + 1.
                            If .ExceptionInfo(i).LocationLength2 And (.ExceptionInfo(i).LocationLength2 + 1 = .ExceptionInfo(i).LocationLength) Then
                                lpBin_Parser.GetStringA(.ExceptionInfo(i).LocationLength2, .ExceptionInfo(i).Location)
                            End If
                        End If
                        If .ExceptionInfo(i).OverrideFlags And ARO_BUSYSTATUS Then lpBin_Parser.GetDWORD(.ExceptionInfo(i).BusyStatus)
                        If .ExceptionInfo(i).OverrideFlags And ARO_ATTACHMENT Then lpBin_Parser.GetDWORD(.ExceptionInfo(i).Attachment)
                        If .ExceptionInfo(i).OverrideFlags And ARO_SUBTYPE Then lpBin_Parser.GetDWORD(.ExceptionInfo(i).SubType)
                        If .ExceptionInfo(i).OverrideFlags And ARO_APPTCOLOR Then lpBin_Parser.GetDWORD(.ExceptionInfo(i).AppointmentColor)
                    Next
                End If
            End If
            lpBin_Parser.GetDWORD(.ReservedBlock1Size)
            ' A reserved block is read only when its size is nonzero and below _MaxReservedBlock.
            ' Otherwise its bytes are not consumed.
            If .ReservedBlock1Size And (.ReservedBlock1Size < _MaxReservedBlock) Then lpBin_Parser.GetBYTES(.ReservedBlock1Size, .ReservedBlock1)
            'ExtendedException
            If .ExceptionCount > 0 And .ExceptionCount = .RecurrencePattern.ModifiedInstanceCount And .ExceptionCount < _MaxExceptions And .ExceptionInfo IsNot Nothing Then
                ReDim .ExtendedException(.ExceptionCount - 1)
                If .ExtendedException IsNot Nothing Then
                    For i = 0 To .ExceptionCount - 1
                        ' ChangeHighlight exists only when WriterVersion2 is at least 0x3009.
                        If .WriterVersion2 >= &H3009 Then 'https://msdn.microsoft.com/en-us/library/ee203997(v=exchg.80).aspx - Writer Version 2 (See ChangeHighlight Structure)
                            lpBin_Parser.GetDWORD(.ExtendedException(i).ChangeHighlight.ChangeHighlightSize)
                            lpBin_Parser.GetDWORD(.ExtendedException(i).ChangeHighlight.ChangeHighlightValue)
                            ' ChangeHighlightSize includes the 4-byte value just read. Example: a
                            ' size of 8 leaves 4 reserved bytes.
                            If .ExtendedException(i).ChangeHighlight.ChangeHighlightSize > 4 Then
                                lpBin_Parser.GetBYTES(.ExtendedException(i).ChangeHighlight.ChangeHighlightSize - 4, .ExtendedException(i).ChangeHighlight.Reserved)
                            End If
                        End If
                        lpBin_Parser.GetDWORD(.ExtendedException(i).ReservedBlockEE1Size)
                        If .ExtendedException(i).ReservedBlockEE1Size And (.ExtendedException(i).ReservedBlockEE1Size < _MaxReservedBlock) Then lpBin_Parser.GetBYTES(.ExtendedException(i).ReservedBlockEE1Size, .ExtendedException(i).ReservedBlockEE1)
                        ' The extended start, end and original start, and ReservedBlockEE2 further
                        ' down, are present only when the subject or location override is set.
                        If (.ExceptionInfo(i).OverrideFlags And ARO_SUBJECT) Or (.ExceptionInfo(i).OverrideFlags And ARO_LOCATION) Then
                            lpBin_Parser.GetDWORD(.ExtendedException(i).StartDateTime)
                            lpBin_Parser.GetDWORD(.ExtendedException(i).EndDateTime)
                            lpBin_Parser.GetDWORD(.ExtendedException(i).OriginalStartDate)
                        End If
                        If .ExceptionInfo(i).OverrideFlags And ARO_SUBJECT Then
                            lpBin_Parser.GetWORD(.ExtendedException(i).WideCharSubjectLength)
                            ' The wide lengths count characters, and GetStringW consumes two bytes
                            ' for each one.
                            If .ExtendedException(i).WideCharSubjectLength Then lpBin_Parser.GetStringW(.ExtendedException(i).WideCharSubjectLength, .ExtendedException(i).WideCharSubject)
                        End If
                        If .ExceptionInfo(i).OverrideFlags And ARO_LOCATION Then
                            lpBin_Parser.GetWORD(.ExtendedException(i).WideCharLocationLength)
                            If .ExtendedException(i).WideCharLocationLength Then lpBin_Parser.GetStringW(.ExtendedException(i).WideCharLocationLength, .ExtendedException(i).WideCharLocation)
                        End If
                        If (.ExceptionInfo(i).OverrideFlags And ARO_SUBJECT) Or (.ExceptionInfo(i).OverrideFlags And ARO_LOCATION) Then
                            lpBin_Parser.GetDWORD(.ExtendedException(i).ReservedBlockEE2Size)
                            If .ExtendedException(i).ReservedBlockEE2Size And (.ExtendedException(i).ReservedBlockEE2Size < _MaxReservedBlock) Then lpBin_Parser.GetBYTES(.ExtendedException(i).ReservedBlockEE2Size, .ExtendedException(i).ReservedBlockEE2)
                        End If
                    Next
                End If
            End If
            lpBin_Parser.GetDWORD(.ReservedBlock2Size)
            If .ReservedBlock2Size And (.ReservedBlock2Size < _MaxReservedBlock) Then lpBin_Parser.GetBYTES(.ReservedBlock2Size, .ReservedBlock2)
            ' Whatever follows ReservedBlock2 is kept as JunkData.
            If lpBin_Parser.RemainingBytes > 0 Then
                .JunkDataSize = lpBin_Parser.RemainingBytes
                lpBin_Parser.GetBYTES(.JunkDataSize, .JunkData)
            End If
        End With
        Return lpARP
    End Function

    ''' <summary>
    ''' Layout: three 4-byte biases, then for standard and then daylight time one WORD followed by
    ''' an eight-WORD SystemTime. That is 12 + 2 * (2 + 16) = 48 bytes, and anything beyond becomes
    ''' JunkData.
    ''' </summary>
    Function BinToTimeZoneStruct(ByVal bArray() As Byte) As TimeZoneStruct
        If bArray Is Nothing Then Return Nothing
        'Get cbBin
        Dim cbBin As ULong = bArray.Length
        '
        Dim lpTimeZoneStruct As New TimeZoneStruct
        Dim lpTimeZoneStructBin_Parser As CBinaryParser
        With lpTimeZoneStruct
            'Struct TimeZoneStruct
            lpTimeZoneStructBin_Parser = New CBinaryParser(cbBin, bArray)
            lpTimeZoneStructBin_Parser.GetDWORD(.lBias)
            lpTimeZoneStructBin_Parser.GetDWORD(.lStandardBias)
            lpTimeZoneStructBin_Parser.GetDWORD(.lDaylightBias)
            'struct SystemTime
            lpTimeZoneStructBin_Parser.GetWORD(.wStandardYear)
            lpTimeZoneStructBin_Parser.GetWORD(.stStandardDate.wYear)
            lpTimeZoneStructBin_Parser.GetWORD(.stStandardDate.wMonth)
            lpTimeZoneStructBin_Parser.GetWORD(.stStandardDate.wDayOfWeek)
            lpTimeZoneStructBin_Parser.GetWORD(.stStandardDate.wDay)
            lpTimeZoneStructBin_Parser.GetWORD(.stStandardDate.wHour)
            lpTimeZoneStructBin_Parser.GetWORD(.stStandardDate.wMinute)
            lpTimeZoneStructBin_Parser.GetWORD(.stStandardDate.wSecond)
            lpTimeZoneStructBin_Parser.GetWORD(.stStandardDate.wMilliseconds)
            'struct SystemTime
            lpTimeZoneStructBin_Parser.GetWORD(.wDaylightDate)
            lpTimeZoneStructBin_Parser.GetWORD(.stDaylightDate.wYear)
            lpTimeZoneStructBin_Parser.GetWORD(.stDaylightDate.wMonth)
            lpTimeZoneStructBin_Parser.GetWORD(.stDaylightDate.wDayOfWeek)
            lpTimeZoneStructBin_Parser.GetWORD(.stDaylightDate.wDay)
            lpTimeZoneStructBin_Parser.GetWORD(.stDaylightDate.wHour)
            lpTimeZoneStructBin_Parser.GetWORD(.stDaylightDate.wMinute)
            lpTimeZoneStructBin_Parser.GetWORD(.stDaylightDate.wSecond)
            lpTimeZoneStructBin_Parser.GetWORD(.stDaylightDate.wMilliseconds)
            If lpTimeZoneStructBin_Parser.RemainingBytes > 0 Then
                .JunkDataSize = lpTimeZoneStructBin_Parser.RemainingBytes
                lpTimeZoneStructBin_Parser.GetBYTES(.JunkDataSize, .JunkData)
            End If
            '
            Return lpTimeZoneStruct
        End With
    End Function

    ''' <summary>
    ''' Splits DeletedInstanceDates into pure deletions and modified occurrences. A date that also
    ''' appears in ModifiedInstanceDates counts as modified, otherwise as deleted. Example: deleted
    ''' {A, B, C} with modified {B} gives deleted {A, C} and modified {B}. Either output stays
    ''' Nothing when it receives no dates.
    ''' </summary>
    Sub GetDeletedAndModifiedRecurrences(ByVal rpPattern As RecurrencePatternStruct, ByRef aDeletedRecurrences() As Integer, ByRef aModifiedRecurrences() As Integer)
        'Get arrays of deleted and modified recurrences
        Dim bFound As Boolean
        Dim nDeri, nModi, nDela, nModa As Integer
        nDela = 0
        nModa = 0
        For nDeri = 0 To rpPattern.DeletedInstanceCount - 1
            bFound = False
            For nModi = 0 To rpPattern.ModifiedInstanceCount - 1
                ' DeletedInstanceDates and ModifiedInstanceDates must both be allocated whenever
                ' their counts are nonzero.
                If rpPattern.DeletedInstanceDates(nDeri) = rpPattern.ModifiedInstanceDates(nModi) Then
                    ReDim Preserve aModifiedRecurrences(nModa)
                    aModifiedRecurrences(nModa) = rpPattern.DeletedInstanceDates(nDeri)
                    nModa += 1
                    bFound = True
                    ' Setting the index to the count ends the inner loop after the first match, so
                    ' a date is recorded at most once per deleted entry.
                    nModi = rpPattern.ModifiedInstanceCount
                End If
            Next
            If Not bFound Then
                ReDim Preserve aDeletedRecurrences(nDela)
                aDeletedRecurrences(nDela) = rpPattern.DeletedInstanceDates(nDeri)
                nDela += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds one comparison date per ExceptionInfo, in the same order, so that an index found here
    ''' selects the matching ExceptionInfo. ExceptionInfo must be populated whenever ExceptionCount
    ''' is above 0. When ExceptionCount is 0, ReDim to -1 gives an empty array rather than Nothing.
    ''' </summary>
    Sub GetExceptionalRecurrences(ByVal arpPattern As AppointmentRecurrencePatternStruct, ByRef aExceptionalRecurrences() As Integer)
        Dim i As Integer
        ReDim Preserve aExceptionalRecurrences(arpPattern.ExceptionCount - 1)
        For i = 0 To arpPattern.ExceptionCount - 1
            ' Each entry is OriginalStartDate moved back by the series' start time, StartTimeOffset,
            ' to the midnight that TryToAddANewRecurrenceRow compares against uRecurrenceDate.
            aExceptionalRecurrences(i) = arpPattern.ExceptionInfo(i).OriginalStartDate - arpPattern.StartTimeOffset
        Next
    End Sub

    ''' <summary>
    ''' A Nothing array means no date matches. The search is linear, and the lists stay under
    ''' _MaxExceptions entries.
    ''' </summary>
    Function InRecurrences(ByVal aDeletedRecurrences() As Integer, ByVal uDate As Integer) As Boolean
        'Verify if uDate is on aDeletedRecurrences array
        Dim nDeri As Integer
        Dim bFound As Boolean = False
        If aDeletedRecurrences Is Nothing Then
        Else
            For Each nDeri In aDeletedRecurrences
                If nDeri = uDate Then
                    bFound = True
                    Exit For
                End If
            Next
        End If
        InRecurrences = bFound
    End Function

    ''' <summary>
    ''' Sets nCurrentYear to the year of dtDate, and the dates of that year on which standard and
    ''' daylight time begin, from the time-zone blob. A zone without transitions (month 0) counts
    ''' as standard time all year.
    ''' </summary>
    Sub SetDaylightSavingInfo(ByRef riRecurrenceInfo As RecurrenceInfoStruct, ByVal dtDate As Date)
        With riRecurrenceInfo
            .nCurrentYear = dtDate.Year
            If .tzTimeZone.stStandardDate.wMonth = 0 Or .tzTimeZone.stDaylightDate.wMonth = 0 Then
                .dtStandardDate = Date.MinValue
                .dtDaylightDate = Date.MaxValue
            Else
                .dtStandardDate = TransitionDate(.tzTimeZone.stStandardDate, .nCurrentYear)
                .dtDaylightDate = TransitionDate(.tzTimeZone.stDaylightDate, .nCurrentYear)
            End If
        End With
    End Sub

    ''' <summary>
    ''' The wDay-th wDayOfWeek (wDay 5: the last one) of wMonth in nYear, at wHour:wMinute.
    ''' </summary>
    Function TransitionDate(ByVal stDate As SystemTime, ByVal nYear As Integer) As Date
        Dim dtFirst As New Date(nYear, stDate.wMonth, 1, stDate.wHour, stDate.wMinute, 0)
        Dim dtTransition As Date = dtFirst.AddDays((stDate.wDayOfWeek - dtFirst.DayOfWeek + 7) Mod 7 + (stDate.wDay - 1) * 7)
        If dtTransition.Month <> stDate.wMonth Then dtTransition = dtTransition.AddDays(-7)
        Return dtTransition
    End Function

    ''' <summary>
    ''' riRecurrenceInfo is a structure passed ByVal, so nothing changed on it here, including by
    ''' SetDaylightSavingInfo, reaches the caller's loop. The calling loop advances its own copy.
    ''' aRows is ByRef and grows by one element for each accepted occurrence.
    ''' </summary>
    Sub TryToAddANewRecurrenceRow(ByVal riRecurrenceInfo As RecurrenceInfoStruct, ByRef aRows As Array())
        Dim n As Integer
        ' A row is added only when the occurrence falls inside the clamped period and is not a
        ' pure deletion. Modified occurrences pass this test and are filled from their
        ' ExceptionInfo below.
        If riRecurrenceInfo.uRecurrenceDate >= riRecurrenceInfo.uPeriodStartDate And riRecurrenceInfo.uRecurrenceDate <= riRecurrenceInfo.uPeriodEndDate AndAlso Not InRecurrences(riRecurrenceInfo.aDeletedRecurrences, riRecurrenceInfo.uRecurrenceDate) Then
            If aRows Is Nothing Then
                n = 0
            Else
                n = aRows.Length
            End If
            ReDim Preserve aRows(n)
            'Initialize the row with the values of the appointment
            aRows(n) = Array.CreateInstance(GetType(Object), riRecurrenceInfo.oAppointment.Length)
            ' The row starts as a copy of every appointment column, so columns that are not
            ' overwritten here keep the series values.
            Array.Copy(riRecurrenceInfo.oAppointment, aRows(n), riRecurrenceInfo.oAppointment.Length)
            If Not InRecurrences(riRecurrenceInfo.aModifiedRecurrences, riRecurrenceInfo.uRecurrenceDate) Then
                '--------------------------------------------------------------------------------------------------------------------------
                ' For each standard recurrence:
                '
                Dim i_AtStandardTime, e_AtStandardTime As Boolean ' The occurrence and the pattern start at standard time
                Dim u_SD_IN_LOCAL_TIME As Date
                ' Get i_StartDate
                u_SD_IN_LOCAL_TIME = dt16010101.AddMinutes(riRecurrenceInfo.uAppointmentStartDate)
                'Obtain time zone corresponding to this date
                If u_SD_IN_LOCAL_TIME.Year <> riRecurrenceInfo.nCurrentYear Then SetDaylightSavingInfo(riRecurrenceInfo, u_SD_IN_LOCAL_TIME)
                ' When the standard transition comes first in the year, standard time is the span
                ' between the two dates. Otherwise standard time is everything outside the span
                ' from the daylight date to the standard date.
                If riRecurrenceInfo.dtStandardDate < riRecurrenceInfo.dtDaylightDate Then
                    i_AtStandardTime = u_SD_IN_LOCAL_TIME >= riRecurrenceInfo.dtStandardDate And u_SD_IN_LOCAL_TIME < riRecurrenceInfo.dtDaylightDate
                Else
                    i_AtStandardTime = Not (u_SD_IN_LOCAL_TIME >= riRecurrenceInfo.dtDaylightDate And u_SD_IN_LOCAL_TIME < riRecurrenceInfo.dtStandardDate)
                End If
                '-------------------------------------------------------------
                ' For the recurrences rearrangements:
                '
                Dim u_rrStartPat_IN_LOCAL_TIME As Date
                ' Get i_rrStartPat
                u_rrStartPat_IN_LOCAL_TIME = dt16010101.AddMinutes(riRecurrenceInfo.uPatternStartDate)
                If riRecurrenceInfo.dtStandardDate < riRecurrenceInfo.dtDaylightDate Then
                    e_AtStandardTime = u_rrStartPat_IN_LOCAL_TIME >= riRecurrenceInfo.dtStandardDate And u_rrStartPat_IN_LOCAL_TIME < riRecurrenceInfo.dtDaylightDate
                Else
                    e_AtStandardTime = Not (u_rrStartPat_IN_LOCAL_TIME >= riRecurrenceInfo.dtDaylightDate And u_rrStartPat_IN_LOCAL_TIME < riRecurrenceInfo.dtStandardDate)
                End If
                'Obtain standard time zone bias minus local time zone bias
                Dim nRearrangements As Integer = 0
                ' A shift is applied only when this occurrence and the pattern start fall on
                ' different sides of a transition. Example: lStandardBias 0 and lDaylightBias -60,
                ' occurrence in standard time and pattern start in daylight time: 0 - (-60) = 60
                ' minutes added.
                If i_AtStandardTime Then
                    If Not e_AtStandardTime Then
                        nRearrangements = riRecurrenceInfo.tzTimeZone.lStandardBias - riRecurrenceInfo.tzTimeZone.lDaylightBias
                    End If
                Else ' Daylight
                    If e_AtStandardTime Then
                        nRearrangements = riRecurrenceInfo.tzTimeZone.lDaylightBias - riRecurrenceInfo.tzTimeZone.lStandardBias
                    End If
                End If
                aRows(n).SetValue(u_SD_IN_LOCAL_TIME.AddMinutes(nRearrangements), RDO_START)
                aRows(n).SetValue(dt16010101.AddMinutes(riRecurrenceInfo.uAppointmentEndDate).AddMinutes(nRearrangements), RDO_END)
            Else 'Exceptional appointment (arpPattern.ExceptionInfo exists for uRecurrenceDate)
                Dim i, nException As Integer
                ' aExceptionalRecurrences(i) matches ExceptionInfo(i). If no entry equals
                ' uRecurrenceDate, nException stays 0 and the first exception is used.
                For i = 0 To riRecurrenceInfo.arpPattern.ExceptionCount - 1
                    If riRecurrenceInfo.aExceptionalRecurrences(i) = riRecurrenceInfo.uRecurrenceDate Then
                        nException = i
                        Exit For
                    End If
                Next
                With riRecurrenceInfo.arpPattern.ExceptionInfo(nException)
                    If .OverrideFlags And ARO_SUBJECT Then aRows(n).SetValue(.Subject, RDO_SUBJECT)
                    If .OverrideFlags And ARO_LOCATION Then aRows(n).SetValue(.Location, RDO_LOCATION)
                    If .OverrideFlags And ARO_EXCEPTIONAL_BODY Then aRows(n).SetValue("<>  ", RDO_BODY)
                    ' Exception times are read as local minutes since 1601 and converted with
                    ' HrLocalToGMT. rdoMAPIUtils must be assigned before any modified occurrence
                    ' is reached.
                    aRows(n).SetValue(rdoMAPIUtils.HrLocalToGMT(dt16010101.AddMinutes(.StartDateTime)), RDO_START)
                    aRows(n).SetValue(rdoMAPIUtils.HrLocalToGMT(dt16010101.AddMinutes(.EndDateTime)), RDO_END)
                End With
            End If
        End If
    End Sub


#Region "Daily Recurrences"

    ''' <summary>
    ''' Period is added directly to the minute counters in the Day branch, so a two-day interval is
    ''' 2880. Start, end and recurrence date always advance together, which keeps the duration
    ''' unchanged.
    ''' </summary>
    Function AppointmentRecurrencePatternDailyRecurrencesToAppointmentRows(ByVal riRecurrenceInfo As RecurrenceInfoStruct) As Array()
        Dim aRows() As Array = Nothing
        Dim DP As Integer = riRecurrenceInfo.arpPattern.RecurrencePattern.Period
        Select Case riRecurrenceInfo.arpPattern.RecurrencePattern.PatternType
            Case PatternType.Day
                '
                'Recurrences instances are considered to occur, starting from the 
                'appointment start date on DP day intervals until ModifiedInstanceCount is reached. 
                'Non-recurring exceptions MUST also be counted. In such cases, the instance-related value is added to the total number of instances.
                'This pattern type MUST NOT be used for recurring items with an appointment duration or event duration greater than 1440.
                While riRecurrenceInfo.uRecurrenceDate <= riRecurrenceInfo.uPatternEndDate And riRecurrenceInfo.nOcurrences <> 0
                    TryToAddANewRecurrenceRow(riRecurrenceInfo, aRows)
                    riRecurrenceInfo.nOcurrences -= 1
                    riRecurrenceInfo.uAppointmentStartDate += DP
                    riRecurrenceInfo.uAppointmentEndDate += DP
                    riRecurrenceInfo.uRecurrenceDate += DP
                End While
            ' Every weekday, Monday to Friday. Period is not used, the walk moves one day at a
            ' time, and only weekdays use up nOcurrences.
            Case PatternType.Week
                'Daily recurrence on every weekday (Monday to Friday)
                'This pattern type MUST NOT be used for recurring items with an appointment duration or event duration greater than 1440.
                Dim lpDayOfWeek_Selected() As Boolean = {False, True, True, True, True, True, False}
                ' lpDayOfWeek_Selected is indexed by the .NET DayOfWeek value, where Sunday is 0.
                Dim DayOffset As Integer = CInt(dt16010101.AddMinutes(riRecurrenceInfo.uRecurrenceDate).DayOfWeek)
                While riRecurrenceInfo.uRecurrenceDate <= riRecurrenceInfo.uPatternEndDate And riRecurrenceInfo.nOcurrences <> 0
                    If lpDayOfWeek_Selected(DayOffset) Then
                        TryToAddANewRecurrenceRow(riRecurrenceInfo, aRows)
                        riRecurrenceInfo.nOcurrences -= 1
                    End If
                    DayOffset = (DayOffset + 1) Mod _DaysOfWeek
                    riRecurrenceInfo.uAppointmentStartDate += _MinutesOfDay
                    riRecurrenceInfo.uAppointmentEndDate += _MinutesOfDay
                    riRecurrenceInfo.uRecurrenceDate += _MinutesOfDay
                End While
        End Select
        AppointmentRecurrencePatternDailyRecurrencesToAppointmentRows = aRows
    End Function
    Const _DaysOfWeek As Integer = 7
    Const _MinutesOfDay As Integer = 1440
#End Region

#Region "Weekly Recurrences"
    ''' <summary>
    ''' Walks one day at a time. At each wrap to FirstDOW an extra Period - 1 weeks is skipped, so
    ''' only selected days in every Period-th week are emitted.
    ''' </summary>
    Function AppointmentRecurrencePatternWeeklyRecurrencesToAppointmentRows(ByVal riRecurrenceInfo As RecurrenceInfoStruct) As Array()
        Dim aRows() As Array = Nothing
        ' Example: Period 2 gives 10080 extra minutes at each wrap, so every other week. Period 1
        ' gives 0.
        Dim DP As Integer = (riRecurrenceInfo.arpPattern.RecurrencePattern.Period - 1) * _DaysOfWeek * _MinutesOfDay
        Dim lpDayOfWeek_Selected(0 To _DaysOfWeek - 1) As Boolean
        With riRecurrenceInfo
            ' Bit i of the weekly mask corresponds to DayOfWeek value i.
            lpDayOfWeek_Selected(0) = (.arpPattern.RecurrencePattern.PatternTypeSpecific.WeekRecurrencePattern And WeekRecurrencePattern.Sunday) <> 0
            lpDayOfWeek_Selected(1) = (.arpPattern.RecurrencePattern.PatternTypeSpecific.WeekRecurrencePattern And WeekRecurrencePattern.Monday) <> 0
            lpDayOfWeek_Selected(2) = (.arpPattern.RecurrencePattern.PatternTypeSpecific.WeekRecurrencePattern And WeekRecurrencePattern.Tuesday) <> 0
            lpDayOfWeek_Selected(3) = (.arpPattern.RecurrencePattern.PatternTypeSpecific.WeekRecurrencePattern And WeekRecurrencePattern.Wednesday) <> 0
            lpDayOfWeek_Selected(4) = (.arpPattern.RecurrencePattern.PatternTypeSpecific.WeekRecurrencePattern And WeekRecurrencePattern.Thursday) <> 0
            lpDayOfWeek_Selected(5) = (.arpPattern.RecurrencePattern.PatternTypeSpecific.WeekRecurrencePattern And WeekRecurrencePattern.Friday) <> 0
            lpDayOfWeek_Selected(6) = (.arpPattern.RecurrencePattern.PatternTypeSpecific.WeekRecurrencePattern And WeekRecurrencePattern.Saturday) <> 0
        End With
        Dim DayOffset As Integer = CInt(dt16010101.AddMinutes(riRecurrenceInfo.uRecurrenceDate).DayOfWeek)
        While riRecurrenceInfo.uRecurrenceDate <= riRecurrenceInfo.uPatternEndDate And riRecurrenceInfo.nOcurrences <> 0
            If lpDayOfWeek_Selected(DayOffset) Then
                TryToAddANewRecurrenceRow(riRecurrenceInfo, aRows)
                riRecurrenceInfo.nOcurrences -= 1
            End If
            DayOffset = (DayOffset + 1) Mod _DaysOfWeek
            ' Weeks wrap at the pattern's first day of the week.
            If DayOffset = riRecurrenceInfo.arpPattern.RecurrencePattern.FirstDOW Then
                riRecurrenceInfo.uAppointmentStartDate += DP
                riRecurrenceInfo.uAppointmentEndDate += DP
                riRecurrenceInfo.uRecurrenceDate += DP
            End If
            riRecurrenceInfo.uAppointmentStartDate += _MinutesOfDay
            riRecurrenceInfo.uAppointmentEndDate += _MinutesOfDay
            riRecurrenceInfo.uRecurrenceDate += _MinutesOfDay
        End While
        AppointmentRecurrencePatternWeeklyRecurrencesToAppointmentRows = aRows
    End Function
#End Region

#Region "Monthly Recurrences"
    ''' <summary>
    ''' Monthly and yearly expansion. The first row is always the pattern start itself, and only
    ''' later occurrences come from the rule of the pattern type.
    ''' </summary>
    Function AppointmentRecurrencePatternMonthlyRecurrencesToAppointmentRows(ByVal riRecurrenceInfo As RecurrenceInfoStruct) As Array()
        Dim aRows() As Array = Nothing
        Dim d_u_days As Date, d_v_days As Date
        Dim DP As Integer = riRecurrenceInfo.arpPattern.RecurrencePattern.Period
        Dim long_diff As Long
        Select Case riRecurrenceInfo.arpPattern.RecurrencePattern.PatternType
            Case PatternType.Month
                'If the PatternType field is set to 0x0002 (Month), this field MUST be set to a whole number that is between 1 and 99, inclusive,
                'and represents the day of the month on which a recurring item starts to occur. This pattern type MUST NOT be used for recurring 
                'items with an appointment duration or event duration greater than 1440.
                While riRecurrenceInfo.uRecurrenceDate <= riRecurrenceInfo.uPatternEndDate And riRecurrenceInfo.nOcurrences <> 0
                    TryToAddANewRecurrenceRow(riRecurrenceInfo, aRows)
                    riRecurrenceInfo.nOcurrences -= 1
                    d_u_days = dt16010101.AddMinutes(riRecurrenceInfo.uRecurrenceDate)
                    ' The stored day of the month, clamped to the length of the target month. For
                    ' example, the 31st gives the last day of February, then 31 March.
                    d_v_days = d_u_days.AddDays(-d_u_days.Day + 1).AddMonths(DP)
                    d_v_days = d_v_days.AddDays(Math.Min(riRecurrenceInfo.arpPattern.RecurrencePattern.PatternTypeSpecific.MonthRecurrencePattern, Date.DaysInMonth(d_v_days.Year, d_v_days.Month)) - 1)
                    long_diff = DateDiff(DateInterval.Minute, d_u_days, d_v_days) 'Return value
                    riRecurrenceInfo.uAppointmentStartDate += long_diff
                    riRecurrenceInfo.uAppointmentEndDate += long_diff
                    riRecurrenceInfo.uRecurrenceDate += long_diff
                End While
            Case PatternType.MonthNth
                'If the PatternType field is set to 0x0003 (MonthNth), the PatternTypeSpecific field represents the following two single-valued properties:
                '           [RECUR_MONTHLY]   [RECUR_NTH_DOW]
                'ulFirstDOW (4 bytes): This field MUST be set to a combination of one or more of the values listed in the following table. 
                'The combination of values indicates which days of the week the recurring appointment or event occurs.
                'This pattern type MUST NOT be used for recurring items with an appointment or event duration greater than 1440.
                Dim lpDayOfWeek_Selected(0 To _DaysOfWeek - 1) As Boolean
                Dim Nth_Day As Integer
                If riRecurrenceInfo.arpPattern.RecurrencePattern.PatternTypeSpecific.MonthNthRecurrencePattern.N <> RecurrencePatternN.Last Then
                    'ulDayOfWeekNth (4 bytes): This field MUST be set to a whole number between 121 and 150, inclusive. 
                    'This field is a combination of one of the values listed in the following table and a value representing the week of the month on which the recurring appointment or event occurs.
                    'The value of the ulFirstDOW field determines what values are valid for this field, and values cannot be combined in this field. 
                    lpDayOfWeek_Selected(0) = (riRecurrenceInfo.arpPattern.RecurrencePattern.PatternTypeSpecific.MonthNthRecurrencePattern.DayOfWeek And WeekRecurrencePattern.Sunday) <> 0
                    lpDayOfWeek_Selected(1) = (riRecurrenceInfo.arpPattern.RecurrencePattern.PatternTypeSpecific.MonthNthRecurrencePattern.DayOfWeek And WeekRecurrencePattern.Monday) <> 0
                    lpDayOfWeek_Selected(2) = (riRecurrenceInfo.arpPattern.RecurrencePattern.PatternTypeSpecific.MonthNthRecurrencePattern.DayOfWeek And WeekRecurrencePattern.Tuesday) <> 0
                    lpDayOfWeek_Selected(3) = (riRecurrenceInfo.arpPattern.RecurrencePattern.PatternTypeSpecific.MonthNthRecurrencePattern.DayOfWeek And WeekRecurrencePattern.Wednesday) <> 0
                    lpDayOfWeek_Selected(4) = (riRecurrenceInfo.arpPattern.RecurrencePattern.PatternTypeSpecific.MonthNthRecurrencePattern.DayOfWeek And WeekRecurrencePattern.Thursday) <> 0
                    lpDayOfWeek_Selected(5) = (riRecurrenceInfo.arpPattern.RecurrencePattern.PatternTypeSpecific.MonthNthRecurrencePattern.DayOfWeek And WeekRecurrencePattern.Friday) <> 0
                    lpDayOfWeek_Selected(6) = (riRecurrenceInfo.arpPattern.RecurrencePattern.PatternTypeSpecific.MonthNthRecurrencePattern.DayOfWeek And WeekRecurrencePattern.Saturday) <> 0
                    Nth_Day = riRecurrenceInfo.arpPattern.RecurrencePattern.PatternTypeSpecific.MonthNthRecurrencePattern.N - 1
                    Dim N_DP As Integer
                    ' With all seven days selected, N counts days instead of weeks, so the Nth day
                    ' of the month is reached.
                    If lpDayOfWeek_Selected(0) And lpDayOfWeek_Selected(1) And lpDayOfWeek_Selected(2) And lpDayOfWeek_Selected(3) And lpDayOfWeek_Selected(4) And lpDayOfWeek_Selected(5) And lpDayOfWeek_Selected(6) Then
                        N_DP = 1
                    Else
                        N_DP = _DaysOfWeek
                    End If
                    While riRecurrenceInfo.uRecurrenceDate <= riRecurrenceInfo.uPatternEndDate And riRecurrenceInfo.nOcurrences <> 0
                        TryToAddANewRecurrenceRow(riRecurrenceInfo, aRows)
                        riRecurrenceInfo.nOcurrences -= 1
                        d_u_days = dt16010101.AddMinutes(riRecurrenceInfo.uRecurrenceDate)
                        ' Moves to the first of the month Period months ahead, then on to the
                        ' first selected weekday on or after it.
                        d_v_days = d_u_days.AddDays(-d_u_days.Day + 1)
                        d_v_days = d_v_days.AddMonths(DP)
                        long_diff = DateDiff(DateInterval.Minute, d_u_days, d_v_days)

                        Dim DayOffset As Integer = CInt(d_v_days.DayOfWeek)
                        Dim iDayOfMonthNth As Integer
                        For iDayOfMonthNth = 0 To 6
                            If lpDayOfWeek_Selected(DayOffset) Then
                                Exit For
                            End If
                            DayOffset = (DayOffset + 1) Mod _DaysOfWeek
                        Next
                        ' Adds N - 1 steps of N_DP days. Example: the month starts on Friday the
                        ' 1st, Tuesday is selected and N is 3. The first Tuesday is the 5th (4
                        ' days on), and 5 + 14 gives the 19th.
                        long_diff += iDayOfMonthNth * _MinutesOfDay
                        '------------------------------------------------------------------------
                        long_diff += Nth_Day * N_DP * _MinutesOfDay
                        '----------------------------------------------------------------------
                        riRecurrenceInfo.uAppointmentStartDate += long_diff
                        riRecurrenceInfo.uAppointmentEndDate += long_diff
                        riRecurrenceInfo.uRecurrenceDate += long_diff
                    End While
                Else 'riRecurrenceInfo.arpPattern.RecurrencePattern.PatternTypeSpecific.MonthNthRecurrencePattern.N = RecurrencePatternN.Last
                    lpDayOfWeek_Selected(0) = (riRecurrenceInfo.arpPattern.RecurrencePattern.PatternTypeSpecific.MonthNthRecurrencePattern.DayOfWeek And WeekRecurrencePattern.Sunday) <> 0
                    lpDayOfWeek_Selected(1) = (riRecurrenceInfo.arpPattern.RecurrencePattern.PatternTypeSpecific.MonthNthRecurrencePattern.DayOfWeek And WeekRecurrencePattern.Monday) <> 0
                    lpDayOfWeek_Selected(2) = (riRecurrenceInfo.arpPattern.RecurrencePattern.PatternTypeSpecific.MonthNthRecurrencePattern.DayOfWeek And WeekRecurrencePattern.Tuesday) <> 0
                    lpDayOfWeek_Selected(3) = (riRecurrenceInfo.arpPattern.RecurrencePattern.PatternTypeSpecific.MonthNthRecurrencePattern.DayOfWeek And WeekRecurrencePattern.Wednesday) <> 0
                    lpDayOfWeek_Selected(4) = (riRecurrenceInfo.arpPattern.RecurrencePattern.PatternTypeSpecific.MonthNthRecurrencePattern.DayOfWeek And WeekRecurrencePattern.Thursday) <> 0
                    lpDayOfWeek_Selected(5) = (riRecurrenceInfo.arpPattern.RecurrencePattern.PatternTypeSpecific.MonthNthRecurrencePattern.DayOfWeek And WeekRecurrencePattern.Friday) <> 0
                    lpDayOfWeek_Selected(6) = (riRecurrenceInfo.arpPattern.RecurrencePattern.PatternTypeSpecific.MonthNthRecurrencePattern.DayOfWeek And WeekRecurrencePattern.Saturday) <> 0
                    While riRecurrenceInfo.uRecurrenceDate <= riRecurrenceInfo.uPatternEndDate And riRecurrenceInfo.nOcurrences <> 0
                        TryToAddANewRecurrenceRow(riRecurrenceInfo, aRows)
                        riRecurrenceInfo.nOcurrences -= 1

                        ' Last: goes to the last day of the month Period months ahead (first of
                        ' the month, plus Period + 1 months, minus one day), then steps back to
                        ' the nearest selected weekday.
                        d_u_days = dt16010101.AddMinutes(riRecurrenceInfo.uRecurrenceDate)
                        d_v_days = d_u_days.AddDays(-d_u_days.Day + 1)
                        d_v_days = d_v_days.AddMonths(DP + 1)
                        d_v_days = d_v_days.AddDays(-1)
                        long_diff = DateDiff(DateInterval.Minute, d_u_days, d_v_days)

                        Dim DayOffset As Integer = CInt(d_v_days.DayOfWeek)
                        Dim iDayOfMonthNth As Integer
                        ' If no weekday bit is set, the counter ends at 7 and a full week is
                        ' subtracted.
                        For iDayOfMonthNth = 0 To 6
                            If lpDayOfWeek_Selected(DayOffset) Then
                                Exit For
                            End If
                            DayOffset -= 1
                            If DayOffset = -1 Then DayOffset = 6
                        Next
                        ' Example: the month ends on Sunday the 31st and Friday is selected, so
                        ' the walk steps back 2 days to the 29th.
                        long_diff -= iDayOfMonthNth * _MinutesOfDay

                        riRecurrenceInfo.uAppointmentStartDate += long_diff
                        riRecurrenceInfo.uAppointmentEndDate += long_diff
                        riRecurrenceInfo.uRecurrenceDate += long_diff
                    End While
                End If

            Case PatternType.MonthEnd
                'If the PatternType field is set to 0x0004 (MonthEnd), this field MUST be set to 0x0000000C.
                'This pattern type MUST NOT be used for recurring items with an appointment duration or event duration greater than 1440.
                MsgBox("Sorry: the pattern type 'MonthEnd' is not yet implemented.")
            Case PatternType.HjMonth
                'If the PatternType field is set to 0x000A (HjMonth), this field MUST be set to a whole number that is between 1 and 99, inclusive,
                'and represents the day of the month on which a recurring appointment or event starts to occur. For Hjiri calendar types, see the 
                'CalendarType information in ClientExtension.
                MsgBox("Sorry: the pattern type 'HjMonth' is not yet implemented.")
            Case PatternType.HjMonthNth
                'If the PatternType field is set to 0x000B (HjMonthNth), the PatternTypeSpecific field behaves in the same manner as the MonthNth PatternType. 
                'The Hijri calendar is also subject to the same limitations as the MonthNth PatternType.
                MsgBox("Sorry: the pattern type 'HjMonthNth' is not yet implemented.")
            Case PatternType.HjMonthEnd
                'If the PatternType field is set to 0x000C (HjMonthEnd), the PatternTypeSpecific field behaves in the same manner as the MonthEnd PatternType. 
                'The Hijri calendar is also subject to the same limitations as the MonthEnd PatternType.
                MsgBox("Sorry: the pattern type 'HjMonthEnd' is not yet implemented.")
        End Select
        AppointmentRecurrencePatternMonthlyRecurrencesToAppointmentRows = aRows
    End Function
#End Region

#End Region

#End Region


End Module
