' Form1's database side for USB sticks: it reads, registers and updates rows of the USBData table
' over the ADODB connection m_cn, shows them in the ListView3 detail rows, and adds an audit row
' to LogData after each change. DispUSBInfo loads the row for m_SelectUSBID into the list and sets
' m_bFindUSBKey. DB_USBData later reads the edited list back and picks UPDATE or INSERT from that
' flag, so DispUSBInfo must run first for the selected stick. DB_SetUserName2 and DB_SetUserName3
' compare the stored user fields with the new values and write only when something differs. Each
' successful USBData write sets m_bChangeDB and m_bChangeLetUSB, and string values enter the SQL
' text through SqlText.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " フィールド"

    'DB変更
    '使用USBファイル作成の必要性

#End Region


    'SQL文字列リテラル用に引用符をエスケープする
    Private Shared Function SqlText(ByVal value As String) As String
        ' Nothing becomes an empty string, so callers can place the result between quotes without
        ' a null check.
        If value Is Nothing Then Return ""
        ' Each single quote is doubled so it stays inside the quoted literal, e.g. O'Brien becomes
        ' O''Brien, which the SQL parser reads back as one quote.
        Return value.Replace("'", "''")
    End Function


#Region " ユーザー名の設定 "

    '#################################################################################
    Private Function DB_SetUserName2( _
        ByVal SelectUSBID As String, _
        ByVal strUser As String, _
        ByVal strStart As String, _
        ByVal strEnd As String _
    ) As Boolean
        'ユーザー名など変更っを設定する
        Dim rs As New ADODB.Recordset
        Dim strInsert As String
        ' The current values are read first so an unchanged request can return True without
        ' writing or logging anything.
        Dim strSQL As String = String.Format("SELECT [User],[UseDateS],[UseDateE] From USBData WHERE [ID]='{0}'", SqlText(SelectUSBID))

        Try
            ' If no row has this ID, the field reads below fail on the empty recordset and the
            ' Catch returns False.
            rs.Open(strSQL, m_cn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockUnspecified)
            Dim work1 As String
            Dim workStart As DateTime
            Dim workEnd As DateTime

            work1 = IIf(IsDBNull(rs.Fields(0).Value), "", rs.Fields(0).Value)
            ' Null dates fall back to g_dtUSBStart and g_dtUSBEnd, so a row with no period set
            ' compares equal to those defaults.
            workStart = IIf(IsDBNull(rs.Fields(1).Value), g_dtUSBStart, rs.Fields(1).Value)
            workEnd = IIf(IsDBNull(rs.Fields(2).Value), g_dtUSBEnd, rs.Fields(2).Value)
            rs.Close()
            ' The user name is compared without regard to case, so stored "yamada" and new
            ' "YAMADA" count as unchanged. The strings are parsed to dates, and a parse failure is
            ' caught and returns False.
            If UCase(work1) = UCase(strUser) _
            AndAlso workStart = DateTime.Parse(strStart) _
            AndAlso workEnd = DateTime.Parse(strEnd) Then
                Return True
            End If

        Catch ex As Exception
            g_Log.Print(LL_ERR, " *Form1::DB_SetUserName2() {0} {1}", strSQL, ex.Message)
            ' The recordset is closed only if it is open, because the failure may have come from
            ' Open itself.
            If rs.State = ADODB.ObjectStateEnum.adStateOpen Then rs.Close()
            Return False
        End Try


        '変更の時
        strSQL = String.Format("UPDATE USBData SET [User]='{1}',[LastDate]=#{2}#,[UseDateS]=#{3}#,[UseDateE]=#{4}# WHERE [ID]='{0}'", SqlText(SelectUSBID), SqlText(strUser), Now(), DateTime.Parse(strStart), DateTime.Parse(strEnd))
        Try
            m_cn.Execute(strSQL, , -1)
            ' Rows 5, 8 and 9 are user, start and end. They are updated only after Execute
            ' succeeds, so the form shows only stored values.
            ListView3.Items(5).SubItems(1).Text = strUser
            ListView3.Items(8).SubItems(1).Text = strStart
            ListView3.Items(9).SubItems(1).Text = strEnd
            'フラグON
            m_bChangeDB = True
            ' Per the field notes, this marks that the used-USB file has to be created again.
            m_bChangeLetUSB = True
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *Form1::DB_SetUserName2() [{0}] {1}", strSQL, ex.Message)
            Return False
        End Try


        'ログに記録
        strInsert = "INSERT INTO LogData([UpDate],[UpHost],[UpUser],[UpMode],[ID],[User],[UseDateS],[UseDateE]) "
        ' UpMode 2 marks a user change, while DB_USBData logs 0 or 1 for registration or update.
        strSQL = String.Format("SELECT #{0}#,'{1}','{2}',2,'{3}','{4}',#{5}#,#{6}#", Now, SqlText(My.Computer.Name), SqlText(My.User.Name), _
                                                                SqlText(SelectUSBID), SqlText(strUser), DateTime.Parse(strStart), DateTime.Parse(strEnd))
        strInsert &= strSQL

        Try
            m_cn.Execute(strInsert, , -1)
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *Form1::DB_SetUserName2() [{0}] {1}", strInsert, ex.Message)
            ' At this point USBData and the list already hold the new values, so False here means
            ' only that the audit row is missing.
            Return False
        End Try

        'OK
        Return True

    End Function
    ''' <summary>
    ''' Works like DB_SetUserName2, but it also compares and stores the function code and the logon
    ''' user and domain, and it refreshes rows 6 and 7.
    ''' </summary>
    Private Function DB_SetUserName3( _
        ByVal SelectUSBID As String, _
        ByVal strUser As String, _
        ByVal strStart As String, _
        ByVal strEnd As String, _
        ByVal intFunction As Integer, _
        ByVal strLogonUser As String, _
        ByVal strLogonDomain As String _
        ) As Boolean
        'ユーザー名など変更っを設定する
        Dim rs As New ADODB.Recordset
        Dim strInsert As String
        Dim strSQL As String = String.Format("SELECT [User],[UseDateS],[UseDateE],[Func],[LogonUser],[LogonDom] From USBData WHERE [ID]='{0}'", SqlText(SelectUSBID))

        Try
            rs.Open(strSQL, m_cn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockUnspecified)
            Dim work1 As String
            Dim workStart As DateTime
            Dim workEnd As DateTime
            Dim workFunc As Integer
            Dim workLogon1 As String
            Dim workLogon2 As String

            work1 = IIf(IsDBNull(rs.Fields(0).Value), "", rs.Fields(0).Value)
            workStart = IIf(IsDBNull(rs.Fields(1).Value), g_dtUSBStart, rs.Fields(1).Value)
            workEnd = IIf(IsDBNull(rs.Fields(2).Value), g_dtUSBEnd, rs.Fields(2).Value)
            ' A Null Func is treated as 0, the same value DispUSBInfo shows for a Null function.
            If IsDBNull(rs.Fields(3).Value) = True Then
                workFunc = 0
            Else
                workFunc = rs.Fields(3).Value
            End If
            workLogon1 = IIf(IsDBNull(rs.Fields(4).Value), "", rs.Fields(4).Value)
            workLogon2 = IIf(IsDBNull(rs.Fields(5).Value), "", rs.Fields(5).Value)
            rs.Close()
            ' All six values must match to skip the write. Logon user and domain are compared
            ' without regard to case, and the function code as an integer.
            If UCase(work1) = UCase(strUser) _
            AndAlso workStart = DateTime.Parse(strStart) _
            AndAlso workEnd = DateTime.Parse(strEnd) _
            AndAlso workFunc = intFunction _
            AndAlso UCase(workLogon1) = UCase(strLogonUser) _
            AndAlso UCase(workLogon2) = UCase(strLogonDomain) Then
                Return True
            End If

        Catch ex As Exception
            g_Log.Print(LL_ERR, " *Form1::DB_SetUserName3() {0} {1}", strSQL, ex.Message)
            If rs.State = ADODB.ObjectStateEnum.adStateOpen Then rs.Close()
            Return False
        End Try


        '変更の時
        strSQL = String.Format("UPDATE USBData SET [User]='{1}',[LastDate]=#{2}#,[UseDateS]=#{3}#,[UseDateE]=#{4}#,[Func]={5},[LogonUser]='{6}',[LogonDom]='{7}' WHERE [ID]='{0}'", _
                               SqlText(SelectUSBID), SqlText(strUser), Now(), DateTime.Parse(strStart), DateTime.Parse(strEnd), _
                               intFunction, SqlText(strLogonUser), SqlText(strLogonDomain))
        Try
            m_cn.Execute(strSQL, , -1)
            ListView3.Items(5).SubItems(1).Text = strUser
            ' Row 7 shows user@domain, or only the user when the domain is empty: "taro" with
            ' "CORP" gives "taro@CORP", and "taro" with "" gives "taro". DB_USBData splits this
            ' text at "@" again.
            ListView3.Items(6).SubItems(1).Text = FunctionToString(intFunction)
            Dim work1 As String = strLogonUser
            If strLogonDomain <> "" Then
                work1 &= "@" & strLogonDomain
            End If
            ListView3.Items(7).SubItems(1).Text = work1
            ListView3.Items(8).SubItems(1).Text = strStart
            ListView3.Items(9).SubItems(1).Text = strEnd
            'フラグON
            m_bChangeDB = True
            m_bChangeLetUSB = True
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *Form1::DB_SetUserName3() [{0}] {1}", strSQL, ex.Message)
            Return False
        End Try


        'ログに記録
        strInsert = "INSERT INTO LogData([UpDate],[UpHost],[UpUser],[UpMode],[ID],[User],[UseDateS],[UseDateE],[Func],[LogonUser],[LogonDom]) "
        ' The same audit row as DB_SetUserName2 with UpMode 2, plus the function code and the
        ' logon fields.
        strSQL = String.Format("SELECT #{0}#,'{1}','{2}',2,'{3}','{4}',#{5}#,#{6}#,{7},'{8}','{9}'", Now, SqlText(My.Computer.Name), SqlText(My.User.Name), _
                                                                SqlText(SelectUSBID), SqlText(strUser), DateTime.Parse(strStart), DateTime.Parse(strEnd), _
                                                                intFunction, SqlText(strLogonUser), SqlText(strLogonDomain))
        strInsert &= strSQL

        Try
            m_cn.Execute(strInsert, , -1)
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *Form1::DB_SetUserName3() [{0}] {1}", strInsert, ex.Message)
            Return False
        End Try

        'OK
        Return True

    End Function
