' Stand-in for the Microsoft Jet SQL dialect: turns the Jet SQL text the program writes into
' SQLite SQL (date literals, True/False, FORMAT(), parenthesised UNION members, trailing ";").
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Jet

    Public NotInheritable Class JetSql

        ' Dates are stored as sortable text in this form, so ORDER BY and comparisons work.
        Public Const StoreDateFormat As String = "yyyy-MM-dd HH:mm:ss"

        Private Enum TokKind
            Space
            Word
            Number
            Str
            Bracket
            DateLit
            Punct
        End Enum

        Private Class Tok
            Public Kind As TokKind
            Public Text As String
            Public Raw As Boolean       ' a string literal kept as written (compared with FORMAT())
            Public Drop As Boolean
            Public Sub New(ByVal k As TokKind, ByVal t As String)
                Kind = k : Text = t
            End Sub
        End Class

        Private Shared ReadOnly s_DateText As New Regex("^(\d{4})[/-](\d{1,2})[/-](\d{1,2})[ T](\d{1,2}):(\d{2})(:(\d{2}))?$")

        ' Jet SQL -> SQLite SQL.
        Public Shared Function Translate(ByVal sql As String) As String
            If sql Is Nothing Then Return ""
            Dim toks As List(Of Tok) = Tokenize(sql)

            For i As Integer = 0 To toks.Count - 1
                Dim t As Tok = toks(i)
                Select Case t.Kind
                    Case TokKind.DateLit
                        ' #...# -> 'yyyy-MM-dd HH:mm:ss'
                        t.Kind = TokKind.Str
                        ' Jet keeps a date as a floating-point number of days, but here it becomes
                        ' text in StoreDateFormat, so arithmetic on it, such as adding 1 for the
                        ' next day, does not give a date as it does in Jet.
                        t.Text = "'" & ParseJetDate(t.Text.Substring(1, t.Text.Length - 2)).ToString(StoreDateFormat, CultureInfo.InvariantCulture) & "'"
                    Case TokKind.Word
                        If String.Equals(t.Text, "True", StringComparison.OrdinalIgnoreCase) Then
                            t.Kind = TokKind.Number : t.Text = "-1"
                        ElseIf String.Equals(t.Text, "False", StringComparison.OrdinalIgnoreCase) Then
                            t.Kind = TokKind.Number : t.Text = "0"
                        End If
                End Select
            Next

            TranslateFormat(toks)
            DropUnionParens(toks)

            ' A quoted date/time text (e.g. Format(d, LocaleDateFormat)) is stored in the same form
            ' as a #date# literal.
            For Each t As Tok In toks
                ' Jet keeps a quoted string as written, but here any quoted text that matches
                ' s_DateText is rewritten, including text meant for a text column: a value written
                ' as yyyy/m/d h:mm is stored as yyyy-MM-dd HH:mm:ss.
                If t.Kind = TokKind.Str AndAlso Not t.Raw Then
                    Dim inner As String = t.Text.Substring(1, t.Text.Length - 2)
                    Dim m As Match = s_DateText.Match(inner)
                    If m.Success Then
                        Dim d As Date
                        If TryMatchDate(m, d) Then t.Text = "'" & d.ToString(StoreDateFormat, CultureInfo.InvariantCulture) & "'"
                    End If
                End If
            Next

            ' The trailing ";" ends the statement.
            For i As Integer = toks.Count - 1 To 0 Step -1
                If toks(i).Kind = TokKind.Space OrElse toks(i).Drop Then Continue For
                If toks(i).Kind = TokKind.Punct AndAlso toks(i).Text = ";" Then toks(i).Drop = True : Continue For
                Exit For
            Next

            Dim sb As New StringBuilder(sql.Length + 16)
            For Each t As Tok In toks
                If Not t.Drop Then sb.Append(t.Text)
            Next
            Return WrapUnionOrderBy(toks, sb.ToString())
        End Function

        ' "SELECT .. UNION SELECT .. ORDER BY X" -> "SELECT * FROM (SELECT .. UNION SELECT ..) ORDER BY X".
        ' Jet sorts a compound SELECT by its output column names; SQLite resolves the terms against
        ' each member's tables and fails when a name there is qualified (QD.SERIALNO) or ambiguous.
        ' SQLite types the columns of such a subquery by its last member, Jet by its first: the
        ' first member is added again with no rows at the end (TEXT stays text, as Jet returns it).
        Private Shared Function WrapUnionOrderBy(ByVal toks As List(Of Tok), ByVal sqlText As String) As String
            Dim depth As Integer = 0, hasUnion As Boolean = False, orderAt As Integer = -1, firstUnion As Integer = -1
            For i As Integer = 0 To toks.Count - 1
                Dim t As Tok = toks(i)
                If t.Drop Then Continue For
                If t.Kind = TokKind.Punct AndAlso t.Text = "(" Then depth += 1
                If t.Kind = TokKind.Punct AndAlso t.Text = ")" Then depth -= 1
                If depth <> 0 Then Continue For
                If IsWord(t, "UNION") AndAlso Not hasUnion Then firstUnion = i
                If IsWord(t, "UNION") Then hasUnion = True : orderAt = -1
                If hasUnion AndAlso IsWord(t, "ORDER") Then
                    Dim nx As Integer = NextSig(toks, i)
                    If nx >= 0 AndAlso IsWord(toks(nx), "BY") Then orderAt = i
                End If
            Next
            If orderAt < 0 Then Return sqlText
            Dim inner As New StringBuilder(), order As New StringBuilder(), first As New StringBuilder()
            For i As Integer = 0 To toks.Count - 1
                Dim t As Tok = toks(i)
                If t.Drop Then Continue For
                If i < firstUnion Then first.Append(t.Text)
                If i < orderAt Then inner.Append(t.Text) : Continue For
                ' a qualified name X.Y in the ORDER BY becomes the output column name Y
                Dim nx As Integer = NextSig(toks, i)
                If (t.Kind = TokKind.Word OrElse t.Kind = TokKind.Bracket) AndAlso Not IsWord(t, "BY") AndAlso _
                   nx = i + 1 AndAlso toks(nx).Kind = TokKind.Punct AndAlso toks(nx).Text = "." Then
                    toks(nx).Drop = True
                    Continue For
                End If
                order.Append(t.Text)
            Next
            Return "SELECT * FROM (" & inner.ToString() & " UNION ALL SELECT * FROM (" & first.ToString() & ") WHERE 0) " & order.ToString()
        End Function

        Private Shared Function TryMatchDate(ByVal m As Match, ByRef d As Date) As Boolean
            Try
                Dim sec As Integer = 0
                If m.Groups(7).Success Then sec = CInt(m.Groups(7).Value)
                d = New Date(CInt(m.Groups(1).Value), CInt(m.Groups(2).Value), CInt(m.Groups(3).Value), _
                             CInt(m.Groups(4).Value), CInt(m.Groups(5).Value), sec)
                Return True
            Catch ex As ArgumentOutOfRangeException
                Return False
            End Try
        End Function

        ' Parses the text of a #...# literal as Jet does: y/m/d when it starts with a 4-digit year,
        ' otherwise m/d/y (US), and d/m/y only when the first number cannot be a month.
        Public Shared Function ParseJetDate(ByVal text As String) As Date
            Dim s As String = text.Trim()
            Dim m As Match = Regex.Match(s, "^(\d{1,4})[/\-.](\d{1,2})[/\-.](\d{1,4})(?:[ T]+(\d{1,2}):(\d{1,2})(?::(\d{1,2}))?\s*([AaPp][Mm])?)?$")
            If m.Success Then
                Dim a As Integer = CInt(m.Groups(1).Value)
                Dim b As Integer = CInt(m.Groups(2).Value)
                Dim c As Integer = CInt(m.Groups(3).Value)
                Dim y, mo, dd As Integer
                If m.Groups(1).Value.Length = 4 Then
                    y = a : mo = b : dd = c
                ElseIf a <= 12 AndAlso IsValidDay(c, a, b) Then
                    mo = a : dd = b : y = c
                Else
                    dd = a : mo = b : y = c
                End If
                If y < 100 Then y += If(y < 30, 2000, 1900)
                Dim h, mi, se As Integer
                If m.Groups(4).Success Then
                    h = CInt(m.Groups(4).Value) : mi = CInt(m.Groups(5).Value)
                    If m.Groups(6).Success Then se = CInt(m.Groups(6).Value)
                    If m.Groups(7).Success Then
                        Dim pm As Boolean = m.Groups(7).Value.ToUpperInvariant() = "PM"
                        If pm AndAlso h < 12 Then h += 12
                        If Not pm AndAlso h = 12 Then h = 0
                    End If
                End If
                ' When the numbers match the pattern but make no valid date, such as month 13, New
                ' Date throws ArgumentOutOfRangeException rather than the FormatException below,
                ' whereas Jet reports such a literal as a syntax error in date.
                Return New Date(y, mo, dd, h, mi, se)
            End If
            ' Anything else (month names, a time only ...) in the current culture, then invariant.
            Dim d As Date
            If Date.TryParse(s, CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces, d) Then Return d
            If Date.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, d) Then Return d
            Throw New FormatException("Syntax error in date in query expression '#" & text & "#'.")
        End Function

        Private Shared Function IsValidDay(ByVal y As Integer, ByVal mo As Integer, ByVal d As Integer) As Boolean
            If y < 100 Then y += 2000
            If mo < 1 OrElse mo > 12 OrElse d < 1 Then Return False
            Return d <= Date.DaysInMonth(y, mo)
        End Function

        ' FORMAT(expr, 'pattern') -> strftime('%..', expr). A string literal compared with it
        ' right after is left as written.
        Private Shared Sub TranslateFormat(ByVal toks As List(Of Tok))
            For i As Integer = 0 To toks.Count - 1
                Dim t As Tok = toks(i)
                If t.Kind <> TokKind.Word OrElse Not String.Equals(t.Text, "FORMAT", StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim open As Integer = NextSig(toks, i)
                If open < 0 OrElse toks(open).Text <> "(" Then Continue For
                Dim close As Integer = MatchParen(toks, open)
                If close < 0 Then Continue For
                ' the last top-level comma separates the pattern
                Dim depth As Integer = 0, comma As Integer = -1
                For j As Integer = open + 1 To close - 1
                    If toks(j).Kind <> TokKind.Punct Then Continue For
                    If toks(j).Text = "(" Then depth += 1
                    If toks(j).Text = ")" Then depth -= 1
                    If toks(j).Text = "," AndAlso depth = 0 Then comma = j
                Next
                If comma < 0 Then Continue For
                Dim pat As Integer = NextSig(toks, comma)
                If pat < 0 OrElse toks(pat).Kind <> TokKind.Str Then Continue For
                Dim pattern As String = toks(pat).Text.Substring(1, toks(pat).Text.Length - 2)
                Dim expr As New StringBuilder()
                For j As Integer = open + 1 To comma - 1
                    If Not toks(j).Drop Then expr.Append(toks(j).Text)
                    toks(j).Drop = True
                Next
                For j As Integer = comma To close - 1
                    toks(j).Drop = True
                Next
                t.Text = "strftime('" & JetPatternToStrftime(pattern) & "'," & expr.ToString() & ")"
                toks(open).Drop = True
                toks(close).Drop = True
                ' FORMAT(...) = '...'
                Dim op As Integer = NextSig(toks, close)
                If op >= 0 AndAlso toks(op).Kind = TokKind.Punct AndAlso (toks(op).Text = "=" OrElse toks(op).Text = "<" OrElse toks(op).Text = ">") Then
                    Dim lit As Integer = NextSig(toks, op)
                    While lit >= 0 AndAlso toks(lit).Kind = TokKind.Punct AndAlso "=<>".Contains(toks(lit).Text)
                        lit = NextSig(toks, lit)
                    End While
                    If lit >= 0 AndAlso toks(lit).Kind = TokKind.Str Then toks(lit).Raw = True
                End If
            Next
        End Sub

        ' Jet format pattern (yyyy mm dd hh nn ss; mm after hh is minutes) -> strftime pattern.
        Public Shared Function JetPatternToStrftime(ByVal p As String) As String
            Dim sb As New StringBuilder()
            Dim i As Integer = 0
            Dim afterHour As Boolean = False
            While i < p.Length
                Dim c As Char = Char.ToLowerInvariant(p(i))
                Dim n As Integer = 1
                While i + n < p.Length AndAlso Char.ToLowerInvariant(p(i + n)) = c
                    n += 1
                End While
                Select Case c
                    Case "y"c
                        ' Jet formats yy as a two-digit year and a single y as the day of the
                        ' year, but this stub writes the four-digit %Y for any run of y.
                        sb.Append(If(n >= 4, "%Y", "%Y")) : afterHour = False
                    Case "m"c
                        ' Here a single m becomes the zero-padded %m, although Jet gives no
                        ' leading zero for it, and mmm or mmmm, which Jet writes as month names,
                        ' also become the numeric %m.
                        If afterHour Then sb.Append("%M") Else sb.Append("%m")
                        afterHour = False
                    Case "d"c
                        ' A single d becomes the zero-padded %d, although Jet writes it without a
                        ' leading zero, and ddd or dddd, which Jet writes as weekday names, also
                        ' become %d.
                        sb.Append("%d") : afterHour = False
                    Case "h"c
                        sb.Append("%H") : afterHour = True
                    Case "n"c
                        sb.Append("%M") : afterHour = False
                    Case "s"c
                        sb.Append("%S") : afterHour = False
                    Case "%"c
                        sb.Append(New String("%"c, n * 2))
                    Case Else
                        sb.Append(p.Substring(i, n))
                End Select
                i += n
            End While
            Return sb.ToString()
        End Function

        ' "UNION ALL (SELECT ...)" -> "UNION ALL SELECT ..." (SQLite takes no brackets around the
        ' members of a compound SELECT).
        Private Shared Sub DropUnionParens(ByVal toks As List(Of Tok))
            For i As Integer = 0 To toks.Count - 1
                If toks(i).Kind <> TokKind.Punct OrElse toks(i).Text <> "(" OrElse toks(i).Drop Then Continue For
                Dim nx As Integer = NextSig(toks, i)
                If nx < 0 OrElse Not IsWord(toks(nx), "SELECT") Then Continue For
                Dim close As Integer = MatchParen(toks, i)
                If close < 0 Then Continue For
                Dim pv As Integer = PrevSig(toks, i)
                Dim after As Integer = NextSig(toks, close)
                Dim byUnion As Boolean = pv >= 0 AndAlso (IsWord(toks(pv), "UNION") OrElse (IsWord(toks(pv), "ALL") AndAlso PrevSig(toks, pv) >= 0 AndAlso IsWord(toks(PrevSig(toks, pv)), "UNION")))
                Dim beforeUnion As Boolean = after >= 0 AndAlso IsWord(toks(after), "UNION")
                If byUnion OrElse beforeUnion Then
                    toks(i).Drop = True
                    toks(close).Drop = True
                    ' keep words apart where the bracket was the only separator
                    toks(i).Text = " " : toks(i).Drop = False : toks(i).Kind = TokKind.Space
                    toks(close).Text = " " : toks(close).Drop = False : toks(close).Kind = TokKind.Space
                End If
            Next
        End Sub

        Private Shared Function IsWord(ByVal t As Tok, ByVal w As String) As Boolean
            Return t.Kind = TokKind.Word AndAlso String.Equals(t.Text, w, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Shared Function NextSig(ByVal toks As List(Of Tok), ByVal i As Integer) As Integer
            For j As Integer = i + 1 To toks.Count - 1
                If toks(j).Kind <> TokKind.Space AndAlso Not toks(j).Drop Then Return j
            Next
            Return -1
        End Function

        Private Shared Function PrevSig(ByVal toks As List(Of Tok), ByVal i As Integer) As Integer
            For j As Integer = i - 1 To 0 Step -1
                If toks(j).Kind <> TokKind.Space AndAlso Not toks(j).Drop Then Return j
            Next
            Return -1
        End Function

        Private Shared Function MatchParen(ByVal toks As List(Of Tok), ByVal open As Integer) As Integer
            Dim depth As Integer = 0
            For j As Integer = open To toks.Count - 1
                If toks(j).Kind <> TokKind.Punct Then Continue For
                If toks(j).Text = "(" Then depth += 1
                If toks(j).Text = ")" Then
                    depth -= 1
                    If depth = 0 Then Return j
                End If
            Next
            Return -1
        End Function

        Private Shared Function Tokenize(ByVal s As String) As List(Of Tok)
            Dim toks As New List(Of Tok)
            Dim i As Integer = 0
            While i < s.Length
                Dim c As Char = s(i)
                Dim j As Integer
                If Char.IsWhiteSpace(c) Then
                    j = i
                    While j < s.Length AndAlso Char.IsWhiteSpace(s(j))
                        j += 1
                    End While
                    toks.Add(New Tok(TokKind.Space, s.Substring(i, j - i)))
                ElseIf c = "'"c OrElse c = """"c Then
                    ' 'text' with '' inside; "text" is a string in Jet too
                    j = i + 1
                    While j < s.Length
                        If s(j) = c Then
                            If j + 1 < s.Length AndAlso s(j + 1) = c Then
                                j += 2
                                Continue While
                            End If
                            Exit While
                        End If
                        j += 1
                    End While
                    j = Math.Min(j + 1, s.Length)
                    Dim body As String = s.Substring(i, j - i)
                    If c = """"c Then
                        Dim inner As String = body.Substring(1, Math.Max(0, body.Length - 2)).Replace("""""", """")
                        body = "'" & inner.Replace("'", "''") & "'"
                    End If
                    toks.Add(New Tok(TokKind.Str, body))
                ElseIf c = "["c Then
                    j = s.IndexOf("]"c, i)
                    If j < 0 Then j = s.Length - 1
                    j += 1
                    toks.Add(New Tok(TokKind.Bracket, s.Substring(i, j - i)))
                ElseIf c = "#"c Then
                    j = s.IndexOf("#"c, i + 1)
                    If j < 0 Then
                        toks.Add(New Tok(TokKind.Punct, "#")) : j = i + 1
                    Else
                        j += 1
                        toks.Add(New Tok(TokKind.DateLit, s.Substring(i, j - i)))
                    End If
                ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                    j = i
                    While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse s(j) = "_"c)
                        j += 1
                    End While
                    toks.Add(New Tok(TokKind.Word, s.Substring(i, j - i)))
                ElseIf Char.IsDigit(c) Then
                    j = i
                    While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse s(j) = "."c)
                        j += 1
                    End While
                    toks.Add(New Tok(TokKind.Number, s.Substring(i, j - i)))
                Else
                    j = i + 1
                    ' A Jet & passes through unchanged, so SQLite reads it as a bitwise AND and
                    ' not as the string concatenation Jet performs.
                    toks.Add(New Tok(TokKind.Punct, c.ToString()))
                End If
                i = j
            End While
            Return toks
        End Function

    End Class

End Namespace
