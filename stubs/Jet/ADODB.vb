' Stand-in for Microsoft's ADODB COM server (ActiveX Data Objects) over Jet 4.0: Connection,
' Recordset, Fields and a Command with ? parameters, over an SQLite file (see JetSql.vb).
Imports Mono.Data.Sqlite

Namespace ADODB

    Public Enum CursorTypeEnum
        adOpenUnspecified = -1
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockUnspecified = -1
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
    End Enum

    Public Enum CommandTypeEnum
        adCmdUnspecified = -1
        adCmdText = 1
    End Enum

    Public Enum DataTypeEnum
        adEmpty = 0
        adInteger = 3
        adDate = 7
        adBoolean = 11
        adVarWChar = 202
    End Enum

    Public Enum ParameterDirectionEnum
        adParamInput = 1
    End Enum

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Class Connection

        Friend Db As SqliteConnection

        Public Property ConnectionString As String = ""

        Public Sub Open()
            ' Takes no arguments, unlike ADO's Open, which can also take a connection string,
            ' user, password and options; ConnectionString must be set beforehand.
            If Db IsNot Nothing Then Throw Fail("Operation is not allowed when the object is open.")
            Db = Connect(ConnectionString, False)
        End Sub

        Friend Sub Create()
            Db = Connect(ConnectionString, True)
        End Sub

        Public Sub Close()
            If Db Is Nothing Then Throw Fail("Operation is not allowed when the object is closed.")
            Db.Close()
            Db.Dispose()
            Db = Nothing
        End Sub

        ''' <summary>Runs one statement. A query gives an open forward-only Recordset, anything else
        ''' a closed one.</summary>
        Public Function Execute(ByVal CommandText As String, Optional ByRef RecordsAffected As Object = Nothing, _
                                Optional ByVal Options As Integer = -1) As Recordset
            Dim rs As New Recordset
            rs.Load(Me, CommandText, Nothing, CursorTypeEnum.adOpenForwardOnly, RecordsAffected)
            Return rs
        End Function

    End Class

    Public Class ConnectionClass
        Inherits Connection
    End Class

    Public Class Recordset

        Private m_Names As String()
        Private m_Rows As List(Of Object())
        Private m_Pos As Integer
        Private m_Cursor As CursorTypeEnum

        ''' <summary>Source is SQL text with a Connection, or a Command. A statement that returns no
        ''' rows runs and leaves the Recordset closed.</summary>
        Public Sub Open(ByVal Source As Object, Optional ByVal ActiveConnection As Object = Nothing, _
                        Optional ByVal CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, _
                        Optional ByVal LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified, _
                        Optional ByVal Options As Integer = -1)
            ' LockType and Options are ignored, so a recordset opened read-only behaves the same
            ' as any other.
            If m_Rows IsNot Nothing Then Throw Fail("Operation is not allowed when the object is open.")
            Dim affected As Object = Nothing
            Dim cmd As Command = TryCast(Source, Command)
            If cmd IsNot Nothing Then
                Load(cmd.ActiveConnection, cmd.CommandText, cmd.Parameters, CursorType, affected)
            Else
                Load(TryCast(ActiveConnection, Connection), CStr(Source), Nothing, CursorType, affected)
            End If
        End Sub

        Friend Sub Load(ByVal cn As Connection, ByVal sql As String, ByVal params As Parameters, _
                        ByVal cursor As CursorTypeEnum, ByRef affected As Object)
            If cn Is Nothing OrElse cn.Db Is Nothing Then Throw Fail("Operation is not allowed when the object is closed.")
            Dim count As Integer
            Dim text As String = Translate(sql, count)
            If count <> If(params Is Nothing, 0, params.Count) Then Throw Fail("No value given for one or more required parameters.")
            Try
                Using cmd As SqliteCommand = cn.Db.CreateCommand()
                    cmd.CommandText = text
                    For i As Integer = 0 To count - 1
                        cmd.Parameters.Add(New SqliteParameter("@p" & (i + 1), ToDb(params(i).Value, params(i).Type)))
                    Next
                    ' All rows are read into memory before returning, even for a forward-only
                    ' cursor.
                    Using rd As SqliteDataReader = cmd.ExecuteReader()
                        If rd.FieldCount > 0 Then
                            Dim names(rd.FieldCount - 1) As String
                            For i As Integer = 0 To names.Length - 1
                                names(i) = rd.GetName(i)
                            Next
                            Dim rows As New List(Of Object())
                            While rd.Read()
                                Dim row(names.Length - 1) As Object
                                For i As Integer = 0 To row.Length - 1
                                    row(i) = FromDb(rd.GetValue(i))
                                Next
                                rows.Add(row)
                            End While
                            m_Names = names
                            m_Rows = rows
                            m_Pos = 0
                            m_Cursor = cursor
                        End If
                        affected = rd.RecordsAffected
                    End Using
                End Using
            Catch ex As Exception When Not TypeOf ex Is Runtime.InteropServices.COMException
                Throw Fail(ex.Message, ex)
            End Try
        End Sub

        Private Sub CheckOpen()
            If m_Rows Is Nothing Then Throw Fail("Operation is not allowed when the object is closed.")
        End Sub

        Public ReadOnly Property EOF As Boolean
            Get
                CheckOpen()
                Return m_Pos >= m_Rows.Count
            End Get
        End Property

        Public Sub MoveNext()
            If EOF Then Throw Fail("Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.")
            m_Pos += 1
        End Sub

        ''' <summary>The number of rows; -1 for a forward-only cursor (the default), as in ADO.</summary>
        Public ReadOnly Property RecordCount As Integer
            Get
                CheckOpen()
                If m_Cursor = CursorTypeEnum.adOpenForwardOnly OrElse m_Cursor = CursorTypeEnum.adOpenUnspecified Then Return -1
                Return m_Rows.Count
            End Get
        End Property

        Public ReadOnly Property Fields As Fields
            Get
                ' This Fields collection has only the indexer, with no Count or enumeration as in
                ' ADO.
                Return New Fields(Me)
            End Get
        End Property

        Public ReadOnly Property State As ObjectStateEnum
            Get
                Return If(m_Rows Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
            End Get
        End Property

        Public Sub Close()
            CheckOpen()
            m_Rows = Nothing
            m_Names = Nothing
        End Sub

        Friend Function Ordinal(ByVal index As Object) As Integer
            CheckOpen()
            Dim i As Integer = -1
            If TypeOf index Is String Then
                i = Array.FindIndex(m_Names, Function(n) String.Compare(n, CStr(index), True) = 0)
            ElseIf IsNumeric(index) Then
                i = CInt(index)
            End If
            If i < 0 OrElse i >= m_Names.Length Then
                Throw Fail("Item cannot be found in the collection corresponding to the requested name or ordinal.")
            End If
            Return i
        End Function

        Friend Function Value(ByVal ordinal As Integer) As Object
            If EOF Then Throw Fail("Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.")
            Return m_Rows(m_Pos)(ordinal)
        End Function

    End Class

    Public Class Fields

        Private ReadOnly m_Owner As Recordset

        Friend Sub New(ByVal owner As Recordset)
            m_Owner = owner
        End Sub

        ''' <summary>A field by ordinal or by name.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                Return New Field(m_Owner, m_Owner.Ordinal(Index))
            End Get
        End Property

    End Class

    Public Class Field

        Private ReadOnly m_Owner As Recordset
        Private ReadOnly m_Ordinal As Integer

        Friend Sub New(ByVal owner As Recordset, ByVal ordinal As Integer)
            m_Owner = owner
            m_Ordinal = ordinal
        End Sub

        ''' <summary>The value in the current row; DBNull.Value for NULL.</summary>
        Public ReadOnly Property Value As Object
            Get
                Return m_Owner.Value(m_Ordinal)
            End Get
        End Property

    End Class

    ''' <summary>SQL with ? placeholders, filled in order from Parameters.</summary>
    Public Class Command

        Public Property CommandText As String = ""
        Public Property ActiveConnection As Connection
        Public ReadOnly Property Parameters As New Parameters

        Public Function CreateParameter(Optional ByVal Name As String = "", _
                                        Optional ByVal Type As DataTypeEnum = DataTypeEnum.adEmpty, _
                                        Optional ByVal Direction As ParameterDirectionEnum = ParameterDirectionEnum.adParamInput, _
                                        Optional ByVal Size As Integer = 0, _
                                        Optional ByVal Value As Object = Nothing) As Parameter
            Return New Parameter With {.Name = Name, .Type = Type, .Direction = Direction, .Size = Size, .Value = Value}
        End Function

        ''' <summary>Runs the command. A query gives an open forward-only Recordset (for a row count,
        ''' open a Recordset on the Command with adOpenStatic instead).</summary>
        Public Function Execute(Optional ByRef RecordsAffected As Object = Nothing) As Recordset
            ' Takes only RecordsAffected, unlike ADO, where Execute also accepts parameter values
            ' and options.
            Dim rs As New Recordset
            rs.Load(ActiveConnection, CommandText, Parameters, CursorTypeEnum.adOpenForwardOnly, RecordsAffected)
            Return rs
        End Function

    End Class

    Public Class Parameters

        Private ReadOnly m_List As New List(Of Parameter)

        Public Sub Append(ByVal [Object] As Object)
            m_List.Add(DirectCast([Object], Parameter))
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Parameter
            Get
                Return FindItem(m_List, Index, Function(x) x.Name)
            End Get
        End Property

    End Class

    Public Class Parameter
        Public Property Name As String
        Public Property Type As DataTypeEnum
        Public Property Direction As ParameterDirectionEnum
        Public Property Size As Integer
        Public Property Value As Object
    End Class

End Namespace
