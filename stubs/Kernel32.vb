' Stand-in for the INI functions of Windows' KERNEL32.DLL (GetPrivateProfileString,
' GetPrivateProfileInt, WritePrivateProfileString), which cannot be loaded under Mono.
' It reads and writes the INI file itself: "[section]" lines and "key=value" lines, names
' compared without regard to case.
Imports System.IO
Imports System.Text

Module Kernel32

    Public Function GetPrivateProfileString(ByVal lpAppName As String, _
     ByVal lpKeyName As String, _
     ByVal lpDefault As String, _
     ByVal lpReturnedString As StringBuilder, _
     ByVal nSize As Integer, _
     ByVal lpFileName As String) As Integer
        ' Unlike Windows, quotes around a value are kept, and a Nothing lpAppName or lpKeyName
        ' gives the default instead of a list of section or key names.
        Dim value As String = find_value(lpAppName, lpKeyName, lpFileName)
        If value Is Nothing Then value = If(lpDefault, "")
        If value.Length > nSize - 1 Then value = value.Substring(0, nSize - 1)

        lpReturnedString.Length = 0
        lpReturnedString.Append(value)
        Return value.Length
    End Function

    Public Function GetPrivateProfileInt(ByVal lpAppName As String, _
     ByVal lpKeyName As String, _
     ByVal nDefault As Integer, _
     ByVal lpFileName As String) As Integer
        ' A negative value is returned as it is, where Windows gives 0.
        Dim value As String = find_value(lpAppName, lpKeyName, lpFileName)
        If value Is Nothing Then Return nDefault
        ' Like Windows, the leading digits count and anything else gives 0.
        Return CInt(Val(value))
    End Function

    Public Function WritePrivateProfileString(ByVal lpAppName As String, _
     ByVal lpKeyName As String, _
     ByVal lpString As String, _
     ByVal lpFileName As String) As Integer
        Dim lines As New List(Of String)
        If File.Exists(lpFileName) Then lines.AddRange(File.ReadAllLines(lpFileName))

        ' A Nothing lpKeyName or lpString is written as a key line here, where Windows deletes the
        ' section or the key.
        Dim entry As String = lpKeyName & "=" & lpString
        Dim sect As Integer = -1, last As Integer = -1
        For i As Integer = 0 To lines.Count - 1
            Dim name As String = section_name(lines(i))
            If name IsNot Nothing Then
                If sect >= 0 Then Exit For
                If String.Equals(name, lpAppName, StringComparison.OrdinalIgnoreCase) Then sect = i : last = i
            ElseIf sect >= 0 Then
                If String.Equals(key_name(lines(i)), lpKeyName, StringComparison.OrdinalIgnoreCase) Then
                    lines(i) = entry
                    File.WriteAllLines(lpFileName, lines)
                    Return 1
                End If
                If lines(i).Trim() <> "" Then last = i
            End If
        Next

        If sect < 0 Then
            lines.Add("[" & lpAppName & "]")
            lines.Add(entry)
        Else
            lines.Insert(last + 1, entry)
        End If
        File.WriteAllLines(lpFileName, lines)
        Return 1
    End Function

    ''' <summary>
    ''' The value of key in section, trimmed, or Nothing when the file, section or key is missing.
    ''' </summary>
    Private Function find_value(ByVal section As String, ByVal key As String, ByVal fname As String) As String
        If Not File.Exists(fname) Then Return Nothing

        Dim inside As Boolean = False
        For Each line As String In File.ReadAllLines(fname)
            Dim name As String = section_name(line)
            If name IsNot Nothing Then
                inside = String.Equals(name, section, StringComparison.OrdinalIgnoreCase)
            ElseIf inside AndAlso String.Equals(key_name(line), key, StringComparison.OrdinalIgnoreCase) Then
                Return line.Substring(line.IndexOf("="c) + 1).Trim()
            End If
        Next
        Return Nothing
    End Function

    Private Function section_name(ByVal line As String) As String
        line = line.Trim()
        If line.StartsWith("[") AndAlso line.EndsWith("]") Then Return line.Substring(1, line.Length - 2).Trim()
        Return Nothing
    End Function

    Private Function key_name(ByVal line As String) As String
        Dim idx As Integer = line.IndexOf("="c)
        If idx < 0 OrElse line.TrimStart().StartsWith(";") Then Return Nothing
        Return line.Substring(0, idx).Trim()
    End Function

End Module
