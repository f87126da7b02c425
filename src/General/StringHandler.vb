' Converts database values and booleans to display strings, fills numbered placeholders in message
' templates, and splits Windows file paths. The methods keep no state. DBNull maps to a fixed
' default, and any other value goes through the Visual Basic conversion functions, which throw if
' the value can't be converted.
Imports System.Windows.Forms

Namespace General

    Public Class StringHandler
        Public Function DBNull2NA(ByVal dbValue As Object) As String
            If dbValue Is DBNull.Value Then
                Return "---"
            End If

            Return CStr(dbValue)
        End Function

        Public Function DBNull2InitialDate(ByVal dbValue As Object) As Date
            If dbValue Is DBNull.Value Then
                ' DBNull maps to a fixed sentinel date, so callers always get a Date.
                Return #1/1/1900#
            End If
            Return CDate(dbValue)
        End Function

        Public Function DBNull2NullStr(ByVal dbValue As Object) As String
            If dbValue Is DBNull.Value Then
                Return ""
            End If

            Return CStr(dbValue)
        End Function

        Public Function DBNull2Zero(ByVal dbValue As Object) As Single
            If dbValue Is DBNull.Value Then
                Return 0
            End If

            Return CSng(dbValue)
        End Function

        Public Function Bool2YesNo(ByVal boolValue As Boolean) As String
            If boolValue = True Then
                Return "Yes"
            Else
                Return "No"
            End If
        End Function

        Public Function Bool2OnOff(ByVal boolValue As Boolean) As String
            If boolValue = True Then
                Return "On"
            Else
                Return "Off"
            End If
        End Function

        Public Function Bool2OneZero(ByVal boolValue As Boolean) As String
            If boolValue = True Then
                Return "1"
            Else
                Return "0"
            End If
        End Function

        Public Function OneZero2Bool(ByVal oneZeroValue As String) As Boolean
            ' Only the exact string "1" gives True; "true", " 1" and "" all give False.
            If oneZeroValue = "1" Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Fills in $1, $2 and $3, then turns \n into a line break, handling one token at a time in
        ''' that order. Doubling a token's first character escapes it, so "$$1" becomes the literal
        ''' "$1". For example, "Hi $1" with val1 "Bob" finds $1 at position 4 and gives "Hi Bob".
        ''' </summary>
        Public Function FormatMessage(ByVal formatStr As String, Optional ByVal val1 As String = "", Optional ByVal val2 As String = "", Optional ByVal val3 As String = "") As String
            Dim strReplace As String = formatStr
            Dim arSearch As String(,) = New String(3, 1) {}
            Dim intStart As Integer
            Dim i As Integer

            arSearch(0, 0) = "$1"
            arSearch(0, 1) = val1
            arSearch(1, 0) = "$2"
            arSearch(1, 1) = val2
            arSearch(2, 0) = "$3"
            arSearch(2, 1) = val3
            arSearch(3, 0) = "\n"
            arSearch(3, 1) = vbNewLine

            For i = 0 To arSearch.GetUpperBound(0)
                intStart = 1
                Do
                    ' Each search resumes after the last insert, so a value holding its own token
                    ' isn't expanded again. A $2 inside val1 is still expanded by the later $2
                    ' pass.
                    intStart = InStr(intStart, strReplace, arSearch(i, 0))
                    If intStart = 0 Then Exit Do
                    ' For "$$1", $1 is found at 2 and position 1 is "$", so the second "$" is
                    ' dropped, giving "$1", and the search moves on to position 3.
                    If intStart > 1 AndAlso Mid(strReplace, intStart - 1, 1) = Mid(arSearch(i, 0), 1, 1) Then
                        strReplace = Left(strReplace, intStart - 1) & Mid(strReplace, intStart + 1)
                        intStart = intStart + 1
                    Else
                        strReplace = Left(strReplace, intStart - 1) & arSearch(i, 1) & Mid(strReplace, intStart + 2)
                        ' An empty value adds nothing, so the search restarts at the same
                        ' position.
                        intStart = intStart + Len(arSearch(i, 1))
                    End If
                Loop
            Next i

            Return strReplace
        End Function

        Public Function GetFileName(ByVal fullName As String) As String
            ' Only a backslash counts as a separator. "C:\a\b.txt" gives "b.txt" here, and
            ' GetFilePath gives "C:\a\", keeping the trailing backslash.
            Dim pos As Integer = InStrRev(fullName, "\")

            If pos > 0 Then
                Return Mid(fullName, pos + 1)
            Else
                Return fullName
            End If
        End Function

        Public Function GetFilePath(ByVal fullName As String) As String
            Dim pos As Integer = InStrRev(fullName, "\")

            If pos > 0 Then
                Return Left(fullName, pos)
            Else
                Return ""
            End If
        End Function

        Public Function GetMainFileName(ByVal fileName As String) As String
            ' The last dot splits the name, so "b.tar.gz" gives base "b.tar" and extension "gz". A
            ' dot in a folder name also counts.
            Dim pos As Integer = InStrRev(fileName, ".")

            If pos > 0 Then
                Return Left(fileName, pos - 1)
            Else
                Return fileName
            End If
        End Function

        Public Function GetFileExtension(ByVal fileName As String) As String
            Dim pos As Integer = InStrRev(fileName, ".")

            If pos > 0 Then
                Return Mid(fileName, pos + 1)
            Else
                Return ""
            End If
        End Function
    End Class

End Namespace
