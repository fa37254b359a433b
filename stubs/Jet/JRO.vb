' Stand-in for Microsoft's JRO COM server (Jet and Replication Objects) over Jet 4.0: the
' JetEngine's CompactDatabase, over SQLite files (see JetSql.vb).
Imports Mono.Data.Sqlite

Namespace JRO

    Public Class JetEngineClass

        ''' <summary>Writes a compacted copy of the source database to the target, which must not
        ''' exist yet.</summary>
        Public Sub CompactDatabase(ByVal SourceConnection As String, ByVal Destconnection As String)
            Dim target As String = ADODB.JetSql.DataSource(Destconnection)
            Using db As SqliteConnection = ADODB.JetSql.Connect(SourceConnection, False)
                If File.Exists(target) Then Throw ADODB.JetSql.Fail("Database already exists.")
                Try
                    Using cmd As SqliteCommand = db.CreateCommand()
                        cmd.CommandText = "VACUUM INTO '" & target.Replace("'", "''") & "'"
                        cmd.ExecuteNonQuery()
                    End Using
                Catch ex As SqliteException
                    Throw ADODB.JetSql.Fail(ex.Message, ex)
                End Try
            End Using
        End Sub

    End Class

End Namespace
