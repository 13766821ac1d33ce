' STAND-IN for the Redemption MAPI library and the Exchange server behind it, which this machine
' lacks. It holds only the members that RaldaBex calls, and works on one human-editable store
' file, an XML file named by the environment variable RDO_STORE (see stubs/store.xml): a public
' folders store (a folder tree of calendars and their appointments) and a mailbox with Drafts.
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Xml.Linq

Namespace Redemption

    ''' <summary>
    ''' Loads the XML store into an RDOSession and wraps its elements on demand. Folders, item
    ''' collections and appointments keep references to those XElements, so a message saved through
    ''' RDOMail goes straight into the loaded document, which reaches disk only through
    ''' RDOSession.Save. MAPITable filters a folder's appointments through a tree of Restriction
    ''' objects, built with TableFilter.SetKind and applied when Restrict is called.
    ''' </summary>
    Public Enum RestrictionKind
        RES_AND = 0
        RES_OR = 1
        RES_NOT = 2
        RES_PROPERTY = 4
        RES_EXIST = 8
    End Enum

    Public Enum PropsRelop
        RELOP_LT = 0
        RELOP_GT = 2
        RELOP_EQ = 4
    End Enum

    ''' <summary>
    ''' Property names, tags and values of the store file's appointments.
    ''' </summary>
    Friend Module MAPIStore
        Public Const MAPI_E_NOT_FOUND As Integer = -2147221233
        Public Const PSETID_Appointment As String = "{00062002-0000-0000-C000-000000000046}"
        Public Const PS_PUBLIC_STRINGS As String = "{00020329-0000-0000-C000-000000000046}"

        ''' <summary>
        ''' Named properties in the order of their first request: the index plus &amp;H8000 is the
        ''' property id.
        ''' </summary>
        Private lNamedProperties As New List(Of String)

        Public Function NamedPropertyTag(ByVal guid As String, ByVal id As Object) As Integer
            Dim sKey As String = NamedPropertyKey(guid, id)
            Dim i As Integer = lNamedProperties.IndexOf(sKey)
            If i < 0 Then
                lNamedProperties.Add(sKey)
                i = lNamedProperties.Count - 1
            End If
            Return (&H8000 + i) << 16
        End Function

        Public Function NamedPropertyKey(ByVal guid As String, ByVal id As Object) As String
            Return guid.ToUpperInvariant & "/" & If(TypeOf id Is String, CStr(id), CInt(id).ToString)
        End Function

        ''' <summary>
        ''' Maps a property tag (its id in the high word; the type is not looked at) to a name.
        ''' </summary>
        Public Function TagToName(ByVal tag As Integer) As String
            Dim iId As Integer = (tag >> 16) And &HFFFF
            Select Case iId
                Case &H37 : Return "Subject"
                Case &H60 : Return "Start"
                Case &H61 : Return "End"
                Case &HFFF : Return "EntryID"
                Case &H1000 : Return "Body"
            End Select
            If iId >= &H8000 AndAlso iId - &H8000 < lNamedProperties.Count Then Return lNamedProperties(iId - &H8000)
            Return ""
        End Function

        ''' <summary>
        ''' Maps a table column (a plain name or a schemas.microsoft.com/mapi URL) to a name.
        ''' </summary>
        Public Function ColumnToName(ByVal column As String) As String
            Dim saParts() As String = column.Trim.Split("/"c)
            If saParts.Length < 3 Then Return column.Trim
            Dim sGuid As String = saParts(saParts.Length - 2)
            Dim sId As String = saParts(saParts.Length - 1)
            If saParts(saParts.Length - 3) = "id" Then
                ' 0xIIIITTTT: the numeric id IIII and the type TTTT.
                Return NamedPropertyKey(sGuid, Convert.ToInt32(sId.Substring(2, 4), 16))
            End If
            Return NamedPropertyKey(sGuid, sId)
        End Function

        Private Function Attribute(ByVal xAppointment As XElement, ByVal name As String, ByVal defaultValue As String) As String
            Dim xAttribute As XAttribute = xAppointment.Attribute(name)
            If xAttribute Is Nothing Then Return defaultValue
            Return xAttribute.Value
        End Function

        Private Function Hex(ByVal xAppointment As XElement, ByVal name As String) As Object
            Dim xBlob As XElement = xAppointment.Element(name)
            If xBlob Is Nothing Then Return Nothing
            Dim sHex As String = String.Concat(xBlob.Value.Where(Function(c) Not Char.IsWhiteSpace(c)))
            Dim abBlob(sHex.Length \ 2 - 1) As Byte
            For i As Integer = 0 To abBlob.Length - 1
                abBlob(i) = Convert.ToByte(sHex.Substring(i * 2, 2), 16)
            Next
            Return abBlob
        End Function

        Private Function UtcDate(ByVal value As String) As Date
            Return Date.Parse(value, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AdjustToUniversal Or Globalization.DateTimeStyles.AssumeUniversal)
        End Function

        ''' <summary>
        ''' The value of a named property of an appointment, or Nothing where it has none.
        ''' All-day, busy status and recurring are set on every appointment, as Outlook does.
        ''' </summary>
        Public Function Value(ByVal xAppointment As XElement, ByVal name As String) As Object
            Dim xBody As XElement
            Select Case name
                Case "Subject" : Return Attribute(xAppointment, "subject", Nothing)
                Case "Start" : Return UtcDate(Attribute(xAppointment, "start", Nothing))
                Case "End" : Return UtcDate(Attribute(xAppointment, "end", Nothing))
                Case "EntryID" : Return EntryID(xAppointment)
                Case "Body"
                    xBody = xAppointment.Element("body")
                    Return If(xBody Is Nothing, Nothing, xBody.Value)
                Case "Location", NamedPropertyKey(PSETID_Appointment, &H8208) : Return Attribute(xAppointment, "location", Nothing)
                Case "BusyStatus", NamedPropertyKey(PSETID_Appointment, &H8205) : Return CInt(Attribute(xAppointment, "busy", "2"))
                Case "AllDayEvent", NamedPropertyKey(PSETID_Appointment, &H8215) : Return CBool(Attribute(xAppointment, "allDay", "false"))
                Case NamedPropertyKey(PSETID_Appointment, &H8223) : Return CBool(Attribute(xAppointment, "recurring", "false"))
                Case NamedPropertyKey(PSETID_Appointment, &H8216) : Return Hex(xAppointment, "recurrence")
                Case NamedPropertyKey(PSETID_Appointment, &H8233) : Return Hex(xAppointment, "timeZone")
            End Select
            Dim sNamePrefix As String = NamedPropertyKey(PS_PUBLIC_STRINGS, "bla_atName")
            Dim iName As Integer
            If name.StartsWith(sNamePrefix) AndAlso Integer.TryParse(name.Substring(sNamePrefix.Length), iName) Then
                Dim xNames() As XElement = xAppointment.Elements("name").ToArray
                If iName >= 1 AndAlso iName <= xNames.Length Then Return xNames(iName - 1).Value
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' A stable entry ID: the hex of a hash of the store id and the element's path of names.
        ''' </summary>
        Public Function EntryID(ByVal xElement As XElement) As String
            Dim sPath As String = String.Join("/", xElement.AncestorsAndSelf.Reverse.Select(Function(x) x.Name.LocalName & ":" & Attribute(x, "name", Attribute(x, "id", Attribute(x, "subject", "")))))
            Using md5 As Security.Cryptography.MD5 = Security.Cryptography.MD5.Create
                Return HexString(md5.ComputeHash(Text.Encoding.UTF8.GetBytes(sPath)))
            End Using
        End Function

        Public Function HexString(ByVal bytes() As Byte) As String
            Return String.Concat(bytes.Select(Function(b) b.ToString("X2")))
        End Function
    End Module

    Public Class RDOSession
        Friend xStore As XDocument
        Private sStorePath As String

        Public ReadOnly Property LoggedOn As Boolean
            Get
                Return xStore IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Redemption's Logon takes optional profile name, password and show-dialog arguments; this
        ''' one takes none and never shows a profile dialog.
        ''' </summary>
        Public Sub Logon()
            sStorePath = Environment.GetEnvironmentVariable("RDO_STORE")
            If String.IsNullOrEmpty(sStorePath) Then Throw New InvalidOperationException("RDO_STORE names no store file.")
            Try
                xStore = XDocument.Load(sStorePath)
            Catch ex As Exception
                Throw New IOException("The store file " & sStorePath & " can't be read: " & ex.Message, ex)
            End Try
        End Sub

        Public Sub Logoff()
            xStore = Nothing
        End Sub

        Friend Sub Save()
            xStore.Save(sStorePath)
        End Sub

        Public ReadOnly Property Stores As RDOStores
            Get
                Return New RDOStores(Me)
            End Get
        End Property

        ''' <summary>
        ''' EntryIDStore and Flags are ignored here, and every folder in the file is searched,
        ''' public folders and mailbox alike; in Redemption the store ID selects the store the
        ''' folder is opened from.
        ''' </summary>
        Public Function GetFolderFromID(ByVal EntryIDFolder As String, Optional ByVal EntryIDStore As Object = Nothing, Optional ByVal Flags As Object = Nothing) As RDOFolder
            For Each xFolder As XElement In xStore.Descendants("folder")
                If EntryID(xFolder) = EntryIDFolder Then Return New RDOFolder(Me, xFolder)
            Next
            Throw New COMException("MAPI_E_NOT_FOUND: no folder has the entry ID '" & EntryIDFolder & "'.", MAPI_E_NOT_FOUND)
        End Function

        ''' <summary>
        ''' Only the Drafts folder (16, olFolderDrafts) of the mailbox is served.
        ''' </summary>
        Public Function GetDefaultFolder(ByVal FolderType As Integer) As RDOFolder
            Dim xDrafts As XElement = xStore.Root.Elements("mailbox").Elements("folder").FirstOrDefault(Function(x) FolderType = 16 AndAlso x.Attribute("name").Value = "Drafts")
            If xDrafts Is Nothing Then Throw New COMException("MAPI_E_NOT_FOUND: no default folder " & FolderType & ".", MAPI_E_NOT_FOUND)
            Return New RDOFolder(Me, xDrafts)
        End Function

        ''' <summary>
        ''' A small modal window that lists the folders below startFolder: OK gives the chosen one,
        ''' Cancel gives Nothing.
        ''' </summary>
        Public Function PickFolder(ByVal startFolder As RDOFolder, ByVal caption As String) As RDOFolder
            Dim xFolders As List(Of XElement) = startFolder.xFolder.Descendants("folder").ToList
            Using frm As New Form, lb As New ListBox, btnOK As New Button, btnCancel As New Button
                frm.Text = caption
                frm.ClientSize = New Drawing.Size(300, 260)
                lb.SetBounds(8, 8, 284, 210)
                For Each xFolder As XElement In xFolders
                    lb.Items.Add(String.Join("\", xFolder.AncestorsAndSelf("folder").TakeWhile(Function(x) x IsNot startFolder.xFolder).Reverse.Select(Function(x) x.Attribute("name").Value)))
                Next
                btnOK.Text = "OK"
                btnOK.DialogResult = DialogResult.OK
                btnOK.SetBounds(136, 226, 75, 26)
                btnCancel.Text = "Cancel"
                btnCancel.DialogResult = DialogResult.Cancel
                btnCancel.SetBounds(217, 226, 75, 26)
                frm.Controls.AddRange(New Control() {lb, btnOK, btnCancel})
                frm.AcceptButton = btnOK
                frm.CancelButton = btnCancel
                If frm.ShowDialog() <> DialogResult.OK OrElse lb.SelectedIndex < 0 Then Return Nothing
                Return New RDOFolder(Me, xFolders(lb.SelectedIndex))
            End Using
        End Function
    End Class

    Public Class RDOStores
        Private rdoSession As RDOSession

        Friend Sub New(ByVal session As RDOSession)
            rdoSession = session
        End Sub

        Public Function FindExchangePublicFoldersStore() As RDOStore
            Dim xPublic As XElement = rdoSession.xStore.Root.Element("publicFolders")
            If xPublic Is Nothing Then Return Nothing
            Return New RDOStore(xPublic)
        End Function
    End Class

    Public Class RDOStore
        Private xStore As XElement

        Friend Sub New(ByVal store As XElement)
            xStore = store
        End Sub

        ''' <summary>
        ''' Only PR_IPM_PUBLIC_FOLDERS_ENTRYID (&amp;H66310102): the entry ID of the top folder.
        ''' </summary>
        Public Function Fields(ByVal PropTag As Integer) As Object
            If PropTag <> &H66310102 Then Return Nothing
            Dim sEntryID As String = EntryID(xStore.Element("folder"))
            Return Enumerable.Range(0, sEntryID.Length \ 2).Select(Function(i) Convert.ToByte(sEntryID.Substring(i * 2, 2), 16)).ToArray
        End Function
    End Class

    Public Class MAPIUtils
        Public Function HrArrayToString(ByVal Value As Object) As String
            Return HexString(CType(Value, Byte()))
        End Function

        Public Function HrGMTToLocal(ByVal Value As Date) As Date
            Return TimeZoneInfo.ConvertTimeFromUtc(Date.SpecifyKind(Value, DateTimeKind.Utc), TimeZoneInfo.Local)
        End Function

        Public Function HrLocalToGMT(ByVal Value As Date) As Date
            Return TimeZoneInfo.ConvertTimeToUtc(Date.SpecifyKind(Value, DateTimeKind.Unspecified), TimeZoneInfo.Local)
        End Function
    End Class

    Public Class RDOFolder
        Friend rdoSession As RDOSession
        Friend xFolder As XElement

        Friend Sub New(ByVal session As RDOSession, ByVal folder As XElement)
            rdoSession = session
            xFolder = folder
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return xFolder.Attribute("name").Value
            End Get
        End Property

        Public ReadOnly Property EntryID As String
            Get
                Return MAPIStore.EntryID(xFolder)
            End Get
        End Property

        Public ReadOnly Property StoreID As String
            Get
                Return MAPIStore.EntryID(xFolder.Ancestors.Last.Elements.First(Function(x) x.Descendants.Contains(xFolder)))
            End Get
        End Property

        Public ReadOnly Property DefaultMessageClass As String
            Get
                Dim xClass As XAttribute = xFolder.Attribute("class")
                Return If(xClass Is Nothing, "IPM.Note", xClass.Value)
            End Get
        End Property

        Public ReadOnly Property Folders As RDOFolders
            Get
                Return New RDOFolders(Me)
            End Get
        End Property

        Public ReadOnly Property Items As RDOItems
            Get
                Return New RDOItems(Me)
            End Get
        End Property
    End Class

    Public Class RDOFolders
        Implements IEnumerable

        Private rdoParent As RDOFolder

        Friend Sub New(ByVal parent As RDOFolder)
            rdoParent = parent
        End Sub

        Private Function List() As List(Of RDOFolder)
            Return rdoParent.xFolder.Elements("folder").Select(Function(x) New RDOFolder(rdoParent.rdoSession, x)).ToList
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>
        ''' A 1-based index or a folder name.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As RDOFolder
            Get
                If TypeOf Index Is String Then
                    Dim rdoFolder As RDOFolder = List.FirstOrDefault(Function(f) f.Name = CStr(Index))
                    If rdoFolder Is Nothing Then Throw New COMException("MAPI_E_NOT_FOUND: no folder '" & CStr(Index) & "'.", MAPI_E_NOT_FOUND)
                    Return rdoFolder
                End If
                Return List(CInt(Index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator
        End Function
    End Class

    Public Class RDOItems
        Friend rdoFolder As RDOFolder

        Friend Sub New(ByVal folder As RDOFolder)
            rdoFolder = folder
        End Sub

        Friend Function Appointments() As List(Of XElement)
            Return rdoFolder.xFolder.Elements("appointment").ToList
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Appointments.Count
            End Get
        End Property

        ''' <summary>
        ''' The appointment at a 1-based index.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As RDOAppointmentItem
            Get
                Return New RDOAppointmentItem(Appointments()(CInt(Index) - 1))
            End Get
        End Property

        ''' <summary>
        ''' A new message in this folder; it is written into the store file by its Save.
        ''' </summary>
        Public Function Add(Optional ByVal Type As Object = Nothing) As RDOMail
            ' Type is ignored here, so every new item is a plain message element; Redemption uses
            ' it as the message class or item type of the new item.
            Return New RDOMail(rdoFolder)
        End Function
    End Class

    Public Class RDOMail
        Private rdoFolder As RDOFolder
        Private xMessage As New XElement("message")

        Friend Sub New(ByVal folder As RDOFolder)
            rdoFolder = folder
        End Sub

        Public Property Subject As String
            Get
                Return CStr(xMessage.Attribute("subject"))
            End Get
            Set(ByVal value As String)
                xMessage.SetAttributeValue("subject", value)
            End Set
        End Property

        Public ReadOnly Property Attachments As RDOAttachments
            Get
                Return New RDOAttachments(xMessage)
            End Get
        End Property

        ''' <summary>
        ''' Writes the message, with its attachments, into its folder in the store file.
        ''' </summary>
        Public Sub Save()
            If xMessage.Parent Is Nothing Then rdoFolder.xFolder.Add(xMessage)
            rdoFolder.rdoSession.Save()
        End Sub

        ''' <summary>
        ''' The stand-in has no message window.
        ''' </summary>
        Public Sub Display(Optional ByVal Modal As Object = Nothing)
        End Sub
    End Class

    Public Class RDOAttachments
        Private xMessage As XElement

        Friend Sub New(ByVal message As XElement)
            xMessage = message
        End Sub

        ''' <summary>
        ''' Attaches a copy of the file: its name and its text.
        ''' </summary>
        Public Sub Add(ByVal Source As String)
            ' Only a source path is taken, and the file is read as text; Redemption's Add also
            ' takes type, position and display name arguments, and attaches the file's bytes
            ' unchanged.
            xMessage.Add(New XElement("attachment", New XAttribute("name", Path.GetFileName(Source)), File.ReadAllText(Source)))
        End Sub
    End Class

    Public Class RDOAppointmentItem
        Friend xAppointment As XElement

        Friend Sub New(ByVal appointment As XElement)
            xAppointment = appointment
        End Sub

        Public ReadOnly Property Fields(ByVal PropTag As Integer) As Object
            Get
                Return Value(xAppointment, TagToName(PropTag))
            End Get
        End Property

        Public Function GetIDsFromNames(ByVal GUID As String, ByVal ID As Object) As Integer
            Return NamedPropertyTag(GUID, ID)
        End Function
    End Class

    Public Interface SafeAppointmentItem
        Property Item As Object
        Function GetIDsFromNames(ByVal GUID As String, ByVal ID As Object) As Integer
    End Interface

    Public Class SafeAppointmentItemClass
        Implements SafeAppointmentItem

        Public Property Item As Object Implements SafeAppointmentItem.Item

        Public Function GetIDsFromNames(ByVal GUID As String, ByVal ID As Object) As Integer Implements SafeAppointmentItem.GetIDsFromNames
            Return NamedPropertyTag(GUID, ID)
        End Function
    End Class

    ''' <summary>
    ''' The rows of a folder's appointments that pass the filter, with the chosen columns.
    ''' </summary>
    Public Class MAPITable
        Private rdoItems As RDOItems
        Private lRows As List(Of XElement)
        Private iPosition As Integer
        Private tfFilter As New TableFilter(Me)

        ''' <summary>
        ''' Comma-separated column names, in the order GetRows returns their values.
        ''' </summary>
        Public Property Columns As String

        Public Property Item As Object
            Get
                Return rdoItems
            End Get
            Set(ByVal value As Object)
                rdoItems = CType(value, RDOItems)
                Restrict(Nothing)
            End Set
        End Property

        Public ReadOnly Property Filter As TableFilter
            Get
                Return tfFilter
            End Get
        End Property

        Friend Sub Restrict(ByVal restriction As Restriction)
            lRows = rdoItems.Appointments.Where(Function(x) restriction Is Nothing OrElse restriction.Matches(x)).ToList
            iPosition = 0
        End Sub

        Public Sub GoToFirst()
            iPosition = 0
        End Sub

        ''' <summary>
        ''' Up to Count rows, each an array of values in column order (MAPI_E_NOT_FOUND where an
        ''' appointment has no value); Nothing once all rows are read.
        ''' </summary>
        Public Function GetRows(ByVal Count As Integer) As Object
            If iPosition >= lRows.Count Then Return Nothing
            Dim saNames() As String = Columns.Split(","c).Select(Function(c) ColumnToName(c)).ToArray
            Dim oRows As New List(Of Object)
            While iPosition < lRows.Count AndAlso oRows.Count < Count
                Dim xRow As XElement = lRows(iPosition)
                oRows.Add(saNames.Select(Function(n) If(Value(xRow, n), CObj(MAPI_E_NOT_FOUND))).ToArray)
                iPosition += 1
            End While
            Return oRows.ToArray
        End Function
    End Class

    Public Class TableFilter
        Private tblTable As MAPITable
        Private rRestriction As Restriction

        Friend Sub New(ByVal table As MAPITable)
            tblTable = table
        End Sub

        Public Sub Clear()
            rRestriction = Nothing
            tblTable.Restrict(Nothing)
        End Sub

        Public Function SetKind(ByVal Kind As RestrictionKind) As Object
            rRestriction = Restriction.Create(Kind)
            Return rRestriction
        End Function

        Public Sub Restrict()
            tblTable.Restrict(rRestriction)
        End Sub
    End Class

    Public MustInherit Class Restriction
        Friend MustOverride Function Matches(ByVal xAppointment As XElement) As Boolean

        Friend Shared Function Create(ByVal Kind As RestrictionKind) As Restriction
            Select Case Kind
                Case RestrictionKind.RES_AND : Return New RestrictionAnd
                Case RestrictionKind.RES_OR : Return New RestrictionOr
                Case RestrictionKind.RES_NOT : Return New RestrictionNot
                Case RestrictionKind.RES_PROPERTY : Return New RestrictionProperty
                Case RestrictionKind.RES_EXIST : Return New RestrictionExist
            End Select
            Throw New ArgumentException("Restriction kind " & Kind & " is not served.")
        End Function
    End Class

    Public Class RestrictionAnd
        Inherits Restriction
        Protected lChildren As New List(Of Restriction)

        Public Function Add(ByVal Kind As RestrictionKind) As Object
            lChildren.Add(Create(Kind))
            Return lChildren.Last
        End Function

        Friend Overrides Function Matches(ByVal xAppointment As XElement) As Boolean
            Return lChildren.All(Function(r) r.Matches(xAppointment))
        End Function
    End Class

    Public Class RestrictionOr
        Inherits RestrictionAnd

        Friend Overrides Function Matches(ByVal xAppointment As XElement) As Boolean
            Return lChildren.Any(Function(r) r.Matches(xAppointment))
        End Function
    End Class

    Public Class RestrictionNot
        Inherits Restriction
        Private rChild As Restriction

        Public Function SetKind(ByVal Kind As RestrictionKind) As Object
            rChild = Create(Kind)
            Return rChild
        End Function

        Friend Overrides Function Matches(ByVal xAppointment As XElement) As Boolean
            Return Not rChild.Matches(xAppointment)
        End Function
    End Class

    ''' <summary>
    ''' Compares a property with lpProp; false where the appointment lacks the property.
    ''' </summary>
    Public Class RestrictionProperty
        Inherits Restriction
        Public relop As PropsRelop
        Public ulPropTag As Integer
        Public lpProp As Object

        Friend Overrides Function Matches(ByVal xAppointment As XElement) As Boolean
            Dim oValue As Object = Value(xAppointment, TagToName(ulPropTag))
            If oValue Is Nothing Then Return False
            Dim iCompare As Integer
            ' Numbers are compared by absolute value here, so -3 equals 3, whereas MAPI compares
            ' signed values; the Abs is what turns VB's True (-1) into 1.
            If TypeOf oValue Is Date Then
                iCompare = Date.Compare(CDate(oValue), CDate(lpProp))
            ElseIf TypeOf oValue Is String Then
                iCompare = String.Compare(CStr(oValue), CStr(lpProp), StringComparison.OrdinalIgnoreCase)
            Else
                ' Booleans count as 1 and 0.
                iCompare = Math.Abs(CDbl(oValue)).CompareTo(Math.Abs(CDbl(lpProp)))
            End If
            ' Only LT and GT are told apart here; any other relop, including MAPI's LE, GE and NE,
            ' is tested as equality.
            Select Case relop
                Case PropsRelop.RELOP_LT : Return iCompare < 0
                Case PropsRelop.RELOP_GT : Return iCompare > 0
                Case Else : Return iCompare = 0
            End Select
        End Function
    End Class

    Public Class RestrictionExist
        Inherits Restriction
        Public ulPropTag As Integer

        Friend Overrides Function Matches(ByVal xAppointment As XElement) As Boolean
            Return Value(xAppointment, TagToName(ulPropTag)) IsNot Nothing
        End Function
    End Class

End Namespace
