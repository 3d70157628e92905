' Stand-in for Microsoft SQL Server (the database under Comarch Optima), part 1 of 3:
' turns the T-SQL that the program, its library and the Optima stand-in send into PostgreSQL.
' Only the constructs the project's SQL uses (and the library's CREATE FUNCTION /
' CREATE TABLE / SCOPE_IDENTITY) are handled; anything else is passed on and may fail in PostgreSQL.
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Translates T-SQL into PostgreSQL text in three steps: Lexer.Lex turns the text into tokens and
''' merges dotted parts into one multi-part name, Split cuts the token list into statements at
''' semicolons and at keywords that start a new statement, and Translator.Translate rewrites one
''' statement and builds the output through Emit. Before each call the caller sets CurDb, ParamNames
''' and LastIdentity on the Translator. Afterwards it reads the output fields, where the n-th $
''' placeholder in the text stands for the ParamNames index held at position n-1 of UsedParams.
''' </summary>
Public Enum TokKind
    Name   ' identifier or keyword, maybe multi-part (a.b.c); Parts keep the spelling
    Str    ' string literal, N'..' too; Text is the value
    Num
    Var    ' @name or @@name
    Op
    Raw    ' PostgreSQL text, emitted as it is
End Enum

Public Class Tok
    Public Kind As TokKind
    Public Text As String = ""
    Public Parts As New List(Of String)
    Public Quoted As New List(Of Boolean)

    Public Function Kw(ParamArray words() As String) As Boolean
        If Kind <> TokKind.Name OrElse Parts.Count <> 1 OrElse Quoted(0) Then Return False
        For Each w In words
            If String.Equals(Parts(0), w, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Public Function IsOp(s As String) As Boolean
        Return Kind = TokKind.Op AndAlso Text = s
    End Function

    ' Lower-case parts joined by dots, for comparing names.
    Public ReadOnly Property Key As String
        Get
            Return String.Join(".", Parts).ToLowerInvariant()
        End Get
    End Property

    Public Shared Function MakeRaw(s As String) As Tok
        Return New Tok With {.Kind = TokKind.Raw, .Text = s}
    End Function
End Class

' A T-SQL error found while translating (number as SQL Server would give it).
Public Class TranslateException
    Inherits Exception
    Public ReadOnly Number As Integer
    Public Sub New(number As Integer, message As String)
        MyBase.New(message)
        Me.Number = number
    End Sub
End Class

Public Module Lexer
    Public Function Lex(sql As String) As List(Of Tok)
        Dim r As New List(Of Tok)
        Dim i = 0, n = sql.Length
        While i < n
            Dim c = sql(i)
            If Char.IsWhiteSpace(c) Then
                i += 1
            ElseIf c = "-"c AndAlso i + 1 < n AndAlso sql(i + 1) = "-"c Then
                While i < n AndAlso sql(i) <> ControlChars.Lf : i += 1 : End While
            ElseIf c = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then
                Dim e = sql.IndexOf("*/", i + 2, StringComparison.Ordinal)
                i = If(e < 0, n, e + 2)
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso sql(i + 1) = "'"c) Then
                If c <> "'"c Then i += 1
                Dim sb As New StringBuilder
                i += 1
                Do
                    If i >= n Then Throw New TranslateException(105, "Unclosed quotation mark after the character string '" & sb.ToString() & "'.")
                    If sql(i) = "'"c Then
                        If i + 1 < n AndAlso sql(i + 1) = "'"c Then
                            sb.Append("'"c) : i += 2
                        Else
                            i += 1 : Exit Do
                        End If
                    Else
                        sb.Append(sql(i)) : i += 1
                    End If
                Loop
                r.Add(New Tok With {.Kind = TokKind.Str, .Text = sb.ToString()})
            ElseIf c = "["c OrElse c = """"c Then
                Dim close = If(c = "["c, "]"c, """"c)
                Dim sb As New StringBuilder
                i += 1
                Do
                    If i >= n Then Throw New TranslateException(105, "Unclosed quotation mark before the character string '" & sb.ToString() & "'.")
                    If sql(i) = close Then
                        If i + 1 < n AndAlso sql(i + 1) = close Then
                            sb.Append(close) : i += 2
                        Else
                            i += 1 : Exit Do
                        End If
                    Else
                        sb.Append(sql(i)) : i += 1
                    End If
                Loop
                AddNamePart(r, sb.ToString(), True)
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                Dim s = i
                While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "_"c OrElse sql(i) = "$"c OrElse sql(i) = "#"c OrElse sql(i) = "@"c)
                    i += 1
                End While
                AddNamePart(r, sql.Substring(s, i - s), False)
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(sql(i + 1)) AndAlso Not (r.Count > 0 AndAlso r(r.Count - 1).Kind = TokKind.Name)) Then
                Dim s = i
                While i < n AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c) : i += 1 : End While
                If i < n AndAlso (sql(i) = "e"c OrElse sql(i) = "E"c) AndAlso i + 1 < n AndAlso (Char.IsDigit(sql(i + 1)) OrElse sql(i + 1) = "-"c OrElse sql(i + 1) = "+"c) Then
                    i += 2
                    While i < n AndAlso Char.IsDigit(sql(i)) : i += 1 : End While
                End If
                r.Add(New Tok With {.Kind = TokKind.Num, .Text = sql.Substring(s, i - s)})
            ElseIf c = "@"c Then
                Dim s = i
                i += 1
                If i < n AndAlso sql(i) = "@"c Then i += 1
                While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "_"c OrElse sql(i) = "$"c OrElse sql(i) = "#"c OrElse sql(i) = "@"c)
                    i += 1
                End While
                r.Add(New Tok With {.Kind = TokKind.Var, .Text = sql.Substring(s, i - s)})
            Else
                Dim two = If(i + 1 < n, sql.Substring(i, 2), "")
                If two = "<>" OrElse two = "<=" OrElse two = ">=" OrElse two = "!=" OrElse two = "!<" OrElse two = "!>" Then
                    r.Add(New Tok With {.Kind = TokKind.Op, .Text = two})
                    i += 2
                Else
                    r.Add(New Tok With {.Kind = TokKind.Op, .Text = c.ToString()})
                    i += 1
                End If
            End If
        End While
        Return r
    End Function

    ' Joins "a", ".", "b" (and "a", ".", ".", "b") into one multi-part name.
    Private Sub AddNamePart(r As List(Of Tok), part As String, quoted As Boolean)
        Dim dots = 0
        While dots < 2 AndAlso r.Count > dots AndAlso r(r.Count - 1 - dots).IsOp(".")
            dots += 1
        End While
        If dots > 0 AndAlso r.Count > dots AndAlso r(r.Count - 1 - dots).Kind = TokKind.Name Then
            Dim t = r(r.Count - 1 - dots)
            r.RemoveRange(r.Count - dots, dots)
            If dots = 2 Then t.Parts.Add("") : t.Quoted.Add(False)
            t.Parts.Add(part) : t.Quoted.Add(quoted)
        Else
            Dim t As New Tok With {.Kind = TokKind.Name}
            t.Parts.Add(part) : t.Quoted.Add(quoted)
            r.Add(t)
        End If
    End Sub

    ' T-SQL needs no semicolons: a statement also ends where the next one starts.
    Public Function Split(toks As List(Of Tok)) As List(Of List(Of Tok))
        Dim res As New List(Of List(Of Tok))
        Dim cur As New List(Of Tok)
        Dim depth = 0, sawValues = False
        For Each t In toks
            Dim curKind = If(cur.Count > 0 AndAlso cur(0).Kind = TokKind.Name, cur(0).Parts(0).ToUpperInvariant(), "")
            Dim wholeBatch = (curKind = "CREATE" AndAlso cur.Count > 1 AndAlso cur(1).Kw("FUNCTION", "PROCEDURE", "PROC", "TRIGGER", "VIEW")) OrElse
                             (curKind = "WITH" AndAlso Not t.IsOp(";"))
            If Not wholeBatch AndAlso depth = 0 Then
                If t.IsOp(";") Then
                    If cur.Count > 0 Then res.Add(cur)
                    cur = New List(Of Tok) : sawValues = False
                    Continue For
                End If
                Dim prev = If(cur.Count > 0, cur(cur.Count - 1), Nothing)
                Dim starts = False
                If cur.Count > 0 AndAlso t.Kw("SELECT") Then
                    starts = Not (prev.Kw("UNION", "ALL", "EXCEPT", "INTERSECT") OrElse prev.IsOp("(") OrElse (curKind = "INSERT" AndAlso Not sawValues))
                ElseIf cur.Count > 0 AndAlso t.Kw("SET") Then
                    starts = curKind <> "UPDATE"
                ElseIf cur.Count > 0 AndAlso t.Kw("INSERT", "UPDATE", "DELETE") Then
                    starts = Not prev.Kw("ON")
                ElseIf cur.Count > 0 AndAlso t.Kw("USE", "CREATE", "DROP", "ALTER", "DECLARE", "EXEC", "EXECUTE", "COMMIT", "ROLLBACK", "PRINT", "TRUNCATE", "IF") Then
                    starts = True
                ElseIf cur.Count > 0 AndAlso t.Kw("BEGIN") Then
                    starts = True
                End If
                If starts Then
                    res.Add(cur)
                    cur = New List(Of Tok) : sawValues = False
                End If
            End If
            If t.Kw("VALUES") Then sawValues = True
            If t.IsOp("(") Then depth += 1
            If t.IsOp(")") Then depth -= 1
            cur.Add(t)
        Next
        If cur.Count > 0 Then res.Add(cur)
        Return res
    End Function
