''' <summary>
''' Reads and writes an INI text file ([section], key=value) in plain managed code.
''' </summary>
Public Class ClsIni
    ''' <summary>
    ''' Full path of the INI file; every read and write reopens the file, and nothing is cached
    ''' between calls.
    ''' </summary>
    Private ReadOnly iniPath As String

    Public Sub New(ByVal path As String)
        iniPath = path
    End Sub

    Private Function ReadLines() As List(Of String)
        ' A missing file reads as no lines, so GetProfileString returns its default and
        ' WriteProfileString creates the file with a new section.
        If Not IO.File.Exists(iniPath) Then Return New List(Of String)
        Return IO.File.ReadAllLines(iniPath).ToList()
    End Function

    ' セクション見出しならその名前、そうでなければ Nothing
    Private Shared Function SectionOf(ByVal line As String) As String
        Dim t As String = line.Trim()
        ' Surrounding spaces are trimmed on both sides, so "  [ Settings ] " yields "Settings".
        If t.StartsWith("[") AndAlso t.EndsWith("]") Then Return t.Substring(1, t.Length - 2).Trim()
        Return Nothing
    End Function

    ' key=value 行が key のものか
    Private Shared Function IsKey(ByVal line As String, ByVal key As String) As Boolean
        Dim p As Integer = line.IndexOf("="c)
        ' The check p > 0 rejects lines that have no '=' or that start with '='. The key part is
        ' trimmed and compared without case, so " savepath = x" matches "SavePath".
        Return p > 0 AndAlso String.Equals(line.Substring(0, p).Trim(), key, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function GetProfileString(ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
        Dim inSection As Boolean = False
        For Each line As String In ReadLines()
            Dim name As String = SectionOf(line)
            If name IsNot Nothing Then
                ' Each heading resets the flag, so a section name that appears twice is searched
                ' in both places, and the first matching key wins.
                inSection = String.Equals(name, section, StringComparison.OrdinalIgnoreCase)
            ElseIf inSection AndAlso IsKey(line, key) Then
                ' Everything after the first '=' is taken, so a value may itself contain '='.
                Return line.Substring(line.IndexOf("="c) + 1).Trim()
            End If
        Next
        Return defaultValue
    End Function

    Public Sub WriteProfileString(ByVal section As String, ByVal key As String, ByVal value As String)
        Dim lines As List(Of String) = ReadLines()
        ' Stays -1 until the section is found, then tracks the index just after that section's
        ' last non-blank line.
        Dim insertAt As Integer = -1
        For i As Integer = 0 To lines.Count - 1
            Dim name As String = SectionOf(lines(i))
            If name IsNot Nothing Then
                ' The next heading ends the section, so a new key goes after the last non-blank
                ' line and before any trailing blank lines.
                If insertAt >= 0 Then Exit For
                If String.Equals(name, section, StringComparison.OrdinalIgnoreCase) Then insertAt = i + 1
            ElseIf insertAt >= 0 Then
                If IsKey(lines(i), key) Then
                    ' The line is rewritten with the caller's key casing and without its original
                    ' spacing.
                    lines(i) = key & "=" & value
                    IO.File.WriteAllLines(iniPath, lines)
                    Return
                End If
                If lines(i).Trim() <> "" Then insertAt = i + 1
            End If
        Next
        ' When the section is absent, it is appended at the end and the key goes directly under
        ' it.
        If insertAt < 0 Then
            lines.Add("[" & section & "]")
            insertAt = lines.Count
        End If
        lines.Insert(insertAt, key & "=" & value)
        IO.File.WriteAllLines(iniPath, lines)
    End Sub
End Class
