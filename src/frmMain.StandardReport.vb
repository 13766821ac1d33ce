' Builds an Excel report from the calendar names, appointment strings, checked columns and sort
' keys held on the form, then saves it to the temp folder. The temp files are an HTML copy and an
' XLS copy, and the shared base name of both stays in sTempFileNameWithoutExtension after the
' call. The method fills the title rows, header row and data rows in that order, then formats,
' merges and sorts them. Sorting and merging rely on that order because they reuse the row and
' column counts left by the loops. It returns False only when Excel cannot be started, and True
' after both saves.
Imports System.IO
Imports System.Globalization
Imports Redemption

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Function ExportStandardAppointmentsToExcel() As Boolean
        Dim i As Integer
        Dim j As Integer
        ' CreateObject throws when Excel is missing or can't start, which counts as Nothing.
        Try
            xlApplication = CreateObject("Excel.Application")
        Catch ex As Exception
            xlApplication = Nothing
        End Try
        If xlApplication Is Nothing Then
            MsgBox(rm.GetString("Failed to start Excel."), MsgBoxStyle.Critical, Application.ProductName & " " & Application.ProductVersion & " " & Application.ProductVersion)
            Return False
        End If
        xlWorkbook = xlApplication.Workbooks.Add
        xlWorksheet = xlWorkbook.Worksheets(1)
        xlWorksheet.Activate()
        Dim sTitle As String = ""
        If alCalendars.Count = 1 Then
            sTitle = rm.GetString("Standard report for calendar")
        Else
            sTitle = rm.GetString("Standard report for calendars")
        End If
        ' alCalendars(0) needs at least one calendar; with "Work" and "Home" the title becomes the
        ' plural text, then ": Work, Home".
        sTitle = sTitle & rm.GetString(":") & " " & alCalendars(0).ToString
        For i = 1 To alCalendars.Count - 1
            sTitle = sTitle & ", " & alCalendars(i).ToString
        Next
        xlWorksheet.Range("A1").Value = sTitle
        xlWorksheet.Range("A2").Value = rm.GetString("Period") & rm.GetString(":") & " " & FormatDateTime(CDate(dtpFrom.Text), DateFormat.ShortDate) & "-" & FormatDateTime(CDate(dtpTo.Text), DateFormat.ShortDate)
        xlWorksheet.Range("A3").Value = ""

        Dim sValue As String = ""
        Dim sItem As String = ""
        Dim iCols As Integer
        For iCols = 0 To clbColumns.CheckedItems.Count - 1
            sItem = clbColumns.CheckedItems(iCols).ToString
            ' Built-in column names become their own headers, while the CustomField entries take
            ' the captions typed into tbItem1 to tbItem4.
            Select Case sItem
                Case rm.GetString("Date"), rm.GetString("Start"), rm.GetString("End"), rm.GetString("Subject"), rm.GetString("Location"), rm.GetString("Body"), rm.GetString("BusyStatus"), rm.GetString("Name")
                    sValue = clbColumns.CheckedItems(iCols).ToString
                Case rm.GetString("Calendar")
                    sValue = rm.GetString("Calendar")
                Case rm.GetString("CustomField1")
                    sValue = tbItem1.Text
                Case rm.GetString("CustomField2")
                    sValue = tbItem2.Text
                Case rm.GetString("CustomField3")
                    sValue = tbItem3.Text
                Case rm.GetString("CustomField4")
                    sValue = tbItem4.Text
            End Select
            ' Column letters come from Chr(65 + index), so index 0 gives "A" and index 3 gives
            ' "D"; only single letters are produced.
            xlWorksheet.Range(Chr(65 + iCols) & "4").Value = sValue
        Next

        ' After the loop iCols equals the checked count, so four checked columns select "A4:D4".
        xlWorksheet.Range("A4:" & Chr(65 + iCols - 1) & "4").Select()
        With xlApplication.Selection
            .Interior.ColorIndex = 15
            .Interior.Pattern = 1
            .HorizontalAlignment = -4108
        End With

        Dim iRows As Integer
        For iRows = 0 To alAppointments.Count - 1
            ' Each appointment string holds one field per column separated by "¤", and appointment
            ' iRows lands on row 5 + iRows, so the third appointment fills row 7.
            Dim saList() As String = Split(alAppointments.Item(iRows).ToString, "¤")
            For j = 0 To saList.Length - 1
                xlWorksheet.Range(Chr(65 + j) & (5 + iRows)).Value = saList(j)
            Next
            ' DoEvents keeps the form repainting while many rows are written.
            Application.DoEvents()
        Next

        ' After the loops j holds the last appointment's field count and iRows the appointment
        ' count, so 10 appointments of 5 fields select "A4:E14".
        xlWorksheet.Range("A4:" & Chr(65 + j - 1) & (5 + iRows - 1)).Select()
        With xlApplication.Selection
            ' Border indexes 5 and 6 are the diagonals and get no line, while 7 to 12 are the four
            ' edges and the inside lines.
            .Borders(5).LineStyle = -4142
            .Borders(6).LineStyle = -4142
            .Borders(7).LineStyle = 1
            .Borders(7).Weight = 2
            .Borders(7).ColorIndex = -4105
            .Borders(8).LineStyle = 1
            .Borders(8).Weight = 2
            .Borders(8).ColorIndex = -4105
            .Borders(9).LineStyle = 1
            .Borders(9).Weight = 2
            .Borders(9).ColorIndex = -4105
            .Borders(10).LineStyle = 1
            .Borders(10).Weight = 2
            .Borders(10).ColorIndex = -4105
            .Borders(11).LineStyle = 1
            .Borders(11).Weight = 2
            .Borders(11).ColorIndex = -4105
            .Borders(12).LineStyle = 1
            .Borders(12).Weight = 2
            .Borders(12).ColorIndex = -4105
            .VerticalAlignment = -4160
        End With

        ' The header width comes from the checked columns, and the title rows are merged across
        ' it.
        Dim iCol As Integer = clbColumns.CheckedItems.Count
        xlWorksheet.Range("A1:" & Chr(65 + iCol - 1) & "1").Merge()
        xlWorksheet.Range("A2:" & Chr(65 + iCol - 1) & "2").Merge()
        xlWorksheet.Columns("A:" & Chr(65 + iCol - 1)).AutoFit()

        ' Range.Sort takes at most three keys, so only the first three checked keys are used.
        Dim iItems As Integer = Math.Min(clbSortKeys.CheckedItems.Count, 3)
        If iItems > 0 Then
            ' The keys are passed as its 1st, 3rd and 6th arguments (Key1, Key2, Key3).
            Dim oSortKeys(3) As Object
            ' The sort range starts at row 5, so the header row stays in place.
            Dim oDataRange As Object = xlWorksheet.Range("A5", Chr(65 + iCol - 1) & (5 + alAppointments.Count - 1))
            oDataRange.Select()
            For i = 0 To iItems - 1
                For j = 0 To clbColumns.CheckedItems.Count - 1
                    ' A sort key is matched to its column by display text, and its key cell is the
                    ' first data cell of that column.
                    If clbColumns.CheckedItems(j).ToString = clbSortKeys.CheckedItems(i).ToString Then
                        oSortKeys(i) = xlWorksheet.Range(Chr(65 + j) & "5")
                        Exit For
                    End If
                Next
            Next
            Select Case iItems
                Case 1
                    oDataRange.Sort(oSortKeys(0))
                Case 2
                    oDataRange.Sort(oSortKeys(0), , oSortKeys(1))
                Case 3
                    oDataRange.Sort(oSortKeys(0), , oSortKeys(1), , , oSortKeys(2))
            End Select
        End If
        xlWorksheet.Range("A1:A2").Select()

        Dim tempFileName As String
        ' GetTempFileName creates an empty .tmp file, and its name gives a unique base for the
        ' .html and .xls copies; with base "tmp3A1" the files are tmp3A1.html and tmp3A1.xls.
        sTempFileNameWithoutExtension = System.IO.Path.GetTempPath & System.IO.Path.GetFileNameWithoutExtension(System.IO.Path.GetTempFileName)
        tempFileName = sTempFileNameWithoutExtension & ".html"
        If File.Exists(tempFileName) Then File.Delete(tempFileName)
        ' The worksheet is saved as HTML first, then saved again as a workbook under the .xls
        ' name.
        xlWorksheet.SaveAs(tempFileName, 44)

        tempFileName = sTempFileNameWithoutExtension & ".xls"
        If File.Exists(tempFileName) Then File.Delete(tempFileName)
        ' Excel 12.0 and later save as format 56, and earlier versions save as format 43.
        Select Case Val(xlApplication.Version.ToString)
            Case Is >= 12
                xlWorksheet.SaveAs(tempFileName, 56)
            Case Else
                xlWorksheet.SaveAs(tempFileName, 43)
        End Select
        ' The empty file made by GetTempFileName is no longer needed.
        File.Delete(sTempFileNameWithoutExtension & ".tmp")

        ' The worksheet and workbook are passed to RCO before Quit, and the application object is
        ' passed to RCO only after Quit.
        RCO(xlWorksheet)
        RCO(xlWorkbook)
        xlApplication.Quit()
        RCO(xlApplication)

        Return True
    End Function

End Class
