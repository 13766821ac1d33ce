' Declares the state behind a Windows Forms window. It holds controls for picking calendars, a
' period, working hours, a report style, columns, sort keys, custom fields, a language, a
' delimiter and an output format. It also holds a Redemption RDO session with its root folders,
' late-bound Excel objects, and MAPI property tags and type codes for reading items. The
' constructor only runs InitializeComponent. Dispose frees the component container and then the
' base form.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Redemption

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Declarations "

    ''' <summary>
    ''' Container of designer-created components; Dispose releases it only when the form is disposed
    ''' explicitly, not from the finalizer.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Friend WithEvents gbCalendars As System.Windows.Forms.GroupBox
    Friend WithEvents clbCalendars As System.Windows.Forms.CheckedListBox
    Friend WithEvents lblCalendarsRootFolder As System.Windows.Forms.LinkLabel
    Friend WithEvents gbPeriod As System.Windows.Forms.GroupBox
    Friend WithEvents rbThisWeek As System.Windows.Forms.RadioButton
    Friend WithEvents rbTomorrow As System.Windows.Forms.RadioButton
    Friend WithEvents rbToday As System.Windows.Forms.RadioButton
    Friend WithEvents gbLayout As System.Windows.Forms.GroupBox
    Friend WithEvents btnSendByMail As System.Windows.Forms.Button
    Friend WithEvents btnView As System.Windows.Forms.Button
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents tc As System.Windows.Forms.TabControl
    Friend WithEvents tpReports As System.Windows.Forms.TabPage
    Friend WithEvents gbStyle As System.Windows.Forms.GroupBox
    Friend WithEvents rbStandardReport As System.Windows.Forms.RadioButton
    Friend WithEvents rbOutOfOfficeReport As System.Windows.Forms.RadioButton
    Friend WithEvents gbSortKeys As System.Windows.Forms.GroupBox
    Friend WithEvents tpFields As System.Windows.Forms.TabPage
    Friend WithEvents nudTrimName As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudItem1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudItem2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudItem4 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudItem3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents gbTrimName As System.Windows.Forms.GroupBox
    Friend WithEvents gbCustomFields As System.Windows.Forms.GroupBox
    Friend WithEvents lblCharacters As System.Windows.Forms.Label
    Friend WithEvents gbColumns As System.Windows.Forms.GroupBox
    Friend WithEvents clbColumns As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnColumnUp As System.Windows.Forms.Button
    Friend WithEvents btnColumnDown As System.Windows.Forms.Button
    Friend WithEvents btnSortKeysDown As System.Windows.Forms.Button
    Friend WithEvents btnSortKeysUp As System.Windows.Forms.Button
    Friend WithEvents clbSortKeys As System.Windows.Forms.CheckedListBox
    Friend WithEvents tbItem4 As System.Windows.Forms.TextBox
    Friend WithEvents tbItem3 As System.Windows.Forms.TextBox
    Friend WithEvents tbItem2 As System.Windows.Forms.TextBox
    Friend WithEvents tbItem1 As System.Windows.Forms.TextBox
    Friend WithEvents gbFormat As System.Windows.Forms.GroupBox
    Friend WithEvents rbHTMLFormat As System.Windows.Forms.RadioButton
    Friend WithEvents rbExcelFormat As System.Windows.Forms.RadioButton

    ''' <summary>
    ''' Redemption session plus the private and public root folders, kept as fields so every method
    ''' on the form can share them once they are set.
    ''' </summary>
    Private rdoSession As Redemption.RDOSession
    Private rdoRootFolder As Redemption.RDOFolder
    Private rdoPublicRootFolder As Redemption.RDOFolder

    ''' <summary>
    ''' Untyped lists, so items read back from them come out as Object and must be cast to their
    ''' real type.
    ''' </summary>
    Private alCalendars As ArrayList
    Private alAppointments As ArrayList

    ''' <summary>
    ''' Typed as Object, so any Excel members called through these fields bind at run time and no
    ''' Excel type library is needed at compile time.
    ''' </summary>
    Private xlApplication As Object
    Private xlWorkbook As Object
    Private xlWorksheet As Object

    Private iniFile As IniReader

    Private sTempFileNameWithoutExtension As String
    Private tt As System.Windows.Forms.ToolTip
    Private sUICulture As String
    Private rm As System.Resources.ResourceManager
    ''' <summary>
    ''' Untyped map; keys and values come back as Object and need casting.
    ''' </summary>
    Private htUICultures As Hashtable
    Private sDefaultSelectedColumns As String
    Private sDefaultUnselectedColumns As String
    Private sDefaultSelectedSortKeys As String
    Private sDefaultUnselectedSortKeys As String
    Private sCurrentCalendar As String

    Friend WithEvents pbCustomFields As System.Windows.Forms.PictureBox
    Friend WithEvents lblCustomField As System.Windows.Forms.Label
    Friend WithEvents pbTrimName As System.Windows.Forms.PictureBox
    Friend WithEvents nudWorkingHoursFrom As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudWorkingHoursTo As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblWorkingHoursTo As System.Windows.Forms.Label
    Friend WithEvents rbCustom As System.Windows.Forms.RadioButton
    Friend WithEvents dtpTo As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpFrom As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblPeriodTo As System.Windows.Forms.Label
    Friend WithEvents gbWorkingHours As System.Windows.Forms.GroupBox
    Friend WithEvents gbLanguage As System.Windows.Forms.GroupBox
    Friend WithEvents cbLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents cbDelimiter As System.Windows.Forms.ComboBox
    Friend WithEvents lDelimiter As System.Windows.Forms.Label
    Private sAppointmentColumns As String

