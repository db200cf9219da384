' Stand-in for the two INI functions of kernel32.dll, a Windows DLL that Mono does not have.
' It reads and writes the INI file itself: "[section]" lines and "key=value" lines below them,
' with section and key names matched regardless of case, in the system's ANSI code page.
Module Kernel32

    ''' <summary>
    ''' Copies the value of the key, or lpDefault when the file, section or key is missing, into
    ''' lpReturnedString, cut to nSize - 1 characters. Returns the number of characters copied.
    ''' </summary>
    Function GetPrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As Text.StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        Dim lines As List(Of String) = ReadIni(lpFileName)
        Dim i As Integer = FindKey(lines, lpApplicationName, lpKeyName, Nothing)
        Dim value As String = lpDefault & ""

        If i >= 0 Then value = lines(i).Substring(lines(i).IndexOf("=") + 1).Trim()
        If value.Length > nSize - 1 Then value = value.Substring(0, nSize - 1)

        lpReturnedString.Length = 0
        lpReturnedString.Append(value)
        Return value.Length
    End Function

    ''' <summary>
    ''' Replaces the value of the key, or adds the key to its section, or the section to the end
    ''' of the file, creating the file when it is missing. Returns 1.
    ''' </summary>
    Function WritePrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
        Dim lines As List(Of String) = ReadIni(lpFileName)
        Dim sectionEnd As Integer
        Dim i As Integer = FindKey(lines, lpApplicationName, lpKeyName, sectionEnd)
        Dim line As String = lpKeyName & "=" & lpString

        If i >= 0 Then
            lines(i) = line
        ElseIf sectionEnd >= 0 Then
            lines.Insert(sectionEnd, line)
        Else
            lines.Add("[" & lpApplicationName & "]")
            lines.Add(line)
        End If

        IO.File.WriteAllLines(lpFileName, lines, Text.Encoding.Default)
        Return 1
    End Function

    Private Function ReadIni(ByVal fileName As String) As List(Of String)
        ' Opening, unlike File.Exists, finds the file regardless of case under MONO_IOMAP.
        Try
            Return New List(Of String)(IO.File.ReadAllLines(fileName, Text.Encoding.Default))
        Catch ex As IO.IOException
            Return New List(Of String)
        End Try
    End Function

    ''' <summary>
    ''' Returns the index of the key's line in the section, or -1. sectionEnd is set to the index
    ''' after the section's last non-blank line, or -1 when the section is missing.
    ''' </summary>
    Private Function FindKey(ByVal lines As List(Of String), ByVal section As String, ByVal key As String, ByRef sectionEnd As Integer) As Integer
        Dim inSection As Boolean = False
        Dim line As String
        Dim eq As Integer

        sectionEnd = -1
        For i As Integer = 0 To lines.Count - 1
            line = lines(i).Trim()
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                inSection = String.Equals(line.Substring(1, line.Length - 2).Trim(), section, StringComparison.OrdinalIgnoreCase)
                If inSection Then sectionEnd = i + 1
            ElseIf inSection AndAlso line <> "" Then
                sectionEnd = i + 1
                eq = line.IndexOf("=")
                If eq > 0 AndAlso String.Equals(line.Substring(0, eq).Trim(), key, StringComparison.OrdinalIgnoreCase) Then Return i
            End If
        Next

        Return -1
    End Function

End Module
