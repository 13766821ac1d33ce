''' <summary>
''' Start, logon, choosing the calendar root and the settings kept in the ini file.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub FirstRunSeedsDefaultsAndNextStartReopensTheRootWithItsCheckedCalendars()
        ' NewStore's path is kept, so the restart below opens the same store.
        Dim sStore As String = NewStore()
        Dim frm As RaldaBex.frmMain = StartForm(sStore)
        Assert.True(frm.Visible)
        Assert.Equal("Not selected", frm.lblCalendarsRootFolder.Text)
        Dim ini As New RaldaBex.IniReader(IniPath)
        Assert.Equal("Today", ini.ReadString("Period", "Range"))
        ' The first run writes its defaults to the ini before anything is chosen.
        Assert.Equal(17, ini.ReadInteger("WorkingHours", "To"))
        PickRoot(frm, "GroupCalendar")
        ' Index 1 is "Support"; the subfolders are listed as Sales, then Support.
        frm.clbCalendars.SetItemChecked(1, True)
        frm.Close()

        ' bFirstRun False keeps the ini, so the saved root and checks must come back.
        frm = StartForm(sStore, False)
        Assert.Equal("GroupCalendar", frm.lblCalendarsRootFolder.Text)
        Assert.Equal({"Sales", "Support"}, frm.clbCalendars.Items.Cast(Of String))
        Assert.Equal("Support", CheckedItems(frm.clbCalendars))
        ' A normal restart must not show any message box.
        Assert.Empty(Messages)
        frm.Close()
    End Sub

    <Theory>
    <InlineData(Nothing, "Session logon failed.")>
    <InlineData("<store><mailbox /></store>", "Exchange public folders not found.")>
    Public Sub ALogonOrStoreFailureShowsItsMessageAndEndsTheProgramKeepingTheSettings(ByVal sStoreXml As String, ByVal sMessage As String)
        Dim frm As RaldaBex.frmMain = StartForm()
        PickRoot(frm, "GroupCalendar")
        frm.clbCalendars.SetItemChecked(0, True)
        frm.nudWorkingHoursTo.Value = 18
        frm.Close()
        ' The settings are captured right after a normal close, to prove the failing start does
        ' not touch them.
        Dim sSettings As String = File.ReadAllText(IniPath)

        frm = StartForm(If(sStoreXml Is Nothing, "/nonexistent/store.xml", NewStore(sStoreXml)), False)
        ' DoEvents lets the answer timer close the message box and lets the form end.
        Application.DoEvents()
        Assert.StartsWith(sMessage, Messages.Single)
        ' The form may either be disposed or only hidden when the program ends.
        Assert.True(frm.IsDisposed OrElse Not frm.Visible)
        Assert.Equal(sSettings, File.ReadAllText(IniPath))
    End Sub

    <Fact>
    Public Sub ARootWhoseFirstCalendarIsEmptyIsChosenAndReopened()
        Dim sStore As String = NightStore()
        Dim frm As RaldaBex.frmMain = StartForm(sStore)
        ' An empty first calendar must not stop the root from being accepted.
        PickRoot(frm, "GroupCalendar")
        Assert.Equal({"Empty", "Night"}, frm.clbCalendars.Items.Cast(Of String))
        frm.clbCalendars.SetItemChecked(1, True)
        frm.Close()

        frm = StartForm(sStore, False)
        Assert.Equal("GroupCalendar", frm.lblCalendarsRootFolder.Text)
        Assert.Equal("Night", CheckedItems(frm.clbCalendars))
        frm.Close()
    End Sub

    <Fact>
    Public Sub ChoosingTheRootAcceptsOnlyACalendarFolderWithSubfolders()
        Dim frm As RaldaBex.frmMain = StartForm()
        PickRoot(frm, "GroupCalendar")
        frm.clbCalendars.SetItemChecked(0, True)

        ' Each rejected pick must keep the earlier root and its checked calendar.
        PickRoot(frm, "Documents")
        Assert.StartsWith("This is not a calendar folder.", Messages.Last)
        ' "Company events" is a calendar folder with no subfolders, so it is refused with a
        ' different message.
        PickRoot(frm, "Company events")
        Assert.StartsWith("This folder does not contain any subfolder.", Messages.Last)
        ' Cancelling the picker shows no message, so the count stays at 2.
        PickRoot(frm, Nothing)
        Assert.Equal(2, Messages.Count)
        Assert.Equal("GroupCalendar", frm.lblCalendarsRootFolder.Text)
        Assert.Equal("Sales", CheckedItems(frm.clbCalendars))

        ' Even a calendar folder inside the current root is refused when it has no subfolders, and
        ' the list stays unchanged.
        PickRoot(frm, "GroupCalendar\Sales")
        Assert.StartsWith("This folder does not contain any subfolder.", Messages.Last)
        Assert.Equal({"Sales", "Support"}, frm.clbCalendars.Items.Cast(Of String))
        frm.Close()
    End Sub

    <Fact>
    Public Sub SettingsWrittenOnCloseComeBackAtTheNextStart()
        Dim sStore As String = NewStore()
        Dim frm As RaldaBex.frmMain = StartForm(sStore)
        PickRoot(frm, "GroupCalendar")
        frm.clbCalendars.SetItemChecked(0, True)
        frm.rbOutOfOfficeReport.Checked = True
        frm.rbHTMLFormat.Checked = True
        ' Column 0 is unchecked and column 8 checked, away from the defaults.
        frm.clbColumns.SetItemChecked(0, False)
        frm.clbColumns.SetItemChecked(8, True)
        ' Checking sort key 3 adds Subject after the default Date, Start and End.
        frm.clbSortKeys.SetItemChecked(3, True)
        frm.tbItem1.Text = "Customer"
        frm.nudItem1.Value = 2
        frm.cbDelimiter.Text = ";"
        frm.nudTrimName.Value = 2
        frm.rbCustom.Checked = True
        frm.dtpFrom.Value = #11/23/2026#
        frm.dtpTo.Value = #11/29/2026#
        frm.nudWorkingHoursFrom.Value = 9
        frm.nudWorkingHoursTo.Value = 18
        ' The checked columns are captured before Close, because they are compared after the
        ' restart.
        Dim sColumns As String = CheckedItems(frm.clbColumns)
        frm.Close()

        frm = StartForm(sStore, False)
        Assert.Equal("Sales", CheckedItems(frm.clbCalendars))
        Assert.True(frm.rbOutOfOfficeReport.Checked)
        Assert.True(frm.rbHTMLFormat.Checked)
        Assert.Equal(sColumns, CheckedItems(frm.clbColumns))
        Assert.Equal("Date|Start|End|Subject", CheckedItems(frm.clbSortKeys))
        Assert.Equal("Customer", frm.tbItem1.Text)
        Assert.Equal(2D, frm.nudItem1.Value)
        Assert.Equal(";", frm.cbDelimiter.Text)
        Assert.Equal(2D, frm.nudTrimName.Value)
        Assert.True(frm.rbCustom.Checked)
        Assert.Equal(#11/23/2026#, frm.dtpFrom.Value.Date)
        Assert.Equal(#11/29/2026#, frm.dtpTo.Value.Date)
        Assert.Equal(9D, frm.nudWorkingHoursFrom.Value)
        Assert.Equal(18D, frm.nudWorkingHoursTo.Value)
        frm.Close()
    End Sub

    <Fact>
    Public Sub TheIniFileGivesDefaultsForWhatIsMissingAndKeepsTheOtherKeysOnWrite()
        ' The file does not exist yet, so every read must fall back to the given default.
        Dim sPath As String = Path.Combine(Path.GetTempPath, Path.GetRandomFileName)
        Dim ini As New RaldaBex.IniReader(sPath)
        Assert.Equal("x", ini.ReadString("A", "Key", "x"))
        Assert.Equal(7, ini.ReadInteger("A", "Key", 7))
        ini.Write("A", "One", "1")
        ini.Write("B", "Two", 2)
        ' A value containing "=" must be read back whole.
        ini.Write("A", "Three", "a=b")
        ' Writing an existing key replaces its value instead of adding a second one.
        ini.Write("A", "One", "uno")
        Assert.Equal("uno", ini.ReadString("A", "One"))
        Assert.Equal("a=b", ini.ReadString("A", "Three"))
        Assert.Equal(2, ini.ReadInteger("B", "Two"))
        ' A value that is not a number reads as 0 through ReadInteger.
        Assert.Equal(0, ini.ReadInteger("A", "One"))
        ' Deleting section A removes its keys but keeps section B. A missing key with no default
        ' reads as "".
        ini.DeleteSection("A")
        Assert.Equal("", ini.ReadString("A", "Three"))
        Assert.Equal(2, ini.ReadInteger("B", "Two"))
    End Sub

End Class
