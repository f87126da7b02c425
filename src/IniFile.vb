Imports System.IO

''' <summary>
''' Reads and writes values of INI files ([section] and key=value lines), in managed code with the
''' rules of the Windows profile functions: section and key names match without regard to case,
''' blanks around names and values are dropped, a missing file, section or key gives the default,
''' and a write creates the file, the section or the key as needed.
''' </summary>
Public Class IniFile

    ' One lock for all instances, because several objects may touch the same file.
    Private Shared ReadOnly m_Lock As New Object

    Public Sub New()

    End Sub

    '---------------------------------------------------
    ' Purpose: Read one value from an INI file.
    '
    ' Accepts: section, key: where the value is
    '          [default]: value returned when the file, section or key is missing
    '          fileName: path of the INI file
    '
    ' Returns: the value, or [default]
    '---------------------------------------------------
    Public Function ReadValueFromIniFile(ByVal section As String, ByVal key As String, ByVal [default] As String, ByVal fileName As String) As String
        SyncLock m_Lock
            Try
                If Not File.Exists(fileName) Then Return [default]
                Dim lines() As String = File.ReadAllLines(fileName, System.Text.Encoding.Default)
                Dim inSection As Boolean = False
                For Each line As String In lines
                    Dim t As String = line.Trim()
                    If t.StartsWith("[") AndAlso t.IndexOf("]") > 0 Then
                        inSection = String.Equals(t.Substring(1, t.IndexOf("]") - 1).Trim(), section, StringComparison.OrdinalIgnoreCase)
                    ElseIf inSection AndAlso t.IndexOf("=") > 0 AndAlso Not t.StartsWith(";") Then
                        If String.Equals(t.Substring(0, t.IndexOf("=")).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                            ' Only the blanks around "=" are dropped; a tab inside the value stays.
                            Dim value As String = line.Substring(line.IndexOf("=") + 1).Trim(" "c)
                            ' Surrounding quotes are removed, as GetPrivateProfileString does.
                            If value.Length >= 2 AndAlso value.StartsWith("""") AndAlso value.EndsWith("""") Then
                                value = value.Substring(1, value.Length - 2)
                            End If
                            Return value
                        End If
                    End If
                Next
            Catch ex As Exception

            End Try
            Return [default]
        End SyncLock
    End Function

    '---------------------------------------------------
    ' Purpose: Write one value to an INI file.
    '
    ' Accepts: section, key: where the value goes
    '          value: the text written after "="
    '          fileName: path of the INI file (created when missing)
    '
    ' Returns: None
    '---------------------------------------------------
    Public Sub WriteValueToIniFile(ByVal section As String, ByVal key As String, ByVal value As String, ByVal fileName As String)
        SyncLock m_Lock
            Dim lines As New List(Of String)
            If File.Exists(fileName) Then
                lines.AddRange(File.ReadAllLines(fileName, System.Text.Encoding.Default))
            End If

            Dim sectionStart As Integer = -1
            Dim sectionEnd As Integer = lines.Count
            Dim keyLine As Integer = -1
            For i As Integer = 0 To lines.Count - 1
                Dim t As String = lines(i).Trim()
                If t.StartsWith("[") AndAlso t.IndexOf("]") > 0 Then
                    If sectionStart >= 0 Then
                        sectionEnd = i
                        Exit For
                    End If
                    If String.Equals(t.Substring(1, t.IndexOf("]") - 1).Trim(), section, StringComparison.OrdinalIgnoreCase) Then
                        sectionStart = i
                    End If
                ElseIf sectionStart >= 0 AndAlso keyLine < 0 AndAlso t.IndexOf("=") > 0 AndAlso Not t.StartsWith(";") Then
                    If String.Equals(t.Substring(0, t.IndexOf("=")).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                        keyLine = i
                    End If
                End If
            Next

            Dim newLine As String = key & "=" & value
            If keyLine >= 0 Then
                lines(keyLine) = newLine
            ElseIf sectionStart >= 0 Then
                ' The new key goes after the last non-blank line of its section.
                Dim at As Integer = sectionEnd
                While at - 1 > sectionStart AndAlso lines(at - 1).Trim() = ""
                    at -= 1
                End While
                lines.Insert(at, newLine)
            Else
                lines.Add("[" & section & "]")
                lines.Add(newLine)
            End If

            File.WriteAllLines(fileName, lines.ToArray(), System.Text.Encoding.Default)
        End SyncLock
    End Sub

End Class
