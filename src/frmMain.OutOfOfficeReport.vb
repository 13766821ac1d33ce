Imports System.IO

Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Exports the appointments in alAppointments to an Excel file
    ''' </summary>
    ''' <returns>False if Excel could not be started. Otherwise True is returned</returns>
    Private Function ExportOutOfOfficeAppointmentsToExcel() As Boolean

        '*** START AUTOMATE WITH EXCEL ***
        ' CreateObject throws when Excel is missing or can't start, which counts as Nothing.
        Try
            xlApplication = CreateObject("Excel.Application") ' Set up Excel if installed
        Catch ex As Exception
            xlApplication = Nothing
        End Try
        If xlApplication Is Nothing Then
            MsgBox(rm.GetString("Failed to start Excel."), MsgBoxStyle.Critical, Application.ProductName & " " & Application.ProductVersion)
            Return False
        End If
        xlWorkbook = xlApplication.Workbooks.Add()
        xlWorksheet = xlWorkbook.Worksheets(1)
        ' The formatting below works through Select and xlApplication.Selection, which act on the
        ' active sheet.
        xlWorksheet.Activate()
        '*** END AUTOMATE WITH EXCEL ***

        '*** Write headers ***

        Dim i As Integer
        Dim sTitle As String = ""
        If alCalendars.Count = 1 Then
            sTitle = rm.GetString("Out of Office report for calendar")
        Else
            sTitle = rm.GetString("Out of Office report for calendars")
        End If
        ' At least one calendar is required, because item 0 is read unconditionally.
        sTitle &= rm.GetString(":") & " " & alCalendars.Item(0).ToString
        For i = 1 To alCalendars.Count - 1
            sTitle &= ", " & alCalendars.Item(i).ToString
        Next
        xlWorksheet.Range("A1").Value = sTitle

        xlWorksheet.Range("A2").Value = rm.GetString("Period") & rm.GetString(":") & " " & FormatDateTime(CDate(dtpFrom.Text), DateFormat.ShortDate) & "-" & FormatDateTime(CDate(dtpTo.Text), DateFormat.ShortDate) & " - " & rm.GetString("Working hours") & rm.GetString(":") & " " & FormatDateTime(CDate(nudWorkingHoursFrom.Value.ToString & ":00"), DateFormat.ShortTime) & "-" & FormatDateTime(CDate(nudWorkingHoursTo.Value.ToString & ":00"), DateFormat.ShortTime)
        xlWorksheet.Range("A3").Value = ""

        ' Later rows per person rely on each attendee's entries being adjacent. The attendee is
        ' the first field of each record, so sorting the record strings groups them by attendee.
        alAppointments.Sort() ' Sort the appointments chronologically
        ' There is one column per hour with both ends included. For example, hours 8 to 17 give 10
        ' columns, B to K, with names in A.
        Dim iNumWorkingHours As Integer = CInt(nudWorkingHoursTo.Value) - CInt(nudWorkingHoursFrom.Value) + 1
        Dim dtFrom As Date = CDate(dtpFrom.Text)
        Dim dtTo As Date = CDate(dtpTo.Text)
        Dim dtFromTime As Date = CDate(nudWorkingHoursFrom.Value.ToString & ":00")
        Dim dtToTime As Date = CDate(nudWorkingHoursTo.Value.ToString & ":00")
        Dim iFromHour As Integer = CInt(nudWorkingHoursFrom.Value)
        Dim iToHour As Integer = CInt(nudWorkingHoursTo.Value)

        Dim dtLoop As Date = dtFrom
        Dim alToday As New ArrayList        ' List for storing the appointments to be
        Dim iX As Integer                   ' printed out each loop
        ' Each day block starts two rows below the previous one, which leaves a blank row between
        ' days.
        Dim iExcelRow As Integer = 2        ' Last used row in Excel
        Dim iExcelRowHeaderStart As Integer
        Dim iColumn, iStartColumn, iEndColumn As Integer
        Dim sCell As String
        Dim sAttendee As String

        Do
            alToday.Clear()

            For i = 0 To alAppointments.Count - 1
                ' Record layout, split on "¤": 0 attendee, 1 date, 2 first time, 3 last time, 4
                ' busy status.
                Dim sAppointment() As String = Split(alAppointments.Item(i).ToString, "¤")
                Dim dtAppointmentDate As Date = sAppointment(1)
                Dim dtAppointmentStartTime As Date = sAppointment(2)
                Dim dtAppointmentEndTime As Date = sAppointment(3)

                ' An entry is shown only on the day whose date equals field 1 exactly.
                If dtAppointmentDate = dtLoop Then
                    ' Fields 2 and 3 are compared with working-hour times, and below their hour
                    ' part is taken as the first and last hour column. An entry is kept only if it
                    ' reaches into the working hours at one end and ends within them at the other.
                    If (dtAppointmentStartTime >= dtFromTime Or dtAppointmentEndTime >= dtFromTime) And (dtAppointmentStartTime <= dtToTime Or dtAppointmentEndTime <= dtToTime) Then
                        alToday.Add(alAppointments.Item(i))
                    End If

                End If
            Next

            If alToday.Count > 0 Then
                iExcelRow = iExcelRow + 2
                iExcelRowHeaderStart = iExcelRow
                xlWorksheet.Range("A" & iExcelRow).Value = FormatDateTime(dtLoop, DateFormat.LongDate)

                '*** START AUTOMATE WITH EXCEL ***
                ' Change color for date heading
                xlWorksheet.Range("A" & iExcelRow).Select()
                Dim xlSelection As Object = xlApplication.Selection
                xlSelection.Interior.ColorIndex = 15
                xlSelection.Interior.Pattern = 1
                xlSelection.HorizontalAlignment = -4108 ' xlCenter
                xlSelection = Nothing
                '*** END AUTOMATE WITH EXCEL ***

                xlWorksheet.Range("A" & iExcelRow & ":" & Chr(Asc("A") + iNumWorkingHours) & iExcelRow).Merge()

                iExcelRow = iExcelRow + 1
                xlWorksheet.Range("A" & iExcelRow).Value = rm.GetString("Name")
                iColumn = 0
                For i = CInt(nudWorkingHoursFrom.Value) To CInt(nudWorkingHoursTo.Value)
                    iColumn = iColumn + 1
                    xlWorksheet.Range(Chr(Asc("A") + iColumn) & iExcelRow).Value = FormatDateTime(CDate(CStr(i) & ":00"), DateFormat.ShortTime)
                Next

                '*** START AUTOMATE WITH EXCEL ***
                ' Change color for hours heading
                xlWorksheet.Range("A" & iExcelRow & ":" & Chr(Asc("A") + iNumWorkingHours) & iExcelRow).Select()
                Dim xlSelectionHeader As Object = xlApplication.Selection
                xlSelectionHeader.Interior.ColorIndex = 15
                xlSelectionHeader.Interior.Pattern = 1
                xlSelectionHeader.HorizontalAlignment = -4108 ' xlCenter
                xlSelectionHeader = Nothing
                '*** END AUTOMATE WITH EXCEL ***

                iExcelRow = iExcelRow + 1
                ' alToday holds at least one entry here because of the Count check above, so item
                ' 0 always exists. A new name row starts only when the attendee changes.
                sAttendee = Split(alToday.Item(0).ToString, "¤")(0)
                xlWorksheet.Range("A" & iExcelRow).Value = sAttendee
                For iX = 0 To alToday.Count - 1
                    Dim sAppointment() As String = Split(alToday.Item(iX).ToString, "¤")

                    If sAppointment(0) <> sAttendee Then
                        sAttendee = sAppointment(0)
                        iExcelRow = iExcelRow + 1
                        xlWorksheet.Range("A" & iExcelRow).Value = sAttendee
                    End If

                    Dim dtAppointmentDate As Date = sAppointment(1)
                    iColumn = CInt(DateDiff(DateInterval.Day, dtLoop, dtAppointmentDate)) + 1
                    Dim dtAppointmentStartTime As Date = sAppointment(2)
                    Dim dtAppointmentEndTime As Date = sAppointment(3)
                    Dim sBusyStatus As String = sAppointment(4)
                    ' An empty busy status is shown as "?" so the coloured cell is never blank.
                    If sBusyStatus = "" Then sBusyStatus = "?"

                    ' Check if appointment starts before workingtimes
                    If dtAppointmentStartTime < dtFromTime Then
                        ' The entry starts before working hours, so it is clipped to the first
                        ' hour column and marked "<".
                        iStartColumn = iFromHour
                        sBusyStatus = "< " & sBusyStatus
                    Else
                        iStartColumn = CInt(Split(sAppointment(2), ":")(0))
                    End If

                    ' Check if appointment ends after workingtimes
                    If dtAppointmentEndTime > dtToTime Then
                        ' The entry runs past working hours, so it is clipped to the last hour
                        ' column and marked ">".
                        iEndColumn = iToHour
                        sBusyStatus &= " >"
                    Else
                        iEndColumn = CInt(Split(sAppointment(3), ":")(0))
                    End If

                    ' This converts an hour into a column offset from A. With a start hour of 8,
                    ' an entry starting at 10 gives 10 - 8 + 1 = 3, which is column D.
                    iStartColumn = iStartColumn - iFromHour + 1 ' Start from 1
                    iEndColumn = iEndColumn - iFromHour + 1 ' Start from 1

                    '*** START AUTOMATE WITH EXCEL ***
                    sCell = Chr(Asc("A") + iStartColumn) & iExcelRow
                    xlWorksheet.Range(sCell).Value = sBusyStatus
                    sCell = Chr(Asc("A") + iStartColumn) & iExcelRow & ":" & Chr(Asc("A") + iEndColumn) & iExcelRow
                    xlWorksheet.Range(sCell).Select()
                    Dim xlSelection2 As Object = xlApplication.Selection
                    xlSelection2.Interior.ColorIndex = 37
                    xlSelection2.Interior.Pattern = 1
                    xlSelection2.HorizontalAlignment = -4108 ' xlCenter
                    xlSelection2 = Nothing
                    '*** END AUTOMATE WITH EXCEL ***
                    If iStartColumn <> iEndColumn Then
                        '*** START AUTOMATE WITH EXCEL ***
                        xlWorksheet.Range(sCell).Merge()
                        '*** END AUTOMATE WITH EXCEL ***
                    End If
                    ' This keeps the form responsive during the long run of COM calls.
                    Application.DoEvents()
                Next
                '*** START AUTOMATE WITH EXCEL ***
                xlWorksheet.Range("A" & iExcelRowHeaderStart & ":" & Chr(Asc("A") + iNumWorkingHours) & iExcelRow).Select()
                Dim xlSelection3 As Object = xlApplication.Selection
                xlSelection3.Borders(5).LineStyle = -4142 ' DIAGONAL DOWN: xlNone
                xlSelection3.Borders(6).LineStyle = -4142 ' DIAGONAL UP: xlNone
                xlSelection3.Borders(7).LineStyle = 1 ' LEFT: xlContinuous
                xlSelection3.Borders(7).Weight = 2 ' xlThin
                xlSelection3.Borders(7).ColorIndex = -4105 ' xlAutomatic
                xlSelection3.Borders(8).LineStyle = 1 ' TOP: xlContinuous
                xlSelection3.Borders(8).Weight = 2 ' xlThin
                xlSelection3.Borders(8).ColorIndex = -4105 ' xlAutomatic
                xlSelection3.Borders(9).LineStyle = 1 ' BOTTOM: xlContinuous
                xlSelection3.Borders(9).Weight = 2 ' xlThin
                xlSelection3.Borders(9).ColorIndex = -4105 ' xlAutomatic
                xlSelection3.Borders(10).LineStyle = 1 ' RIGHT: xlContinuous
                xlSelection3.Borders(10).Weight = 2 ' xlThin
                xlSelection3.Borders(10).ColorIndex = -4105 ' xlAutomatic
                xlSelection3.Borders(11).LineStyle = 1 ' INSIDE VERTICAL: xlContinuous
                xlSelection3.Borders(11).Weight = 2 ' xlThin
                xlSelection3.Borders(11).ColorIndex = -4105 ' xlAutomatic
                xlSelection3.Borders(12).LineStyle = 1 ' INSIDE HORIZONTAL: xlContinuous
                xlSelection3.Borders(12).Weight = 2 ' xlThin
                xlSelection3.Borders(12).ColorIndex = -4105 ' xlAutomatic
                xlSelection3.VerticalAlignment = -4160 ' xlTop
                xlSelection3 = Nothing
                '*** END AUTOMATE WITH EXCEL ***

            End If
            ' The end date is included. Do...Loop Until always runs the body once, even if From is
            ' after To.
            dtLoop = dtLoop.AddDays(1)
        Loop Until dtLoop > dtTo

        ' Cell letters come from Chr(Asc("A") + n), which only covers A to Z. The hour span must
        ' therefore stay at 25 columns or fewer.
        xlWorksheet.Range("A1:" & Chr(Asc("A") + iNumWorkingHours) & "1").Merge()
        xlWorksheet.Range("A2:" & Chr(Asc("A") + iNumWorkingHours) & "2").Merge()
        xlWorksheet.Columns("A:" & Chr(Asc("A") + iNumWorkingHours)).AutoFit()
        xlWorksheet.Range("A1:A2").Select()

        ' GetTempFileName creates a file, which gives a unique base name. Only that base name is
        ' reused for the .html and .xls outputs.
        sTempFileNameWithoutExtension = System.IO.Path.GetTempPath & System.IO.Path.GetFileNameWithoutExtension(System.IO.Path.GetTempFileName)

        ' Delete old HTML file
        Dim sOutFile As String = sTempFileNameWithoutExtension & ".html"
        ' If file exists, delete it
        If File.Exists(sOutFile) = True Then System.IO.File.Delete(sOutFile)

        '*** START AUTOMATE WITH EXCEL ***
        xlWorksheet.SaveAs(sOutFile, 44) ' xlHtml
        '*** END AUTOMATE WITH EXCEL ***

        ' Delete old Excel file
        sOutFile = sTempFileNameWithoutExtension & ".xls"
        ' If file exists, delete it
        If File.Exists(sOutFile) = True Then System.IO.File.Delete(sOutFile)

        ' The SaveAs file format depends on the reported Excel version.
        Select Case Val(xlApplication.Version.ToString)
            Case Is >= 12 ' Office 2007 and later
                '*** START AUTOMATE WITH EXCEL ***
                xlWorksheet.SaveAs(sOutFile, 56) ' xlExcel8
                '*** END AUTOMATE WITH EXCEL ***
            Case Else ' Earlier versions
                '*** START AUTOMATE WITH EXCEL ***
                xlWorksheet.SaveAs(sOutFile, 43) ' xlExcel9795
                '*** END AUTOMATE WITH EXCEL ***
        End Select
        ' The empty file made by GetTempFileName is no longer needed.
        File.Delete(sTempFileNameWithoutExtension & ".tmp")


        ' RCO is applied child-first. Quit is called before the application's own RCO call.
        RCO(xlWorksheet)
        RCO(xlWorkbook)
        xlApplication.Quit()
        RCO(xlApplication)

        Return True

    End Function


End Class
