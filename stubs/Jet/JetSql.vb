' Stand-in for the Jet 4.0 database engine (Microsoft.Jet.OLEDB.4.0) behind Microsoft's ADO, ADOX
' and JRO COM servers: opens the SQLite file named by a connection string's Data Source and turns
' the Jet SQL that the program writes into SQLite SQL.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace ADODB

    Friend Module JetSql

        ' Dates are kept as text in this form, so that they compare and sort as dates.
        Friend Const DATE_FORMAT As String = "yyyy-MM-dd HH:mm:ss"

        ''' <summary>An item of a collection by name (ignoring case) or by ordinal, as ADO looks it up.</summary>
        Friend Function FindItem(Of T As Class)(ByVal list As List(Of T), ByVal index As Object, ByVal getName As Func(Of T, String)) As T
            If TypeOf index Is String Then
                Dim item As T = list.Find(Function(x) String.Compare(getName(x), CStr(index), True) = 0)
                If item IsNot Nothing Then Return item
            ElseIf CInt(index) >= 0 AndAlso CInt(index) < list.Count Then
                Return list(CInt(index))
            End If
            Throw Fail("Item cannot be found in the collection corresponding to the requested name or ordinal.")
        End Function

        Friend Function Fail(ByVal message As String, Optional ByVal inner As Exception = Nothing) As Exception
            ' SQLite's messages run over two lines; Jet's are one.
            Return New COMException(message.Replace(vbCr, "").Replace(vbLf, ": "), inner)
        End Function

        ''' <summary>The file named by "Data Source=" in a connection string, with Windows separators
        ''' turned into this system's (\\server\share\x becomes /server/share/x, as MONO_IOMAP does).</summary>
        Friend Function DataSource(ByVal connectionString As String) As String
            Dim path As String = ""
            For Each part As String In connectionString.Split(";"c)
                Dim eq As Integer = part.IndexOf("="c)
                If eq > 0 AndAlso String.Compare(part.Substring(0, eq).Trim(), "Data Source", True) = 0 Then
                    path = part.Substring(eq + 1).Trim()
                End If
            Next
            If path = "" Then Throw Fail("No Data Source in the connection string.")
            If IO.Path.DirectorySeparatorChar = "/"c Then
                path = path.Replace("\"c, "/"c)
                While path.StartsWith("//")
                    path = path.Substring(1)
                End While
            End If
            Return path
        End Function

        ''' <summary>Opens the database of a connection string; with create, makes a new one, which
        ''' must not exist yet.</summary>
        Friend Function Connect(ByVal connectionString As String, ByVal create As Boolean) As SqliteConnection
            Dim path As String = DataSource(connectionString)
            If create AndAlso File.Exists(path) Then Throw Fail("Database already exists.")
            If Not create AndAlso Not File.Exists(path) Then Throw Fail(String.Format("Could not find file '{0}'.", path))
            Dim db As New SqliteConnection("Data Source=" & path & ";Version=3")
            Try
                db.Open()
            Catch ex As Exception
                db.Dispose()
                Throw Fail(ex.Message, ex)
            End Try
            Return db
        End Function

        ''' <summary>Jet SQL to SQLite SQL. Outside 'text' and [names]: #date# becomes 'yyyy-MM-dd HH:mm:ss',
        ''' True and False become -1 and 0 (Jet's values), DELETE * FROM becomes DELETE FROM, and each ?
        ''' becomes the named parameter @p1, @p2 ... counted in params.</summary>
        Friend Function Translate(ByVal sql As String, ByRef params As Integer) As String
            Dim result As New StringBuilder()
            Dim code As New StringBuilder()
            Dim i As Integer = 0
            params = 0
            While i < sql.Length
                Dim c As Char = sql(i)
                Dim j As Integer = i
                Select Case c
                    Case "'"c
                        j = i + 1
                        Do
                            j = sql.IndexOf("'"c, j)
                            If j < 0 Then Throw Fail("Syntax error in string in query expression '" & sql.Substring(i) & "'.")
                            If j + 1 < sql.Length AndAlso sql(j + 1) = "'"c Then
                                j += 2
                            Else
                                Exit Do
                            End If
                        Loop
                        Flush(code, result)
                        result.Append(sql, i, j - i + 1)
                    Case "["c
                        j = sql.IndexOf("]"c, i)
                        If j < 0 Then Throw Fail("Invalid bracketing of name '" & sql.Substring(i) & "'.")
                        Flush(code, result)
                        result.Append(sql, i, j - i + 1)
                    Case "#"c
                        j = sql.IndexOf("#"c, i + 1)
                        Dim literal As String = If(j < 0, sql.Substring(i), sql.Substring(i, j - i + 1))
                        Dim value As DateTime
                        If j < 0 OrElse Not ParseDate(literal.Trim("#"c), value) Then
                            Throw Fail("Syntax error in date in query expression '" & literal & "'.")
                        End If
                        Flush(code, result)
                        result.Append("'").Append(value.ToString(DATE_FORMAT, CultureInfo.InvariantCulture)).Append("'")
                    Case "?"c
                        params += 1
                        Flush(code, result)
                        result.Append("@p").Append(params)
                    Case Else
                        code.Append(c)
                End Select
                i = j + 1
            End While
            Flush(code, result)
            Return result.ToString()
        End Function

        Private Sub Flush(ByVal code As StringBuilder, ByVal result As StringBuilder)
            Dim text As String = code.ToString()
            text = Regex.Replace(text, "\bDELETE\s+\*\s+FROM\b", "DELETE FROM", RegexOptions.IgnoreCase)
            text = Regex.Replace(text, "\bTrue\b", "-1", RegexOptions.IgnoreCase)
            text = Regex.Replace(text, "\bFalse\b", "0", RegexOptions.IgnoreCase)
            result.Append(text)
            code.Length = 0
        End Sub

        ' The program writes dates in its own culture (ja-JP: 2026/12/15 10:20:30); Jet itself reads
        ' month/day/year, so both are tried.
        Private Function ParseDate(ByVal text As String, ByRef value As DateTime) As Boolean
            Return DateTime.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, value) _
                OrElse DateTime.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces, value)
        End Function

        ''' <summary>A value as SQLite stores it: dates as text, True as -1.</summary>
        Friend Function ToDb(ByVal value As Object, ByVal type As DataTypeEnum) As Object
            If value Is Nothing OrElse IsDBNull(value) Then Return DBNull.Value
            Select Case type
                Case DataTypeEnum.adDate : value = CDate(value)
                Case DataTypeEnum.adBoolean : value = CBool(value)
                Case DataTypeEnum.adInteger : value = CInt(value)
                Case DataTypeEnum.adVarWChar : value = CStr(value)
            End Select
            If TypeOf value Is DateTime Then Return CDate(value).ToString(DATE_FORMAT, CultureInfo.InvariantCulture)
            If TypeOf value Is Boolean Then Return If(CBool(value), -1, 0)
            Return value
        End Function

        ''' <summary>A value as Jet returns it: counts and other whole-number results as Integer (Jet's
        ''' Long) where they fit.</summary>
        Friend Function FromDb(ByVal value As Object) As Object
            If TypeOf value Is Long AndAlso CLng(value) >= Integer.MinValue AndAlso CLng(value) <= Integer.MaxValue Then
                Return CInt(value)
            End If
            Return value
        End Function

    End Module

End Namespace
