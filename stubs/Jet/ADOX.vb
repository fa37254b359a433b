' Stand-in for Microsoft's ADOX COM server (ADO Extensions for DDL and Security) over Jet 4.0:
' Catalog, Table, Column and Index, creating an SQLite file and its tables (see JetSql.vb).
Imports System.Text
Imports Mono.Data.Sqlite

Namespace ADOX

    Public Enum DataTypeEnum
        adInteger = 3
        adDate = 7
        adBoolean = 11
        adVarWChar = 202
    End Enum

    Public Enum ColumnAttributesEnum
        adColNullable = 2
    End Enum

    Public Class Catalog

        Public Property ActiveConnection As ADODB.Connection
        Public ReadOnly Property Tables As Tables

        Public Sub New()
            Tables = New Tables(Me)
        End Sub

        ''' <summary>Creates a new, empty database and connects to it.</summary>
        Public Function Create(ByVal ConnectString As String) As Object
            Dim cn As New ADODB.Connection With {.ConnectionString = ConnectString}
            cn.Create()
            ActiveConnection = cn
            Return cn
        End Function

    End Class

    Public Class Tables

        Private ReadOnly m_Catalog As Catalog

        Friend Sub New(ByVal catalog As Catalog)
            m_Catalog = catalog
        End Sub

        ''' <summary>Creates the table, with its columns and the indexes appended so far.</summary>
        Public Sub Append(ByVal Item As Object)
            Dim cn As ADODB.Connection = m_Catalog.ActiveConnection
            If cn Is Nothing OrElse cn.Db Is Nothing Then Throw ADODB.JetSql.Fail("Operation is not allowed when the object is closed.")
            DirectCast(Item, Table).Create(cn.Db)
        End Sub

    End Class

    Public Class Table

        Friend Db As SqliteConnection

        Public Property Name As String = ""
        Public ReadOnly Property Columns As New Columns
        Public ReadOnly Property Indexes As Indexes

        Public Sub New()
            Indexes = New Indexes(Me)
        End Sub

        ' Jet: columns not marked adColNullable are required; a Yes/No column is never null and
        ' starts as False. The declared types make Mono.Data.Sqlite read back DateTime, Boolean,
        ' Int32; text compares without case, as in Jet.
        Friend Sub Create(ByVal db As SqliteConnection)
            Dim sql As New StringBuilder()
            sql.AppendFormat("CREATE TABLE [{0}] (", Name)
            For i As Integer = 0 To Columns.Count - 1
                Dim col As Column = Columns(i)
                If i > 0 Then sql.Append(", ")
                sql.AppendFormat("[{0}] ", col.Name)
                Select Case col.Type
                    Case DataTypeEnum.adVarWChar
                        sql.AppendFormat("VARCHAR({0}) COLLATE NOCASE", If(col.DefinedSize > 0, col.DefinedSize, 255))
                    Case DataTypeEnum.adDate : sql.Append("DATETIME")
                    Case DataTypeEnum.adInteger : sql.Append("INT")
                    Case DataTypeEnum.adBoolean : sql.Append("BIT NOT NULL DEFAULT 0")
                    Case Else : Throw ADODB.JetSql.Fail("Type is invalid.")
                End Select
                If col.Type <> DataTypeEnum.adBoolean AndAlso (col.Attributes And ColumnAttributesEnum.adColNullable) = 0 Then
                    sql.Append(" NOT NULL")
                End If
            Next
            sql.Append(")")
            Run(db, sql.ToString())
            Me.Db = db
            For Each idx As Index In Indexes.List
                CreateIndex(idx)
            Next
        End Sub

        ' SQLite index names are per database, Jet's per table: the table name goes in front.
        Friend Sub CreateIndex(ByVal idx As Index)
            Dim names As New List(Of String)
            For i As Integer = 0 To idx.Columns.Count - 1
                names.Add("[" & idx.Columns(i).Name & "]")
            Next
            Run(Db, String.Format("CREATE {0}INDEX [{1}_{2}] ON [{1}] ({3})", If(idx.PrimaryKey, "UNIQUE ", ""), _
                                  Name, idx.Name, String.Join(", ", names)))
        End Sub

        Private Shared Sub Run(ByVal db As SqliteConnection, ByVal sql As String)
            Try
                Using cmd As SqliteCommand = db.CreateCommand()
                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()
                End Using
            Catch ex As SqliteException
                Throw ADODB.JetSql.Fail(ex.Message, ex)
            End Try
        End Sub

    End Class

    Public Class Columns

        Private ReadOnly m_List As New List(Of Column)

        Public Sub Append(ByVal Item As Object, Optional ByVal Type As DataTypeEnum = DataTypeEnum.adVarWChar, _
                          Optional ByVal DefinedSize As Integer = 0)
            m_List.Add(New Column With {.Name = CStr(Item), .Type = Type, .DefinedSize = DefinedSize})
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_List.Count
            End Get
        End Property

        ''' <summary>A column by name or by ordinal.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Column
            Get
                Return ADODB.JetSql.FindItem(m_List, Index, Function(c) c.Name)
            End Get
        End Property

    End Class

    Public Class Column
        Public Property Name As String
        Public Property Type As DataTypeEnum
        Public Property DefinedSize As Integer
        Public Property Attributes As ColumnAttributesEnum
    End Class

    Public Class Indexes

        Private ReadOnly m_Table As Table
        Friend ReadOnly List As New List(Of Index)

        Friend Sub New(ByVal table As Table)
            m_Table = table
        End Sub

        ''' <summary>Adds the index; on a table already appended to a catalog it is created at once.</summary>
        Public Sub Append(ByVal Item As Object)
            Dim idx As Index = DirectCast(Item, Index)
            If m_Table.Db IsNot Nothing Then m_Table.CreateIndex(idx)
            List.Add(idx)
        End Sub

    End Class

    Public Class Index
        Public Property Name As String = ""
        Public Property PrimaryKey As Boolean
        Public ReadOnly Property Columns As New Columns
    End Class

End Namespace
