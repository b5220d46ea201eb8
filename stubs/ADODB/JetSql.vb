' Part of the database stand-ins (stubs/ADODB, stubs/OleDb), shared by both: the ODBC connection
' string for the Access driver stand-in made from a Jet one, and the Jet SQL that the parts' given
' queries use and SQLite lacks, turned into SQLite's form before the statement is run:
' Val(x) -> CAST(ifnull(x,'') AS REAL), & joining text -> ||, "delete * from" -> "delete from".
' Text in quotes is left as it is.
Imports System.Text

Namespace Global.JetStandIn
    Friend Module JetSql
        ' "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=<path>;" -> the Access driver and DBQ=<path>.
        Friend Function OdbcConnectionString(ByVal jet As String) As String
            Dim source As String = ""
            For Each part As String In jet.Split(";"c)
                Dim i As Integer = part.IndexOf("="c)
                If i > 0 AndAlso String.Equals(part.Substring(0, i).Trim(), "Data Source", StringComparison.OrdinalIgnoreCase) Then source = part.Substring(i + 1).Trim()
            Next
            Return "Driver={Microsoft Access Driver (*.mdb)};DBQ=" & source
        End Function

        Friend Function ToSQLite(ByVal sql As String) As String
            sql = Text.RegularExpressions.Regex.Replace(sql, "^\s*delete\s+\*\s+from\b", "delete from", Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim sb As New StringBuilder
            Dim i As Integer = 0
            While i < sql.Length
                Dim c As Char = sql(i)
                If c = "'"c Then
                    Dim j As Integer = sql.IndexOf("'"c, i + 1)
                    If j < 0 Then j = sql.Length - 1
                    sb.Append(sql, i, j - i + 1)
                    i = j + 1
                ElseIf c = "&"c Then
                    sb.Append("||")
                    i += 1
                ElseIf IsValCall(sql, i) Then
                    Dim open As Integer = sql.IndexOf("("c, i)
                    Dim close As Integer = MatchingParen(sql, open)
                    sb.Append("CAST(ifnull(").Append(ToSQLite(sql.Substring(open + 1, close - open - 1))).Append(",'') AS REAL)")
                    i = close + 1
                Else
                    sb.Append(c)
                    i += 1
                End If
            End While
            Return sb.ToString()
        End Function

        ' "val" as a whole word followed by "(".
        Private Function IsValCall(ByVal sql As String, ByVal i As Integer) As Boolean
            If i + 3 > sql.Length OrElse String.Compare(sql, i, "val", 0, 3, StringComparison.OrdinalIgnoreCase) <> 0 Then Return False
            If i > 0 AndAlso (Char.IsLetterOrDigit(sql(i - 1)) OrElse sql(i - 1) = "_"c) Then Return False
            Dim j As Integer = i + 3
            While j < sql.Length AndAlso sql(j) = " "c
                j += 1
            End While
            Return j < sql.Length AndAlso sql(j) = "("c
        End Function

        Private Function MatchingParen(ByVal sql As String, ByVal open As Integer) As Integer
            Dim depth As Integer = 0
            Dim quoted As Boolean = False
            For j As Integer = open To sql.Length - 1
                If sql(j) = "'"c Then
                    quoted = Not quoted
                ElseIf Not quoted AndAlso sql(j) = "("c Then
                    depth += 1
                ElseIf Not quoted AndAlso sql(j) = ")"c Then
                    depth -= 1
                    If depth = 0 Then Return j
                End If
            Next
            Return sql.Length
        End Function
    End Module
End Namespace
