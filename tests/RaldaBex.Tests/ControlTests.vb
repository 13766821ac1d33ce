''' <summary>
''' Period, column and sort key order, language, format caption and the help tips.
''' </summary>
Public Class ControlTests

    <Fact>
    Public Sub ThePeriodButtonsSetThePickersAlsoAtTheNextStart()
        ' Today.DayOfWeek counts from Sunday as 0, so (DayOfWeek + 6) Mod 7 is the number of days
        ' since Monday. On a Wednesday, (3 + 6) Mod 7 = 2, so the date goes back two days. On a
        ' Sunday, (0 + 6) Mod 7 = 6, so it goes back to the Monday before.
        Dim dtMonday As Date = Today.AddDays(-((Today.DayOfWeek + 6) Mod 7))
        Dim sStore As String = NewStore()
        Dim frm As RaldaBex.frmMain = StartForm(sStore)
        frm.rbThisWeek.Checked = True
        Assert.Equal(dtMonday, frm.dtpFrom.Value.Date)
        Assert.Equal(dtMonday.AddDays(6), frm.dtpTo.Value.Date)
        frm.rbTomorrow.Checked = True
        Assert.Equal(Today.AddDays(1), frm.dtpFrom.Value.Date)
        ' Choosing Custom leaves the pickers on the dates the previous button set, here tomorrow.
        frm.rbCustom.Checked = True
        Assert.Equal(Today.AddDays(1), frm.dtpFrom.Value.Date)
        frm.rbToday.Checked = True
        Assert.Equal(Today, frm.dtpTo.Value.Date)
        ' This week is the period saved on Close, so the next start must recompute it.
        frm.rbThisWeek.Checked = True
        frm.Close()

        ' The ini now holds a stale custom range. Because the saved period is This week, the next
        ' start has to ignore these dates and land on this week's Monday again.
        Dim ini As New RaldaBex.IniReader(IniPath)
        ini.Write("Period", "From", "01/05/2026")
        ini.Write("Period", "To", "01/11/2026")
        frm = StartForm(sStore, False)
        Assert.True(frm.rbThisWeek.Checked)
        Assert.Equal(dtMonday, frm.dtpFrom.Value.Date)
        ' Unlike a period button, Custom must bring back the exact picked date after a restart.
        frm.rbCustom.Checked = True
        frm.dtpFrom.Value = #1/5/2026#
        frm.Close()
        frm = StartForm(sStore, False)
        Assert.Equal(#1/5/2026#, frm.dtpFrom.Value.Date)
        frm.Close()
    End Sub

    <Fact>
    Public Sub UpAndDownMoveTheSelectedEntryWithItsCheckButNotPastTheEnds()
        Dim frm As RaldaBex.frmMain = StartForm()
        ' At first, index 7 is the checked "Name" and index 8 the unchecked "Calendar". Moving
        ' Calendar up swaps both the texts and the check states.
        frm.clbColumns.SelectedIndex = 8
        frm.btnColumnUp.PerformClick()
        Assert.Equal("Calendar", frm.clbColumns.Items(7))
        Assert.Equal("Name", frm.clbColumns.Items(8))
        Assert.False(frm.clbColumns.GetItemChecked(7))
        Assert.True(frm.clbColumns.GetItemChecked(8))
        Assert.Equal(7, frm.clbColumns.SelectedIndex)
        ' Up on the first entry does nothing, so Date stays at the top.
        frm.clbColumns.SelectedIndex = 0
        frm.btnColumnUp.PerformClick()
        Assert.Equal("Date", frm.clbColumns.Items(0))

        frm.clbSortKeys.SelectedIndex = 0
        ' By default Date, Start and End are the checked first keys. Moving Date down one place
        ' swaps it with Start.
        frm.btnSortKeysDown.PerformClick()
        Assert.Equal("Start|Date|End", CheckedItems(frm.clbSortKeys))
        frm.clbSortKeys.SelectedIndex = frm.clbSortKeys.Items.Count - 1
        ' Down on the last entry must leave it in place.
        frm.btnSortKeysDown.PerformClick()
        Assert.Equal("Name", frm.clbSortKeys.Items(frm.clbSortKeys.Items.Count - 1))
        ' With nothing selected, Up changes neither the order nor the checks.
        frm.clbSortKeys.SelectedIndex = -1
        frm.btnSortKeysUp.PerformClick()
        Assert.Equal("Start|Date|End", CheckedItems(frm.clbSortKeys))
        frm.Close()
    End Sub

    <Theory>
    <InlineData("Français", "fr", "Période", "Afficher dans le navigateur")>
    <InlineData("Dutch", "nl", "Periode", "Bekijken in browser")>
    Public Sub ChoosingALanguageChangesTheCaptionsAtOnceAndIsSaved(ByVal sLanguage As String, ByVal sCode As String, ByVal sPeriod As String, ByVal sViewInBrowser As String)
        Dim frm As RaldaBex.frmMain = StartForm()
        ' HTML is chosen first, so the View caption has to follow both the format and the new
        ' language.
        frm.rbHTMLFormat.Checked = True
        frm.cbLanguage.SelectedItem = sLanguage
        Assert.Equal(sPeriod, frm.gbPeriod.Text)
        Assert.Equal(sViewInBrowser, frm.btnView.Text)
        ' The language code is written to the ini only as the form closes.
        frm.Close()
        Assert.Equal(sCode, New RaldaBex.IniReader(IniPath).ReadString("Culture", "Language"))
    End Sub

    <Fact>
    Public Sub TheViewButtonNamesTheChosenFormat()
        Dim frm As RaldaBex.frmMain = StartForm()
        ' On a first run the format defaults to Excel.
        Assert.Equal("View in Excel", frm.btnView.Text)
        frm.rbHTMLFormat.Checked = True
        Assert.Equal("View in browser", frm.btnView.Text)
        frm.rbExcelFormat.Checked = True
        Assert.Equal("View in Excel", frm.btnView.Text)
        frm.Close()
    End Sub

    <Fact>
    Public Sub TheHelpIconsExplainTheCustomFieldsAndTheTrim()
        Dim frm As RaldaBex.frmMain = StartForm()
        ' The form does not expose its ToolTip, so the private field "tt" is read by reflection.
        Dim tt As ToolTip = CType(GetType(RaldaBex.frmMain).GetField("tt", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm), ToolTip)
        Assert.Contains("delimiter", tt.GetToolTip(frm.pbCustomFields))
        Assert.Contains("front of the name", tt.GetToolTip(frm.pbTrimName))
        ' Changing the language must also retranslate tooltips that are already set.
        frm.cbLanguage.SelectedItem = "Français"
        Assert.Contains("séparateur", tt.GetToolTip(frm.pbCustomFields))
        frm.Close()
    End Sub

End Class
