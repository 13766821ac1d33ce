' Handles the main form's startup and shutdown for a calendar report tool. Load picks a UI
' language, applies localized captions and default lists, and logs on to a Redemption MAPI session
' that must reach the Exchange public folders. It then writes default settings on a first run,
' reopens the stored calendar root folder with its calendar selection, resolves named property
' tags, and restores the report, field, period and working-hour controls from the ini file.
' FormClosing writes the same ini sections back from the controls and then releases the MAPI
' objects. Load, ApplyUICulture and FormClosing share iniFile, rm, sUICulture, rdoSession and
' rdoRootFolder, and ApplyUICulture must run before the first-run defaults are written because
' those defaults come from its localized strings.
Imports System.Threading
Imports System.Globalization
Imports System.Runtime.InteropServices.Marshal

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds each pipe-separated name as an unchecked item in clbSortKeys. Items are appended to
    ''' whatever the list already holds; nothing is cleared here.
    ''' </summary>
    Private Sub RestoreUnselectedSortKeys(ByVal sUnselectedSortKeys As String)
        Dim i As Integer
        Dim aUnselectedSortKeys() As String

        ' A limit of -1 keeps every part. An empty string gives one empty part, so it adds one
        ' blank item.
        aUnselectedSortKeys = Split(sUnselectedSortKeys, "|", -1)
        For i = 0 To aUnselectedSortKeys.Length - 1
            clbSortKeys.Items.Add(aUnselectedSortKeys(i), False)
        Next i
    End Sub

    ''' <summary>
    ''' Each section is deleted before it is rewritten, so the ini keeps only the keys written
    ''' below. A style, format or range with no checked radio button is left out entirely.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' No session means the start failed before the settings were restored.
        If rdoSession Is Nothing Then Exit Sub

        'Save current UI culture
        iniFile.DeleteSection("Culture")
        iniFile.Write("Culture", "Language", sUICulture)

        'Save calendars details
        iniFile.DeleteSection("Calendars")
        ' Without a root folder, the three calendar keys are stored empty, which is also what Load
        ' writes when the stored folder can't be opened.
        If Not (rdoRootFolder Is Nothing) Then
            Dim sSelectedCalendars As String
            Dim i As Integer

            iniFile.Write("Calendars", "RootFolderEID", rdoRootFolder.EntryID)
            iniFile.Write("Calendars", "RootFolderSID", rdoRootFolder.StoreID)

            sSelectedCalendars = ""
            ' Checked calendar names are joined with "|". For example, "A" and "B" become "A|B",
            ' and no checked items give "". Load splits this on "|" and matches the parts against
            ' subfolder names.
            If clbCalendars.CheckedItems.Count > 0 Then
                sSelectedCalendars = clbCalendars.CheckedItems(0).ToString
                For i = 1 To clbCalendars.CheckedItems.Count - 1
                    sSelectedCalendars = sSelectedCalendars + "|" + clbCalendars.CheckedItems(i).ToString
                Next i
            End If
            iniFile.Write("Calendars", "SelectedCalendars", sSelectedCalendars)
        Else
            iniFile.Write("Calendars", "RootFolderEID", "")
            iniFile.Write("Calendars", "RootFolderSID", "")
            iniFile.Write("Calendars", "SelectedCalendars", "")
        End If

        'Save reports details
        iniFile.DeleteSection("Reports")
        If rbStandardReport.Checked Then
            iniFile.Write("Reports", "Style", "Standard")
        End If
        If rbOutOfOfficeReport.Checked Then
            iniFile.Write("Reports", "Style", "OutOfOffice")
        End If
        If rbExcelFormat.Checked Then
            iniFile.Write("Reports", "Format", "Excel")
        End If
        If rbHTMLFormat.Checked Then
            iniFile.Write("Reports", "Format", "HTML")
        End If
        ' These values come back to the Restore methods in Load. For the unselected sort keys,
        ' RestoreUnselectedSortKeys splits the value on "|".
        iniFile.Write("Reports", "SelectedColumns", BackupSelectedColumns)
        iniFile.Write("Reports", "UnselectedColumns", BackupUnSelectedColumns)
        iniFile.Write("Reports", "SelectedSortKeys", BackupSelectedSortKeys)
        iniFile.Write("Reports", "UnselectedSortKeys", BackupUnselectedSortKeys)

        'Save fields details
        iniFile.DeleteSection("Fields")
        ' Load splits this on "|" and reads parts 0 to 3 into the four text boxes. For example,
        ' "Dept|Room|Phone|Team" maps in that order.
        iniFile.Write("Fields", "CustomNames", tbItem1.Text + "|" + tbItem2.Text + "|" + tbItem3.Text + "|" + tbItem4.Text)
        ' The Decimal values are stored as whole numbers, and Load reads each part back with CInt.
        iniFile.Write("Fields", "CustomIndexes", Convert.ToInt32(nudItem1.Value) & "|" & Convert.ToInt32(nudItem2.Value) & "|" & Convert.ToInt32(nudItem3.Value) & "|" & Convert.ToInt32(nudItem4.Value))
        iniFile.Write("Fields", "Delimiter", cbDelimiter.Text)
        iniFile.Write("Fields", "TrimName", Convert.ToInt32(nudTrimName.Value))

        'Save period details
        iniFile.DeleteSection("Period")
        If rbToday.Checked Then
            iniFile.Write("Period", "Range", "Today")
        End If
        If rbTomorrow.Checked Then
            iniFile.Write("Period", "Range", "Tomorrow")
        End If
        If rbThisWeek.Checked Then
            iniFile.Write("Period", "Range", "ThisWeek")
        End If
        If rbCustom.Checked Then
            iniFile.Write("Period", "Range", "Custom")
        End If
        ' The dates are stored as the pickers' displayed text, and Load restores them by assigning
        ' that text back to dtpFrom and dtpTo.
        iniFile.Write("Period", "From", dtpFrom.Text)
        iniFile.Write("Period", "To", dtpTo.Text)

        'Save working hours details
        iniFile.DeleteSection("WorkingHours")
        iniFile.Write("WorkingHours", "From", Convert.ToInt32(nudWorkingHoursFrom.Value))
        iniFile.Write("WorkingHours", "To", Convert.ToInt32(nudWorkingHoursTo.Value))

        If Not (rdoSession Is Nothing) Then
            ' Logoff is only attempted on a session that reports it is logged on.
            If (rdoSession.LoggedOn = True) Then
                rdoSession.Logoff()
            End If
        End If

        ' RCO receives the utilities, the root folder and the session last, after Logoff.
        RCO(MAPIHelper.rdoMAPIUtils)
        RCO(rdoRootFolder)
        RCO(rdoSession)

        ' Forcing a collection and waiting for finalizers lets unreferenced COM wrappers be
        ' finalized before the form goes away.
        GC.Collect()
        GC.WaitForPendingFinalizers()

    End Sub

    ''' <summary>
    ''' Applies sUICulture to the thread, rebuilds the default column and sort-key strings from
    ''' localized resources, and relabels every control. In Load it runs before logon, so error
    ''' messages are already localized.
    ''' </summary>
    Private Sub ApplyUICulture()

        ' sUICulture can come from the ini, and a name that CultureInfo doesn't recognize throws
        ' here.
        Thread.CurrentThread.CurrentUICulture = New CultureInfo(sUICulture)
        rm = New System.Resources.ResourceManager("RaldaBex.Strings", System.Reflection.Assembly.GetExecutingAssembly())

        ' The eight default selected columns are split across the sort-key defaults: Date, Start
        ' and End are selected, and the other five are unselected.
        sDefaultSelectedColumns = (rm.GetString("Date") + "|" + rm.GetString("Start") + "|" + rm.GetString("End") + "|" + rm.GetString("Subject") + "|" + rm.GetString("Location") + "|" + rm.GetString("Body") + "|" + rm.GetString("BusyStatus") + "|" + rm.GetString("Name"))
        sDefaultUnselectedColumns = (rm.GetString("Calendar") + "|" + rm.GetString("CustomField1") + "|" + rm.GetString("CustomField2") + "|" + rm.GetString("CustomField3") + "|" + rm.GetString("CustomField4"))
        sDefaultSelectedSortKeys = (rm.GetString("Date") + "|" + rm.GetString("Start") + "|" + rm.GetString("End"))
        sDefaultUnselectedSortKeys = (rm.GetString("Subject") + "|" + rm.GetString("Location") + "|" + rm.GetString("Body") + "|" + rm.GetString("BusyStatus") + "|" + rm.GetString("Name"))

        Me.Text = rm.GetString("ApplicationTitle") + " " + Application.ProductVersion

        gbCalendars.Text = rm.GetString("Calendars")
        ' The "Not selected" text is set only when no root folder is stored. Otherwise Load shows
        ' the folder's name once it has opened it.
        If iniFile.ReadString("Calendars", "RootFolderEID", "") = "" Then
            lblCalendarsRootFolder.Text = rm.GetString("Not selected")
        End If
        gbLayout.Text = rm.GetString("Layout")

        tpReports.Text = rm.GetString("Reports")
        gbStyle.Text = rm.GetString("Style")
        rbStandardReport.Text = rm.GetString("Standard")
        rbOutOfOfficeReport.Text = rm.GetString("Out of Office")

        gbColumns.Text = rm.GetString("Columns")
        ' The lists are filled from the localized defaults here, and Load later passes the stored
        ' ini values to the same methods.
        RestoreSelectedColumns(sDefaultSelectedColumns)
        RestoreUnselectedColumns(sDefaultUnselectedColumns)

        gbSortKeys.Text = rm.GetString("Sort keys")
        RestoreSelectedSortKeys(sDefaultSelectedSortKeys)
        RestoreUnselectedSortKeys(sDefaultUnselectedSortKeys)

        gbFormat.Text = rm.GetString("Format")
        rbExcelFormat.Text = rm.GetString("Excel")
        rbHTMLFormat.Text = rm.GetString("HTML")

        tpFields.Text = rm.GetString("Fields")
        tbItem1.Text = rm.GetString("Custom field 1")
        tbItem2.Text = rm.GetString("Custom field 2")
        tbItem3.Text = rm.GetString("Custom field 3")
        tbItem4.Text = rm.GetString("Custom field 4")
        lDelimiter.Text = rm.GetString("Delimiter:")
        gbCustomFields.Text = rm.GetString("Custom fields")
        lblCustomField.Text = rm.GetString("is mapped to") + rm.GetString(":")
        gbTrimName.Text = rm.GetString("Trim name")
        lblCharacters.Text = rm.GetString("characters")
        tt.SetToolTip(pbCustomFields, rm.GetString("Custom fields tip"))
        tt.SetToolTip(pbTrimName, rm.GetString("Trim name tip"))

        gbPeriod.Text = rm.GetString("Period")
        rbToday.Text = rm.GetString("Today")
        rbTomorrow.Text = rm.GetString("Tomorrow")
        rbThisWeek.Text = rm.GetString("This week")
        rbCustom.Text = rm.GetString("Custom")

        gbWorkingHours.Text = rm.GetString("Working hours")

        gbLanguage.Text = rm.GetString("Language")

        ' The caption follows rbExcelFormat.Checked at the moment of the call. In Load that is
        ' before the stored format is restored.
        btnView.Text = rm.GetString(IIf(rbExcelFormat.Checked, "View in Excel", "View in browser"))
        btnSendByMail.Text = rm.GetString("Send by mail")
        btnPrint.Text = rm.GetString("Print")

    End Sub

    ''' <summary>
    ''' Resolves the appointment named property tags into the PR_ fields, using the first item found
    ''' in any subfolder of the root folder as the object to query. It does nothing when no root
    ''' folder is open.
    ''' </summary>
    Private Sub GetIDsfromNames()

        If Not (rdoRootFolder Is Nothing) Then
            Dim rdoAppointment As Redemption.SafeAppointmentItem

            rdoAppointment = New Redemption.SafeAppointmentItemClass
            ' This needs at least one subfolder holding at least one item; the first such item
            ' is used. GetIDsfromNames is called inside the Try in frmMain_Load, so anything
            ' thrown here lands in that Catch, which clears the stored root folder and selection.
            Dim rdoCalendar As Redemption.RDOFolder
            ' Subfolders are checked in order, and the first one with items supplies item 1.
            For Each rdoCalendar In rdoRootFolder.Folders
                If rdoCalendar.Items.Count > 0 Then
                    rdoAppointment.Item = rdoCalendar.Items.Item(1)
                    Exit For
                End If
            Next

            ' The low word of a MAPI property tag carries its type, so ORing a PT_ value into the
            ' resolved ID gives the tag used to read the field.
            PR_ALL_DAY_EVENT = rdoAppointment.GetIDsFromNames("{00062002-0000-0000-C000-000000000046}", 33301) Or PT_BOOLEAN
            ' Every lookup uses the same property set GUID and differs only in the numeric ID and
            ' the PT_ type added.
            PR_APPOINTMENT_RECUR = rdoAppointment.GetIDsFromNames("{00062002-0000-0000-C000-000000000046}", 33302) Or PT_BINARY
            PR_COLOR = rdoAppointment.GetIDsFromNames("{00062002-0000-0000-C000-000000000046}", 33300) Or PT_LONG
            PR_BUSY_STATUS = rdoAppointment.GetIDsFromNames("{00062002-0000-0000-C000-000000000046}", 33285) Or PT_LONG
            PR_DURATION = rdoAppointment.GetIDsFromNames("{00062002-0000-0000-C000-000000000046}", 33299) Or PT_LONG
            PR_LOCATION = rdoAppointment.GetIDsFromNames("{00062002-0000-0000-C000-000000000046}", 33288) Or PT_STRING8
            PR_RECURRENCE_SET = rdoAppointment.GetIDsFromNames("{00062002-0000-0000-C000-000000000046}", 33315) Or PT_BOOLEAN

            ' The wrapper is passed to RCO once all seven tags are resolved.
            RCO(rdoAppointment)
        End If

    End Sub

    ''' <summary>
    ''' Startup order matters here: the culture is chosen, captions are applied, logon and
    ''' public-folder checks run, a first run is seeded, the root folder is reopened, and only then
    ''' are the controls restored from the ini.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim sArr() As String

        alCalendars = New ArrayList
        alAppointments = New ArrayList
        tt = New ToolTip

        ' The settings file sits beside the executable.
        iniFile = New IniReader(Application.StartupPath & "\RaldaBex.ini")

        ' The keys are two-letter language codes and the values are the names shown in cbLanguage.
        htUICultures = New Hashtable
        htUICultures.Clear()
        htUICultures("en") = "English"
        htUICultures("fr") = "Français"
        htUICultures("nl") = "Dutch"

        ' The default is the thread's UI language, or "en" when that language has no entry. For
        ' example, "de" falls back to "en".
        sUICulture = Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName
        If Not htUICultures.ContainsKey(sUICulture) Then
            sUICulture = "en"
        End If

        ' A language stored in the ini overrides the detected one. An empty value also marks a
        ' first run, which is tested further down.
        Dim vUICulture As Object = iniFile.ReadString("Culture", "Language", "")
        If vUICulture <> "" And vUICulture <> sUICulture Then
            sUICulture = vUICulture
        End If

        Dim sLanguageName As String
        ' Hashtable enumeration order is unspecified, so the combo box order need not match the
        ' insertion order above.
        For Each sLanguageName In htUICultures.Values
            cbLanguage.Items.Add(sLanguageName)
        Next

        ' A stored code that is not a key in htUICultures yields Nothing here.
        cbLanguage.Text = htUICultures(sUICulture)

        ApplyUICulture()

        Dim msgSession As String = ""
        rdoSession = New Redemption.RDOSession
        ' Logon exceptions are caught so that their text can be added to the dialog. Success is
        ' judged afterwards by LoggedOn.
        Try
            rdoSession.Logon()
        Catch ex As Exception
            msgSession = ex.Message
        End Try

        Dim msg As String = ""
        If rdoSession.LoggedOn = False Then
            msg = rm.GetString("Session logon failed.")
            If msgSession <> "" Then
                msg = msg & vbCrLf & vbCrLf & msgSession & vbCrLf
            End If
        Else
            Dim rdoStore As Redemption.RDOStore
            ' A session without an Exchange public folders store is treated as a configuration
            ' error.
            rdoStore = rdoSession.Stores.FindExchangePublicFoldersStore()

            If rdoStore Is Nothing Then
                msg = rm.GetString("Exchange public folders not found.")
            Else
                Try
                    Dim rdoMAPIUtils As New Redemption.MAPIUtils
                    ' Reads the store field with this tag, converts it with HrArrayToString and
                    ' opens that folder. Any exception is reported as the server being
                    ' unreachable.
                    rdoPublicRootFolder = rdoSession.GetFolderFromID(rdoMAPIUtils.HrArrayToString(rdoStore.Fields(&H66310102)), , )
                Catch ex As Exception
                    msg = rm.GetString("Exchange server is unreachable.")
                End Try
            End If
        End If
        If msg <> "" Then
            ' Application.Exit returns to this method, so Load ends here; the released session is
            ' cleared so that FormClosing neither uses it nor saves the settings never restored.
            MsgBox(msg & vbCrLf & rm.GetString("Please check your configuration before retrying."), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, Application.ProductName & " " & Application.ProductVersion)
            RCO(rdoSession)
            rdoSession = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()
            Application.Exit()
            Exit Sub
        End If

        ' On a first run, every section is seeded with defaults in the detected language, so the
        ' restore code below always finds the keys it reads. The working hours default to 8 to 17,
        ' and both dates default to today.
        If vUICulture = "" Then
            iniFile.Write("Culture", "Language", sUICulture)
            iniFile.Write("Calendars", "RootFolderEID", "")
            iniFile.Write("Calendars", "RootFolderSID", "")
            iniFile.Write("Calendars", "SelectedCalendars", "")
            iniFile.Write("Reports", "Style", "Standard")
            iniFile.Write("Reports", "Format", "Excel")
            iniFile.Write("Reports", "SelectedColumns", sDefaultSelectedColumns)
            iniFile.Write("Reports", "UnselectedColumns", sDefaultUnselectedColumns)
            iniFile.Write("Reports", "SelectedSortKeys", sDefaultSelectedSortKeys)
            iniFile.Write("Reports", "UnselectedSortKeys", sDefaultUnselectedSortKeys)
            iniFile.Write("Fields", "CustomNames", rm.GetString("Custom field 1") + "|" + rm.GetString("Custom field 2") + "|" + rm.GetString("Custom field 3") + "|" + rm.GetString("Custom field 4"))
            iniFile.Write("Fields", "CustomIndexes", "0|0|0|0")
            iniFile.Write("Fields", "Delimiter", " ")
            iniFile.Write("Fields", "TrimName", 0)
            iniFile.Write("Period", "Range", "Today")
            iniFile.Write("Period", "From", FormatDateTime(Today, DateFormat.ShortDate))
            iniFile.Write("Period", "To", FormatDateTime(Today, DateFormat.ShortDate))
            iniFile.Write("WorkingHours", "From", 8)
            iniFile.Write("WorkingHours", "To", 17)
        End If

        Try
            ' With empty IDs on a first run, or with IDs of a folder that no longer exists, any
            ' exception falls to the Catch, which resets the calendar keys.
            rdoRootFolder = rdoSession.GetFolderFromID(iniFile.ReadString("Calendars", "RootFolderEID", ""), iniFile.ReadString("Calendars", "RootFolderSID", ""), )
            lblCalendarsRootFolder.Text = rdoRootFolder.Name
            Dim rdoCalendar As Redemption.RDOFolder = Nothing
            sArr = Split(iniFile.ReadString("Calendars", "SelectedCalendars"), "|")
            For Each rdoCalendar In rdoRootFolder.Folders
                ' Exit For leaves i at the matching index. When no name matches, the loop ends
                ' with i equal to sArr.Length. For example, with {"A","B"} and folder "C", i ends
                ' at 2, so "C" is added unchecked.
                For i = 0 To sArr.Length - 1
                    If sArr(i) = rdoCalendar.Name Then
                        clbCalendars.Items.Add(rdoCalendar.Name, True)
                        Exit For
                    End If
                Next i
                If i = sArr.Length Then
                    clbCalendars.Items.Add(rdoCalendar.Name, False)
                End If
            Next

            ' Called inside the Try, so a failure to resolve the tags also clears the stored root
            ' folder and selection.
            GetIDsfromNames()

            ' Only the last folder assigned by the loop is passed to RCO here.
            RCO(rdoCalendar)
        Catch ex As Exception
            lblCalendarsRootFolder.Text = rm.GetString("Not selected")
            iniFile.Write("Calendars", "RootFolderEID", "")
            iniFile.Write("Calendars", "RootFolderSID", "")
            iniFile.Write("Calendars", "SelectedCalendars", "")
        End Try

        ' FormClosing passes this object to RCO.
        MAPIHelper.rdoMAPIUtils = New Redemption.MAPIUtils

        ' Builds a comma-separated column list of fixed appointment fields followed by 250 named
        ' properties, bla_atName1 through bla_atName250.
        sAppointmentColumns = "AllDayEvent,http://schemas.microsoft.com/mapi/id/{00062002-0000-0000-C000-000000000046}/0x82160102,http://schemas.microsoft.com/mapi/id/{00062002-0000-0000-C000-000000000046}/0x82330102,Body,BusyStatus,End,Location,Start,Subject,EntryID"
        For i = 1 To 250
            sAppointmentColumns = sAppointmentColumns & "," & "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/bla_atName" & i
        Next

        ' There is no Case Else, so an unrecognized stored style or format leaves the radio
        ' buttons as they are.
        Select Case iniFile.ReadString("Reports", "Style")
            Case "Standard"
                rbStandardReport.Checked = True
            Case "OutOfOffice"
                rbOutOfOfficeReport.Checked = True
        End Select
        Select Case iniFile.ReadString("Reports", "Format")
            Case "Excel"
                rbExcelFormat.Checked = True
            Case "HTML"
                rbHTMLFormat.Checked = True
        End Select
        RestoreSelectedColumns(iniFile.ReadString("Reports", "SelectedColumns"))
        RestoreUnselectedColumns(iniFile.ReadString("Reports", "UnselectedColumns"))
        RestoreSelectedSortKeys(iniFile.ReadString("Reports", "SelectedSortKeys"))
        RestoreUnselectedSortKeys(iniFile.ReadString("Reports", "UnselectedSortKeys"))

        ' The stored value needs at least four pipe-separated parts, as FormClosing and the
        ' first-run seed write it. Any extra parts are ignored.
        sArr = Split(iniFile.ReadString("Fields", "CustomNames"), "|")
        tbItem1.Text = sArr(0)
        tbItem2.Text = sArr(1)
        tbItem3.Text = sArr(2)
        tbItem4.Text = sArr(3)
        sArr = Split(iniFile.ReadString("Fields", "CustomIndexes"), "|")
        ' NumericUpDown.Value rejects numbers outside its Minimum and Maximum, and the same holds
        ' for TrimName and the working hours below.
        nudItem1.Value = CInt(sArr(0))
        nudItem2.Value = CInt(sArr(1))
        nudItem3.Value = CInt(sArr(2))
        nudItem4.Value = CInt(sArr(3))
        cbDelimiter.Text = iniFile.ReadString("Fields", "Delimiter")
        nudTrimName.Value = iniFile.ReadInteger("Fields", "TrimName")

        Select Case iniFile.ReadString("Period", "Range")
            Case "Today"
                rbToday.Checked = True
            Case "Tomorrow"
                rbTomorrow.Checked = True
            Case "ThisWeek"
                rbThisWeek.Checked = True
            Case "Custom"
                rbCustom.Checked = True
        End Select
        ' The stored text is handed to the pickers to parse, mirroring how FormClosing saved it.
        dtpFrom.Text = iniFile.ReadString("Period", "From")
        dtpTo.Text = iniFile.ReadString("Period", "To")
        ' Today, Tomorrow and This week show their range for the day the program starts on.
        rbPeriod_CheckedChanged(Nothing, Nothing)

        ' The working hours are read back as the integers that FormClosing wrote.
        nudWorkingHoursFrom.Value = iniFile.ReadInteger("WorkingHours", "From")
        nudWorkingHoursTo.Value = iniFile.ReadInteger("WorkingHours", "To")

    End Sub

    ''' <summary>
    ''' Fills alCalendars with the checked calendar names in list order and returns True. When none
    ''' are checked, it shows a message and returns False with alCalendars left empty.
    ''' </summary>
    Private Function GetCalendars() As Boolean
        Dim t As Integer

        ' Clearing first means a repeated call never keeps names from an earlier selection.
        alCalendars.Clear()

        If clbCalendars.CheckedItems.Count > 0 Then
            For t = 0 To clbCalendars.CheckedItems.Count - 1
                alCalendars.Add(clbCalendars.CheckedItems(t))
            Next
            GetCalendars = True
        Else
            MsgBox(rm.GetString("Please select at least one calendar."), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Application.ProductName + " " + Application.ProductVersion)
            GetCalendars = False
        End If

    End Function

    ''' <summary>
    ''' Looks up the named property called prop in the same property set as the bla_atName columns
    ''' and reads its value from the appointment. The result is "ERROR" when the lookup or read
    ''' throws, or when the value is empty.
    ''' </summary>
    Private Function NamedPropertyUser(ByRef rdoAppointment As Redemption.RDOAppointmentItem, Optional ByVal prop As String = "bla_user") As String
        Dim ra As String = ""

        Try
            ra = rdoAppointment.Fields(rdoAppointment.GetIDsFromNames("{00020329-0000-0000-C000-000000000046}", prop))
        Catch ex As Exception
            ra = "ERROR"
        End Try
        If Len(ra) = 0 Then ra = "ERROR"
        NamedPropertyUser = ra

    End Function

End Class