#End Region


#Region "USBデータ取得"

    Private Function GetUSBDataCount() As Integer
        'Get USB data
        Dim rs As New ADODB.Recordset
        Dim work As String = ""
        ' -1 is the failure result, which callers can tell apart from a real count of 0.
        GetUSBDataCount = -1

        work &= "SELECT Count([ID]) as IDCount From USBData "

        Try
            rs.Open(work, m_cn, _
                        ADODB.CursorTypeEnum.adOpenStatic, _
                        ADODB.LockTypeEnum.adLockUnspecified)
            ' Count([ID]) counts rows whose ID is not Null. A Null result is read as 0.
            GetUSBDataCount = IIf(IsDBNull(rs.Fields(0).Value), 0, rs.Fields(0).Value)
            rs.Close()
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *Form1::GetUSBDataCount() [{0}] {1}", work, ex.Message)
            Return -1
        End Try

    End Function

#End Region '----------------------------------------------------------------------------


    Private Function DispUSBInfo() As Boolean
        'USB情報データ（フォーム）の表示
        Dim ret_val As Boolean = False
        Dim work As String = ""
        Dim rs As ADODB.Recordset

#Region "USBデータの設定 --------------------------------------------------------"
        ' These are reset first, so a failed lookup or another stick never keeps the previous
        ' stick's found state or blocked marking (reason row 10 and 使用禁止を解く).
        m_bFindUSBKey = False
        ListView3.Tag = ""
        LblInfo.Text = ""
        使用禁止を解くUToolStripMenuItem.Enabled = False
        ' Row 10 is the reason row. It is removed here so an unblocked stick shows the plain ten
        ' rows, and it is added again below only for a blocked one.
        If ListView3.Items.Count = 11 Then ListView3.Items(10).Remove()
        'Get USB data
        work &= "SELECT [ID],[Purchase],[Maker],[Mode],[Num],[Type],[Invalid],[User],[Halt],[Note],[UseDateS],[UseDateE],[Func],[LogonUser],[LogonDom] "
        work &= "From USBData "
        work &= "Where [ID]='" & SqlText(m_SelectUSBID) & "'"

        rs = New ADODB.Recordset
        Try
            rs.Open(work, m_cn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockUnspecified)
            ' Exactly one row counts as found. With zero rows, or with more than one, the else
            ' branch shows the stick as unregistered.
            If rs.RecordCount = 1 Then


                ' Row order: 0 Purchase, 1 Maker, 2 Mode, 3 Num, 4 Type, 5 User, 6 Func, 7 logon,
                ' 8 start, 9 end, 10 reason. Maker and Mode fall back to m_SelectUSBMaker and
                ' m_SelectUSBModel.
                ListView3.Items(0).SubItems(1).Text = IIf(IsDBNull(rs.Fields(1).Value), "", rs.Fields(1).Value)
                ' The recordset field indices run one ahead of the rows, because Fields(0) is the
                ' ID, which is not shown.
                ListView3.Items(1).SubItems(1).Text = IIf(IsDBNull(rs.Fields(2).Value), m_SelectUSBMaker, rs.Fields(2).Value)
                ListView3.Items(2).SubItems(1).Text = IIf(IsDBNull(rs.Fields(3).Value), m_SelectUSBModel, rs.Fields(3).Value)
                ListView3.Items(3).SubItems(1).Text = IIf(IsDBNull(rs.Fields(4).Value), "", rs.Fields(4).Value)
                If IsDBNull(rs.Fields(5).Value) = True Then
                    ListView3.Items(4).SubItems(1).Text = ""
                Else
                    ' Type is stored as a number and shown as text. DB_USBData turns it back with
                    ' TypeToInt.
                    ListView3.Items(4).SubItems(1).Text = TypeToString(rs.Fields(5).Value)
                End If
                ListView3.Items(5).SubItems(1).Text = IIf(IsDBNull(rs.Fields(7).Value), "", rs.Fields(7).Value)
                If IsDBNull(rs.Fields(12).Value) = True Then
                    ListView3.Items(6).SubItems(1).Text = FunctionToString(0)
                Else
                    ListView3.Items(6).SubItems(1).Text = FunctionToString(rs.Fields(12).Value)
                End If
                ListView3.Items(7).SubItems(1).Text = MakeLogonUser(IIf(IsDBNull(rs.Fields(13).Value), "", rs.Fields(13).Value), _
                                                                    IIf(IsDBNull(rs.Fields(14).Value), "", rs.Fields(14).Value))
                ' Start and end are written only when both are set. Otherwise rows 8 and 9 keep
                ' whatever text they had before.
                If IsDBNull(rs.Fields(10).Value) = False _
                AndAlso IsDBNull(rs.Fields(11).Value) = False Then
                    Dim work1 As DateTime
                    work1 = rs.Fields(10).Value
                    ListView3.Items(8).SubItems(1).Text = work1.ToString("yyyy/MM/dd HH:mm:ss")
                    work1 = rs.Fields(11).Value
                    ListView3.Items(9).SubItems(1).Text = work1.ToString("yyyy/MM/dd HH:mm:ss")
                End If
                ' Any non-Null Invalid value marks the stick as blocked, whatever the value is.
                ' The reason row shows the Note field.
                If IsDBNull(rs.Fields(6).Value) = False Then
                    LblInfo.Text = "このUSBメモリは使用できません"
                    LblInfo.ForeColor = Color.Red
                    ListView3.Tag = "NG"
                    '--
                    If ListView3.Items.Count = 10 Then
                        Dim s_itm As New ListViewItem("無効化理由")
                        s_itm.SubItems.Add("")
                        ListView3.Items.Add(s_itm)
                    End If
                    ListView3.Items(10).BackColor = Color.LightBlue
                    ListView3.Items(10).SubItems(1).Text = IIf(IsDBNull(rs.Fields(9).Value), "", rs.Fields(9).Value)
                    '解除可能
                    使用禁止を解くUToolStripMenuItem.Enabled = True
                End If
                ret_val = True
                ' This makes the next DB_USBData call UPDATE the existing row instead of inserting
                ' a new one.
                m_bFindUSBKey = True
            Else
                ' For a stick that is not registered, only the selected maker and model are shown.
                ' m_bFindUSBKey stays False, so DB_USBData will INSERT.
                ListView3.Items(0).SubItems(1).Text = ""
                ListView3.Items(1).SubItems(1).Text = m_SelectUSBMaker
                ListView3.Items(2).SubItems(1).Text = m_SelectUSBModel

                ListView3.Items(3).SubItems(1).Text = ""
                ListView3.Items(4).SubItems(1).Text = ""
                ListView3.Items(5).SubItems(1).Text = ""    '使用者
                ListView3.Items(6).SubItems(1).Text = ""    '使用機能
                ListView3.Items(7).SubItems(1).Text = ""    'ユーザー
                ListView3.Items(8).SubItems(1).Text = ""
                ListView3.Items(9).SubItems(1).Text = ""
            End If

        Catch ex As Exception
            ' On failure the method returns False with m_bFindUSBKey still False from the reset
            ' above.
            g_Log.Print(LL_ERR, " *Form1::DispUSBInfo() [{0}] {1}", work, ex.Message)

        Finally
            Try
                ' Close can throw when Open never succeeded, so the error is swallowed here to let
                ' Finally complete.
                rs.Close()
            Catch ex As Exception

            End Try
            rs = Nothing
        End Try
