' Lets the user pick the calendar root folder through a Redemption folder picker and saves the
' column and sort-key choices of two checked list boxes as text. The link handler checks the
' chosen folder, stores its IDs in the ini file and fills the calendar list from its subfolders.
' The Backup functions turn each list into a "|"-separated string, and the Restore subs rebuild
' the lists from such strings. Restoring columns needs the selected call first, because it clears
' the list, and the unselected call second, because it only appends.
Imports System.Runtime.InteropServices
Imports Redemption
Imports System.Globalization

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Set Objects to Nothing"

    ''' <summary>
    ''' Releases a COM wrapper and ignores any error from the release, so it can be called on any
    ''' object the handlers are done with.
    ''' </summary>
    Private Sub RCO(ByVal o As Object)
        Try
            Marshal.ReleaseComObject(o)
        Catch
        Finally
            o = Nothing
        End Try
    End Sub

#End Region

#Region "lblCalendarsRootFolder"

    Private Sub lblCalendarsRootFolder_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblCalendarsRootFolder.LinkClicked
        ' Holds on to the current root so every rejection path below can put it back, and it is
        ' released only after the new root is fully accepted.
        Dim rdoOldRoot As RDOFolder = rdoRootFolder
        rdoRootFolder = rdoSession.PickFolder(rdoPublicRootFolder, rm.GetString("Select the folder containing your calendars"))
        ' A Nothing result from the picker leaves the previous root in place without further
        ' checks.
        If rdoRootFolder Is Nothing Then
            rdoRootFolder = rdoOldRoot
            Exit Sub
        End If
        ' Only a folder whose default item type is appointments is accepted as the root; a
        ' rejected pick is released before the old root is restored.
        If rdoRootFolder.DefaultMessageClass <> "IPM.Appointment" Then
            MsgBox(rm.GetString("This is not a calendar folder.") & vbCrLf & _
               rm.GetString("Please select the GroupCalendar root folder."), MsgBoxStyle.Exclamation, Application.ProductName & " " & Application.ProductVersion)
            RCO(rdoRootFolder)
            rdoRootFolder = rdoOldRoot
            Exit Sub
        End If
        Dim rdoCalendars As RDOFolders = rdoRootFolder.Folders
        ' A root without subfolders would leave the calendar list empty, so it is rejected the
        ' same way.
        If rdoCalendars.Count = 0 Then
            MsgBox(rm.GetString("This folder does not contain any subfolder.") & vbCrLf & _
               rm.GetString("Please select the GroupCalendar root folder."), MsgBoxStyle.Exclamation, Application.ProductName & " " & Application.ProductVersion)
            RCO(rdoCalendars)
            RCO(rdoRootFolder)
            rdoRootFolder = rdoOldRoot
            Exit Sub
        End If

        lblCalendarsRootFolder.Text = rdoRootFolder.Name
        ' The entry and store IDs are written together so the same folder can be found again, and
        ' the old calendar selection is cleared because it belonged to the previous root.
        iniFile.Write("Calendars", "RootFolderEID", rdoRootFolder.EntryID)
        iniFile.Write("Calendars", "RootFolderSID", rdoRootFolder.StoreID)
        iniFile.Write("Calendars", "SelectedCalendars", "")
        clbCalendars.Items.Clear()
        Dim rdoCalendar As RDOFolder
        ' Only the names are kept in the list, so each subfolder wrapper is released as soon as
        ' its name is read.
        For Each rdoCalendar In rdoCalendars
            clbCalendars.Items.Add(rdoCalendar.Name)
            RCO(rdoCalendar)
        Next
        RCO(rdoCalendars)
        sCurrentCalendar = ""
        GetIDsfromNames()
        ' The old root is released only here, once the new one has replaced it for good.
        RCO(rdoOldRoot)
    End Sub

#End Region

