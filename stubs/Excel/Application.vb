' STAND-IN for Excel, a host program this machine lacks. CreateObject("Excel.Application") finds
' this class by its full name. It holds only the members that RaldaBex calls late bound: it keeps
' the cells of one sheet, really sorts them, writes the sheet as an HTML table on SaveAs (Excel
' opens such a table saved as .xls) and, having no printer, "prints" the rows as text to the file
' named by the environment variable EXCEL_PRINTER, else to standard output.
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Net
Imports System.Text.RegularExpressions

Namespace Excel

    Public Class Application
        Public ReadOnly Workbooks As New Workbooks(Me)
        Public Selection As Object
        ''' <summary>
        ''' Version is fixed here, while real Excel reports the version that is installed, so
        ''' callers that branch on it always take the 12-and-later path.
        ''' </summary>
        Public ReadOnly Version As String = "16.0"

        ''' <summary>
        ''' Quit does nothing in this stub, whereas Excel closes its application.
        ''' </summary>
        Public Sub Quit()
        End Sub
    End Class

    Public Class Workbooks
        Private xlApplication As Application

        Friend Sub New(ByVal application As Application)
            xlApplication = application
        End Sub

        Public Function Add() As Workbook
            Return New Workbook(New Worksheet(xlApplication))
        End Function

        ''' <summary>
        ''' Reads back a sheet that SaveAs wrote.
        ''' </summary>
        Public Function Open(ByVal Filename As String) As Workbook
            Dim xlWorksheet As New Worksheet(xlApplication)
            Dim iRow As Integer = 0
            For Each mRow As Match In Regex.Matches(File.ReadAllText(Filename), "<tr>(.*?)</tr>", RegexOptions.Singleline)
                iRow += 1
                Dim iColumn As Integer = 1
                For Each mCell As Match In Regex.Matches(mRow.Groups(1).Value, "<td(?: colspan=""(\d+)"")?[^>]*>(.*?)</td>", RegexOptions.Singleline)
                    Dim iSpan As Integer = If(mCell.Groups(1).Success, CInt(mCell.Groups(1).Value), 1)
                    xlWorksheet.Cells(New Cell(iRow, iColumn)) = WebUtility.HtmlDecode(mCell.Groups(2).Value)
                    If iSpan > 1 Then xlWorksheet.Merged.Add(New Range(xlWorksheet, iRow, iColumn, iRow, iColumn + iSpan - 1))
                    iColumn += iSpan
                Next
            Next
            Return New Workbook(xlWorksheet)
        End Function
    End Class

    Public Class Workbook
        Private xlWorksheet As Worksheet

        Friend Sub New(ByVal worksheet As Worksheet)
            xlWorksheet = worksheet
        End Sub

        ''' <summary>
        ''' Index is ignored and the one sheet is always returned, unlike Excel, where each index
        ''' selects a different worksheet of the workbook.
        ''' </summary>
        Public Function Worksheets(ByVal Index As Object) As Worksheet
            Return xlWorksheet
        End Function

        ''' <summary>
        ''' Prints each row as its cells' text separated by tabs.
        ''' </summary>
        Public Sub PrintOut()
            Dim sText As String = String.Join(Environment.NewLine, xlWorksheet.Rows.Select(Function(r) String.Join(vbTab, r))) & Environment.NewLine
            Dim sPrinter As String = Environment.GetEnvironmentVariable("EXCEL_PRINTER")
            If String.IsNullOrEmpty(sPrinter) Then
                Console.Out.Write(sText)
            Else
                File.AppendAllText(sPrinter, sText)
            End If
        End Sub

        ''' <summary>
        ''' SaveChanges is ignored and nothing is closed, unlike Excel's Workbook.Close.
        ''' </summary>
        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
        End Sub
    End Class

    Friend Structure Cell
        Public Row As Integer
        Public Column As Integer

        Public Sub New(ByVal row As Integer, ByVal column As Integer)
            Me.Row = row
            Me.Column = column
        End Sub
    End Structure

    Public Class Worksheet
        Friend xlApplication As Application
        Friend Cells As New Dictionary(Of Cell, Object)
        Friend Colors As New Dictionary(Of Cell, Integer)
        Friend Merged As New List(Of Range)

        Friend Sub New(ByVal application As Application)
            xlApplication = application
        End Sub

        Public Sub Activate()
        End Sub

        ''' <summary>
        ''' "A1", "A4:C4", or two corner cells given as addresses or ranges.
        ''' </summary>
        Public Function Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Range
            If TypeOf Cell1 Is String AndAlso CStr(Cell1).Contains(":") Then
                Dim saCells() As String = CStr(Cell1).Split(":"c)
                Return Range(saCells(0), saCells(1))
            End If
            Dim c1 As Cell = Address(Cell1)
            Dim c2 As Cell = If(Cell2 Is Nothing OrElse TypeOf Cell2 Is Reflection.Missing, c1, Address(Cell2))
            Return New Range(Me, c1.Row, c1.Column, c2.Row, c2.Column)
        End Function

        Public Function Columns(ByVal Index As String) As Range
            Dim saColumns() As String = Index.Split(":"c)
            Return New Range(Me, 1, Address(saColumns(0) & "1").Column, Integer.MaxValue, Address(saColumns.Last & "1").Column)
        End Function

        Private Function Address(ByVal oCell As Object) As Cell
            If TypeOf oCell Is Range Then Return New Cell(CType(oCell, Range).Row1, CType(oCell, Range).Column1)
            Dim m As Match = Regex.Match(CStr(oCell).ToUpperInvariant, "^([A-Z]+)(\d+)$")
            Dim iColumn As Integer = m.Groups(1).Value.Aggregate(0, Function(n, c) n * 26 + AscW(c) - 64)
            Return New Cell(CInt(m.Groups(2).Value), iColumn)
        End Function

        ''' <summary>
        ''' The used rows, each as the text of its cells from column A to the last used column.
        ''' </summary>
        Friend Function Rows() As List(Of String())
            Dim lRows As New List(Of String())
            If Cells.Count = 0 Then Return lRows
            Dim iColumns As Integer = Cells.Keys.Max(Function(c) c.Column)
            For iRow As Integer = 1 To Cells.Keys.Max(Function(c) c.Row)
                Dim r As Integer = iRow
                lRows.Add(Enumerable.Range(1, iColumns).Select(Function(c) Text(New Cell(r, c))).ToArray)
            Next
            Return lRows
        End Function

        Friend Function Text(ByVal c As Cell) As String
            Dim oValue As Object = Nothing
            Cells.TryGetValue(c, oValue)
            Return If(oValue Is Nothing, "", oValue.ToString)
        End Function

        ''' <summary>
        ''' Writes the sheet as an HTML table, whatever the format: merged cells become colspans,
        ''' and the grey (15) and blue (37) fills background colours.
        ''' </summary>
        Public Sub SaveAs(ByVal Filename As String, Optional ByVal FileFormat As Object = Nothing)
            Using sw As New StreamWriter(Filename)
                sw.WriteLine("<html><head><meta charset=""utf-8""></head><body><table border=""1"">")
                Dim lRows As List(Of String()) = Rows()
                For iRow As Integer = 1 To lRows.Count
                    sw.Write("<tr>")
                    Dim iColumn As Integer = 1
                    While iColumn <= lRows(iRow - 1).Length
                        Dim r As Integer = iRow, c As Integer = iColumn
                        Dim xlMerge As Range = Merged.FirstOrDefault(Function(m) m.Row1 <= r AndAlso r <= m.Row2 AndAlso m.Column1 = c)
                        Dim iSpan As Integer = If(xlMerge Is Nothing, 1, xlMerge.Column2 - xlMerge.Column1 + 1)
                        Dim iColor As Integer
                        Colors.TryGetValue(New Cell(r, c), iColor)
                        sw.Write("<td" & If(iSpan > 1, " colspan=""" & iSpan & """", "") & If(iColor = 15, " bgcolor=""#c0c0c0""", If(iColor = 37, " bgcolor=""#99ccff""", "")) & ">" & WebUtility.HtmlEncode(lRows(iRow - 1)(iColumn - 1)) & "</td>")
                        iColumn += iSpan
                    End While
                    sw.WriteLine("</tr>")
                Next
                sw.WriteLine("</table></body></html>")
            End Using
        End Sub
    End Class

    Public Class Range
        Private xlWorksheet As Worksheet
        Friend Row1, Column1, Row2, Column2 As Integer
        Public HorizontalAlignment As Object
        Public VerticalAlignment As Object

        Friend Sub New(ByVal worksheet As Worksheet, ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer)
            xlWorksheet = worksheet
            Row1 = r1 : Column1 = c1 : Row2 = r2 : Column2 = c2
        End Sub

        ''' <summary>
        ''' Reading gives the cell's text as a string, or "" when the cell is empty, whereas Excel
        ''' returns the stored value with its type, such as a number or a date.
        ''' </summary>
        Public Property Value As Object
            Get
                Return xlWorksheet.Text(New Cell(Row1, Column1))
            End Get
            Set(ByVal value As Object)
                xlWorksheet.Cells(New Cell(Row1, Column1)) = value
            End Set
        End Property

        Public Sub [Select]()
            xlWorksheet.xlApplication.Selection = Me
        End Sub

        Public ReadOnly Property Interior As Interior
            Get
                Return New Interior(Me)
            End Get
        End Property

        Friend Sub SetColor(ByVal iColor As Integer)
            For r As Integer = Row1 To Row2
                For c As Integer = Column1 To Column2
                    xlWorksheet.Colors(New Cell(r, c)) = iColor
                Next
            Next
        End Sub

        ''' <summary>
        ''' Each call returns a new Border that is not tied to the range, so line styles, weights
        ''' and colours set on it are lost, while Excel draws them on the cells.
        ''' </summary>
        Public Function Borders(ByVal Index As Integer) As Border
            Return New Border
        End Function

        Public Sub Merge()
            xlWorksheet.Merged.Add(Me)
        End Sub

        ''' <summary>
        ''' AutoFit leaves column widths unchanged here, while Excel sizes each column to fit its
        ''' contents.
        ''' </summary>
        Public Sub AutoFit()
        End Sub

        ''' <summary>
        ''' Sorts the rows of the range ascending by the columns of up to three key cells, comparing
        ''' numbers and dates by value and other text without regard to case.
        ''' </summary>
        Public Sub Sort(Optional ByVal Key1 As Object = Nothing, Optional ByVal Order1 As Object = Nothing, Optional ByVal Key2 As Object = Nothing, Optional ByVal Type As Object = Nothing, Optional ByVal Order2 As Object = Nothing, Optional ByVal Key3 As Object = Nothing)
            Dim iKeys() As Integer = {Key1, Key2, Key3}.OfType(Of Range).Select(Function(k) k.Column1).ToArray
            Dim lRows As New List(Of Object())
            For r As Integer = Row1 To Row2
                Dim iRow As Integer = r
                lRows.Add(Enumerable.Range(Column1, Column2 - Column1 + 1).Select(Function(c) CObj(xlWorksheet.Text(New Cell(iRow, c)))).ToArray)
            Next
            Dim lSorted As List(Of Object()) = lRows.OrderBy(Function(r) r, New RowComparer(iKeys.Select(Function(k) k - Column1).ToArray)).ToList
            For r As Integer = 0 To lSorted.Count - 1
                For c As Integer = 0 To Column2 - Column1
                    xlWorksheet.Cells(New Cell(Row1 + r, Column1 + c)) = lSorted(r)(c)
                Next
            Next
        End Sub

        Private Class RowComparer
            Implements IComparer(Of Object())
            Private iKeys() As Integer

            Public Sub New(ByVal keys() As Integer)
                iKeys = keys
            End Sub

            Public Function Compare(ByVal x() As Object, ByVal y() As Object) As Integer Implements IComparer(Of Object()).Compare
                For Each k As Integer In iKeys
                    Dim sx As String = CStr(x(k)), sy As String = CStr(y(k))
                    Dim dx, dy As Double, tx, ty As Date, iResult As Integer
                    If Double.TryParse(sx, dx) AndAlso Double.TryParse(sy, dy) Then
                        iResult = dx.CompareTo(dy)
                    ElseIf Date.TryParse(sx, tx) AndAlso Date.TryParse(sy, ty) Then
                        iResult = tx.CompareTo(ty)
                    Else
                        iResult = String.Compare(sx, sy, StringComparison.CurrentCultureIgnoreCase)
                    End If
                    If iResult <> 0 Then Return iResult
                Next
                Return 0
            End Function
        End Class
    End Class

    Public Class Interior
        Private xlRange As Range
        ''' <summary>
        ''' Pattern is stored but has no effect on output, unlike Excel, where it sets the fill
        ''' pattern.
        ''' </summary>
        Public Pattern As Object

        Friend Sub New(ByVal range As Range)
            xlRange = range
        End Sub

        Public WriteOnly Property ColorIndex As Integer
            Set(ByVal value As Integer)
                xlRange.SetColor(value)
            End Set
        End Property
    End Class

    Public Class Border
        Public LineStyle As Object
        Public Weight As Object
        Public ColorIndex As Object
    End Class

End Namespace
