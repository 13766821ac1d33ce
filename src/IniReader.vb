Imports System.IO

''' <summary>
''' Reads and writes the program's INI file in managed code. Every call reads the file afresh and
''' every write saves it at once, keeping the other sections and keys as they are.
''' </summary>
Public Class IniReader

    Private sPath As String

    Public Sub New(ByVal path As String)
        sPath = path
    End Sub

    Public Function ReadString(ByVal section As String, ByVal key As String, Optional ByVal defaultValue As String = "") As String
        Dim alLines As ArrayList = ReadLines()
        Dim i As Integer = FindKey(alLines, section, key)
        If i < 0 Then Return defaultValue
        Dim sLine As String = alLines(i).ToString
        Return sLine.Substring(sLine.IndexOf("=") + 1)
    End Function

    Public Function ReadInteger(ByVal section As String, ByVal key As String, Optional ByVal defaultValue As Integer = 0) As Integer
        Dim iValue As Integer
        If Integer.TryParse(ReadString(section, key, ""), iValue) Then Return iValue
        Return defaultValue
    End Function

    ''' <summary>
    ''' The form passes Strings and Integers; with Option Strict Off an Integer arrives as its text.
    ''' </summary>
    Public Sub Write(ByVal section As String, ByVal key As String, ByVal value As String)
        Dim alLines As ArrayList = ReadLines()
        Dim i As Integer = FindKey(alLines, section, key)
        If i >= 0 Then
            alLines(i) = key & "=" & value
        Else
            i = FindSection(alLines, section)
            If i < 0 Then
                alLines.Add("[" & section & "]")
                i = alLines.Count - 1
            End If
            ' The new key goes after the last key of its section.
            Dim j As Integer = i + 1
            While j < alLines.Count AndAlso Not alLines(j).ToString.StartsWith("[")
                j += 1
            End While
            alLines.Insert(j, key & "=" & value)
        End If
        SaveLines(alLines)
    End Sub

    Public Sub DeleteSection(ByVal section As String)
        Dim alLines As ArrayList = ReadLines()
        Dim i As Integer = FindSection(alLines, section)
        If i < 0 Then Exit Sub
        Do
            alLines.RemoveAt(i)
        Loop While i < alLines.Count AndAlso Not alLines(i).ToString.StartsWith("[")
        SaveLines(alLines)
    End Sub

    Private Function ReadLines() As ArrayList
        If Not File.Exists(sPath) Then Return New ArrayList
        Return New ArrayList(File.ReadAllLines(sPath, System.Text.Encoding.UTF8))
    End Function

    Private Sub SaveLines(ByVal alLines As ArrayList)
        File.WriteAllLines(sPath, CType(alLines.ToArray(GetType(String)), String()), System.Text.Encoding.UTF8)
    End Sub

    Private Function FindSection(ByVal alLines As ArrayList, ByVal section As String) As Integer
        Return alLines.IndexOf("[" & section & "]")
    End Function

    ''' <summary>
    ''' Returns the line index of the key inside the section, or -1 when either is missing.
    ''' </summary>
    Private Function FindKey(ByVal alLines As ArrayList, ByVal section As String, ByVal key As String) As Integer
        Dim i As Integer = FindSection(alLines, section)
        If i < 0 Then Return -1
        For i = i + 1 To alLines.Count - 1
            Dim sLine As String = alLines(i).ToString
            If sLine.StartsWith("[") Then Exit For
            If sLine.StartsWith(key & "=", StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return -1
    End Function

End Class
