Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Reports: view, send by mail, print"

    ''' <summary>
    ''' Builds the report of the checked calendars for the period, in the chosen style, and saves it
    ''' as .xls and .html. Returns False when no calendar is checked, nothing falls in the period
    ''' (each with its message) or Excel fails.
    ''' </summary>
    Private Function BuildReport() As Boolean
        If Not GetCalendars() Then Return False
        If Not GetAppointments(rbOutOfOfficeReport.Checked) Then Return False
        If rbOutOfOfficeReport.Checked Then Return ExportOutOfOfficeAppointmentsToExcel()
        Return ExportStandardAppointmentsToExcel()
    End Function

    ''' <summary>
    ''' The saved report in the chosen format.
    ''' </summary>
    Private Function ReportFileName() As String
        Return sTempFileNameWithoutExtension & IIf(rbExcelFormat.Checked, ".xls", ".html")
    End Function

    Private Sub btnView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnView.Click
        If Not BuildReport() Then Exit Sub
        ' The desktop opens the report with Excel or the browser. Mono's Process.Start does not hand
        ' a document to the desktop, so on Unix it goes to xdg-open.
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            Process.Start("xdg-open", """" & ReportFileName() & """")
        Else
            Process.Start(ReportFileName())
        End If
    End Sub

    Private Sub btnSendByMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSendByMail.Click
        If Not BuildReport() Then Exit Sub
        ' 16 is olFolderDrafts. The message is shown for the user to address and send.
        Dim rdoMail As Object = rdoSession.GetDefaultFolder(16).Items.Add
        rdoMail.Subject = rm.GetString(IIf(rbOutOfOfficeReport.Checked, "Out of Office report for calendar", "Standard report for calendar") & IIf(alCalendars.Count = 1, "", "s")) & rm.GetString(":") & " " & String.Join(", ", alCalendars.ToArray)
        rdoMail.Attachments.Add(ReportFileName())
        rdoMail.Save()
        rdoMail.Display()
        RCO(rdoMail)
    End Sub

    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        If Not BuildReport() Then Exit Sub
        xlApplication = CreateObject("Excel.Application")
        xlWorkbook = xlApplication.Workbooks.Open(sTempFileNameWithoutExtension & ".xls")
        xlWorkbook.PrintOut()
        xlWorkbook.Close(False)
        RCO(xlWorkbook)
        xlApplication.Quit()
        RCO(xlApplication)
    End Sub

#End Region

#Region "Period, order, language, format"

    Private Sub rbPeriod_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbToday.CheckedChanged, rbTomorrow.CheckedChanged, rbThisWeek.CheckedChanged, rbCustom.CheckedChanged
        ' Custom leaves the pickers as the user sets them.
        If rbToday.Checked Then
            dtpFrom.Value = Today
            dtpTo.Value = Today
        ElseIf rbTomorrow.Checked Then
            dtpFrom.Value = Today.AddDays(1)
            dtpTo.Value = Today.AddDays(1)
        ElseIf rbThisWeek.Checked Then
            ' Monday to Sunday of the current week.
            dtpFrom.Value = Today.AddDays(-((Today.DayOfWeek + 6) Mod 7))
            dtpTo.Value = dtpFrom.Value.AddDays(6)
        End If
    End Sub

    Private Sub btnUpDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnColumnUp.Click, btnColumnDown.Click, btnSortKeysUp.Click, btnSortKeysDown.Click
        Dim clb As CheckedListBox = IIf(sender Is btnColumnUp Or sender Is btnColumnDown, clbColumns, clbSortKeys)
        Dim i As Integer = clb.SelectedIndex
        Dim iNew As Integer = i + IIf(sender Is btnColumnUp Or sender Is btnSortKeysUp, -1, 1)
        ' Nothing moves without a selection or past either end.
        If i < 0 Or iNew < 0 Or iNew >= clb.Items.Count Then Exit Sub
        Dim oItem As Object = clb.Items(i)
        Dim bChecked As Boolean = clb.GetItemChecked(i)
        clb.Items.RemoveAt(i)
        clb.Items.Insert(iNew, oItem)
        clb.SetItemChecked(iNew, bChecked)
        clb.SelectedIndex = iNew
    End Sub

    Private Sub cbLanguage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbLanguage.SelectedIndexChanged
        ' The combo lists display names; htUICultures maps them back to their codes.
        Dim sTwoLetterISOLanguageName As String
        For Each sTwoLetterISOLanguageName In htUICultures.Keys
            If htUICultures(sTwoLetterISOLanguageName) = cbLanguage.Text Then sUICulture = sTwoLetterISOLanguageName
        Next
        ApplyUICulture()
    End Sub

    Private Sub rbFormat_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbExcelFormat.CheckedChanged, rbHTMLFormat.CheckedChanged
        ' The designer checks a format before the resources are loaded.
        If rm Is Nothing Then Exit Sub
        btnView.Text = rm.GetString(IIf(rbExcelFormat.Checked, "View in Excel", "View in browser"))
    End Sub

#End Region

End Class
