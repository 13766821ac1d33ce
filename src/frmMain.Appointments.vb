' Turns the appointments in every calendar folder listed in alCalendars into delimited text lines
' and collects them in alAppointments. GetAppointments runs three filtered passes over each
' folder: timed single appointments overlapping the chosen period, single all-day appointments,
' and recurring series, which MAPIHelper expands into occurrence rows. Each row whose subject
' holds both "[" and "]" goes to BuildAppointment, which returns one "¤"-separated line per name
' and per day inside the period. The field sCurrentCalendar, set by the pass loops, is read by
' BuildAppointment for the Calendar column. The form's controls supply the period, name trimming,
' subject delimiter, custom-field positions and chosen columns.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports Redemption
Imports System.Text

Partial Public Class frmMain
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' Returns the row's lines, one per name per day that falls in the period, with "¤" between
    ''' fields; when no day qualifies it returns a one-element array holding Nothing, which callers
    ''' skip.
    ''' </summary>
    Private Function BuildAppointment( _
                    ByVal oAppointment As System.Array, _
                    ByVal bOutOfOfficeOnly As Boolean, _
                    ByVal dtPeriodStart As DateTime, _
                    ByVal dtPeriodEnd As DateTime) As String()
        Dim i As Integer
        Dim j As Integer
        Dim iNames As Integer
        Dim dCurrent As Date
        Dim sbItem As System.Text.StringBuilder
        Dim sTimeStart As String
        Dim sTimeEnd As String
        Dim sSubject As String
        Dim sLocation As String
        Dim lAllDayEvent As Integer
        Dim bAllDayEvent As Boolean
        Dim dtStart As Date
        Dim dtEnd As Date
        Dim bHasName As Boolean
        Dim iStart As Integer
        Dim iEnd As Integer
        ' Sized to one element so the single-name branch can assign asNames(0) without a ReDim.
        Dim asNames(0) As String
        Dim asLines(0) As String
        Dim asSplitSubject() As String
        Dim sBody As String
        Dim sBusyStatus As String
        Dim sCustomField1 As String
        Dim sCustomField2 As String
        Dim sCustomField3 As String
        Dim sCustomField4 As String
        Dim sCalendar As String
        Dim sNextName As String
        Dim sDate As String

        ' Row columns are read by position (0 all-day flag, 3 body, 4 busy status, 5 end, 6
        ' location, 7 start, 8 subject, 10 onward names), so sAppointmentColumns must list
        ' them in this order.
        dtStart = MAPIHelper.rdoMAPIUtils.HrGMTToLocal(oAppointment(RDO_START))
        dtEnd = MAPIHelper.rdoMAPIUtils.HrGMTToLocal(oAppointment(RDO_END))
        ' The times are converted to local time before formatting, so the midnight and all-day
        ' checks below compare local clock text.
        sTimeStart = FormatDateTime(dtStart, DateFormat.ShortTime)
        sTimeEnd = FormatDateTime(dtEnd, DateFormat.ShortTime)
        
        ' If the appointment ends at midnight, it is really ending on the following day
        If sTimeEnd = "00:00" Then
            ' Going back one minute stops the day loop from emitting an extra row for the next
            ' date: 09:00 on one day to 00:00 the next becomes 09:00 to 23:59 of the first day,
            ' giving one row.
            dtEnd = dtEnd.AddMinutes(-1)
            sTimeEnd = "23:59"
        End If

        ' A column holding -2147221233 is treated as not set here and for subject, location, body
        ' and the name columns; any other nonzero value makes the appointment all-day.
        lAllDayEvent = CLng(oAppointment(RDO_ALLDAYEVENT))
        If lAllDayEvent = -2147221233 Then
            bAllDayEvent = False
        Else
            bAllDayEvent = lAllDayEvent
        End If

        ' An end of "00:00" has already become "23:59", so this fires only when both times show
        ' the same other clock value. 01:00 on one day to 01:00 the next becomes 00:00 to 23:59 of
        ' the first day.
        If bAllDayEvent = True AndAlso sTimeStart = sTimeEnd Then
            dtStart = New Date(dtStart.Year, dtStart.Month, dtStart.Day, 0, 0, 0)
            dtEnd = New Date(dtEnd.Year, dtEnd.Month, dtEnd.Day, 0, 0, 0).AddMinutes(-1)
            sTimeStart = "00:00"
            sTimeEnd = "23:59"
        End If
       
        sSubject = oAppointment(RDO_SUBJECT)
        
        If sSubject = "-2147221233" Then
            sSubject = ""
        End If
        sLocation = oAppointment(RDO_LOCATION)
        If sLocation = "-2147221233" Then
            sLocation = ""
        End If
        sBody = oAppointment(RDO_BODY)

        If sBody = "-2147221233" Then
            sBody = ""
        End If

        ' Codes 0 to 3 become localized labels from rm; code 3 is also what the out-of-office
        ' filters in GetAppointments select.
        Select Case CInt(oAppointment(RDO_BUSYSTATUS))
            Case 0
                sBusyStatus = rm.GetString("Free")
            Case 1
                sBusyStatus = rm.GetString("Tentative")
            Case 2
                sBusyStatus = rm.GetString("Busy")
            Case 3
                sBusyStatus = rm.GetString("Out of Office")
            Case Else
                sBusyStatus = "?"
        End Select

        ' Both braces anywhere in the subject switch names from the bracketed text to the separate
        ' name columns.
        iStart = InStr(sSubject, "{")
        iEnd = InStr(sSubject, "}")
        bHasName = iStart > 0 And iEnd > 0

        iNames = 0
        If bHasName = True Then 'Did user add name?
            ' Names are read from consecutive columns starting at RDO_BLA_ATNAME. Reading stops at
            ' the first missing value or after 250 names, so iNames may stay 0 and the braced
            ' entry then yields no rows.
            For i = 0 To 249 'Max 250 custom names in one appointment
                sNextName = oAppointment(RDO_BLA_ATNAME + i)
                If sNextName = "-2147221233" Then 'No more custom names
                    Exit For
                End If
                ReDim Preserve asNames(i)
                asNames(i) = sNextName

                iNames = i + 1
            Next i
            ' In the braced form the subject is rebuilt from the text between the brackets and the
            ' braces, so a braced subject with no "]" loses its subject text.
            iStart = InStr(sSubject, "]")
            iEnd = InStr(sSubject, "{") 'Bracket between names and subject
            If iStart > 0 And iEnd > 0 Then
                ' Keeps the text between "] " and " {". For "[AB] Trip {x}", "]" is at 4 and "{"
                ' at 11, giving Mid(s, 6, 4) = "Trip". With no text between them it gives "".
                sSubject = Mid(sSubject, iStart + 2, Math.Max(0, iEnd - iStart - 3))
            Else
                sSubject = ""
            End If
        Else
            iStart = InStr(sSubject, "[")
            iEnd = InStr(sSubject, "]")
            If iStart > 0 And iEnd > 0 Then
                ' With the brackets reversed, as in "]x[", the length clamps to 0 and the name is
                ' "".
                asNames(0) = Mid(sSubject, iStart + 1, Math.Max(0, iEnd - iStart - 1))
                ' Drops the first nudTrimName.Value characters: "[ABJohn]" with a trim of 2 gives
                ' "John"; a trim at or past the name's length gives "".
                asNames(0) = Mid(asNames(0), CInt(nudTrimName.Value) + 1)
            Else
                asNames(0) = ""
            End If
      
            iNames = 1
            iEnd = InStr(sSubject, "]")
            If iEnd > 0 Then
                ' Skips "]" and the one character after it, so "[AB] Trip" gives "Trip".
                sSubject = Mid(sSubject, iEnd + 2)
            End If
        End If

        sCalendar = sCurrentCalendar
        ' The "* " prefix joins the first piece, which index 0 holds and the custom fields never
        ' pick. For "Trip;Oslo;Car" with ";" the array is {"* Trip", "Oslo", "Car"}, so position 1
        ' gives "Oslo", 2 gives "Car", and 0 or 3 give "".
        asSplitSubject = Split("* " & sSubject, cbDelimiter.Text)

        j = CInt(nudItem1.Value)
        If j > 0 And j < asSplitSubject.Length Then
            sCustomField1 = asSplitSubject(j)
        Else
            sCustomField1 = ""
        End If
        j = CInt(nudItem2.Value)
        If j > 0 And j < asSplitSubject.Length Then
            sCustomField2 = asSplitSubject(j)
        Else
            sCustomField2 = ""
        End If
        j = CInt(nudItem3.Value)
        If j > 0 And j < asSplitSubject.Length Then
            sCustomField3 = asSplitSubject(j)
        Else
            sCustomField3 = ""
        End If
        j = CInt(nudItem4.Value)
        If j > 0 And j < asSplitSubject.Length Then
            sCustomField4 = asSplitSubject(j)
        Else
            sCustomField4 = ""
        End If
        Dim n As Integer = -1
        ' Names form the outer loop, so all days for one name come before the next name. The Do
        ' loop runs at least once, and days are reached by stepping from dtStart's date to dtEnd.
        For i = 0 To iNames - 1
            dCurrent = dtStart.Date
            Do
                ' Each day of a multi-day appointment gets its own row, counted from the midnight
                ' of its first day, but only days between the period bounds are kept.
                If dCurrent >= dtPeriodStart And dCurrent <= dtPeriodEnd Then
                    'Add one bAppointment item for each name
                    sbItem = New System.Text.StringBuilder

                    ' dCurrent is always a midnight, and the period runs from 00:00 on the first
                    ' day to 23:59 on the last, so every day between the two pickers inclusive
                    ' passes the check.
                    sDate = FormatDateTime(dCurrent, DateFormat.ShortDate)

                    ' The out-of-office layout is fixed (name, date, start, end, location) and
                    ' ignores the checked columns. Its times are the day's own: a day after the
                    ' first starts at 00:00 and a day before the last ends at 23:59.
                    If bOutOfOfficeOnly = True Then
                        'Summarize only holiday and vacation dates
                        sbItem.Append(asNames(i))
                        sbItem.Append("¤")
                        sbItem.Append(sDate)
                        sbItem.Append("¤")
                        sbItem.Append(IIf(dCurrent > dtStart, "00:00", sTimeStart))
                        sbItem.Append("¤")
                        sbItem.Append(IIf(dCurrent < dtEnd.Date, "23:59", sTimeEnd))
                        sbItem.Append("¤")
                        sbItem.Append(sLocation)
                    Else
                        ' Field order follows the order of the checked items, matched against the
                        ' localized names from rm. A checked item that matches no case adds an
                        ' empty field but still gets its separator.
                        For j = 0 To clbColumns.CheckedItems.Count - 1
                            Select Case clbColumns.CheckedItems.Item(j).ToString
                                Case rm.GetString("Date")
                                    sbItem.Append(sDate)
                                Case rm.GetString("Start")
                                    sbItem.Append(sTimeStart)
                                Case rm.GetString("End")
                                    sbItem.Append(sTimeEnd)
                                Case rm.GetString("Subject")
                                    sbItem.Append(sSubject)
                                Case rm.GetString("Location")
                                    sbItem.Append(sLocation)
                                Case rm.GetString("Body")
                                    sbItem.Append(sBody)
                                Case rm.GetString("BusyStatus")
                                    sbItem.Append(sBusyStatus)
                                Case rm.GetString("Name")
                                    sbItem.Append(asNames(i))
                                Case rm.GetString("Calendar")
                                    sbItem.Append(sCalendar)
                                Case rm.GetString("CustomField1")
                                    sbItem.Append(sCustomField1)
                                Case rm.GetString("CustomField2")
                                    sbItem.Append(sCustomField2)
                                Case rm.GetString("CustomField3")
                                    sbItem.Append(sCustomField3)
                                Case rm.GetString("CustomField4")
                                    sbItem.Append(sCustomField4)
                            End Select
                            ' No separator after the last field, so a line has one fewer "¤" than
                            ' checked columns.
                            If j < clbColumns.CheckedItems.Count - 1 Then sbItem.Append("¤")
                        Next
                    End If
                    ' n counts the rows written; asLines grows by one per row, and its first row
                    ' reuses the element created by the declaration.
                    n = n + 1
                    ReDim Preserve asLines(n)
                    asLines(n) = sbItem.ToString
                End If
            
                dCurrent = dCurrent.AddDays(1)
            Loop While dCurrent <= dtEnd
        Next
        ' asLines(0) is set to Nothing so the caller can tell no row was built.
        If n = -1 Then
            asLines(0) = Nothing
        End If
        Return asLines
    End Function

    ''' <summary>
    ''' Fills alAppointments and returns True when at least one line was collected; otherwise it
    ''' shows a message and returns False. Each pass leaves sCurrentCalendar set to the folder being
    ''' read so BuildAppointment can fill the Calendar column.
    ''' </summary>
    Private Function GetAppointments(ByVal bOutOfOfficeOnly As Boolean) As Boolean
        Dim oFilter As TableFilter
        Dim oRestriction As Redemption.RestrictionAnd
        Dim oRestriction1 As Redemption.RestrictionAnd
        Dim oRestriction2 As Redemption.RestrictionAnd
        Dim oRestrictionOr As Redemption.RestrictionOr
        Dim oRestrictionOr1 As Redemption.RestrictionOr
        Dim oRestrictionNot1 As Redemption.RestrictionNot
        Dim oRestrictionNot2 As Redemption.RestrictionNot
        Dim oRestrictionExists As RestrictionExist
        Dim oRestrictionProperty As RestrictionProperty
        Dim oRestrictionProperty2 As RestrictionProperty
        Dim oRestrictionProperty6 As RestrictionProperty
        Dim oFolderEntries As MAPITable
        Dim dtPeriodStart As Date
        Dim dtPeriodEnd As Date
        Dim vaRows As System.Array
        Dim iItem As Long
        Dim iRow As Integer
        Dim iOccurrence As Integer
        Dim vaRow As Object
        Dim lRowIndex As Long
        Dim lRowsReturned As Long
        Dim vaEvent As Array
        Dim sSubject As String
        Dim vaItem As System.Array
        Dim aOccurrences() As System.Array
        Dim sAppointment As String
        Dim vaOccurrence As System.Array

        ' Starting every restriction variable at Nothing means the RCO calls at the end receive
        ' Nothing for any object no pass assigned, for example when alCalendars is empty.
        oFilter = Nothing 'set in case of crash due to outofmemory
        oRestriction = Nothing
        oRestriction1 = Nothing
        oRestriction2 = Nothing

        oRestrictionOr = Nothing
        oRestrictionOr1 = Nothing

        oRestrictionNot1 = Nothing
        oRestrictionNot2 = Nothing

        oRestrictionExists = Nothing

        oRestrictionProperty = Nothing
        oRestrictionProperty2 = Nothing

        ' One table object serves all three passes and all calendars; its Item, filter and columns
        ' are reset each time a folder is read.
        oFolderEntries = New MAPITable

        ' The period spans from 00:00 on the From date to 23:59 on the To date; both pickers' text
        ' is reparsed in yyyy-MM-dd form to drop any time part.
        dtPeriodStart = CDate(Format(CDate(dtpFrom.Text), "yyyy-MM-dd") & " 00:00")
        dtPeriodEnd = CDate(Format(CDate(dtpTo.Text), "yyyy-MM-dd") & " 23:59")

        ' Each call starts from an empty list, so lines from an earlier export are not kept.
        alAppointments.Clear()

        For Each sCurrentCalendar In alCalendars
            oFolderEntries.Item = rdoRootFolder.Folders.Item(sCurrentCalendar).Items
            oFilter = oFolderEntries.Filter
            oFilter.Clear()

            ' Filter tree: NOT(start and end both before the period OR both after it), AND not
            ' recurring, AND not all-day, plus busy status 3 when only out-of-office entries are
            ' wanted. An appointment spanning the whole period passes, since neither AND branch
            ' holds.
            oRestriction = oFilter.SetKind(RestrictionKind.RES_AND)

            oRestrictionNot1 = oRestriction.Add(RestrictionKind.RES_NOT)
            oRestrictionOr = oRestrictionNot1.SetKind(RestrictionKind.RES_OR)
            oRestriction1 = oRestrictionOr.Add(RestrictionKind.RES_AND)

            'Exclude events if start/end/start_all_day_event/end_all_day_event all before or after period
            oRestrictionProperty = oRestriction1.Add(RestrictionKind.RES_PROPERTY)
            With oRestrictionProperty
                .relop = Redemption.PropsRelop.RELOP_LT
                .ulPropTag = PR_START
                .lpProp = dtPeriodStart
            End With

            oRestrictionProperty = oRestriction1.Add(RestrictionKind.RES_PROPERTY)
            With oRestrictionProperty
                .relop = Redemption.PropsRelop.RELOP_LT
                .ulPropTag = PR_END
                .lpProp = dtPeriodStart
            End With

            oRestriction2 = oRestrictionOr.Add(RestrictionKind.RES_AND)

            oRestrictionProperty = oRestriction2.Add(RestrictionKind.RES_PROPERTY)
            With oRestrictionProperty
                .relop = Redemption.PropsRelop.RELOP_GT
                .ulPropTag = PR_START
                .lpProp = dtPeriodEnd
            End With

            oRestrictionProperty = oRestriction2.Add(RestrictionKind.RES_PROPERTY)
            With oRestrictionProperty
                .relop = Redemption.PropsRelop.RELOP_GT
                .ulPropTag = PR_END
                .lpProp = dtPeriodEnd
            End With

            ' Recurring series are left to the third pass, which expands them into occurrences.
            oRestrictionProperty = oRestriction.Add(RestrictionKind.RES_PROPERTY)
            With oRestrictionProperty
                .relop = Redemption.PropsRelop.RELOP_EQ
                .ulPropTag = PR_RECURRENCE_SET
                .lpProp = 0
            End With

            ' Appointments with no all-day property at all count as timed; all-day ones are left
            ' to the second pass.
            oRestrictionOr1 = oRestriction.Add(RestrictionKind.RES_OR)
            oRestrictionNot2 = oRestrictionOr1.Add(RestrictionKind.RES_NOT)
            oRestrictionExists = oRestrictionNot2.SetKind(RestrictionKind.RES_EXIST)
            With oRestrictionExists
                .ulPropTag = PR_ALL_DAY_EVENT
            End With

            oRestrictionProperty = oRestrictionOr1.Add(RestrictionKind.RES_PROPERTY)
            With oRestrictionProperty
                .relop = Redemption.PropsRelop.RELOP_EQ
                .ulPropTag = PR_ALL_DAY_EVENT
                .lpProp = 0
            End With

            If bOutOfOfficeOnly = True Then 'Only bring back Away entries
                oRestrictionProperty = oRestriction.Add(RestrictionKind.RES_PROPERTY)
                With oRestrictionProperty
                    .relop = Redemption.PropsRelop.RELOP_EQ
                    .ulPropTag = PR_BUSY_STATUS
                    .lpProp = 3
                End With
            End If

            ' Restrict applies the tree built above; the columns are then set and the cursor
            ' rewound before reading.
            oFilter.Restrict()

            oFolderEntries.Columns = sAppointmentColumns
            oFolderEntries.GoToFirst()

            Do
                ' Rows come in batches of up to RDO_MAX_ROWS. A Nothing batch sets the count to 0,
                ' which ends the Do loop through the implicit Long-to-Boolean test.
                vaRows = oFolderEntries.GetRows(RDO_MAX_ROWS)

                If Not vaRows Is Nothing Then
                    lRowsReturned = vaRows.Length

                    For lRowIndex = 1 To lRowsReturned
                        vaRow = vaRows(lRowIndex - 1)
                        If Not vaRow Is Nothing Then
                            sSubject = vaRow(RDO_SUBJECT)
                            ' Rows lacking either bracket are skipped before BuildAppointment sees
                            ' them; CompareMethod.Text has no effect on these symbols.
                            If InStr(sSubject, "[", CompareMethod.Text) > 0 And InStr(sSubject, "]", CompareMethod.Text) > 0 Then 'Only include normal appointments - exclude meetings
                                For Each sAppointment In BuildAppointment(vaRow, bOutOfOfficeOnly, dtPeriodStart, dtPeriodEnd)
                                    If Not sAppointment Is Nothing Then
                                        alAppointments.Add(sAppointment)
                                    End If
                                Next
                            End If
                        End If
                        ' Processes pending window messages after each row so the form stays
                        ' responsive during long reads.
                        System.Windows.Forms.Application.DoEvents()
                    Next lRowIndex
                Else
                    lRowsReturned = 0
                End If
            Loop While lRowsReturned
        Next
        ' Second pass: single all-day appointments. Its filter has no date condition, so the
        ' period is enforced only by BuildAppointment's per-day check.
        For Each sCurrentCalendar In alCalendars
            oFolderEntries.Item = rdoRootFolder.Folders.Item(sCurrentCalendar).Items
            oFilter = oFolderEntries.Filter
            oFilter.Clear()

            oRestriction = oFilter.SetKind(RestrictionKind.RES_AND)

            oRestrictionProperty = oRestriction.Add(RestrictionKind.RES_PROPERTY)
            With oRestrictionProperty
                .relop = Redemption.PropsRelop.RELOP_EQ
                .ulPropTag = PR_RECURRENCE_SET
                .lpProp = 0
            End With

            oRestrictionProperty2 = oRestriction.Add(RestrictionKind.RES_PROPERTY)
            With oRestrictionProperty2
                .relop = Redemption.PropsRelop.RELOP_EQ
                .ulPropTag = PR_ALL_DAY_EVENT
                .lpProp = 1
            End With

            If bOutOfOfficeOnly = True Then 'Only bring back Away entries
                oRestrictionProperty = oRestriction.Add(RestrictionKind.RES_PROPERTY)
                With oRestrictionProperty
                    .relop = Redemption.PropsRelop.RELOP_EQ
                    .ulPropTag = PR_BUSY_STATUS
                    .lpProp = 3
                End With
            End If

            oFilter.Restrict()

            oFolderEntries.Columns = sAppointmentColumns
            oFolderEntries.GoToFirst()

            Do
                vaRows = oFolderEntries.GetRows(RDO_MAX_ROWS)

                If Not vaRows Is Nothing Then
                    lRowsReturned = vaRows.Length

                    For lRowIndex = 1 To lRowsReturned
                        vaRow = vaRows(lRowIndex - 1)
                        If Not vaRow Is Nothing Then
                            sSubject = vaRow(RDO_SUBJECT)
                            If InStr(sSubject, "[", CompareMethod.Text) > 0 And InStr(sSubject, "]", CompareMethod.Text) > 0 Then 'Only include normal appointments - exclude meetings
                                For Each sAppointment In BuildAppointment(vaRow, bOutOfOfficeOnly, dtPeriodStart, dtPeriodEnd)
                                    If Not sAppointment Is Nothing Then
                                        alAppointments.Add(sAppointment)
                                    End If
                                Next
                            End If
                        End If
                        System.Windows.Forms.Application.DoEvents()
                    Next lRowIndex
                Else
                    lRowsReturned = 0
                End If
            Loop While lRowsReturned
        Next
        ' Third pass: recurring series only, with no busy-status or date condition in the filter;
        ' both are applied per occurrence below.
        For Each sCurrentCalendar In alCalendars
            oFolderEntries.Item = rdoRootFolder.Folders.Item(sCurrentCalendar).Items
            oFilter = oFolderEntries.Filter

            oFilter.Clear()

            oRestrictionProperty6 = oFilter.SetKind(RestrictionKind.RES_PROPERTY)
            With oRestrictionProperty6
                .relop = Redemption.PropsRelop.RELOP_EQ
                .ulPropTag = PR_RECURRENCE_SET
                .lpProp = 1
            End With
            oFilter.Restrict()

            oFolderEntries.Columns = sAppointmentColumns
            oFolderEntries.GoToFirst()

            Do
                vaItem = oFolderEntries.GetRows(RDO_MAX_ROWS)
                If Not vaItem Is Nothing Then
                    iItem = vaItem.Length

                    For iRow = 1 To vaItem.Length
                        vaEvent = vaItem(iRow - 1)
                        If Not vaEvent Is Nothing Then
                            sSubject = vaEvent(RDO_SUBJECT)

                            If InStr(sSubject, "[", CompareMethod.Text) > 0 And InStr(sSubject, "]", CompareMethod.Text) > 0 Then 'Only include normal appointments - exclude meetings
                                Try
                                    ' Each series row is expanded, with the period bounds passed
                                    ' in, into occurrence rows laid out like ordinary table rows,
                                    ' so BuildAppointment can read them by the same column
                                    ' positions.
                                    aOccurrences = MAPIHelper.AppointmentRecurrencePatternToAppointmentRows(vaEvent, dtPeriodStart, dtPeriodEnd)
                                    If Not aOccurrences Is Nothing Then
                                        For iOccurrence = 1 To aOccurrences.Length
                                            Try
                                                vaOccurrence = aOccurrences(iOccurrence - 1)
                                                If Not vaOccurrence Is Nothing Then
                                                    ' Out-of-office mode keeps only occurrences whose
                                                    ' busy status is 3, as the other passes' filters do;
                                                    ' otherwise every occurrence is kept.
                                                    If (bOutOfOfficeOnly And CInt(vaOccurrence(RDO_BUSYSTATUS)) = 3) Or bOutOfOfficeOnly = False Then
                                                        For Each sAppointment In BuildAppointment(vaOccurrence, bOutOfOfficeOnly, dtPeriodStart, dtPeriodEnd)
                                                            If Not sAppointment Is Nothing Then
                                                                alAppointments.Add(sAppointment)
                                                            End If
                                                        Next
                                                    End If
                                                End If
                                            Catch ex As Exception
                                                ' A failure on one occurrence shows its message and
                                                ' moves on to the next occurrence.
                                                MsgBox(ex.Message, MsgBoxStyle.Information, Application.ProductName & " " & Application.ProductVersion)
                                            End Try
                                        Next
                                    End If
                                Catch ex As Exception
                                    ' A failure while expanding a series skips that series, after
                                    ' a message, and reading continues with the next row.
                                    MsgBox(ex.Message, MsgBoxStyle.Information, Application.ProductName & " " & Application.ProductVersion)
                                End Try
                            End If
                        End If
                        System.Windows.Forms.Application.DoEvents()
                    Next iRow
                Else
                    iItem = 0
                End If

            Loop While iItem
        Next
        ' The result depends only on whether any line was collected across all calendars and
        ' passes.
        If alAppointments.Count > 0 Then
            GetAppointments = True
        Else
            MsgBox(rm.GetString("There are no appointments to export."), MsgBoxStyle.Information, Application.ProductName & " " & Application.ProductVersion)
            GetAppointments = False
        End If

        ' The restriction objects and the table are passed to RCO after the result is set, whether
        ' or not any appointments were found.
        RCO(oRestrictionProperty)
        RCO(oRestrictionProperty2)
        RCO(oRestrictionProperty6)
        RCO(oRestrictionExists)
        RCO(oRestrictionNot1)
        RCO(oRestrictionNot2)
        RCO(oRestrictionOr)
        RCO(oRestrictionOr1)
        RCO(oRestriction)
        RCO(oRestriction1)
        RCO(oRestriction2)
        RCO(oFilter)
        RCO(oFolderEntries)

    End Function

End Class
