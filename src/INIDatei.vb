Imports System.IO

' Reads and writes INI files in the way of the Windows calls of the same names.
Module INIDatei

    'Hands the key's value, or the default, back through strReturn, cut to nSize - 1 characters
    Public Function GetPrivateProfileString(ByVal strSection As String,
                                            ByVal strKey As String,
                                            ByVal strDefault As String,
                                            ByRef strReturn As String,
                                            ByVal nSize As Integer,
                                            ByVal strFile As String) As Integer

        Dim lines As List(Of String) = ReadLines(strFile)
        Dim sectionEnd As Integer
        Dim index As Integer = FindKey(lines, strSection, strKey, sectionEnd)
        Dim value As String = strDefault
        If index >= 0 Then value = lines(index).Substring(lines(index).IndexOf("="c) + 1).Trim()
        If value.Length > nSize - 1 Then value = value.Substring(0, nSize - 1)

        strReturn = value
        Return value.Length
    End Function

    'Sets the key in the section; returns 0 when the file could not be written
    Public Function WritePrivateProfileString(ByVal strSection As String,
                                              ByVal strKey As String,
                                              ByVal strValue As String,
                                              ByVal strFile As String) As Integer

        Dim lines As List(Of String) = ReadLines(strFile)
        Dim sectionEnd As Integer
        Dim index As Integer = FindKey(lines, strSection, strKey, sectionEnd)
        Dim entry As String = strKey & "=" & strValue

        If index >= 0 Then
            lines(index) = entry
        ElseIf sectionEnd >= 0 Then
            lines.Insert(sectionEnd, entry)
        Else
            lines.Add("[" & strSection & "]")
            lines.Add(entry)
        End If

        Try
            File.WriteAllLines(strFile, lines)
            Return 1
        Catch ex As Exception
            Return 0
        End Try
    End Function

    'A missing file reads as an empty one
    Private Function ReadLines(ByVal strFile As String) As List(Of String)
        Try
            Return New List(Of String)(File.ReadAllLines(strFile))
        Catch ex As IOException
            Return New List(Of String)
        End Try
    End Function

    'Returns the line of the key, or -1; sectionEnd is the line after the section's last entry, or -1
    Private Function FindKey(ByVal lines As List(Of String),
                             ByVal strSection As String,
                             ByVal strKey As String,
                             ByRef sectionEnd As Integer) As Integer

        Dim inSection As Boolean = False
        sectionEnd = -1
        For i As Integer = 0 To lines.Count - 1
            Dim line As String = lines(i).Trim()
            Dim pos As Integer = line.IndexOf("="c)
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                inSection = SameName(line.Substring(1, line.Length - 2), strSection)
                If inSection Then sectionEnd = i + 1
            ElseIf inSection AndAlso line.Length > 0 Then
                sectionEnd = i + 1
                If pos >= 0 AndAlso SameName(line.Substring(0, pos), strKey) Then Return i
            End If
        Next
        Return -1
    End Function

    Private Function SameName(ByVal a As String, ByVal b As String) As Boolean
        Return String.Equals(a.Trim(), b.Trim(), StringComparison.OrdinalIgnoreCase)
    End Function

End Module