#Region "Columns Settings: save/restore settings"

    Private Function BackupSelectedColumns() As String
        'Backup selected columns from the CheckedListBox
        Dim sSelectedColumns As String = ""
        Dim I As Integer
        ' The first loop stops at the first checked item, and the second loop resumes after it and
        ' puts "|" before each later match. With A, B, C where A and C are checked, the result is
        ' "A|C". If nothing is checked, the result is "".
        If clbColumns.CheckedItems.Count > 0 Then
            For I = 0 To clbColumns.Items.Count - 1
                If clbColumns.GetItemChecked(I) Then
                    sSelectedColumns = clbColumns.Items.Item(I).ToString
                    Exit For
                End If
            Next
            For I = I + 1 To clbColumns.Items.Count - 1
                If clbColumns.GetItemChecked(I) Then
                    sSelectedColumns = sSelectedColumns & "|" & clbColumns.Items.Item(I).ToString
                End If
            Next
        End If
        Return sSelectedColumns
    End Function

    Private Function BackupUnSelectedColumns() As String
        'Backup unselected columns from the CheckedListBox
        Dim sUnSelectedColumns As String = ""
        Dim I As Integer
        ' Same two-pass join as the selected case, but over unchecked items. With A, B, C where
        ' only B is checked, the result is "A|C".
        If (clbColumns.Items.Count - clbColumns.CheckedItems.Count) > 0 Then
            For I = 0 To clbColumns.Items.Count - 1
                If Not clbColumns.GetItemChecked(I) Then
                    sUnSelectedColumns = clbColumns.Items.Item(I).ToString
                    Exit For
                End If
            Next
            For I = I + 1 To clbColumns.Items.Count - 1
                If Not clbColumns.GetItemChecked(I) Then
                    sUnSelectedColumns = sUnSelectedColumns & "|" & clbColumns.Items.Item(I).ToString
                End If
            Next
        End If
        Return sUnSelectedColumns
    End Function

    Private Function BackupSelectedSortKeys() As String
        'Backup selected sort keys from the CheckedListBox
        Dim sSelectedSortKeys As String = ""
        Dim I As Integer
        ' Builds the checked sort keys with the same first-match-then-append join.
        If clbSortKeys.CheckedItems.Count > 0 Then
            For I = 0 To clbSortKeys.Items.Count - 1
                If clbSortKeys.GetItemChecked(I) Then
                    sSelectedSortKeys = clbSortKeys.Items.Item(I).ToString
                    Exit For
                End If
            Next
            For I = I + 1 To clbSortKeys.Items.Count - 1
                If clbSortKeys.GetItemChecked(I) Then
                    sSelectedSortKeys = sSelectedSortKeys & "|" & clbSortKeys.Items.Item(I).ToString
                End If
            Next
        End If
        Return sSelectedSortKeys
    End Function

    Private Function BackupUnselectedSortKeys() As String
        'Backup unselected sort keys from the CheckedListBox
        Dim sUnselectedSortKeys As String = ""
        Dim I As Integer
        ' Builds the unchecked sort keys in the same way.
        If (clbSortKeys.Items.Count - clbSortKeys.CheckedItems.Count) > 0 Then
            For I = 0 To clbSortKeys.Items.Count - 1
                If Not clbSortKeys.GetItemChecked(I) Then
                    sUnselectedSortKeys = clbSortKeys.Items.Item(I).ToString
                    Exit For
                End If
            Next
            For I = I + 1 To clbSortKeys.Items.Count - 1
                If Not clbSortKeys.GetItemChecked(I) Then
                    sUnselectedSortKeys = sUnselectedSortKeys & "|" & clbSortKeys.Items.Item(I).ToString
                End If
            Next
        End If
        Return sUnselectedSortKeys
    End Function

    Private Sub RestoreSelectedColumns(ByVal sSelectedColumns As String)
        'Restore selected columns into the CheckedListBox
        clbColumns.Items.Clear()
        ' Each "|"-separated name becomes a checked item in stored order, so "A|C" gives A and C,
        ' both checked.
        Dim saItems() As String = Split(sSelectedColumns, "|")
        Dim I As Integer
        For I = 0 To saItems.Length - 1
            clbColumns.Items.Add(saItems(I), True)
        Next
    End Sub

    Private Sub RestoreUnselectedColumns(ByVal sUnselectedColumns As String)
        ' Adds unchecked items after whatever the list already holds, which puts them below the
        ' checked items restored just before.
        Dim saItems() As String = Split(sUnselectedColumns, "|")
        Dim I As Integer
        For I = 0 To saItems.Length - 1
            clbColumns.Items.Add(saItems(I), False)
        Next
    End Sub

    Private Sub RestoreSelectedSortKeys(ByVal sSortKeys As String)
        'Restore selected sort keys into the CheckedListBox
        clbSortKeys.Items.Clear()
        Dim saItems() As String = Split(sSortKeys, "|")
        Dim I As Integer
        ' The list was just cleared, so this loop finds no items to remove.
        For I = 1 To clbSortKeys.Items.Count
            clbSortKeys.Items.RemoveAt(0)
        Next
        ' Each stored sort key is added back as a checked item in its saved order.
        For I = 0 To saItems.Length - 1
            clbSortKeys.Items.Add(saItems(I), True)
        Next
    End Sub

#End Region

End Class
