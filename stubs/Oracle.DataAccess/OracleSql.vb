' Part of the stand-in for ODP.NET and the Oracle server: turns the Oracle dialect that the library's
' SQL uses into SQLite's, and gives SQLite Oracle's NVL and DECODE.
' Handled: U+3000 as whitespace; :name binds (by position); (+) outer joins at any nesting level
' (to LEFT JOIN ... ON); UPDATE t K SET (a,b) = (...); MERGE INTO (SELECT * FROM t WHERE ...) K
' USING (...) B ON (...) WHEN MATCHED THEN UPDATE SET ...
Imports System.Collections.Generic
Imports System.Linq
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Oracle.DataAccess.Client

    Friend Module OracleSql

        Private mblnRegistered As Boolean
        Private Const Opts As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline

        Friend Sub RegisterFunctions()
            If mblnRegistered Then Return
            SqliteFunction.RegisterFunction(GetType(NvlFunction))
            SqliteFunction.RegisterFunction(GetType(DecodeFunction))
            mblnRegistered = True
        End Sub

        ''' <summary>Returns the SQLite text; binds receives the bind names in order of appearance.</summary>
        Friend Function Translate(ByVal sql As String, ByVal binds As List(Of String)) As String
            sql = sql.Replace(ChrW(&H3000), " "c)
            Dim mask As String = MaskOf(sql)
            Dim sb As New StringBuilder()
            Dim last As Integer = 0
            For Each m As Match In Regex.Matches(mask, "(?<![:\w]):\w+")
                Dim name As String = ":P" & binds.Count
                binds.Add(name)
                sb.Append(sql, last, m.Index - last).Append(name)
                last = m.Index + m.Length
            Next
            sql = sb.Append(sql.Substring(last)).ToString()

            ' Only a MERGE whose target is SELECT * FROM a table with a WHERE, and whose single
            ' clause is WHEN MATCHED THEN UPDATE SET, becomes SQLite's UPDATE ... FROM. Oracle
            ' also accepts a plain table target and a WHEN NOT MATCHED THEN INSERT clause. Such
            ' statements are passed on here unchanged.
            Dim merge As Match = Regex.Match(sql, "^\s*MERGE\s+(?:/\*.*?\*/\s*)?INTO\s*\(\s*SELECT\s+\*\s+FROM\s+(?<t>\w+)\s+WHERE\s+(?<w>[^()]*)\)\s*(?<k>\w+)\s+USING\s*\((?<src>.*)\)\s*(?<b>\w+)\s+ON\s*\((?<on>.*?)\)\s*WHEN\s+MATCHED\s+THEN\s+UPDATE\s+SET\s+(?<set>.*?)\s*$", Opts)
            If merge.Success Then
                Dim k As String = merge.Groups("k").Value
                Dim sets As String = Regex.Replace(merge.Groups("set").Value, "(^|,)\s*" & k & "\s*\.", "$1 ", Opts)
                sql = "UPDATE " & merge.Groups("t").Value & " AS " & k & " SET " & sets &
                      " FROM (" & merge.Groups("src").Value & ") AS " & merge.Groups("b").Value &
                      " WHERE (" & merge.Groups("w").Value & ") AND (" & merge.Groups("on").Value & ")"
            End If
            sql = Regex.Replace(sql, "^\s*UPDATE\s+(\w+)\s+(?!SET\b|AS\b)(\w+)\s+SET\b", "UPDATE $1 AS $2 SET", Opts)
            Return OuterJoins(sql)
        End Function

        ''' <summary>The text with string literals and comments blanked, so that positions still match.</summary>
        Private Function MaskOf(ByVal sql As String) As String
            Dim chars() As Char = sql.ToCharArray()
            Dim i As Integer = 0
            While i < chars.Length
                Dim endAt As Integer = -1
                If chars(i) = "'"c Then
                    endAt = sql.IndexOf("'"c, i + 1)
                    If endAt < 0 Then endAt = chars.Length - 1
                ElseIf chars(i) = "/"c AndAlso i + 1 < chars.Length AndAlso chars(i + 1) = "*"c Then
                    endAt = sql.IndexOf("*/", i + 2)
                    endAt = If(endAt < 0, chars.Length - 1, endAt + 1)
                ElseIf chars(i) = "-"c AndAlso i + 1 < chars.Length AndAlso chars(i + 1) = "-"c Then
                    endAt = sql.IndexOf(ChrW(10), i)
                    If endAt < 0 Then endAt = chars.Length - 1
                End If
                If endAt >= 0 Then
                    For j As Integer = i To endAt
                        chars(j) = "~"c
                    Next
                    i = endAt
                End If
                i += 1
            End While
            Return New String(chars)
        End Function

        Private Function DepthsOf(ByVal mask As String) As Integer()
            Dim result(mask.Length) As Integer
            Dim depth As Integer = 0
            For i As Integer = 0 To mask.Length - 1
                If mask(i) = ")"c Then depth -= 1
                result(i) = depth
                If mask(i) = "("c Then depth += 1
            Next
            result(mask.Length) = depth
            Return result
        End Function

        ''' <summary>Positions of the pattern's matches that stand outside every parenthesis.</summary>
        Private Function TopMatches(ByVal mask As String, ByVal depth() As Integer, ByVal pattern As String) As List(Of Match)
            Return Regex.Matches(mask, pattern, Opts).Cast(Of Match)().Where(Function(m) depth(m.Index) = 0).ToList()
        End Function

        Private Function OuterJoins(ByVal sql As String) As String
            ' Inner blocks first: each parenthesised part is converted on its own.
            Dim mask As String = MaskOf(sql)
            Dim sb As New StringBuilder()
            Dim depth As Integer = 0
            Dim start As Integer = 0
            For i As Integer = 0 To sql.Length - 1
                If mask(i) = "("c Then
                    If depth = 0 Then start = i
                    depth += 1
                ElseIf mask(i) = ")"c AndAlso depth > 0 Then
                    depth -= 1
                    If depth = 0 Then
                        Dim inner As String = sql.Substring(start + 1, i - start - 1)
                        sb.Append("(").Append(If(inner.Trim() = "+", inner, OuterJoins(inner))).Append(")")
                    End If
                ElseIf depth = 0 Then
                    sb.Append(sql(i))
                End If
            Next
            sql = sb.ToString()
            mask = MaskOf(sql)
            Dim depths() As Integer = DepthsOf(mask)
            If TopMatches(mask, depths, "\(\s*\+\s*\)").Count = 0 Then Return sql

            Dim selects As List(Of Match) = TopMatches(mask, depths, "\bSELECT\b")
            If selects.Count = 0 Then Return sql
            Dim froms As List(Of Match) = TopMatches(mask, depths, "\bFROM\b").Where(Function(m) m.Index > selects(0).Index).ToList()
            If froms.Count = 0 Then Return sql
            Dim wheres As List(Of Match) = TopMatches(mask, depths, "\bWHERE\b").Where(Function(m) m.Index > froms(0).Index).ToList()
            If wheres.Count = 0 Then Return sql
            Dim fromAt As Integer = froms(0).Index
            Dim whereAt As Integer = wheres(0).Index
            Dim endAt As Integer = sql.Length
            ' Conversion stops at the first GROUP BY, ORDER BY, HAVING or UNION after the WHERE,
            ' and the text from there on is copied as it stands. A (+) in a second UNION branch at
            ' the same level therefore reaches SQLite unconverted, while Oracle would outer-join
            ' that branch too.
            For Each m As Match In TopMatches(mask, depths, "\b(GROUP\s+BY|ORDER\s+BY|HAVING|UNION)\b")
                If m.Index > whereAt AndAlso m.Index < endAt Then endAt = m.Index
            Next

            ' WHERE split into its AND terms; an AND that closes a BETWEEN stays in its term.
            Dim terms As New List(Of String)
            Dim pending As Integer = 0
            Dim termStart As Integer = whereAt + 5
            For Each m As Match In TopMatches(mask, depths, "\b(AND|BETWEEN)\b").Where(Function(x) x.Index > whereAt AndAlso x.Index < endAt)
                If m.Value.ToUpperInvariant() = "BETWEEN" Then
                    pending += 1
                ElseIf pending > 0 Then
                    pending -= 1
                Else
                    terms.Add(sql.Substring(termStart, m.Index - termStart).Trim())
                    termStart = m.Index + 3
                End If
            Next
            terms.Add(sql.Substring(termStart, endAt - termStart).Trim())

            Dim joinTerms As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
            Dim plainTerms As New List(Of String)
            For Each term As String In terms
                Dim marked As Match = Regex.Match(term, "(\w+)\s*\.\s*\w+\s*\(\s*\+\s*\)")
                If marked.Success Then
                    Dim optAlias As String = marked.Groups(1).Value
                    If Not joinTerms.ContainsKey(optAlias) Then joinTerms(optAlias) = New List(Of String)
                    joinTerms(optAlias).Add(Regex.Replace(term, "\(\s*\+\s*\)", ""))
                ElseIf term <> "" Then
                    plainTerms.Add(term)
                End If
            Next

            ' FROM split at its commas; each part is named by its alias.
            Dim items As New List(Of String)
            Dim itemStart As Integer = fromAt + 4
            For Each m As Match In TopMatches(mask, depths, ",").Where(Function(x) x.Index > fromAt AndAlso x.Index < whereAt)
                items.Add(sql.Substring(itemStart, m.Index - itemStart).Trim())
                itemStart = m.Index + 1
            Next
            items.Add(sql.Substring(itemStart, whereAt - itemStart).Trim())

            Dim required As New List(Of String)
            Dim optionals As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each item As String In items
                Dim itemAlias As String = AliasOf(item)
                If joinTerms.ContainsKey(itemAlias) Then optionals(itemAlias) = item Else required.Add(item)
            Next
            ' If a (+)-marked alias matches no FROM item, the text is returned with its (+) still
            ' in place, where Oracle would run it as an outer join.
            If optionals.Count <> joinTerms.Count Then Return sql

            Dim result As New StringBuilder(sql.Substring(0, fromAt))
            result.Append("FROM ").Append(String.Join(" , ", required))
            Dim waiting As List(Of String) = optionals.Keys.ToList()
            While waiting.Count > 0
                ' A table joins once every other optional table its conditions name has joined.
                Dim nextAlias As String = waiting.FirstOrDefault(Function(a) Not waiting.Any(Function(o) Not o.Equals(a, StringComparison.OrdinalIgnoreCase) AndAlso joinTerms(a).Any(Function(t) Regex.IsMatch(t, "\b" & o & "\s*\.", Opts))))
                If nextAlias Is Nothing Then nextAlias = waiting(0)
                result.Append(" LEFT JOIN ").Append(optionals(nextAlias)).Append(" ON (").Append(String.Join(" AND ", joinTerms(nextAlias))).Append(")")
                waiting.Remove(nextAlias)
            End While
            If plainTerms.Count > 0 Then result.Append(" WHERE ").Append(String.Join(" AND ", plainTerms))
            result.Append(" ").Append(sql.Substring(endAt))
            Return result.ToString()
        End Function

        Private Function AliasOf(ByVal item As String) As String
            Dim rest As String = item
            If item.StartsWith("(") Then
                Dim depths() As Integer = DepthsOf(MaskOf(item))
                Dim close As Integer = 1
                While close < item.Length AndAlso Not (item(close) = ")"c AndAlso depths(close) = 0)
                    close += 1
                End While
                rest = "X " & item.Substring(Math.Min(close + 1, item.Length))
            End If
            Dim words As List(Of String) = Regex.Matches(rest, "[\w$#]+").Cast(Of Match)().Select(Function(m) m.Value).ToList()
            If words.Count > 2 AndAlso words(1).ToUpperInvariant() = "AS" Then Return words(2)
            If words.Count > 1 Then Return words(1)
            Return If(words.Count = 1, words(0), "")
        End Function
    End Module

    <SqliteFunction(Name:="NVL", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Public Class NvlFunction
        Inherits SqliteFunction

        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Return If(args(0) Is Nothing OrElse TypeOf args(0) Is DBNull, args(1), args(0))
        End Function
    End Class

    ''' <summary>DECODE(expr, search, result [, search, result]... [, default]); NULL matches NULL.</summary>
    <SqliteFunction(Name:="DECODE", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Public Class DecodeFunction
        Inherits SqliteFunction

        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Dim i As Integer = 1
            While i + 1 < args.Length
                If Same(args(0), args(i)) Then Return args(i + 1)
                i += 2
            End While
            Return If(i < args.Length, args(i), DBNull.Value)
        End Function

        Private Shared Function Same(ByVal a As Object, ByVal b As Object) As Boolean
            Dim aNull As Boolean = a Is Nothing OrElse TypeOf a Is DBNull
            Dim bNull As Boolean = b Is Nothing OrElse TypeOf b Is DBNull
            If aNull OrElse bNull Then Return aNull AndAlso bNull
            Dim x, y As Double
            ' This compares numerically whenever both values parse as numbers, so the strings '01'
            ' and '1' match. Oracle compares character arguments as strings, and there
            ' DECODE('01', '1', ...) does not match.
            If Double.TryParse(Convert.ToString(a, Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, x) AndAlso
               Double.TryParse(Convert.ToString(b, Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, y) Then
                Return x = y
            End If
            Return String.Equals(Convert.ToString(a), Convert.ToString(b))
        End Function
    End Class

End Namespace
