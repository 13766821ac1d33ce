Imports System.Reflection
Imports System.Text.RegularExpressions

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program's main form as the program does, on a copy of a store file, and answers
''' the message boxes and the folder picker from a timer, keeping the texts of the messages.
''' </summary>
Public Module TestSupport

    Public ReadOnly RepoRoot As String = FindRepoRoot()
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' The folder the picker chooses, as the path it lists ("GroupCalendar\Sales"); Nothing cancels.
    ''' </summary>
    Public PickerAnswer As String
    Public OpenLog As String
    Public PrinterFile As String
    Private WithEvents tmrAnswer As Timer

    Private Function FindRepoRoot() As String
        Dim sDir As String = AppDomain.CurrentDomain.BaseDirectory
        While Not Directory.Exists(Path.Combine(sDir, "stubs"))
            sDir = Path.GetDirectoryName(sDir.TrimEnd("/"c))
        End While
        Return sDir
    End Function

    Public ReadOnly Property IniPath As String
        Get
            Return Path.Combine(Application.StartupPath, "RaldaBex.ini")
        End Get
    End Property

    ''' <summary>
    ''' A fresh copy of the sample store, or of the given store text.
    ''' </summary>
    Public Function NewStore(Optional ByVal sXml As String = Nothing) As String
        Dim sStore As String = Path.GetTempFileName
        File.WriteAllText(sStore, If(sXml, File.ReadAllText(Path.Combine(RepoRoot, "stubs", "store.xml"))))
        Return sStore
    End Function

    ''' <summary>
    ''' A store whose GroupCalendar has an empty first calendar, then one with entries over
    ''' midnight (one from the day before 23 November 2026) and one with nothing between its
    ''' bracket and its names.
    ''' </summary>
    Public Function NightStore() As String
        Return NewStore(<store><publicFolders><folder name="IPM_SUBTREE"><folder name="GroupCalendar" class="IPM.Appointment">
                            <folder name="Empty" class="IPM.Appointment"/>
                            <folder name="Night" class="IPM.Appointment">
                                <appointment subject="[N-Nina] Night shift" start="2026-11-23T22:00:00Z" end="2026-11-24T02:00:00Z"/>
                                <appointment subject="[N-Omar] Late shift" start="2026-11-22T22:00:00Z" end="2026-11-23T01:00:00Z"/>
                                <appointment subject="[Team] {Pia}" start="2026-11-25T09:00:00Z" end="2026-11-25T10:00:00Z"><name>Pia</name></appointment>
                                <appointment subject="[N-Olga] Night flight" start="2026-11-30T22:00:00Z" end="2026-12-01T10:00:00Z" busy="3" location="Red-eye"/>
                                <appointment subject="[N-Olga] Night watch" start="2026-12-01T22:00:00Z" end="2026-12-02T02:00:00Z" busy="3" location="Gate"/>
                            </folder>
                        </folder></folder></publicFolders></store>.ToString)
    End Function

    ''' <summary>
    ''' Shows the main form on the store; a new store and a first run unless told otherwise.
    ''' </summary>
    Public Function StartForm(Optional ByVal sStore As String = "", Optional ByVal bFirstRun As Boolean = True) As RaldaBex.frmMain
        If sStore = "" Then sStore = NewStore()
        Environment.SetEnvironmentVariable("RDO_STORE", sStore)
        Environment.SetEnvironmentVariable("PATH", Path.Combine(RepoRoot, "stubs") & ":" & Environment.GetEnvironmentVariable("PATH").Replace(Path.Combine(RepoRoot, "stubs") & ":", ""))
        OpenLog = Path.GetTempFileName
        PrinterFile = Path.GetTempFileName
        Environment.SetEnvironmentVariable("XDG_OPEN_LOG", OpenLog)
        Environment.SetEnvironmentVariable("EXCEL_PRINTER", PrinterFile)
        If bFirstRun Then File.Delete(IniPath)
        Messages.Clear()
        ' A language chosen in an earlier test stays on the thread.
        Threading.Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.InvariantCulture
        PickerAnswer = Nothing
        If tmrAnswer Is Nothing Then
            tmrAnswer = New Timer With {.Interval = 50}
            tmrAnswer.Start()
        End If
        Dim frm As New RaldaBex.frmMain
        frm.Show()
        Application.DoEvents()
        Return frm
    End Function

    Private Sub tmrAnswer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrAnswer.Tick
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList
            Dim fiText As FieldInfo = frm.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If fiText IsNot Nothing Then
                Messages.Add(CStr(fiText.GetValue(frm)))
                frm.DialogResult = DialogResult.OK
            ElseIf frm.Controls.OfType(Of ListBox).Any AndAlso frm.Visible Then
                Dim lb As ListBox = frm.Controls.OfType(Of ListBox).First
                lb.SelectedIndex = If(PickerAnswer Is Nothing, -1, lb.Items.IndexOf(PickerAnswer))
                frm.DialogResult = If(PickerAnswer Is Nothing, DialogResult.Cancel, DialogResult.OK)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clicks the calendar root link, and the picker answers with the given folder.
    ''' </summary>
    Public Sub PickRoot(ByVal frm As RaldaBex.frmMain, ByVal sFolder As String)
        PickerAnswer = sFolder
        GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm.lblCalendarsRootFolder, {New LinkLabelLinkClickedEventArgs(frm.lblCalendarsRootFolder.Links(0))})
    End Sub

    ''' <summary>
    ''' Chooses GroupCalendar, checks the named calendars and sets the sample store's week.
    ''' </summary>
    Public Function StartOnSampleWeek(ByVal ParamArray saCalendars() As String) As RaldaBex.frmMain
        Dim frm As RaldaBex.frmMain = StartForm()
        PickRoot(frm, "GroupCalendar")
        For Each sCalendar As String In saCalendars
            frm.clbCalendars.SetItemChecked(frm.clbCalendars.Items.IndexOf(sCalendar), True)
        Next
        frm.rbCustom.Checked = True
        frm.dtpFrom.Value = #11/23/2026#
        frm.dtpTo.Value = #11/29/2026#
        Return frm
    End Function

    ''' <summary>
    ''' The files handed to the desktop to open, waiting a little for xdg-open to record them.
    ''' </summary>
    Public Function OpenedFiles() As String()
        For i As Integer = 1 To 40
            If File.ReadAllText(OpenLog) <> "" Then Exit For
            Threading.Thread.Sleep(50)
        Next
        Return File.ReadAllLines(OpenLog)
    End Function

    ''' <summary>
    ''' The rows of a report's table, each as the texts of its cells.
    ''' </summary>
    Public Function ReportRows(ByVal sHtml As String) As List(Of String())
        Return Regex.Matches(sHtml, "<tr>(.*?)</tr>", RegexOptions.Singleline).Cast(Of Match).Select(Function(r) Regex.Matches(r.Groups(1).Value, "<td[^>]*>(.*?)</td>").Cast(Of Match).Select(Function(c) Net.WebUtility.HtmlDecode(c.Groups(1).Value)).ToArray).ToList
    End Function

    Public Function CheckedItems(ByVal clb As CheckedListBox) As String
        Return String.Join("|", clb.CheckedItems.Cast(Of Object))
    End Function

End Module