#End Region '-------------------------------------------------------------------------

        Return ret_val  '成功してればTrueを返す
    End Function


    Private Function DB_USBData() As Boolean
        Dim ret_val As Boolean
        Dim work As String = ""
        Dim sql_val As String
        Dim iUpMode As Integer = 0
        Dim intFunction As Integer = 0
        'Logon user name & domain
        Dim strLogonUser As String = ""
        Dim strLogonDomain As String = ""

        ' The logon text is split at "@": "taro@CORP" gives user taro and domain CORP, and "taro"
        ' gives the user only. Three or more parts leave both empty.
        Dim workLogon As String = ListView3.Items(7).SubItems(1).Text
        If workLogon <> "" Then
            Dim aryLogon() As String = workLogon.Split("@"c)
            Select Case aryLogon.Length
                Case 2
                    strLogonUser = aryLogon(0)
                    strLogonDomain = aryLogon(1)
                Case 1
                    strLogonUser = aryLogon(0)
            End Select
        End If
        ' The shown function text is turned back into its stored code, mirroring FunctionToString
        ' in DispUSBInfo.
        intFunction = FunctionToInt(ListView3.Items(6).SubItems(1).Text)

        If m_bFindUSBKey = True Then
            iUpMode = 1
            ' An update resets PCs and Halt to 0 and leaves UseDateS, UseDateE and Invalid
            ' unchanged. The Purchase row text goes between # as a date literal, so text the
            ' database cannot read as a date makes Execute fail and the method return False.
            sql_val = String.Format("[Purchase]=#{0}#,[Maker]='{1}',[Mode]='{2}',[Num]='{3}',[Type]={4},[User]='{5}',[PCs]=0,[Halt]=0,[LastDate]=#{6}#,[Func]={7},[LogonUser]='{8}',[LogonDom]='{9}'", _
                ListView3.Items(0).SubItems(1).Text, _
                SqlText(ListView3.Items(1).SubItems(1).Text), _
                SqlText(ListView3.Items(2).SubItems(1).Text), _
                SqlText(ListView3.Items(3).SubItems(1).Text), _
                TypeToInt(ListView3.Items(4).SubItems(1).Text), _
                SqlText(ListView3.Items(5).SubItems(1).Text), _
                Now(), _
                intFunction, _
                SqlText(strLogonUser), _
                SqlText(strLogonDomain))
            work = String.Format("UPDATE USBData SET {0} WHERE [ID]='{1}'", sql_val, SqlText(m_SelectUSBID))
        Else
            iUpMode = 0
            ' A new row takes its use period from g_strUSBStart and g_strUSBEnd, parsed as dates,
            ' and starts with PCs 0 and without logon fields.
            work = "INSERT INTO USBData([ID],[Purchase],[Maker],[Mode],[Num],[Type],[User],[PCs],[LastDate],[Func],[UseDateS],[UseDateE]) "
            sql_val = String.Format("SELECT '{0}',#{1}#,'{2}','{3}','{4}',{5},'{6}',0,#{7}#,{8},#{9}#,#{10}#", _
                SqlText(m_SelectUSBID), _
                ListView3.Items(0).SubItems(1).Text, _
                SqlText(ListView3.Items(1).SubItems(1).Text), _
                SqlText(ListView3.Items(2).SubItems(1).Text), _
                SqlText(ListView3.Items(3).SubItems(1).Text), _
                TypeToInt(ListView3.Items(4).SubItems(1).Text), _
                SqlText(ListView3.Items(5).SubItems(1).Text), _
                Now(), _
                intFunction, _
                DateTime.Parse(g_strUSBStart), _
                DateTime.Parse(g_strUSBEnd))
            work &= sql_val
        End If

        '******** USBデータ ********
        Try
            m_cn.Execute(work, , -1)
            m_bChangeDB = True
            'USBデータ（使用USBファイル）を作成する
            m_bChangeLetUSB = True

            ret_val = True
            ' After an INSERT the row exists, so a second save of the same stick becomes an
            ' UPDATE.
            m_bFindUSBKey = True
        Catch ex As Exception
            ret_val = False
            g_Log.Print(LL_ERR, " *Form1::DB_USBData() [{0}] {1}", work, ex.Message)
            Return False
        End Try

        '******** ログデータ ********
        work = "INSERT INTO LogData([UpDate],[UpHost],[UpUser],[UpMode],[ID],[Purchase],[Maker],[Mode],[Num],[Type],[PCs],[Func],[LogonUser],[LogonDom]) "
        ' The placeholders are out of order: {6}-{9} fill UpDate, UpHost, UpUser and UpMode.
        ' iUpMode is 0 for a new registration and 1 for an update. User changes log 2.
        sql_val = String.Format("SELECT #{6}#,'{7}','{8}',{9},'{0}',#{1}#,'{2}','{3}','{4}',{5},0,{10},'{11}','{12}'", _
            SqlText(m_SelectUSBID), _
            ListView3.Items(0).SubItems(1).Text, _
            SqlText(ListView3.Items(1).SubItems(1).Text), _
            SqlText(ListView3.Items(2).SubItems(1).Text), _
            SqlText(ListView3.Items(3).SubItems(1).Text), _
            TypeToInt(ListView3.Items(4).SubItems(1).Text), _
            Now(), _
            SqlText(My.Computer.Name), SqlText(My.User.Name), _
            iUpMode, _
            intFunction, _
            SqlText(strLogonUser), SqlText(strLogonDomain))
        ' The log row records host and Windows user, with UpMode 0 for a new registration and 1
        ' for an update. It includes the function and logon fields, but not the user name.
        work &= sql_val

        Try
            m_cn.Execute(work, , -1)
        Catch ex As Exception
            ' A failed log insert is only written to the log, and ret_val stays True because the
            ' USBData change already succeeded.
            g_Log.Print(LL_ERR, " *Form1::DB_USBData() [{0}] {1}", work, ex.Message)
        End Try

        Return ret_val  '成功してればTrueを返す
    End Function

End Class
