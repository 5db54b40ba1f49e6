' Part of the stand-in for the Jet OLE DB provider over SQLite: turns the Jet SQL the program
' writes into SQLite's dialect, so the callers' SQL stays as it is.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Namespace OleDb

    Friend Module JetSql

        ''' <summary>Jet SQL text in, SQLite SQL text out.</summary>
        Public Function Translate(ByVal strSql As String) As String
            Dim sb As New StringBuilder
            Dim sbPlain As New StringBuilder
            Dim i As Integer = 0
            Dim bDefinition As Boolean = Regex.IsMatch(strSql, "^\s*(CREATE|ALTER)\s+TABLE\b", RegexOptions.IgnoreCase)
            ' Only the text outside quotes and [names] is rewritten; literals are copied as they are.
            While i < strSql.Length
                Dim c As Char = strSql(i)
                If c = "'"c OrElse c = """"c OrElse c = "["c OrElse c = "#"c Then
                    Dim iEnd As Integer = ClosingIndex(strSql, i)
                    Dim strLiteral As String = strSql.Substring(i, iEnd - i + 1)
                    If c = """"c Then
                        ' Jet reads "text" as a string literal; SQLite as a name.
                        strLiteral = "'" & strLiteral.Substring(1, strLiteral.Length - 2).Replace("""""", """").Replace("'", "''") & "'"
                    ElseIf c = "#"c Then
                        strLiteral = DateLiteral(strLiteral)
                    End If
                    sb.Append(TranslatePlain(sbPlain.ToString(), bDefinition))
                    sbPlain.Clear()
                    sb.Append(strLiteral)
                    i = iEnd + 1
                Else
                    sbPlain.Append(c)
                    i += 1
                End If
            End While
            sb.Append(TranslatePlain(sbPlain.ToString(), bDefinition))
            Return TranslateStatement(sb.ToString())
        End Function

        Private Function ClosingIndex(ByVal strSql As String, ByVal iStart As Integer) As Integer
            Dim cClose As Char = If(strSql(iStart) = "["c, "]"c, strSql(iStart))
            Dim i As Integer = iStart + 1
            While i < strSql.Length
                If strSql(i) = cClose Then
                    ' A doubled quote inside a literal is one quote character.
                    If (cClose = "'"c OrElse cClose = """"c) AndAlso i + 1 < strSql.Length AndAlso strSql(i + 1) = cClose Then
                        i += 2
                        Continue While
                    End If
                    Return i
                End If
                i += 1
            End While
            Return strSql.Length - 1
        End Function

        ''' <summary>#12/31/2020 10:00:00# (Jet reads month first) as an ISO text SQLite compares in order.</summary>
        Private Function DateLiteral(ByVal strLiteral As String) As String
            Dim dt As DateTime
            If strLiteral.Length > 2 AndAlso DateTime.TryParse(strLiteral.Trim("#"c), CultureInfo.InvariantCulture, DateTimeStyles.None, dt) Then
                Return "'" & dt.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
            End If
            Return strLiteral
        End Function

        ''' <summary>Functions and type names written the Jet way, outside literals.</summary>
        Private Function TranslatePlain(ByVal strPart As String, ByVal bDefinition As Boolean) As String
            If strPart = "" Then Return strPart
            strPart = Regex.Replace(strPart, "@@IDENTITY", "last_insert_rowid()", RegexOptions.IgnoreCase)
            strPart = Regex.Replace(strPart, "\bNow\s*\(\s*\)", "datetime('now','localtime')", RegexOptions.IgnoreCase)
            strPart = Regex.Replace(strPart, "\bDate\s*\(\s*\)", "date('now','localtime')", RegexOptions.IgnoreCase)
            strPart = Regex.Replace(strPart, "\bUCase\s*\(", "upper(", RegexOptions.IgnoreCase)
            strPart = Regex.Replace(strPart, "\bLCase\s*\(", "lower(", RegexOptions.IgnoreCase)
            strPart = Regex.Replace(strPart, "\bMEMO\b", "LONGTEXT", RegexOptions.IgnoreCase)
            strPart = Regex.Replace(strPart, "\bYESNO\b", "BIT", RegexOptions.IgnoreCase)
            strPart = Regex.Replace(strPart, "\b(COUNTER|AUTOINCREMENT)\b(\s+PRIMARY\s+KEY\b)?", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase)
            ' Jet compares text without regard to case.
            If bDefinition Then strPart = Regex.Replace(strPart, "\b(TEXT|LONGTEXT|CHAR|VARCHAR)\b(\s*\(\s*\d+\s*\))?", "$0 COLLATE NOCASE", RegexOptions.IgnoreCase)
            Return strPart
        End Function

        ''' <summary>Statement forms SQLite writes otherwise: SELECT TOP n, SELECT ... INTO, UPDATE t SET t.c.</summary>
        Private Function TranslateStatement(ByVal strSql As String) As String
            Dim m As Match = Regex.Match(strSql, "^\s*SELECT\s+(DISTINCT\s+)?TOP\s+(\d+)\s+(.*?)\s*;?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If m.Success Then strSql = "SELECT " & m.Groups(1).Value & m.Groups(3).Value & " LIMIT " & m.Groups(2).Value
            m = Regex.Match(strSql, "^\s*SELECT\s+(.*?)\s+INTO\s+(\[[^\]]+\]|\S+)\s+FROM\s+(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If m.Success Then strSql = "CREATE TABLE " & m.Groups(2).Value & " AS SELECT " & m.Groups(1).Value & " FROM " & m.Groups(3).Value
            ' Jet lets SET name its columns with the table, as in "UPDATE t SET t.[c]=1"; SQLite does not.
            m = Regex.Match(strSql, "^\s*UPDATE\s+(\[[^\]]+\]|\S+)\s+SET\s", RegexOptions.IgnoreCase)
            If m.Success Then strSql = Regex.Replace(strSql, "(\bSET\s+|,\s*)" & Regex.Escape(m.Groups(1).Value) & "\.", "$1", RegexOptions.IgnoreCase)
            Return strSql
        End Function

    End Module

End Namespace
