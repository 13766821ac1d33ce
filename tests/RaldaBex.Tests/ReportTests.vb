''' <summary>
''' The View, Send by mail and Print buttons on the sample store's week (23 to 29 November 2026).
''' </summary>
Public Class ReportTests

    Private Function OpenedReport(ByVal frm As RaldaBex.frmMain) As List(Of String())
        ' Single fails unless exactly one file was handed to the desktop.
        frm.btnView.PerformClick()
        Dim sFile As String = OpenedFiles.Single
        Assert.EndsWith(".xls", sFile)
        ' The .xls file is read as HTML text and split into table rows.
        Return ReportRows(File.ReadAllText(sFile))
    End Function

    <Fact>
    Public Sub TheStandardReportShowsTheCheckedColumnsInTheirOrderSortedByTheCheckedKeys()
        Dim frm As RaldaBex.frmMain = StartOnSampleWeek("Sales", "Support")
        ' Columns: Calendar, Name, Subject, Custom field 1, Date, Start; sorted by Name, then Date.
        For i As Integer = 0 To frm.clbColumns.Items.Count - 1
            frm.clbColumns.SetItemChecked(i, {"Calendar", "Name", "Subject", "Custom field 1", "Date", "Start"}.Contains(frm.clbColumns.Items(i).ToString))
        Next
        ' Removing and reinserting an item drops its check, so it is checked again at index 0.
        frm.clbColumns.Items.Remove("Calendar")
        frm.clbColumns.Items.Insert(0, "Calendar")
        frm.clbColumns.SetItemChecked(0, True)
        For i As Integer = 0 To frm.clbSortKeys.Items.Count - 1
            frm.clbSortKeys.SetItemChecked(i, {"Name", "Date"}.Contains(frm.clbSortKeys.Items(i).ToString))
        Next
        ' Name is moved to the top of the sort keys the same way, and checked again.
        frm.clbSortKeys.Items.Remove("Name")
        frm.clbSortKeys.Items.Insert(0, "Name")
        frm.clbSortKeys.SetItemChecked(0, True)
        frm.tbItem1.Text = "Customer"
        frm.nudItem1.Value = 1
        frm.cbDelimiter.Text = ";"
        frm.nudTrimName.Value = 2

        Dim lRows As List(Of String()) = OpenedReport(frm)
        ' Row 0 is the title and row 3 the column headings, so the data starts at row 4.
        Assert.Equal("Standard report for calendars: Sales, Support", lRows(0)(0))
        Assert.Equal({"Calendar", "Date", "Start", "Subject", "Name", "Customer"}, lRows(3))
        Dim lData As List(Of String) = lRows.Skip(4).Select(Function(r) String.Join(",", r)).ToList
        Assert.Equal(20, lData.Count)
        ' Sorted by Name, then Date, Anna's 23 November entry comes before her 24 November one.
        Assert.Equal("Sales,11/23/2026,14:00,Sales meeting,Anna,", lData(0))
        Assert.Equal("Sales,11/24/2026,09:00,Client visit,Anna,", lData(1))
        Assert.Equal("Sales,11/23/2026,10:00,Order;Acme;1200,Dave,Acme", lData.Single(Function(r) r.Contains("Dave")))
        Assert.Contains("Support,11/26/2026,10:00,Mail check (late),Finn,", lData)
        Assert.DoesNotContain(lData, Function(r) r.Contains("11/24/2026,08:00"))
        Assert.DoesNotContain(lData, Function(r) r.Contains("Board meeting"))
        Dim saNames() As String = lData.Select(Function(r) r.Split(","c)(4)).ToArray
        ' Column 4 is Name, the first sort key, so the names must already be in ordinal order.
        Assert.Equal(saNames.OrderBy(Function(n) n, StringComparer.Ordinal), saNames)
        Assert.Equal(3, saNames.Count(Function(n) n = "Bob"))
        frm.Close()
    End Sub

    <Fact>
    Public Sub WithMoreThanThreeSortKeysTheFirstThreeSortTheReport()
        Dim frm As RaldaBex.frmMain = StartOnSampleWeek("Sales")
        For i As Integer = 0 To frm.clbSortKeys.Items.Count - 1
            ' All keys are checked, but only the first three should sort. The check compares the
            ' first three cells of each row in ordinal order.
            frm.clbSortKeys.SetItemChecked(i, True)
        Next
        Dim saRows() As String = OpenedReport(frm).Skip(4).Select(Function(r) r(0) & " " & r(1) & " " & r(2)).ToArray
        Assert.Equal(saRows.OrderBy(Function(s) s, StringComparer.Ordinal), saRows)
        frm.Close()
    End Sub

    <Fact>
    Public Sub TheOutOfOfficeReportFillsTheHourGridWithinTheWorkingHours()
        Dim frm As RaldaBex.frmMain = StartOnSampleWeek("Sales", "Support")
        frm.rbOutOfOfficeReport.Checked = True
        frm.nudTrimName.Value = 2
        Dim lRows As List(Of String()) = OpenedReport(frm)
        ' Without a setting, the working hours are the first-run defaults, 08:00 to 17:00.
        Assert.StartsWith("Period: 11/23/2026-11/29/2026 - Working hours: 08:00-17:00", lRows(1)(0))
        Dim lDays As List(Of String) = lRows.Where(Function(r) r.Length = 1 AndAlso r(0).Contains("November")).Select(Function(r) r(0)).ToList
        ' Day headings are single-cell rows, and only days with out-of-office entries get one.
        Assert.Equal({"Wednesday, 25 November 2026", "Thursday, 26 November 2026", "Friday, 27 November 2026"}, lDays)
        ' The hour grid has one column for each whole hour from 08:00 to 17:00, after Name.
        Assert.Equal({"Name", "08:00", "09:00", "10:00", "11:00", "12:00", "13:00", "14:00", "15:00", "16:00", "17:00"}, lRows(4))
        ' Anna 10:00-12:00 spans the 10, 11 and 12 o'clock columns; the all-day fair runs over both ends.
        Assert.Equal({"Anna", "", "", "?", "", "", "", "", ""}, lRows(5))
        ' An entry covering the whole working day reduces to a single cell marked at both ends.
        Assert.Equal({"Bob", "< Brussels Expo >"}, lRows(9))
        ' Carl's entry runs past 17:00, so only the last hour cell holds text, ending in ">".
        Assert.Contains(lRows, Function(r) r.SequenceEqual({"Carl", "", "", "", "", "", "", "", "Airport >"}))
        Assert.Contains(lRows, Function(r) r(0) = "Ida")
        frm.Close()
    End Sub

    Private Function StartOnNightCalendar(ByVal dtFrom As Date, ByVal dtTo As Date) As RaldaBex.frmMain
        ' NightStore's first calendar is empty, so index 1 checks "Night".
        Dim frm As RaldaBex.frmMain = StartForm(NightStore)
        PickRoot(frm, "GroupCalendar")
        frm.clbCalendars.SetItemChecked(1, True)
        frm.rbCustom.Checked = True
        frm.dtpFrom.Value = dtFrom
        frm.dtpTo.Value = dtTo
        Return frm
    End Function

    <Fact>
    Public Sub AnEntryOverMidnightGivesARowForEachDayItCoversAndNamesNeedNoSubject()
        Dim frm As RaldaBex.frmMain = StartOnNightCalendar(#11/23/2026#, #11/29/2026#)
        ' Omar's entry starts on 22 November, before the period, yet gives a row for 23 November.
        ' Nina's 22:00 to 02:00 shift gives a row for each of 23 and 24 November. Pia's subject
        ' "[Team] {Pia}" leaves the subject cell empty, and the name comes out as Pia.
        Assert.Equal({"11/23/2026,22:00,01:00,Late shift,,,Busy,N-Omar", "11/23/2026,22:00,02:00,Night shift,,,Busy,N-Nina", "11/24/2026,22:00,02:00,Night shift,,,Busy,N-Nina", "11/25/2026,09:00,10:00,,,,Busy,Pia"}, OpenedReport(frm).Skip(4).Select(Function(r) String.Join(",", r)))
        frm.Close()
    End Sub

    <Fact>
    Public Sub AnOutOfOfficeEntryOverMidnightTakesEachDaysOwnHours()
        Dim frm As RaldaBex.frmMain = StartOnNightCalendar(#11/30/2026#, #12/6/2026#)
        frm.rbOutOfOfficeReport.Checked = True
        Dim lRows As List(Of String()) = OpenedReport(frm)
        ' The Night flight runs from 22:00 on 30 November to 10:00 on 1 December. Only its 1
        ' December part lies inside the 08:00–17:00 hours, so that is the only day heading. The
        ' Night watch falls outside the hours on both of its days.
        Assert.Equal({"Tuesday, 01 December 2026"}, lRows(3))
        ' The flight began before 08:00, so the first cell opens with "<" and shows the location
        ' rather than the subject.
        Assert.Equal({"N-Olga", "< Red-eye", "", "", "", "", "", "", ""}, lRows(5))
        ' Six rows means nothing follows Olga's row at index 5.
        Assert.Equal(6, lRows.Count)
        frm.Close()
    End Sub

    <Fact>
    Public Sub WithoutExcelEitherStyleSaysExcelFailedAndOpensNothing()
        Dim frm As RaldaBex.frmMain = StartOnSampleWeek("Sales")
        Dim sExcel As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Excel.dll")
        ' Renaming Excel.dll in the test directory makes starting Excel fail. The Finally renames
        ' it back even if a click throws, so later tests still have it.
        File.Move(sExcel, sExcel & ".missing")
        Try
            frm.btnView.PerformClick()
            frm.rbOutOfOfficeReport.Checked = True
            frm.btnView.PerformClick()
        Finally
            File.Move(sExcel & ".missing", sExcel)
        End Try
        ' Both the standard and the out-of-office report must give the same message, and neither
        ' may open a file.
        Assert.Equal(Enumerable.Repeat("Failed to start Excel.", 2), Messages)
        Assert.Empty(OpenedFiles)
        frm.Close()
    End Sub

    <Fact>
    Public Sub TheHTMLFormatOpensTheHtmlReport()
        Dim frm As RaldaBex.frmMain = StartOnSampleWeek("Sales")
        frm.rbHTMLFormat.Checked = True
        frm.btnView.PerformClick()
        Assert.EndsWith(".html", OpenedFiles.Single)
        ' The HTML report must hold the cell as plain HTML text.
        Assert.Contains("<td>Dentist</td>", File.ReadAllText(OpenedFiles.Single))
        frm.Close()
    End Sub

    <Fact>
    Public Sub NoReportIsMadeWithoutACheckedCalendarOrWithoutAppointmentsInThePeriod()
        ' No calendar is checked, so every button must refuse.
        Dim frm As RaldaBex.frmMain = StartOnSampleWeek()
        frm.btnView.PerformClick()
        frm.btnSendByMail.PerformClick()
        frm.btnPrint.PerformClick()
        Assert.Equal(Enumerable.Repeat("Please select at least one calendar.", 3), Messages)
        frm.clbCalendars.SetItemChecked(0, True)
        ' This December 2025 week has no appointments in the checked calendar.
        frm.dtpFrom.Value = #12/1/2025#
        frm.dtpTo.Value = #12/7/2025#
        frm.btnView.PerformClick()
        Assert.Equal("There are no appointments to export.", Messages.Last)
        Assert.Empty(OpenedFiles)
        ' Nothing went to the printer, and no draft message was written into the store file.
        Assert.Empty(File.ReadAllText(PrinterFile))
        Assert.DoesNotContain("<message", File.ReadAllText(Environment.GetEnvironmentVariable("RDO_STORE")))
        frm.Close()
    End Sub

    <Fact>
    Public Sub SendByMailSavesADraftWithTheReportAttached()
        Dim frm As RaldaBex.frmMain = StartOnSampleWeek("Sales")
        frm.btnSendByMail.PerformClick()
        ' The draft is the only message element in the store file, so Single also proves exactly
        ' one was saved.
        Dim xDraft As XElement = XDocument.Load(Environment.GetEnvironmentVariable("RDO_STORE")).Descendants("message").Single
        Assert.Equal("Drafts", xDraft.Parent.Attribute("name").Value)
        ' With one calendar the title uses the singular "calendar".
        Assert.Equal("Standard report for calendar: Sales", xDraft.Attribute("subject").Value)
        Dim xAttachment As XElement = xDraft.Element("attachment")
        Assert.EndsWith(".xls", xAttachment.Attribute("name").Value)
        ' The attachment's text is the report itself, parsed like the viewed file.
        Assert.Contains(ReportRows(xAttachment.Value), Function(r) r.Contains("Client visit"))
        frm.Close()
    End Sub

    <Fact>
    Public Sub PrintPrintsTheReportRows()
        Dim frm As RaldaBex.frmMain = StartOnSampleWeek("Support")
        frm.btnPrint.PerformClick()
        Dim saLines() As String = File.ReadAllLines(PrinterFile)
        ' Trim allows for padding around the printed title.
        Assert.Equal("Standard report for calendar: Support", saLines(0).Trim)
        ' Printed cells are separated by tabs, in column order.
        Assert.Contains(saLines, Function(l) l.StartsWith("11/26/2026" & vbTab & "10:00" & vbTab & "10:30" & vbTab & "Mail check (late)"))
        frm.Close()
    End Sub

End Class