End Module

Public Class Translator
    ' In: the session's PostgreSQL database, the sp_executesql parameter names (lower case, with @)
    ' in order, and the last identity value for SCOPE_IDENTITY() / @@IDENTITY.
    Public CurDb As String
    Public ParamNames As New List(Of String)
    Public LastIdentity As Object = DBNull.Value
    ' Out
    Public Kind As String = ""
    Public Names As List(Of String)            ' top-level select-list names; Nothing = a star
    Public Foreign As New List(Of String())     ' {database, schema} of three-part names elsewhere
    Public InsertTable As String                ' PostgreSQL name of an INSERT target
    Public NewNames As New List(Of String)      ' spelling of created tables, columns, functions
    Public UsedParams As New List(Of Integer)   ' parameter index per $n

    Private Shared ReadOnly Terminators As String() = {"FROM", "INTO", "WHERE", "GROUP", "HAVING", "ORDER", "UNION", "EXCEPT", "INTERSECT", "OPTION", "FOR"}

    Public Function Translate(toks As List(Of Tok)) As String
        Kind = If(toks(0).Kind = TokKind.Name, toks(0).Parts(0).ToUpperInvariant(), "")
        If Kind = "CREATE" AndAlso toks.Count > 2 Then
            If toks(1).Kw("TABLE") Then Return CreateTable(toks)
            If toks(1).Kw("FUNCTION") Then Return CreateFunction(toks)
        End If
        FixSelectAliases(toks)
        If Kind = "SELECT" Then Names = SelectNames(toks)
        If Kind = "UPDATE" Then toks = FixUpdate(toks)
        If Kind = "INSERT" Then
            Dim k = If(toks.Count > 1 AndAlso toks(1).Kw("INTO"), 2, 1)
            If k < toks.Count AndAlso toks(k).Kind = TokKind.Name Then InsertTable = NameSql(toks(k))
        End If
        Return Emit(toks)
    End Function

    ' Index after the end of the select list that starts after toks(sel) (a SELECT), and its items.
    Private Function SelectItems(toks As List(Of Tok), sel As Integer, items As List(Of Integer())) As Integer
        Dim j = sel + 1
        If j < toks.Count AndAlso toks(j).Kw("DISTINCT", "ALL") Then j += 1
        If j < toks.Count AndAlso toks(j).Kw("TOP") Then
            j += 1
            If j < toks.Count AndAlso toks(j).IsOp("(") Then j = Closing(toks, j) + 1 Else j += 1
        End If
        Dim depth = 0, start = j
        While j < toks.Count
            Dim t = toks(j)
            If t.IsOp("(") Then depth += 1
            If t.IsOp(")") Then
                depth -= 1
                If depth < 0 Then Exit While
            End If
            If depth = 0 AndAlso (t.Kw(Terminators) OrElse t.IsOp(";")) Then Exit While
            If depth = 0 AndAlso t.IsOp(",") Then
                items.Add({start, j}) : start = j + 1
            End If
            j += 1
        End While
        If j > start Then items.Add({start, j})
        Return j
    End Function

    Private Shared Function Closing(toks As List(Of Tok), open As Integer) As Integer
        Dim depth = 0
        For j = open To toks.Count - 1
            If toks(j).IsOp("(") Then depth += 1
            If toks(j).IsOp(")") Then
                depth -= 1
                If depth = 0 Then Return j
            End If
        Next
        Throw New TranslateException(102, "Incorrect syntax: missing ')'.")
    End Function

    ' SELECT ID = expr  ->  SELECT expr AS ID (in every select list).
    Private Sub FixSelectAliases(toks As List(Of Tok))
        For i = 0 To toks.Count - 1
            If Not toks(i).Kw("SELECT") Then Continue For
            Dim items As New List(Of Integer())
            SelectItems(toks, i, items)
            For k = items.Count - 1 To 0 Step -1
                Dim s = items(k)(0), e = items(k)(1)
                If e - s >= 3 AndAlso toks(s).Kind = TokKind.Name AndAlso toks(s).Parts.Count = 1 AndAlso toks(s + 1).IsOp("=") Then
                    Dim aliasTok = toks(s)
                    toks.RemoveRange(s, 2)
                    toks.Insert(e - 2, aliasTok)
                    Dim asTok As New Tok With {.Kind = TokKind.Name}
                    asTok.Parts.Add("AS") : asTok.Quoted.Add(False)
                    toks.Insert(e - 2, asTok)
                End If
            Next
        Next
    End Sub

    ' Result names as SQL Server gives them: the alias, the column as written, or "" for expressions.
    Private Function SelectNames(toks As List(Of Tok)) As List(Of String)
        Dim items As New List(Of Integer())
        SelectItems(toks, 0, items)
        Dim names As New List(Of String)
        For Each it In items
            Dim s = it(0), e = it(1), cnt = e - s
            Dim last = toks(e - 1)
            If cnt = 1 AndAlso last.IsOp("*") OrElse cnt = 3 AndAlso last.IsOp("*") AndAlso toks(s + 1).IsOp(".") Then
                names.Add(Nothing)
            ElseIf cnt >= 3 AndAlso toks(e - 2).Kw("AS") AndAlso (last.Kind = TokKind.Name OrElse last.Kind = TokKind.Str) Then
                names.Add(If(last.Kind = TokKind.Str, last.Text, last.Parts(0)))
            ElseIf cnt = 1 AndAlso last.Kind = TokKind.Name Then
                names.Add(last.Parts(last.Parts.Count - 1))
            ElseIf cnt >= 2 AndAlso last.Kind = TokKind.Name AndAlso last.Parts.Count = 1 AndAlso Not last.Kw("END", "NULL") AndAlso
                   (toks(e - 2).Kind <> TokKind.Op OrElse toks(e - 2).IsOp(")")) AndAlso Not toks(e - 2).Kw("CASE", "THEN", "ELSE", "WHEN", "AND", "OR", "NOT", "IS") Then
                names.Add(last.Parts(0))
            Else
                names.Add("")
            End If
        Next
        Return names
    End Function

    ' UPDATE t SET .. FROM t INNER JOIN x ON c ..  ->  UPDATE t SET .. FROM x WHERE c AND ..
    Private Function FixUpdate(toks As List(Of Tok)) As List(Of Tok)
        If toks.Count < 2 OrElse toks(1).Kind <> TokKind.Name Then Return toks
        Dim target = toks(1)
        Dim setIdx = FindTop(toks, 2, "SET")
        If setIdx < 0 Then Return toks
        Dim fromIdx = FindTop(toks, setIdx + 1, "FROM")
        Dim setEnd = If(fromIdx < 0, FindTop(toks, setIdx + 1, "WHERE"), fromIdx)
        If setEnd < 0 Then setEnd = toks.Count
        ' SET x.col = ..  ->  SET col = ..
        Dim depth = 0
        For j = setIdx + 1 To setEnd - 2
            If toks(j).IsOp("(") Then depth += 1
            If toks(j).IsOp(")") Then depth -= 1
            If depth = 0 AndAlso (toks(j - 1).IsOp(",") OrElse j = setIdx + 1) AndAlso toks(j).Kind = TokKind.Name AndAlso toks(j).Parts.Count > 1 AndAlso toks(j + 1).IsOp("=") Then
                Dim col As New Tok With {.Kind = TokKind.Name}
                col.Parts.Add(toks(j).Parts.Last()) : col.Quoted.Add(toks(j).Quoted.Last())
                toks(j) = col
            End If
        Next
        If fromIdx < 0 Then Return toks
        Dim whereIdx = FindTop(toks, fromIdx + 1, "WHERE")
        If whereIdx < 0 Then whereIdx = toks.Count
        ' table references and join conditions of the FROM clause
        Dim refs As New List(Of List(Of Tok)), conds As New List(Of List(Of Tok))
        Dim curRef As New List(Of Tok), curCond As List(Of Tok) = Nothing
        depth = 0
        For j = fromIdx + 1 To whereIdx - 1
            Dim t = toks(j)
            If depth = 0 Then
                If t.Kw("LEFT", "RIGHT", "FULL", "CROSS", "OUTER", "APPLY") Then Throw New TranslateException(50000, "UPDATE ... FROM with outer joins is not supported by the SQL Server stand-in.")
                If t.Kw("INNER") Then Continue For
                If t.Kw("JOIN") OrElse t.IsOp(",") Then
                    refs.Add(curRef) : curRef = New List(Of Tok) : curCond = Nothing
                    Continue For
                End If
                If t.Kw("ON") AndAlso curCond Is Nothing Then
                    curCond = New List(Of Tok) : conds.Add(curCond)
                    Continue For
                End If
            End If
            If t.IsOp("(") Then depth += 1
            If t.IsOp(")") Then depth -= 1
            If curCond IsNot Nothing Then curCond.Add(t) Else curRef.Add(t)
        Next
        refs.Add(curRef)
        Dim res As New List(Of Tok)
        Dim first = refs(0)
        If first.Count = 1 AndAlso first(0).Kind = TokKind.Name AndAlso first(0).Key = target.Key Then
            refs.RemoveAt(0)
        ElseIf first.Count >= 2 AndAlso target.Parts.Count = 1 AndAlso first.Last().Kind = TokKind.Name AndAlso first.Last().Key = target.Key Then
            refs.RemoveAt(0)
            target = Nothing
            res.Add(toks(0)) : res.AddRange(first)
        End If
        If target IsNot Nothing Then res.Add(toks(0)) : res.Add(target)
        For j = setIdx To setEnd - 1 : res.Add(toks(j)) : Next
        For k = 0 To refs.Count - 1
            res.Add(Tok.MakeRaw(If(k = 0, "FROM", ",")))
            res.AddRange(refs(k))
        Next
        Dim wheres As New List(Of List(Of Tok))(conds)
        If whereIdx < toks.Count Then wheres.Add(toks.GetRange(whereIdx + 1, toks.Count - whereIdx - 1))
        For k = 0 To wheres.Count - 1
            res.Add(Tok.MakeRaw(If(k = 0, "WHERE (", "AND (")))
            res.AddRange(wheres(k))
            res.Add(Tok.MakeRaw(")"))
        Next
        Return res
    End Function

    Private Shared Function FindTop(toks As List(Of Tok), start As Integer, kw As String) As Integer
        Dim depth = 0
        For j = start To toks.Count - 1
            If toks(j).IsOp("(") Then depth += 1
            If toks(j).IsOp(")") Then depth -= 1
            If depth = 0 AndAlso toks(j).Kw(kw) Then Return j
        Next
        Return -1
    End Function

    ' CREATE TABLE in T-SQL types -> PostgreSQL types; remembers the spelling of the names.
    Private Function CreateTable(toks As List(Of Tok)) As String
        Dim name = toks(2)
        NewNames.Add(name.Parts.Last())
        If toks.Count < 5 OrElse Not toks(3).IsOp("(") Then Throw New TranslateException(102, "Incorrect syntax near 'TABLE'.")
        Dim close = Closing(toks, 3)
        Dim defs As New List(Of List(Of Tok)), cur As New List(Of Tok), depth = 0
        For j = 4 To close - 1
            If toks(j).IsOp("(") Then depth += 1
            If toks(j).IsOp(")") Then depth -= 1
            If depth = 0 AndAlso toks(j).IsOp(",") Then
                defs.Add(cur) : cur = New List(Of Tok)
            Else
                cur.Add(toks(j))
            End If
        Next
        defs.Add(cur)
        Dim parts As New List(Of String)
        For Each d In defs
            If d.Count = 0 Then Continue For
            If d(0).Kw("CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK") Then
                parts.Add(Emit(DdlClean(d, 0)))
            Else
                If d.Count < 2 OrElse d(0).Kind <> TokKind.Name OrElse d(1).Kind <> TokKind.Name Then Throw New TranslateException(102, "Incorrect syntax in the column list of CREATE TABLE.")
                NewNames.Add(d(0).Parts(0))
                Dim k = 2
                Dim args As New List(Of String)
                If k < d.Count AndAlso d(k).IsOp("(") Then
                    Dim c = Closing(d, k)
                    For j = k + 1 To c - 1
                        If Not d(j).IsOp(",") Then args.Add(If(d(j).Kind = TokKind.Name, d(j).Parts(0), d(j).Text))
                    Next
                    k = c + 1
                End If
                parts.Add(NameSql(d(0)) & " " & MapType(d(1).Parts.Last(), args) & " " & Emit(DdlClean(d, k)))
            End If
        Next
        Return "CREATE TABLE " & NameSql(name) & " (" & String.Join(", ", parts) & ")"
    End Function

    ' Drops what PostgreSQL lacks (CLUSTERED, ASC, COLLATE x, WITH (..), ON [PRIMARY]); IDENTITY(s,i).
    Private Function DdlClean(d As List(Of Tok), start As Integer) As List(Of Tok)
        Dim r As New List(Of Tok)
        Dim j = start
        While j < d.Count
            Dim t = d(j)
            If t.Kw("CLUSTERED", "NONCLUSTERED", "ASC", "DESC") Then
                j += 1
            ElseIf t.Kw("COLLATE") OrElse (t.Kw("ON") AndAlso j + 1 < d.Count AndAlso d(j + 1).Kind = TokKind.Name AndAlso d(j + 1).Parts(0).ToUpperInvariant() = "PRIMARY") Then
                j += 2
            ElseIf t.Kw("WITH") AndAlso j + 1 < d.Count AndAlso d(j + 1).IsOp("(") Then
                j = Closing(d, j + 1) + 1
            ElseIf t.Kw("IDENTITY") Then
                Dim seed = "1", inc = "1"
                j += 1
                If j < d.Count AndAlso d(j).IsOp("(") Then
                    Dim c = Closing(d, j)
                    If c - j >= 4 Then seed = d(j + 1).Text : inc = d(j + 3).Text
                    j = c + 1
                End If
                r.Add(Tok.MakeRaw($"GENERATED BY DEFAULT AS IDENTITY (START WITH {seed} INCREMENT BY {inc})"))
            Else
                r.Add(t) : j += 1
            End If
        End While
        Return r
    End Function

    Private Shared ReadOnly EanFunction As New Regex(
        "^CREATE FUNCTION (?:dbo\.)?(\w+) \( (@\w+) int \) RETURNS nvarchar \( (?:\d+|max) \) AS BEGIN " &
        "DECLARE (@\w+) nvarchar \( (?:\d+|max) \) SELECT \3 = ISNULL \( \3 \+ '([^']*)' , '' \) \+ (\w+) " &
        "FROM ((?:\w+\.)?\w+) WHERE (\w+) = \2 ORDER BY (\w+) RETURN ISNULL \( \3 , '' \) END$",
        RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

    ' Only the shape of the library's dbo.JK_EAN_x (a ';'-joined list of one column) is understood.
    Private Function CreateFunction(toks As List(Of Tok)) As String
        Dim canon = String.Join(" ", toks.Select(Function(t) If(t.Kind = TokKind.Name, String.Join(".", t.Parts),
                                                          If(t.Kind = TokKind.Str, "'" & t.Text & "'", t.Text))))
        Dim m = EanFunction.Match(canon)
        ' Any CREATE FUNCTION whose canonical text does not match EanFunction throws 50000 here,
        ' whereas SQL Server accepts any valid function body.
        If Not m.Success Then Throw New TranslateException(50000, "This CREATE FUNCTION is not supported by the SQL Server stand-in.")
        NewNames.Add(m.Groups(1).Value)
        Dim tbl = Lexer.Lex(m.Groups(6).Value)(0)
        Return $"CREATE FUNCTION dbo.{m.Groups(1).Value.ToLowerInvariant()}(integer) RETURNS citext LANGUAGE sql STABLE AS $jkf$ " &
               $"SELECT coalesce(string_agg({m.Groups(5).Value}::text, '{m.Groups(4).Value}' ORDER BY {m.Groups(8).Value}), '')::citext " &
               $"FROM {NameSql(tbl)} WHERE {m.Groups(7).Value} = $1 $jkf$"
    End Function

    ''' <summary>
    ''' Types missing from this list, such as datetimeoffset or sql_variant, throw 2715 here, though
    ''' SQL Server knows them. bit and tinyint both become smallint, so a stored value keeps
    ''' whatever number it is given. SQL Server instead turns any nonzero bit value into 1 and
    ''' rejects tinyint values outside 0 to 255.
    ''' </summary>
    Public Shared Function MapType(name As String, args As List(Of String)) As String
        Select Case name.ToLowerInvariant()
            Case "nvarchar", "varchar", "nchar", "char", "ntext", "text", "sysname", "xml" : Return "citext"
            Case "int", "integer" : Return "integer"
            Case "smallint", "tinyint", "bit" : Return "smallint"
            Case "bigint" : Return "bigint"
            Case "decimal", "numeric"
                Return $"numeric({If(args.Count > 0, args(0), "18")},{If(args.Count > 1, args(1), "0")})"
            Case "money" : Return "numeric(19,4)"
            Case "smallmoney" : Return "numeric(10,4)"
            Case "float" : Return "double precision"
            Case "real" : Return "real"
            Case "datetime", "datetime2", "smalldatetime" : Return "timestamp"
            Case "date" : Return "date"
            Case "time" : Return "time"
            Case "uniqueidentifier" : Return "uuid"
            Case "varbinary", "binary", "image" : Return "bytea"
        End Select
        Throw New TranslateException(2715, $"Column, parameter, or variable: Cannot find data type {name}.")
    End Function

    ' A (multi-part) name in PostgreSQL spelling. <db>.<schema>.<table> of another database becomes
    ' the foreign schema jkx_<db>_<schema> (postgres_fdw), set up by the session before running.
    Public Function NameSql(t As Tok) As String
        Dim parts = New List(Of String)(t.Parts)
        Dim quoted = New List(Of Boolean)(t.Quoted)
        If parts.Count >= 3 AndAlso (parts(1) = "" OrElse {"cdn", "dbo"}.Contains(parts(1).ToLowerInvariant())) Then
            Dim db = parts(0).ToLowerInvariant(), schema = If(parts(1) = "", "dbo", parts(1).ToLowerInvariant())
            parts.RemoveAt(0) : quoted.RemoveAt(0)
            If db <> CurDb Then
                Foreign.Add({db, schema})
                parts(0) = $"jkx_{db}_{schema}" : quoted(0) = True
            ElseIf parts(0) = "" Then
                parts(0) = "dbo"
            End If
        End If
        Dim sb As New StringBuilder
        For k = 0 To parts.Count - 1
            If k > 0 Then sb.Append("."c)
            Dim p = parts(k)
            If quoted(k) OrElse p.Any(Function(ch) ch > ChrW(127)) Then
                sb.Append(""""c).Append(p.ToLowerInvariant().Replace("""", """""")).Append(""""c)
            Else
                sb.Append(p)
            End If
        Next
        Return sb.ToString()
    End Function

    Private Function Emit(toks As List(Of Tok)) As String
        Dim sb As New StringBuilder
        Dim depth = 0
        Dim limits As New Dictionary(Of Integer, String)
        Dim suffixes As New Dictionary(Of Integer, String)
        Dim casts As New Stack(Of Integer)
        Dim i = 0
        While i < toks.Count
            Dim t = toks(i)
            Dim nextIsParen = i + 1 < toks.Count AndAlso toks(i + 1).IsOp("(")
            Dim o As String = Nothing
            Select Case t.Kind
                Case TokKind.Op
                    Select Case t.Text
                        Case "("
                            depth += 1 : o = "("
                        Case ")"
                            If limits.ContainsKey(depth) Then sb.Append(" LIMIT ").Append(limits(depth)) : limits.Remove(depth)
                            o = ")"
                            If suffixes.ContainsKey(depth) Then o &= suffixes(depth) : suffixes.Remove(depth)
                            depth -= 1
                        Case "{", "}"
                            If t.Text = "{" AndAlso i + 1 < toks.Count AndAlso toks(i + 1).Kw("fn") Then i += 1
                            o = ""
                        Case "!="
                            o = "<>"
                        Case Else
                            o = t.Text
                    End Select
                Case TokKind.Str
                    o = "'" & t.Text.Replace("'", "''") & "'"
                Case TokKind.Num, TokKind.Raw
                    o = t.Text
                Case TokKind.Var
                    o = VarSql(t.Text)
                Case TokKind.Name
                    If t.Kw("SELECT") Then
                        sb.Append(" SELECT")
                        If i + 1 < toks.Count AndAlso toks(i + 1).Kw("DISTINCT", "ALL") Then i += 1 : sb.Append(" ").Append(toks(i).Parts(0))
                        If i + 1 < toks.Count AndAlso toks(i + 1).Kw("TOP") Then
                            i += 2
                            If i < toks.Count AndAlso toks(i).IsOp("(") Then
                                Dim c = Closing(toks, i)
                                limits(depth) = Emit(toks.GetRange(i + 1, c - i - 1))
                                i = c
                            ElseIf i < toks.Count Then
                                limits(depth) = Emit(toks.GetRange(i, 1))
                            End If
                            If i + 1 < toks.Count AndAlso toks(i + 1).Kw("PERCENT", "WITH") Then Throw New TranslateException(50000, "TOP PERCENT / WITH TIES is not supported by the SQL Server stand-in.")
                        End If
                        o = ""
                    ElseIf nextIsParen AndAlso t.Kw("ISNULL") Then
                        ' ISNULL becomes coalesce, and the result type can differ from SQL Server.
                        ' SQL Server's ISNULL returns the type of its first argument, while
                        ' PostgreSQL's coalesce picks a common type of all its arguments.
                        o = "coalesce"
                    ElseIf nextIsParen AndAlso t.Kw("CHAR", "NCHAR") Then
                        o = "chr"
                    ElseIf nextIsParen AndAlso t.Kw("UCASE") Then
                        o = "upper"
                    ElseIf nextIsParen AndAlso t.Kw("LCASE") Then
                        o = "lower"
                    ElseIf nextIsParen AndAlso t.Kw("COUNT") Then
                        o = "CAST(count" : suffixes(depth + 1) = " AS integer)"
                    ElseIf nextIsParen AndAlso t.Kw("SCOPE_IDENTITY") AndAlso i + 2 < toks.Count AndAlso toks(i + 2).IsOp(")") Then
                        o = IdentitySql() : i += 2
                    ElseIf nextIsParen AndAlso t.Kw("CAST") Then
                        casts.Push(depth + 1) : o = "CAST"
                    ElseIf t.Kw("AS") AndAlso casts.Count > 0 AndAlso casts.Peek() = depth AndAlso i + 1 < toks.Count AndAlso toks(i + 1).Kind = TokKind.Name Then
                        casts.Pop()
                        Dim typeName = toks(i + 1).Parts.Last()
                        Dim args As New List(Of String)
                        i += 1
                        If i + 1 < toks.Count AndAlso toks(i + 1).IsOp("(") Then
                            Dim c = Closing(toks, i + 1)
                            For j = i + 2 To c - 1
                                If Not toks(j).IsOp(",") Then args.Add(If(toks(j).Kind = TokKind.Name, toks(j).Parts(0), toks(j).Text))
                            Next
                            i = c
                        End If
                        o = "AS " & MapType(typeName, args)
                    ElseIf t.Kw("AS") AndAlso i + 1 < toks.Count AndAlso toks(i + 1).Kind = TokKind.Str Then
                        i += 1
                        o = "AS """ & toks(i).Text.ToLowerInvariant().Replace("""", """""") & """"
                    ElseIf t.Kw("LIKE") Then
                        ' LIKE always becomes ILIKE, so matching here ignores case for every
                        ' column, whereas SQL Server follows the collation of the operands.
                        o = "ILIKE"
                    Else
                        o = NameSql(t)
                    End If
            End Select
            If o <> "" Then
                If sb.Length > 0 AndAlso Not (o = ")" OrElse o = "," OrElse o = "." OrElse sb(sb.Length - 1) = "("c OrElse sb(sb.Length - 1) = "."c OrElse
                                               (o = "(" AndAlso t.Kind = TokKind.Op AndAlso i > 0 AndAlso toks(i - 1).Kind = TokKind.Name)) Then sb.Append(" "c)
                sb.Append(o)
            End If
            i += 1
        End While
        If limits.ContainsKey(0) Then sb.Append(" LIMIT ").Append(limits(0))
        Return sb.ToString().Trim()
    End Function

    Private Function IdentitySql() As String
        If LastIdentity Is DBNull.Value Then Return "CAST(NULL AS numeric(38,0))"
        Return $"CAST({Convert.ToString(LastIdentity, Globalization.CultureInfo.InvariantCulture)} AS numeric(38,0))"
    End Function

    Private Function VarSql(v As String) As String
        Dim lv = v.ToLowerInvariant()
        ' @@IDENTITY and SCOPE_IDENTITY() both read the same LastIdentity and are written into the
        ' text as a constant when the statement is translated. In SQL Server the two can differ,
        ' for example when a trigger inserts into another table with an identity column.
        If lv = "@@identity" Then Return IdentitySql()
        Dim k = ParamNames.IndexOf(lv)
        ' Only names listed in ParamNames resolve. A variable declared with DECLARE in the same
        ' batch still throws 137 here, while SQL Server accepts it.
        If k < 0 Then Throw New TranslateException(137, $"Must declare the scalar variable ""{v}"".")
        UsedParams.Add(k)
        Return "$" & UsedParams.Count.ToString()
    End Function
End Class
