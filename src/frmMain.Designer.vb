Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Designer"

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.gbCalendars = New System.Windows.Forms.GroupBox
        Me.clbCalendars = New System.Windows.Forms.CheckedListBox
        Me.lblCalendarsRootFolder = New System.Windows.Forms.LinkLabel
        Me.gbPeriod = New System.Windows.Forms.GroupBox
        Me.lblPeriodTo = New System.Windows.Forms.Label
        Me.rbCustom = New System.Windows.Forms.RadioButton
        Me.rbThisWeek = New System.Windows.Forms.RadioButton
        Me.rbTomorrow = New System.Windows.Forms.RadioButton
        Me.rbToday = New System.Windows.Forms.RadioButton
        Me.dtpTo = New System.Windows.Forms.DateTimePicker
        Me.dtpFrom = New System.Windows.Forms.DateTimePicker
        Me.gbLayout = New System.Windows.Forms.GroupBox
        Me.tc = New System.Windows.Forms.TabControl
        Me.tpReports = New System.Windows.Forms.TabPage
        Me.gbFormat = New System.Windows.Forms.GroupBox
        Me.rbHTMLFormat = New System.Windows.Forms.RadioButton
        Me.rbExcelFormat = New System.Windows.Forms.RadioButton
        Me.gbColumns = New System.Windows.Forms.GroupBox
        Me.btnColumnDown = New System.Windows.Forms.Button
        Me.btnColumnUp = New System.Windows.Forms.Button
        Me.clbColumns = New System.Windows.Forms.CheckedListBox
        Me.gbStyle = New System.Windows.Forms.GroupBox
        Me.rbStandardReport = New System.Windows.Forms.RadioButton
        Me.rbOutOfOfficeReport = New System.Windows.Forms.RadioButton
        Me.gbSortKeys = New System.Windows.Forms.GroupBox
        Me.btnSortKeysDown = New System.Windows.Forms.Button
        Me.btnSortKeysUp = New System.Windows.Forms.Button
        Me.clbSortKeys = New System.Windows.Forms.CheckedListBox
        Me.tpFields = New System.Windows.Forms.TabPage
        Me.gbCustomFields = New System.Windows.Forms.GroupBox
        Me.lDelimiter = New System.Windows.Forms.Label
        Me.cbDelimiter = New System.Windows.Forms.ComboBox
        Me.lblCustomField = New System.Windows.Forms.Label
        Me.pbCustomFields = New System.Windows.Forms.PictureBox
        Me.tbItem4 = New System.Windows.Forms.TextBox
        Me.tbItem3 = New System.Windows.Forms.TextBox
        Me.tbItem2 = New System.Windows.Forms.TextBox
        Me.tbItem1 = New System.Windows.Forms.TextBox
        Me.nudItem1 = New System.Windows.Forms.NumericUpDown
        Me.nudItem3 = New System.Windows.Forms.NumericUpDown
        Me.nudItem4 = New System.Windows.Forms.NumericUpDown
        Me.nudItem2 = New System.Windows.Forms.NumericUpDown
        Me.gbTrimName = New System.Windows.Forms.GroupBox
        Me.pbTrimName = New System.Windows.Forms.PictureBox
        Me.lblCharacters = New System.Windows.Forms.Label
        Me.nudTrimName = New System.Windows.Forms.NumericUpDown
        Me.btnSendByMail = New System.Windows.Forms.Button
        Me.btnView = New System.Windows.Forms.Button
        Me.btnPrint = New System.Windows.Forms.Button
        Me.lblWorkingHoursTo = New System.Windows.Forms.Label
        Me.nudWorkingHoursTo = New System.Windows.Forms.NumericUpDown
        Me.nudWorkingHoursFrom = New System.Windows.Forms.NumericUpDown
        Me.gbWorkingHours = New System.Windows.Forms.GroupBox
        Me.gbLanguage = New System.Windows.Forms.GroupBox
        Me.cbLanguage = New System.Windows.Forms.ComboBox
        Me.gbCalendars.SuspendLayout()
        Me.gbPeriod.SuspendLayout()
        Me.gbLayout.SuspendLayout()
        Me.tc.SuspendLayout()
        Me.tpReports.SuspendLayout()
        Me.gbFormat.SuspendLayout()
        Me.gbColumns.SuspendLayout()
        Me.gbStyle.SuspendLayout()
        Me.gbSortKeys.SuspendLayout()
        Me.tpFields.SuspendLayout()
        Me.gbCustomFields.SuspendLayout()
        CType(Me.pbCustomFields, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbTrimName.SuspendLayout()
        CType(Me.pbTrimName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudTrimName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudWorkingHoursTo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudWorkingHoursFrom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbWorkingHours.SuspendLayout()
        Me.gbLanguage.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbCalendars
        '
        Me.gbCalendars.Controls.Add(Me.clbCalendars)
        Me.gbCalendars.Controls.Add(Me.lblCalendarsRootFolder)
        Me.gbCalendars.Location = New System.Drawing.Point(5, 5)
        Me.gbCalendars.Name = "gbCalendars"
        Me.gbCalendars.Size = New System.Drawing.Size(121, 217)
        Me.gbCalendars.TabIndex = 0
        Me.gbCalendars.TabStop = False
        Me.gbCalendars.Text = "Calendars"
        '
        'clbCalendars
        '
        Me.clbCalendars.CheckOnClick = True
        Me.clbCalendars.FormattingEnabled = True
        Me.clbCalendars.Location = New System.Drawing.Point(11, 42)
        Me.clbCalendars.Name = "clbCalendars"
        Me.clbCalendars.Size = New System.Drawing.Size(102, 169)
        Me.clbCalendars.TabIndex = 3
        '
        'lblCalendarsRootFolder
        '
        Me.lblCalendarsRootFolder.AutoSize = True
        Me.lblCalendarsRootFolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCalendarsRootFolder.Location = New System.Drawing.Point(8, 21)
        Me.lblCalendarsRootFolder.Name = "lblCalendarsRootFolder"
        Me.lblCalendarsRootFolder.Size = New System.Drawing.Size(79, 13)
        Me.lblCalendarsRootFolder.TabIndex = 1
        Me.lblCalendarsRootFolder.TabStop = True
        Me.lblCalendarsRootFolder.Text = "Not selected"
        '
        'gbPeriod
        '
        Me.gbPeriod.Controls.Add(Me.lblPeriodTo)
        Me.gbPeriod.Controls.Add(Me.rbCustom)
        Me.gbPeriod.Controls.Add(Me.rbThisWeek)
        Me.gbPeriod.Controls.Add(Me.rbTomorrow)
        Me.gbPeriod.Controls.Add(Me.rbToday)
        Me.gbPeriod.Controls.Add(Me.dtpTo)
        Me.gbPeriod.Controls.Add(Me.dtpFrom)
        Me.gbPeriod.Location = New System.Drawing.Point(5, 228)
        Me.gbPeriod.Name = "gbPeriod"
        Me.gbPeriod.Size = New System.Drawing.Size(330, 96)
        Me.gbPeriod.TabIndex = 1
        Me.gbPeriod.TabStop = False
        Me.gbPeriod.Text = "Period"
        '
        'lblPeriodTo
        '
        Me.lblPeriodTo.AutoSize = True
        Me.lblPeriodTo.Location = New System.Drawing.Point(221, 21)
        Me.lblPeriodTo.Name = "lblPeriodTo"
        Me.lblPeriodTo.Size = New System.Drawing.Size(16, 13)
        Me.lblPeriodTo.TabIndex = 6
        Me.lblPeriodTo.Text = "->"
        Me.lblPeriodTo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'rbCustom
        '
        Me.rbCustom.AutoSize = True
        Me.rbCustom.Location = New System.Drawing.Point(134, 40)
        Me.rbCustom.Name = "rbCustom"
        Me.rbCustom.Size = New System.Drawing.Size(60, 17)
        Me.rbCustom.TabIndex = 7
        Me.rbCustom.TabStop = True
        Me.rbCustom.Text = "Custom"
        Me.rbCustom.UseVisualStyleBackColor = True
        '
        'rbThisWeek
        '
        Me.rbThisWeek.AutoSize = True
        Me.rbThisWeek.Location = New System.Drawing.Point(11, 62)
        Me.rbThisWeek.Name = "rbThisWeek"
        Me.rbThisWeek.Size = New System.Drawing.Size(74, 17)
        Me.rbThisWeek.TabIndex = 6
        Me.rbThisWeek.Text = "This week"
        Me.rbThisWeek.UseVisualStyleBackColor = True
        '
        'rbTomorrow
        '
        Me.rbTomorrow.AutoSize = True
        Me.rbTomorrow.Location = New System.Drawing.Point(11, 40)
        Me.rbTomorrow.Name = "rbTomorrow"
        Me.rbTomorrow.Size = New System.Drawing.Size(72, 17)
        Me.rbTomorrow.TabIndex = 5
        Me.rbTomorrow.Text = "Tomorrow"
        Me.rbTomorrow.UseVisualStyleBackColor = True
        '
        'rbToday
        '
        Me.rbToday.AutoSize = True
        Me.rbToday.Checked = True
        Me.rbToday.Location = New System.Drawing.Point(11, 18)
        Me.rbToday.Name = "rbToday"
        Me.rbToday.Size = New System.Drawing.Size(55, 17)
        Me.rbToday.TabIndex = 4
        Me.rbToday.TabStop = True
        Me.rbToday.Text = "Today"
        Me.rbToday.UseVisualStyleBackColor = True
        '
        'dtpTo
        '
        Me.dtpTo.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpTo.Location = New System.Drawing.Point(239, 18)
        Me.dtpTo.Name = "dtpTo"
        Me.dtpTo.Size = New System.Drawing.Size(85, 20)
        Me.dtpTo.TabIndex = 3
        '
        'dtpFrom
        '
        Me.dtpFrom.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFrom.Location = New System.Drawing.Point(135, 18)
        Me.dtpFrom.Name = "dtpFrom"
        Me.dtpFrom.Size = New System.Drawing.Size(85, 20)
        Me.dtpFrom.TabIndex = 0
        '
        'gbLayout
        '
        Me.gbLayout.Controls.Add(Me.tc)
        Me.gbLayout.Location = New System.Drawing.Point(132, 5)
        Me.gbLayout.Name = "gbLayout"
        Me.gbLayout.Size = New System.Drawing.Size(457, 217)
        Me.gbLayout.TabIndex = 7
        Me.gbLayout.TabStop = False
        Me.gbLayout.Text = "Layout"
        '
        'tc
        '
        Me.tc.Controls.Add(Me.tpReports)
        Me.tc.Controls.Add(Me.tpFields)
        Me.tc.Location = New System.Drawing.Point(8, 21)
        Me.tc.Name = "tc"
        Me.tc.SelectedIndex = 0
        Me.tc.Size = New System.Drawing.Size(443, 190)
        Me.tc.TabIndex = 6
        '
        'tpReports
        '
        Me.tpReports.Controls.Add(Me.gbFormat)
        Me.tpReports.Controls.Add(Me.gbColumns)
        Me.tpReports.Controls.Add(Me.gbStyle)
        Me.tpReports.Controls.Add(Me.gbSortKeys)
        Me.tpReports.Location = New System.Drawing.Point(4, 22)
        Me.tpReports.Name = "tpReports"
        Me.tpReports.Padding = New System.Windows.Forms.Padding(3)
        Me.tpReports.Size = New System.Drawing.Size(435, 164)
        Me.tpReports.TabIndex = 2
        Me.tpReports.Text = "Reports"
        Me.tpReports.UseVisualStyleBackColor = True
        '
        'gbFormat
        '
        Me.gbFormat.Controls.Add(Me.rbHTMLFormat)
        Me.gbFormat.Controls.Add(Me.rbExcelFormat)
        Me.gbFormat.Location = New System.Drawing.Point(5, 89)
        Me.gbFormat.Name = "gbFormat"
        Me.gbFormat.Size = New System.Drawing.Size(128, 69)
        Me.gbFormat.TabIndex = 24
        Me.gbFormat.TabStop = False
        Me.gbFormat.Text = "Format"
        '
        'rbHTMLFormat
        '
        Me.rbHTMLFormat.AutoSize = True
        Me.rbHTMLFormat.Location = New System.Drawing.Point(7, 41)
        Me.rbHTMLFormat.Name = "rbHTMLFormat"
        Me.rbHTMLFormat.Size = New System.Drawing.Size(55, 17)
        Me.rbHTMLFormat.TabIndex = 1
        Me.rbHTMLFormat.Text = "HTML"
        Me.rbHTMLFormat.UseVisualStyleBackColor = True
        '
        'rbExcelFormat
        '
        Me.rbExcelFormat.AutoSize = True
        Me.rbExcelFormat.Checked = True
        Me.rbExcelFormat.Location = New System.Drawing.Point(7, 19)
        Me.rbExcelFormat.Name = "rbExcelFormat"
        Me.rbExcelFormat.Size = New System.Drawing.Size(51, 17)
        Me.rbExcelFormat.TabIndex = 0
        Me.rbExcelFormat.TabStop = True
        Me.rbExcelFormat.Text = "Excel"
        Me.rbExcelFormat.UseVisualStyleBackColor = True
        '
        'gbColumns
        '
        Me.gbColumns.Controls.Add(Me.btnColumnDown)
        Me.gbColumns.Controls.Add(Me.btnColumnUp)
        Me.gbColumns.Controls.Add(Me.clbColumns)
        Me.gbColumns.Location = New System.Drawing.Point(139, 8)
        Me.gbColumns.Name = "gbColumns"
        Me.gbColumns.Size = New System.Drawing.Size(143, 150)
        Me.gbColumns.TabIndex = 23
        Me.gbColumns.TabStop = False
        Me.gbColumns.Text = "Columns"
        '
        'btnColumnDown
        '
        Me.btnColumnDown.Location = New System.Drawing.Point(118, 81)
        Me.btnColumnDown.Name = "btnColumnDown"
        Me.btnColumnDown.Size = New System.Drawing.Size(20, 60)
        Me.btnColumnDown.TabIndex = 2
        Me.btnColumnDown.Text = "-"
        Me.btnColumnDown.UseVisualStyleBackColor = True
        '
        'btnColumnUp
        '
        Me.btnColumnUp.Font = New System.Drawing.Font("Wingdings 3", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnColumnUp.Location = New System.Drawing.Point(118, 17)
        Me.btnColumnUp.Name = "btnColumnUp"
        Me.btnColumnUp.Size = New System.Drawing.Size(20, 60)
        Me.btnColumnUp.TabIndex = 1
        Me.btnColumnUp.Text = "+"
        Me.btnColumnUp.UseVisualStyleBackColor = True
        '
        'clbColumns
        '
        Me.clbColumns.CheckOnClick = True
        Me.clbColumns.FormattingEnabled = True
        Me.clbColumns.Location = New System.Drawing.Point(6, 17)
        Me.clbColumns.Name = "clbColumns"
        Me.clbColumns.Size = New System.Drawing.Size(107, 124)
        Me.clbColumns.TabIndex = 0
        '
        'gbStyle
        '
        Me.gbStyle.Controls.Add(Me.rbStandardReport)
        Me.gbStyle.Controls.Add(Me.rbOutOfOfficeReport)
        Me.gbStyle.Location = New System.Drawing.Point(5, 8)
        Me.gbStyle.Name = "gbStyle"
        Me.gbStyle.Size = New System.Drawing.Size(128, 68)
        Me.gbStyle.TabIndex = 22
        Me.gbStyle.TabStop = False
        Me.gbStyle.Text = "Style"
        '
        'rbStandardReport
        '
        Me.rbStandardReport.AutoSize = True
        Me.rbStandardReport.Checked = True
        Me.rbStandardReport.Location = New System.Drawing.Point(7, 20)
        Me.rbStandardReport.Name = "rbStandardReport"
        Me.rbStandardReport.Size = New System.Drawing.Size(68, 17)
        Me.rbStandardReport.TabIndex = 18
        Me.rbStandardReport.TabStop = True
        Me.rbStandardReport.Text = "Standard"
        Me.rbStandardReport.UseVisualStyleBackColor = True
        '
        'rbOutOfOfficeReport
        '
        Me.rbOutOfOfficeReport.AutoSize = True
        Me.rbOutOfOfficeReport.Location = New System.Drawing.Point(7, 42)
        Me.rbOutOfOfficeReport.Name = "rbOutOfOfficeReport"
        Me.rbOutOfOfficeReport.Size = New System.Drawing.Size(85, 17)
        Me.rbOutOfOfficeReport.TabIndex = 19
        Me.rbOutOfOfficeReport.TabStop = True
        Me.rbOutOfOfficeReport.Text = "Out of Office"
        Me.rbOutOfOfficeReport.UseVisualStyleBackColor = True
        '
        'gbSortKeys
        '
        Me.gbSortKeys.Controls.Add(Me.btnSortKeysDown)
        Me.gbSortKeys.Controls.Add(Me.btnSortKeysUp)
        Me.gbSortKeys.Controls.Add(Me.clbSortKeys)
        Me.gbSortKeys.Location = New System.Drawing.Point(287, 8)
        Me.gbSortKeys.Name = "gbSortKeys"
        Me.gbSortKeys.Size = New System.Drawing.Size(143, 150)
        Me.gbSortKeys.TabIndex = 21
        Me.gbSortKeys.TabStop = False
        Me.gbSortKeys.Text = "Sort keys"
        '
        'btnSortKeysDown
        '
        Me.btnSortKeysDown.Location = New System.Drawing.Point(118, 81)
        Me.btnSortKeysDown.Name = "btnSortKeysDown"
        Me.btnSortKeysDown.Size = New System.Drawing.Size(20, 60)
        Me.btnSortKeysDown.TabIndex = 5
        Me.btnSortKeysDown.Text = "-"
        Me.btnSortKeysDown.UseVisualStyleBackColor = True
        '
        'btnSortKeysUp
        '
        Me.btnSortKeysUp.Font = New System.Drawing.Font("Wingdings 3", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSortKeysUp.Location = New System.Drawing.Point(118, 17)
        Me.btnSortKeysUp.Name = "btnSortKeysUp"
        Me.btnSortKeysUp.Size = New System.Drawing.Size(20, 60)
        Me.btnSortKeysUp.TabIndex = 4
        Me.btnSortKeysUp.Text = "+"
        Me.btnSortKeysUp.UseVisualStyleBackColor = True
        '
        'clbSortKeys
        '
        Me.clbSortKeys.CheckOnClick = True
        Me.clbSortKeys.FormattingEnabled = True
        Me.clbSortKeys.Location = New System.Drawing.Point(6, 17)
        Me.clbSortKeys.Name = "clbSortKeys"
        Me.clbSortKeys.Size = New System.Drawing.Size(107, 124)
        Me.clbSortKeys.TabIndex = 3
        '
        'tpFields
        '
        Me.tpFields.Controls.Add(Me.gbCustomFields)
        Me.tpFields.Controls.Add(Me.gbTrimName)
        Me.tpFields.Location = New System.Drawing.Point(4, 22)
        Me.tpFields.Name = "tpFields"
        Me.tpFields.Padding = New System.Windows.Forms.Padding(3)
        Me.tpFields.Size = New System.Drawing.Size(435, 164)
        Me.tpFields.TabIndex = 1
        Me.tpFields.Text = "Fields"
        Me.tpFields.UseVisualStyleBackColor = True
        '
        'gbCustomFields
        '
        Me.gbCustomFields.Controls.Add(Me.lDelimiter)
        Me.gbCustomFields.Controls.Add(Me.cbDelimiter)
        Me.gbCustomFields.Controls.Add(Me.lblCustomField)
        Me.gbCustomFields.Controls.Add(Me.pbCustomFields)
        Me.gbCustomFields.Controls.Add(Me.tbItem4)
        Me.gbCustomFields.Controls.Add(Me.tbItem3)
        Me.gbCustomFields.Controls.Add(Me.tbItem2)
        Me.gbCustomFields.Controls.Add(Me.tbItem1)
        Me.gbCustomFields.Controls.Add(Me.nudItem1)
        Me.gbCustomFields.Controls.Add(Me.nudItem3)
        Me.gbCustomFields.Controls.Add(Me.nudItem4)
        Me.gbCustomFields.Controls.Add(Me.nudItem2)
        Me.gbCustomFields.Location = New System.Drawing.Point(5, 8)
        Me.gbCustomFields.Name = "gbCustomFields"
        Me.gbCustomFields.Size = New System.Drawing.Size(273, 150)
        Me.gbCustomFields.TabIndex = 40
        Me.gbCustomFields.TabStop = False
        Me.gbCustomFields.Text = "Custom fields"
        '
        'lDelimiter
        '
        Me.lDelimiter.AutoSize = True
        Me.lDelimiter.Location = New System.Drawing.Point(3, 122)
        Me.lDelimiter.Name = "lDelimiter"
        Me.lDelimiter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lDelimiter.Size = New System.Drawing.Size(50, 13)
        Me.lDelimiter.TabIndex = 36
        Me.lDelimiter.Text = "Delimiter:"
        '
        'cbDelimiter
        '
        Me.cbDelimiter.FormattingEnabled = True
        Me.cbDelimiter.Items.AddRange(New Object() {" ", ":", ";", "|"})
        Me.cbDelimiter.Location = New System.Drawing.Point(95, 122)
        Me.cbDelimiter.Name = "cbDelimiter"
        Me.cbDelimiter.Size = New System.Drawing.Size(46, 21)
        Me.cbDelimiter.TabIndex = 35
        '
        'lblCustomField
        '
        Me.lblCustomField.AutoSize = True
        Me.lblCustomField.Location = New System.Drawing.Point(148, 21)
        Me.lblCustomField.Name = "lblCustomField"
        Me.lblCustomField.Size = New System.Drawing.Size(70, 13)
        Me.lblCustomField.TabIndex = 34
        Me.lblCustomField.Text = "is mapped to:"
        '
        'pbCustomFields
        '
        Me.pbCustomFields.BackgroundImage = CType(resources.GetObject("pbCustomFields.BackgroundImage"), System.Drawing.Image)
        Me.pbCustomFields.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pbCustomFields.InitialImage = Nothing
        Me.pbCustomFields.Location = New System.Drawing.Point(242, 120)
        Me.pbCustomFields.Name = "pbCustomFields"
        Me.pbCustomFields.Size = New System.Drawing.Size(24, 24)
        Me.pbCustomFields.TabIndex = 33
        Me.pbCustomFields.TabStop = False
        '
        'tbItem4
        '
        Me.tbItem4.Location = New System.Drawing.Point(6, 96)
        Me.tbItem4.Name = "tbItem4"
        Me.tbItem4.Size = New System.Drawing.Size(136, 20)
        Me.tbItem4.TabIndex = 32
        Me.tbItem4.Text = "Custom field 4"
        '
        'tbItem3
        '
        Me.tbItem3.Location = New System.Drawing.Point(6, 70)
        Me.tbItem3.Name = "tbItem3"
        Me.tbItem3.Size = New System.Drawing.Size(136, 20)
        Me.tbItem3.TabIndex = 31
        Me.tbItem3.Text = "Custom field 3"
        '
        'tbItem2
        '
        Me.tbItem2.Location = New System.Drawing.Point(6, 43)
        Me.tbItem2.Name = "tbItem2"
        Me.tbItem2.Size = New System.Drawing.Size(136, 20)
        Me.tbItem2.TabIndex = 30
        Me.tbItem2.Text = "Custom field 2"
        '
        'tbItem1
        '
        Me.tbItem1.Location = New System.Drawing.Point(6, 18)
        Me.tbItem1.Name = "tbItem1"
        Me.tbItem1.Size = New System.Drawing.Size(136, 20)
        Me.tbItem1.TabIndex = 29
        Me.tbItem1.Text = "Custom field 1"
        '
        'nudItem1
        '
        Me.nudItem1.Location = New System.Drawing.Point(223, 18)
        Me.nudItem1.Name = "nudItem1"
        Me.nudItem1.Size = New System.Drawing.Size(43, 20)
        Me.nudItem1.TabIndex = 18
        '
        'nudItem3
        '
        Me.nudItem3.Location = New System.Drawing.Point(223, 70)
        Me.nudItem3.Name = "nudItem3"
        Me.nudItem3.Size = New System.Drawing.Size(43, 20)
        Me.nudItem3.TabIndex = 24
        '
        'nudItem4
        '
        Me.nudItem4.Location = New System.Drawing.Point(223, 96)
        Me.nudItem4.Name = "nudItem4"
        Me.nudItem4.Size = New System.Drawing.Size(43, 20)
        Me.nudItem4.TabIndex = 27
        '
        'nudItem2
        '
        Me.nudItem2.Location = New System.Drawing.Point(223, 44)
        Me.nudItem2.Name = "nudItem2"
        Me.nudItem2.Size = New System.Drawing.Size(43, 20)
        Me.nudItem2.TabIndex = 21
        '
        'gbTrimName
        '
        Me.gbTrimName.Controls.Add(Me.pbTrimName)
        Me.gbTrimName.Controls.Add(Me.lblCharacters)
        Me.gbTrimName.Controls.Add(Me.nudTrimName)
        Me.gbTrimName.Location = New System.Drawing.Point(285, 8)
        Me.gbTrimName.Name = "gbTrimName"
        Me.gbTrimName.Size = New System.Drawing.Size(144, 150)
        Me.gbTrimName.TabIndex = 39
        Me.gbTrimName.TabStop = False
        Me.gbTrimName.Text = "Trim name"
        '
        'pbTrimName
        '
        Me.pbTrimName.BackgroundImage = CType(resources.GetObject("pbTrimName.BackgroundImage"), System.Drawing.Image)
        Me.pbTrimName.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pbTrimName.InitialImage = Nothing
        Me.pbTrimName.Location = New System.Drawing.Point(114, 120)
        Me.pbTrimName.Name = "pbTrimName"
        Me.pbTrimName.Size = New System.Drawing.Size(24, 24)
        Me.pbTrimName.TabIndex = 35
        Me.pbTrimName.TabStop = False
        '
        'lblCharacters
        '
        Me.lblCharacters.AutoSize = True
        Me.lblCharacters.Location = New System.Drawing.Point(51, 30)
        Me.lblCharacters.Name = "lblCharacters"
        Me.lblCharacters.Size = New System.Drawing.Size(58, 13)
        Me.lblCharacters.TabIndex = 35
        Me.lblCharacters.Text = "Characters"
        '
        'nudTrimName
        '
        Me.nudTrimName.Location = New System.Drawing.Point(8, 28)
        Me.nudTrimName.Name = "nudTrimName"
        Me.nudTrimName.Size = New System.Drawing.Size(37, 20)
        Me.nudTrimName.TabIndex = 34
        '
        'btnSendByMail
        '
        Me.btnSendByMail.Location = New System.Drawing.Point(461, 265)
        Me.btnSendByMail.Name = "btnSendByMail"
        Me.btnSendByMail.Size = New System.Drawing.Size(128, 28)
        Me.btnSendByMail.TabIndex = 8
        Me.btnSendByMail.Text = "Send by mail"
        Me.btnSendByMail.UseVisualStyleBackColor = True
        '
        'btnView
        '
        Me.btnView.Location = New System.Drawing.Point(461, 234)
        Me.btnView.Name = "btnView"
        Me.btnView.Size = New System.Drawing.Size(128, 28)
        Me.btnView.TabIndex = 9
        Me.btnView.Text = "View in Excel"
        Me.btnView.UseVisualStyleBackColor = True
        '
        'btnPrint
        '
        Me.btnPrint.Location = New System.Drawing.Point(461, 296)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(128, 28)
        Me.btnPrint.TabIndex = 10
        Me.btnPrint.Text = "Print"
        Me.btnPrint.UseVisualStyleBackColor = True
        '
        'lblWorkingHoursTo
        '
        Me.lblWorkingHoursTo.AutoSize = True
        Me.lblWorkingHoursTo.Location = New System.Drawing.Point(42, 21)
        Me.lblWorkingHoursTo.Name = "lblWorkingHoursTo"
        Me.lblWorkingHoursTo.Size = New System.Drawing.Size(16, 13)
        Me.lblWorkingHoursTo.TabIndex = 4
        Me.lblWorkingHoursTo.Text = "->"
        Me.lblWorkingHoursTo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'nudWorkingHoursTo
        '
        Me.nudWorkingHoursTo.Location = New System.Drawing.Point(60, 18)
        Me.nudWorkingHoursTo.Maximum = New Decimal(New Integer() {23, 0, 0, 0})
        Me.nudWorkingHoursTo.Name = "nudWorkingHoursTo"
        Me.nudWorkingHoursTo.Size = New System.Drawing.Size(34, 20)
        Me.nudWorkingHoursTo.TabIndex = 1
        '
        'nudWorkingHoursFrom
        '
        Me.nudWorkingHoursFrom.Location = New System.Drawing.Point(6, 18)
        Me.nudWorkingHoursFrom.Maximum = New Decimal(New Integer() {23, 0, 0, 0})
        Me.nudWorkingHoursFrom.Name = "nudWorkingHoursFrom"
        Me.nudWorkingHoursFrom.Size = New System.Drawing.Size(34, 20)
        Me.nudWorkingHoursFrom.TabIndex = 0
        '
        'gbWorkingHours
        '
        Me.gbWorkingHours.Controls.Add(Me.lblWorkingHoursTo)
        Me.gbWorkingHours.Controls.Add(Me.nudWorkingHoursTo)
        Me.gbWorkingHours.Controls.Add(Me.nudWorkingHoursFrom)
        Me.gbWorkingHours.Location = New System.Drawing.Point(341, 228)
        Me.gbWorkingHours.Name = "gbWorkingHours"
        Me.gbWorkingHours.Size = New System.Drawing.Size(114, 46)
        Me.gbWorkingHours.TabIndex = 11
        Me.gbWorkingHours.TabStop = False
        Me.gbWorkingHours.Text = "Working hours"
        '
        'gbLanguage
        '
        Me.gbLanguage.Controls.Add(Me.cbLanguage)
        Me.gbLanguage.Location = New System.Drawing.Point(341, 280)
        Me.gbLanguage.Name = "gbLanguage"
        Me.gbLanguage.Size = New System.Drawing.Size(114, 44)
        Me.gbLanguage.TabIndex = 12
        Me.gbLanguage.TabStop = False
        Me.gbLanguage.Text = "Language"
        '
        'cbLanguage
        '
        Me.cbLanguage.FormattingEnabled = True
        Me.cbLanguage.Location = New System.Drawing.Point(9, 17)
        Me.cbLanguage.Name = "cbLanguage"
        Me.cbLanguage.Size = New System.Drawing.Size(99, 21)
        Me.cbLanguage.Sorted = True
        Me.cbLanguage.TabIndex = 0
        Me.cbLanguage.Text = "English"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(595, 329)
        Me.Controls.Add(Me.gbLanguage)
        Me.Controls.Add(Me.gbWorkingHours)
        Me.Controls.Add(Me.btnPrint)
        Me.Controls.Add(Me.btnView)
        Me.Controls.Add(Me.btnSendByMail)
        Me.Controls.Add(Me.gbLayout)
        Me.Controls.Add(Me.gbPeriod)
        Me.Controls.Add(Me.gbCalendars)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.Text = "Exchange GroupCalendar Export Tool"
        Me.gbCalendars.ResumeLayout(False)
        Me.gbCalendars.PerformLayout()
        Me.gbPeriod.ResumeLayout(False)
        Me.gbPeriod.PerformLayout()
        Me.gbLayout.ResumeLayout(False)
        Me.tc.ResumeLayout(False)
        Me.tpReports.ResumeLayout(False)
        Me.gbFormat.ResumeLayout(False)
        Me.gbFormat.PerformLayout()
        Me.gbColumns.ResumeLayout(False)
        Me.gbStyle.ResumeLayout(False)
        Me.gbStyle.PerformLayout()
        Me.gbSortKeys.ResumeLayout(False)
        Me.tpFields.ResumeLayout(False)
        Me.gbCustomFields.ResumeLayout(False)
        Me.gbCustomFields.PerformLayout()
        CType(Me.pbCustomFields, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudItem2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbTrimName.ResumeLayout(False)
        Me.gbTrimName.PerformLayout()
        CType(Me.pbTrimName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudTrimName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudWorkingHoursTo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudWorkingHoursFrom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbWorkingHours.ResumeLayout(False)
        Me.gbWorkingHours.PerformLayout()
        Me.gbLanguage.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