#Region " Constants "

    ''' <summary>
    ''' Unlike the Const tags below, these are plain fields; until something assigns them their
    ''' value is zero, which is not a usable property tag.
    ''' </summary>
    Private PR_ALL_DAY_EVENT As Long
    Private PR_APPOINTMENT_RECUR As Long
    Private PR_BUSY_STATUS As Long
    Private PR_COLOR As Long
    Private PR_DURATION As Long
    Private PR_LOCATION As Long
    Private PR_RECURRENCE_SET As Long

    ''' <summary>
    ''' MAPI property tags keep the property ID in the high 16 bits and the type in the low 16; here
    ''' the low word &amp;H001E is 30, matching PT_STRING8.
    ''' </summary>
    Private Const PR_BODY As Integer = &H1000001E

    Private Const PR_END As Integer = &H610040

    ''' <summary>
    ''' The low word &amp;H0102 is 258, which is PT_BINARY, so this tag reads a binary value.
    ''' </summary>
    Private Const PR_ENTRYID As Integer = &HFFF0102

    Private Const PR_LONGTERM_ENTRYID_FROM_TABLE As Integer = &H66700102

    Private Const PR_MESSAGE_CLASS As Integer = &H1A001E

    ''' <summary>
    ''' The low word &amp;H0040 is 64, matching PT_SYSTIME, and PR_END above has the same type, so
    ''' both tags read date-time values.
    ''' </summary>
    Private Const PR_START As Integer = &H600040

    Private Const PR_SUBJECT As Integer = &H37001E

    ''' <summary>
    ''' MAPI property type codes; each is the value that appears in the low 16 bits of a property
    ''' tag such as those above.
    ''' </summary>
    Private Const PT_UNSPECIFIED As Integer = 0

    Private Const PT_NULL As Integer = 1

    Private Const PT_I2 As Integer = 2

    Private Const PT_LONG As Integer = 3

    Private Const PT_R4 As Integer = 4

    Private Const PT_DOUBLE As Integer = 5

    Private Const PT_CURRENCY As Integer = 6

    Private Const PT_APPTIME As Integer = 7

    Private Const PT_ERROR As Integer = 10

    Private Const PT_BOOLEAN As Integer = 11

    Private Const PT_OBJECT As Integer = 13

    Private Const PT_I8 As Integer = 20

    Private Const PT_STRING8 As Integer = 30

    Private Const PT_UNICODE As Integer = 31

    Private Const PT_SYSTIME As Integer = 64

    Private Const PT_CLSID As Integer = 72

    Private Const PT_BINARY As Integer = 258

    Private Const RDO_MAX_ROWS As Integer = 50

#End Region

#End Region

    ''' <summary>
    ''' InitializeComponent must run before anything else touches the WithEvents fields, because
    ''' until it runs they are Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes MyBase.Dispose run even if releasing the components throws.
        Try
            ' When disposing is False (the finalizer path), the managed components are left alone,
            ' since they may already have been finalized.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
