' T-SQL text handling for the SQL Server stand-in: splitting a batch into statements and the few
' rewrites that make a T-SQL statement run on SQLite. All rewriting is in Rewrite below.
'
' Work is done on "masked" text: string literals, [bracketed] and "quoted" names are replaced by
' placeholders (\x01 index \x02) and comments by blanks, so that no pattern matches inside them.
Imports System.Text
Imports System.Text.RegularExpressions

Public Class MaskedSql
    Public Text As String
    Public ReadOnly Literals As New List(Of String)

    ''' <summary>Masks literals and names and drops comments; N'…' loses its N.</summary>
    Public Sub New(sql As String)
        Dim sb As New StringBuilder()
        Dim i = 0
        While i < sql.Length
            Dim c = sql(i)
            If c = "-"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "-"c Then
                While i < sql.Length AndAlso sql(i) <> ControlChars.Lf : i += 1 : End While
                sb.Append(" "c)
            ElseIf c = "/"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "*"c Then
                Dim e = sql.IndexOf("*/", i + 2, StringComparison.Ordinal)
                i = If(e < 0, sql.Length, e + 2)
                sb.Append(" "c)
            ElseIf c = "'"c OrElse c = "["c OrElse c = """"c Then
                Dim close = If(c = "["c, "]"c, c)
                Dim j = i + 1
                Do While j < sql.Length
                    If sql(j) = close Then
                        If j + 1 < sql.Length AndAlso sql(j + 1) = close AndAlso c <> "["c Then j += 2 : Continue Do
                        Exit Do
                    End If
                    j += 1
                Loop
                Dim lit = sql.Substring(i, Math.Min(j + 1, sql.Length) - i)
                If c = "'"c AndAlso sb.Length > 0 AndAlso Char.ToUpperInvariant(sb(sb.Length - 1)) = "N"c AndAlso
                   (sb.Length = 1 OrElse Not IsWordChar(sb(sb.Length - 2))) Then sb.Length -= 1
                If c = "["c AndAlso String.Equals(lit, "[dbo]", StringComparison.OrdinalIgnoreCase) Then
                    sb.Append("dbo")
                Else
                    sb.Append(ChrW(1)).Append(Literals.Count).Append(ChrW(2))
                    Literals.Add(lit)
                End If
                i = j + 1
            Else
                sb.Append(c) : i += 1
            End If
        End While
        Text = sb.ToString()
    End Sub

    ''' <summary>Puts the literals back into masked text.</summary>
    Public Function Unmask(masked As String) As String
        Return Regex.Replace(masked, "\x01(\d+)\x02", Function(m) Literals(CInt(m.Groups(1).Value)))
    End Function

    ''' <summary>A masked name ([x], "x" or x) as plain text; dbo. in front is dropped.</summary>
    Public Function Name(masked As String) As String
        Dim s = Regex.Replace(masked.Trim(), "^dbo\s*\.\s*", "", RegexOptions.IgnoreCase)
        s = Unmask(s)
        If s.Length >= 2 AndAlso (s(0) = "["c OrElse s(0) = """"c) Then s = s.Substring(1, s.Length - 2)
        Return s
    End Function

    Public Shared Function IsWordChar(c As Char) As Boolean
        Return Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c OrElse c = "$"c
    End Function
End Class

Public Module SqlRewrite
    Private ReadOnly Opt As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
    Private ReadOnly Starters As New HashSet(Of String) From {
        "SELECT", "INSERT", "UPDATE", "DELETE", "SET", "DECLARE", "BEGIN", "COMMIT", "ROLLBACK", "RETURN",
        "EXEC", "EXECUTE", "CREATE", "DROP", "ALTER", "USE", "PRINT", "IF", "WHILE", "TRUNCATE"}

    ''' <summary>Splits masked batch text at GO lines.</summary>
    Public Function SplitGo(masked As String) As String()
        Return Regex.Split(masked, "^[ \t]*GO[ \t]*\r?$", RegexOptions.IgnoreCase Or RegexOptions.Multiline)
    End Function

    ''' <summary>Splits masked text into statements: at ';' and, as T-SQL allows, where a keyword
    ''' that can only begin a statement stands outside parentheses (INSERT … VALUES (…) SELECT …).</summary>
    Public Function SplitStatements(masked As String) As List(Of String)
        Dim result As New List(Of String)
        Dim depth = 0, start = 0
        Dim first As String = Nothing, prev = ""
        Dim hasBody = False, updateHasSet = False
        Dim cut = Sub(at As Integer)
                      Dim s = masked.Substring(start, at - start).Trim()
                      If s.Length > 0 Then result.Add(s)
                      start = at : first = Nothing : hasBody = False : updateHasSet = False
                  End Sub
        Dim i = 0
        While i < masked.Length
            Dim c = masked(i)
            If Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c Then
                Dim j = i
                While j < masked.Length AndAlso MaskedSql.IsWordChar(masked(j)) : j += 1 : End While
                Dim word = masked.Substring(i, j - i).ToUpperInvariant()
                If depth = 0 AndAlso prev <> "." AndAlso Not word.StartsWith("@") Then
                    If first Is Nothing Then
                        first = word
                    ElseIf StartsStatement(word, first, prev, hasBody, updateHasSet) Then
                        cut(i) : first = word
                    End If
                    ' INSERT … VALUES/SELECT and WITH … AS (…) SELECT/INSERT/… have their body now
                    If (first = "INSERT" AndAlso (word = "VALUES" OrElse word = "SELECT")) OrElse
                       (first = "WITH" AndAlso Array.IndexOf({"SELECT", "INSERT", "UPDATE", "DELETE"}, word) >= 0) Then hasBody = True
                    If first = "UPDATE" AndAlso word = "SET" Then updateHasSet = True
                End If
                prev = word : i = j : Continue While
            End If
            If c = "("c Then depth += 1
            If c = ")"c Then depth -= 1
            If c = ";"c AndAlso depth <= 0 Then
                cut(i) : start = i + 1
            End If
            If Not Char.IsWhiteSpace(c) Then prev = c.ToString()
            i += 1
        End While
        cut(masked.Length)
        Return result
    End Function

    Private Function StartsStatement(word As String, first As String, prev As String, hasBody As Boolean, updateHasSet As Boolean) As Boolean
        If Not Starters.Contains(word) Then Return False
        If first = "WITH" AndAlso Not hasBody AndAlso Array.IndexOf({"SELECT", "INSERT", "UPDATE", "DELETE"}, word) >= 0 Then Return False
        Select Case word
            Case "SELECT"
                If prev = "UNION" OrElse prev = "ALL" OrElse prev = "EXCEPT" OrElse prev = "INTERSECT" OrElse prev = "AS" Then Return False
                If first = "INSERT" AndAlso Not hasBody Then Return False
            Case "DELETE", "UPDATE"
                If prev = "ON" AndAlso (first = "CREATE" OrElse first = "ALTER") Then Return False ' ON DELETE CASCADE
            Case "SET"
                If first = "UPDATE" AndAlso Not updateHasSet Then Return False
                If (prev = "DELETE" OrElse prev = "UPDATE") AndAlso (first = "CREATE" OrElse first = "ALTER") Then Return False
            Case "IF"
                If prev = "TABLE" OrElse prev = "PROC" OrElse prev = "PROCEDURE" OrElse prev = "VIEW" OrElse prev = "INDEX" Then Return False
            Case "DROP", "ALTER"
                If first = "ALTER" Then Return False ' ALTER TABLE … DROP COLUMN / ALTER COLUMN
        End Select
        Return True
    End Function

    ''' <summary>The first few words of a masked statement, upper case.</summary>
    Public Function Words(masked As String, n As Integer) As String()
        Return Regex.Matches(masked, "[\w@#]+").Cast(Of Match)().Take(n).Select(Function(m) m.Value.ToUpperInvariant()).ToArray()
    End Function

    ''' <summary>The @variables a masked statement uses (not @@ names), each once.</summary>
    Public Function Variables(masked As String) As List(Of String)
        Return Regex.Matches(masked, "(?<![@\w])@(\w+)").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).
            Distinct().ToList() ' each spelling is bound: SQLite matches parameter names exactly
    End Function

    ''' <summary>The T-SQL to SQLite rewrites, on text masked by m; the result is still masked.</summary>
    Public Function Rewrite(s As String, m As MaskedSql) As String
        ' dbo. schema prefixes ([dbo]. was turned into dbo. by the masking)
        s = Regex.Replace(s, "(?<![\w.])dbo\s*\.\s*", "", Opt)
        ' <col> INT IDENTITY(1,1) [NOT NULL] [PRIMARY KEY] -> <col> INTEGER PRIMARY KEY AUTOINCREMENT;
        ' a separate "[CONSTRAINT x] PRIMARY KEY (<col>)" then goes
        Dim identity = New Regex("([\w\x01\x02]+)\s+(?:BIG|SMALL)?INT(?:EGER)?(?:\s+NOT\s+NULL)?\s+IDENTITY\s*(?:\(\s*\d+\s*,\s*\d+\s*\))?" &
                                 "(?:\s+NOT\s+NULL)?(?:\s+PRIMARY\s+KEY(?:\s+(?:NON)?CLUSTERED)?)?", Opt).Match(s)
        If identity.Success Then
            s = s.Remove(identity.Index, identity.Length).Insert(identity.Index, identity.Groups(1).Value & " INTEGER PRIMARY KEY AUTOINCREMENT")
            Dim col = m.Name(identity.Groups(1).Value)
            s = Regex.Replace(s, ",\s*(?:CONSTRAINT\s+[\w\x01\x02]+\s+)?PRIMARY\s+KEY\s*(?:(?:NON)?CLUSTERED\s*)?\(\s*([\w\x01\x02]+)(?:\s+ASC)?\s*\)",
                              Function(pk) If(m.Name(pk.Groups(1).Value).Equals(col, StringComparison.OrdinalIgnoreCase), "", pk.Value), Opt)
        End If
        s = Regex.Replace(s, "\s+(?:NON)?CLUSTERED\b", "", Opt)
        s = Regex.Replace(s, "\bSCOPE_IDENTITY\s*\(\s*\)|@@IDENTITY\b", "last_insert_rowid()", Opt)
        s = Regex.Replace(s, "\bGETDATE\s*\(\s*\)", "(strftime('%Y-%m-%d %H:%M:%f','now','localtime'))", Opt)
        s = Regex.Replace(s, "\bISNULL\s*\(", "IFNULL(", Opt)
        s = Regex.Replace(s, "\bLEN\s*\(", "LENGTH(", Opt)
        ' NVARCHAR(MAX) -> NVARCHAR(-1): SQLite takes only numbers there; -1 reads back as MAX
        s = Regex.Replace(s, "\b(N?VARCHAR|VARBINARY)\s*\(\s*MAX\s*\)", "$1(-1)", Opt)
        ' SELECT [DISTINCT] TOP n … -> SELECT [DISTINCT] … LIMIT n
        Dim top = Regex.Match(s, "^(\s*SELECT\s+(?:DISTINCT\s+)?)TOP\s*(?:\(\s*([\w@]+)\s*\)|([\w@]+))\s*", Opt)
        If top.Success Then
            s = top.Groups(1).Value & s.Substring(top.Length).TrimEnd() & " LIMIT " & top.Groups(2).Value & top.Groups(3).Value
        End If
        ' character columns compare without case, as under SQL Server's default collation
        If Regex.IsMatch(s, "^\s*(CREATE|ALTER)\s+TABLE\b", Opt) Then
            s = Regex.Replace(s, "\s+COLLATE\s+\w+", "", Opt)
            s = Regex.Replace(s, "((?:[(,]|\bADD)\s*[\w\x01\x02]+\s+)(N?VARCHAR|N?CHAR|N?TEXT)\b(\s*\(\s*-?\d+\s*\))?", "$1$2$3 COLLATE NOCASE", Opt)
        End If
        Return s
    End Function

    ''' <summary>Parses a procedure's parameter list "@a INT = 1, @b NVARCHAR(50) OUTPUT" (masked).</summary>
    Public Function ProcParams(masked As String) As List(Of (Name As String, DefaultSql As String, IsOutput As Boolean))
        Dim list As New List(Of (Name As String, DefaultSql As String, IsOutput As Boolean))
        Dim s = masked.Trim()
        If s.StartsWith("(") AndAlso s.EndsWith(")") Then s = s.Substring(1, s.Length - 2)
        For Each part In SplitTopLevel(s, ","c)
            Dim m = Regex.Match(part, "^\s*@(\w+)\s+(?:AS\s+)?\w+(?:\s*\([^)]*\))?\s*(?:=\s*(.*?))?\s*(\bOUT(?:PUT)?\b)?\s*(?:READONLY\s*)?$", Opt)
            If Not m.Success Then Throw New TdsError(102, "Incorrect syntax near '" & part.Trim() & "'.", 15)
            list.Add((m.Groups(1).Value, If(m.Groups(2).Success AndAlso m.Groups(2).Value <> "", m.Groups(2).Value, Nothing), m.Groups(3).Success))
        Next
        Return list
    End Function

    ''' <summary>Splits masked text at a separator outside parentheses.</summary>
    Public Function SplitTopLevel(s As String, sep As Char) As List(Of String)
        Dim parts As New List(Of String)
        Dim depth = 0, start = 0
        For i = 0 To s.Length - 1
            If s(i) = "("c Then depth += 1
            If s(i) = ")"c Then depth -= 1
            If s(i) = sep AndAlso depth = 0 Then parts.Add(s.Substring(start, i - start)) : start = i + 1
        Next
        If s.Substring(start).Trim().Length > 0 OrElse parts.Count > 0 Then parts.Add(s.Substring(start))
        Return parts
    End Function
End Module
