' Writes timestamped lines to one log file through a single StreamWriter, which SetFile replaces
' after closing the old one. Print drops messages above the level, flushes each line, and swallows
' any exception raised while writing.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Globalization

Public Class CLog
    Private m_strFile As String
    ''' <summary>
    ''' The default of 0 lets only type 0 print; with Level 2, types 0 to 2 print and type 3 is
    ''' dropped.
    ''' </summary>
    Private m_iLevel As Integer = 0
    Private m_bAppend As Boolean = False
    Private m_objStream As StreamWriter = Nothing
    Protected m_disposed As Boolean = False

    Public Sub New(Optional ByVal strFile As String = "", Optional ByVal bAppend As Boolean = False)
        ' An empty name opens no stream, so Print writes nothing until SetFile supplies a file.
        If strFile = "" Then
            Return
        End If
        SetFile(strFile, bAppend)
    End Sub
    '''---------------------------------------------------------
    ''' <summary>ログレベル EROOR=0,INFO=1,DEBUG=2,TRACE=3</summary>
    '''---------------------------------------------------------
    Public WriteOnly Property Level() As Integer
        Set(ByVal value As Integer)
            m_iLevel = value
        End Set
    End Property

    ''' <summary>
    ''' ログファイルを設定
    ''' </summary>
    Public Sub SetFile(ByVal strFile As String, Optional ByVal bAppend As Boolean = False)
        ' CloseFile blanks m_strFile, so the new name has to be stored after this call.
        CloseFile()
        m_bAppend = bAppend
        m_strFile = strFile
        OpenFile()
    End Sub

    Public Sub Print(ByVal iType As Integer, ByVal strFormat As String, ByVal ParamArray arg() As String)
        Dim strMsg As String
        Dim strEndMsg As String
        Dim info As CultureInfo

        Try

            If iType > m_iLevel Then
                Return
            End If

            Dim dt As DateTime = DateTime.Now
            info = System.Globalization.CultureInfo.CreateSpecificCulture("ja-JP")
            ' The calendar is set explicitly so that yyyy is formatted with the Gregorian calendar
            ' under ja-JP.
            info.DateTimeFormat.Calendar = New GregorianCalendar()
            strMsg = dt.ToString("yyyy/MM/dd HH:mm:ss  ", info) + strFormat
            If arg.Length = 0 Then
                strEndMsg = strMsg
            Else
                ' The whole line is formatted, timestamp included, but the prefix has no braces.
                ' With no arguments the text is left unformatted, so literal braces survive.
                strEndMsg = String.Format(strMsg, arg)
            End If

            m_objStream.WriteLine(strEndMsg)
            m_objStream.Flush()
        Catch ex As System.Exception
        End Try

    End Sub
    ''' <summary>
    ''' ログファイルをオープン
    ''' </summary>
    Private Sub OpenFile()
        If m_strFile = "" Then
            Return
        End If

        Try
            ' With bAppend False, an existing file is overwritten. If opening fails, the stream
            ' stays Nothing.
            m_objStream = New StreamWriter(m_strFile, m_bAppend)
        Catch ex As System.Exception
        End Try

    End Sub
    ''' <summary>
    ''' ログファイルをクローズ
    ''' </summary>
    Private Sub CloseFile()
        If Not IsNothing(m_objStream) Then
            Try
                m_objStream.Close()
                m_objStream.Dispose()
            Catch ex As System.Exception
            Finally
                m_objStream = Nothing
                m_strFile = ""
            End Try
        End If
    End Sub

End Class
