' Partial Form2 members that move USB-memory records between the ListViewUSB list, the database on
' m_cn, exported Jet files, text files and ini files on a network share. FileSave and ExportData
' handle only checked rows. FileSave writes them to a Shift_JIS text file. ExportData writes them
' into a fresh file built by MakeCollectDB. ImportData reads that file's USBDataM table back into
' USBData, stops at g_iMAX_USB using GetUSBDataCount, and refreshes the list. SqlStr and SqlDate
' clean values before they are pasted into SQL text. Each USBData write is paired with a LogData
' row. The ini helpers find sections by makeMD5 of the upper-cased ID, under \\server\share\Env.
Imports System.Text

Partial Public Class Form2
    Inherits System.Windows.Forms.Form

#Region "メンバ変数"
    ' DB接続
    ' DBコネクション情報
    Private Structure _SelectDB
        ''' <summary>
        ''' Server and share form the UNC root of the ini paths below. For example, server "srv" and
        ''' share "data" give \\srv\data\Env\Setting5.dat.
        ''' </summary>
        Dim m_strServer As String
        Dim m_strShare As String
        Dim m_strDBPath As String
    End Structure

#End Region

#Region "定数"
#End Region

    ''' <summary>
    ''' usbデータに存在する個体プロファイルオーナーのホームディレクトの保存先を更新
    ''' </summary>
    Private Sub updateHomeVer()
        Dim fnamePC As String ' フルパス
        fnamePC = String.Format("\\{0}\{1}\Env\Setting5.dat", m_SelectDB.m_strServer, m_SelectDB.m_strShare)
        ' With no settings file there is nothing to look up, so the list is left as it is.
        If Not (System.IO.File.Exists(fnamePC)) Then
            Exit Sub
        End If

        Dim bChange = False
        Dim sb As StringBuilder
        ' The 1024 capacity is also passed as the buffer size, so a longer Home value comes back
        ' cut short.
        sb = New StringBuilder(1024)

        For ix As Integer = 0 To ListViewUSB.Items.Count - 1
            Dim strSNo As String
            ' SerialNo
            strSNo = ListViewUSB.Items(ix).SubItems(Ix_ID).Text.ToUpper
            Dim md5 As String
            md5 = makeMD5(strSNo)

            Dim strRet As String = ""
            ' If the hash is empty the lookup is skipped, and strRet stays empty.
            If (md5 <> "") Then
                '  ini参照
                GetPrivateProfileString(md5, "Home", "", sb, sb.Capacity, fnamePC)
                strRet = sb.ToString
            End If


            ' Only a non-empty value replaces the Home column, so rows with no ini entry keep
            ' their current text.
            If (strRet <> "") Then
                ListViewUSB.Items(ix).SubItems(Ix_Home).Text = strRet
            End If
        Next


        If (bChange = True) Then
            WritePrivateProfileString(Nothing, Nothing, Nothing, fnamePC)
        End If
    End Sub

    ''' <summary>
    ''' Writes the checked rows to a Shift_JIS text file, one line per row: status, Ix_SN,
    ''' Ix_Maker, Ix_Mode and Ix_User.
    ''' </summary>
    Private Sub FileSave()

        '保存ダイアログボックスを表示する
        Dim sfd As New SaveFileDialog
        ' The date pattern's non-format characters pass through as literals, and the current group
        ' name is appended to give the default file name.
        sfd.FileName = String.Format("{0}{1}.txt", Now.ToString("USBメモリ情報yyyyMMdd"), m_NowGroup)
        sfd.InitialDirectory = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
        sfd.Filter = "テキスト文書(*.txt)|*.txt"
        sfd.FilterIndex = 0
        sfd.RestoreDirectory = True
        If sfd.ShowDialog() <> _
            Windows.Forms.DialogResult.OK Then
            Return
        End If
        '保存先のファイル名
        Dim fName As String = sfd.FileName

        ' Append is False, so an existing file is overwritten. The text is encoded as Shift_JIS.
        Using sw As New IO.StreamWriter(fName, False, System.Text.Encoding.GetEncoding("shift_jis"))
            For ix As Integer = 0 To ListViewUSB.Items.Count - 1
                ' Unchecked rows are skipped entirely.
                If (ListViewUSB.Items(ix).Checked) Then
                    Dim strText = ""
                    Dim col As Color
                    col = ListViewUSB.Items(ix).BackColor
                    ' The row's back colour is checked against the status colours in order, and
                    ' the first match wins. Any other colour falls through to 管理者保管.
                    If col = INVALID_COLOR Then
                        strText = "使用禁止"
                    ElseIf col = HALT_COLOR Then
                        strText = "使用停止"
                    ElseIf col = USED_COLOR Then
                        strText = "使用中"
                    ElseIf col = STOP_COLOR Then
                        strText = "使用期間外"
                    Else
                        strText = "管理者保管"
                    End If

                    Dim str As String
                    str = String.Join(",",
                                      strText,
                                      ListViewUSB.Items(ix).SubItems(Ix_SN).Text,
                                      ListViewUSB.Items(ix).SubItems(Ix_Maker).Text,
                                      ListViewUSB.Items(ix).SubItems(Ix_Mode).Text,
                                      ListViewUSB.Items(ix).SubItems(Ix_User).Text)

                    sw.WriteLine(str)
                End If
            Next
        End Using
        wbMessageBox("ファイルへの書出しを終了しました。", g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub


    ''' <summary>
    ''' Sets PCs for one USB ID and reports success as True. If the stored value already equals
    ''' nNum, it returns True without writing. Otherwise it updates PCs and LastDate, sets
    ''' m_bChangeDB and appends a LogData row with UpMode 2. Any database error is logged and gives
    ''' False.
    ''' </summary>
    Private Function DB_LetPCNum(SelectUSBID As String, nNum As Integer) As Boolean

        Dim rs As New ADODB.Recordset
        Dim strWhere As String
        Dim str As String = String.Format("SELECT [PCs] From USBData WHERE [ID]='{0}'", SqlStr(SelectUSBID))
        Try

            rs.Open(str, m_cn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockUnspecified)
            Dim NowNum As String
            ' A NULL PCs counts as "0". So a NULL row asked for nNum 0 returns True at once, and
            ' nothing is written.
            NowNum = IIf(IsDBNull(rs.Fields(0).Value), "0", rs.Fields(0).Value)

            rs.Close()
            If CInt(NowNum) = nNum Then Return True
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *Form1::DB_LetMACNum() {0} {1}", str, ex.Message)
            ' The recordset is closed here only if the failure came after it opened.
            If rs.State = ADODB.ObjectStateEnum.adStateOpen Then rs.Close()
            Return False
        End Try
        ' Builds the SET list. For example, nNum 3 gives "[PCs]=3,[LastDate]=#…#", with the
        ' current time inside the # date delimiters.
        strWhere = String.Format("[PCs]={0},[LastDate]=#{1}#", nNum, Now)
        str = String.Format("UPDATE USBData SET {0} WHERE [ID]='{1}'", strWhere, SqlStr(SelectUSBID))
        Try
            m_cn.Execute(str)
            ' The change flag is set as soon as the update succeeds, before the log insert is
            ' tried.
            m_bChangeDB = True
            str = "INSERT INTO LogData([UpDate],[UpHost],[UpUser],[UpMode],[ID],[PCs]) "
            Dim strLogValue As String
            ' Uses INSERT … SELECT with constants, tagging the row with this machine, the Windows
            ' user and UpMode 2.
            strLogValue = String.Format("SELECT #{0}#,'{1}','{2}',2,'{3}','{4}'", Now, SqlStr(My.Computer.Name), SqlStr(My.User.Name), SqlStr(SelectUSBID), nNum)
            str = str + strLogValue
            Try
                m_cn.Execute(str)
            Catch ex As Exception
                g_Log.Print(LL_ERR, " *Form1::DB_LetMACNum() {0} {1}", str, ex.Message)
                ' A failed log insert returns False even though the USBData update has already
                ' been applied.
                Return False
            End Try

        Catch ex As Exception
            g_Log.Print(LL_ERR, " *Form1::DB_LetMACNum() {0} {1}", str, ex.Message)
            Return False
        End Try
        Return True
    End Function

    Private Sub ExportData()
        Dim sfd As New SaveFileDialog
        sfd.FileName = String.Format("{0}{1}.dat", Now.ToString("USBメモリ情報yyyyMMdd"), m_NowGroup)
        sfd.InitialDirectory = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
        sfd.Filter = "エクスポートファイル(*.dat)|*.dat"
        sfd.FilterIndex = 0
        sfd.RestoreDirectory = True
        If sfd.ShowDialog() <> _
            Windows.Forms.DialogResult.OK Then
            Return
        End If
        '保存先のファイル名
        Dim fName As String = sfd.FileName

        '空のDBを作成
        Dim strError As String = ""
        Try
            ' Any old file at the chosen path is removed first, so MakeCollectDB always starts
            ' from an empty file.
            If System.IO.File.Exists(fName) Then
                System.IO.File.Delete(fName)
            End If
            If (MakeCollectDB(fName) = False) Then
                strError = String.Format("エクスポートできませんでした。" & vbCrLf &
                                   "{0}を削除してください。", fName)
                ' Exit Try leaves with the error message set, and the export stops at the check
                ' below.
                Exit Try
            End If
        Catch ex As Exception
            strError = String.Format("エクスポートできませんでした。" & vbCrLf &
                   "{0}を削除してください。", fName)
        End Try

        If (strError <> "") Then

            wbMessageBox(strError, g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim nSuccessCnt As Integer = 0
        Dim bError As Boolean = True
        Dim cn As New ADODB.Connection '接続オブジェクト 
        Try
            ' Opens the newly created file through the Jet OLE DB provider.
            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + fName + ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD"
            cn.Open()

            Dim i As Integer
            For i = 0 To ListViewUSB.Items.Count - 1
                Dim str As String
                If ListViewUSB.Items(i).Checked Then
                    Dim strWhere As String
                    str = "INSERT INTO USBDataM([Location],[ID],[Purchase],[Maker],[Mode],[Num],[User],[Type]) "
                    ' Ix_SN goes to Num and Ix_Type to Type through TypeToInt; the other columns
                    ' go to those of their own names. ImportData reads these
                    ' same USBDataM columns back.
                    strWhere = String.Format("SELECT '{0}','{1}',#{2}#,'{3}','{4}','{5}','{6}',{7}",
                                             SqlStr(m_NowGroup),
                                             SqlStr(ListViewUSB.Items(i).SubItems(Ix_ID).Text),
                                             SqlDate(ListViewUSB.Items(i).SubItems(Ix_Purchase).Text),
                                             SqlStr(ListViewUSB.Items(i).SubItems(Ix_Maker).Text),
                                             SqlStr(ListViewUSB.Items(i).SubItems(Ix_Mode).Text),
                                             SqlStr(ListViewUSB.Items(i).SubItems(Ix_SN).Text),
                                             SqlStr(ListViewUSB.Items(i).SubItems(Ix_User).Text),
                                             TypeToInt(ListViewUSB.Items(i).SubItems(Ix_Type).Text)
                                             )

                    ' The SELECT of constants is appended to the column list, making one INSERT …
                    ' SELECT statement per checked row.
                    str = str + strWhere
                    Try
                        cn.Execute(str)
                        nSuccessCnt = nSuccessCnt + 1
                    Catch ex As Exception
                        ' A failed row is logged and skipped, and the loop goes on with the next
                        ' checked row.
                        g_Log.Print(LL_ERR, " *Form2::ExportData() [{0}] {1}", str, ex.Message)
                    End Try
                End If
            Next i
            ' Reached only when the connection opened and the loop ran to the end. Row-level
            ' failures still count as success here.
            bError = False
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *Form2::ExportData() {0}", ex.Message)

        Finally
            ' Close runs even when Open failed, and any error it raises is ignored.
            Try
                cn.Close()

            Catch ex As Exception

            End Try
            cn = Nothing
        End Try


        Dim strMsg As String
        If (bError) Then
            strMsg = "エクスポートに失敗しました。"
        Else
            strMsg = "エクスポートを終了しました。"
        End If
        wbMessageBox(strMsg, g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub


    ''' <summary>
    ''' Copies the USBDataM rows from the chosen file into USBData on the main connection. Each row
    ''' gets PCs 0, Func 1, LastDate set to now and the default use period, plus a log row with
    ''' UpMode 10 (追加). The summary shows the rows added out of the rows read.
    ''' </summary>
    Private Sub ImportData()
        Dim ofd As New OpenFileDialog

        ofd.FileName = ""
        ofd.InitialDirectory = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
        ofd.Filter = "エクスポートファイル(*.dat)|*.dat"
        ofd.FilterIndex = 0
        ofd.RestoreDirectory = True
        If ofd.ShowDialog() <> Windows.Forms.DialogResult.OK Then
            Return
        End If
        '開くファイルのFullPath
        Dim fName As String = ofd.FileName

        Dim cn As New ADODB.Connection '接続オブジェクト 
        Dim add As Integer = 0
        Dim readdata As Integer = 0

        'データ数チェック
        Dim ncurCount As Integer
        ' The current row count on m_cn is taken once, before the loop, and later added to the
        ' count of rows imported so far.
        ncurCount = GetUSBDataCount()
        Dim strMsg As String

        Try
            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + fName + ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD"
            cn.Open()

            Dim str As String

            'DBみる
            str = "SELECT [ID],[Maker],[Mode],[Num],[User],[Purchase],[Type] From USBDataM"
            Dim rs_import As New ADODB.Recordset
            Dim USBID As String
            Dim Maker As String
            Dim Mode As String
            Dim Num As String
            Dim User As String
            Dim Purchase As String
            Dim Type As Integer
            Try

                rs_import.Open(str, cn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockUnspecified)
                While (rs_import.EOF <> True)
                    ' The limit is checked before each row is read. For example, with 98 rows
                    ' stored and a limit of 100, two inserts succeed and the third pass stops with
                    ' this message.
                    If (ncurCount + add >= g_iMAX_USB) Then
                        strMsg = "管理可能なUSBメモリの上限に達しました。"

                        wbMessageBox(strMsg, g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit While
                    End If

                    ' readdata counts every row attempted, including ones whose insert then fails,
                    ' so the summary can show, for example, 3/5.
                    readdata = readdata + 1
                    USBID = getDBValue(rs_import.Fields(0).Value)
                    Maker = getDBValue(rs_import.Fields(1).Value)
                    Mode = getDBValue(rs_import.Fields(2).Value)
                    Num = getDBValue(rs_import.Fields(3).Value)
                    User = getDBValue(rs_import.Fields(4).Value)
                    Purchase = getDBValue(rs_import.Fields(5).Value)
                    ' A NULL Type becomes 0.
                    Type = IIf(IsDBNull(rs_import.Fields(6).Value), 0, rs_import.Fields(6).Value)

                    str = "INSERT INTO USBData([ID],[Purchase],[Maker],[Mode],[Num],[Type],[User],[PCs],[LastDate],[Func],[UseDateS],[UseDateE]) "
                    Dim strWhere As String

                    ' If Date.Parse cannot read the default period strings, it throws outside the
                    ' per-row Try, so the whole import ends through the outer catch.
                    strWhere = String.Format("SELECT '{0}',#{1}#,'{2}','{3}','{4}',{5},'{6}',0,#{7}#,1,#{8}#,#{9}#",
                                                  SqlStr(USBID),
                                                  SqlDate(Purchase),
                                                  SqlStr(Maker),
                                                  SqlStr(Mode),
                                                  SqlStr(Num),
                                                  Type,
                                                  SqlStr(User),
                                                  Now,
                                                  Date.Parse(g_strUSBStart),
                                                  Date.Parse(g_strUSBEnd))

                    str = str + strWhere

                    Try
                        ' A failed insert, treated as a duplicate ID, logs Num and moves on
                        ' without counting the row as added.
                        m_cn.Execute(str)
                        add = add + 1
                        m_bChangeDB = True
                        m_bChangeLetUSB = True

                        str = "INSERT INTO LogData([UpDate],[UpHost],[UpUser],[UpMode],[ID],[Purchase],[Maker],[Mode],[Num],[Type],[PCs],[Func]) "
                        Dim strLogValue As String
                        ' If only this log insert fails, the error is logged but the row still
                        ' counts as added.
                        strLogValue = String.Format("SELECT #{0}#,'{1}','{2}',{3},'{4}',#{5}#,'{6}','{7}','{8}',{9},0,1",
                                                    Now,
                                                    SqlStr(My.Computer.Name),
                                                    SqlStr(My.User.Name),
                                                    10,
                                                    SqlStr(USBID),
                                                    SqlDate(Purchase),
                                                    SqlStr(Maker),
                                                    SqlStr(Mode),
                                                    SqlStr(Num),
                                                    Type)

                        str = str + strLogValue
                        Try
                            m_cn.Execute(str)
                        Catch ex As Exception
                            g_Log.Print(LL_ERR, " *Form2::ImportData() [{0}] {1}", str, ex.Message)
                        End Try

                    Catch ex As Exception
                        g_Log.Print(LL_ERR, " -Form2::ImportData() 重複 [{0}]", Num)
                    End Try
                    rs_import.MoveNext()
                End While
            Catch ex As Exception
                ' Rethrowing sends read failures to the outer handler, after Finally has closed
                ' the recordset.
                Throw
            Finally
                Try
                    rs_import.Close()
                Catch ex As Exception

                End Try
                rs_import = Nothing

            End Try

            ' A failure to open the file or to read its rows reaches the outer catch, which tells
            ' that the file is not in the exported form.
            cn.Close()
        Catch ex As Exception
            strMsg = String.Format("ファイルの形式が異なっています。" & vbCrLf &
                                   "エクスポートしたファイルを使用してください。")
            wbMessageBox(strMsg, g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        Finally
            cn = Nothing

        End Try

        '件数UP
        strMsg = String.Format("インポートを終了しました。" & vbCrLf &
                               "{0}/{1} 件追加",
                               add, readdata)
        wbMessageBox(strMsg, g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Information)

        ' The list is reloaded only when at least one row was added.
        If (add > 0) Then
            'リスト更新
            DispUSBData()
        End If

    End Sub

    ''' <summary>
    ''' Counts the IDs in USBData on m_cn. A NULL count gives 0, and any query error is logged and
    ''' gives -1.
    ''' </summary>
    Private Function GetUSBDataCount() As Integer
        '接続成功  もしデータがあればゲット
        Dim rs As New ADODB.Recordset

        Dim str As String
        Dim nCount As Integer = -1
        str = ""
        'データ数チェック
        str = str + "SELECT Count([ID]) as IDCount From USBData "

        Try
            rs.Open(str, m_cn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockUnspecified)
            nCount = IIf(IsDBNull(rs.Fields(0).Value), 0, rs.Fields(0).Value)
            rs.Close()

        Catch ex As Exception
            g_Log.Print(LL_ERR, " *Form2::GetUSBDataCount() [{0}] {1}", str, ex.Message)
            nCount = -1
        End Try

        Return nCount

    End Function

    ''' <summary>
    ''' DBNull becomes an empty string. Any other value goes through Visual Basic's implicit
    ''' conversion to String.
    ''' </summary>
    Private Function getDBValue(data As Object) As String
        If (IsDBNull(data)) Then
            Return ""
        End If

        Return data
    End Function

    ' SQLの文字列リテラル用
    Private Function SqlStr(value As String) As String
        If value Is Nothing Then
            Return ""
        End If
        ' Doubles single quotes for a quoted SQL string, so "O'Neil" becomes "O''Neil". Nothing
        ' becomes "".
        Return value.Replace("'", "''")
    End Function

    ' SQLの日付リテラル用
    Private Function SqlDate(value As String) As String
        If value Is Nothing Then
            Return ""
        End If
        ' Removes every #, so the value cannot end a #…# date literal early. For example, "a#b"
        ' becomes "ab".
        Return value.Replace("#", "")
    End Function

    ''' <summary>
    ''' Writes a use period into Setting6.dat for one ID, but only when that ID's section has Mode
    ''' "0". Empty start or end dates fall back to the global defaults.
    ''' </summary>
    Private Sub UpdateChangeUserData(strID As String, strDateS As String, strDateE As String)
        Dim fnamePC As String ' フルパス
        fnamePC = String.Format("\\{0}\{1}\Env\Setting6.dat", m_SelectDB.m_strServer,
                                m_SelectDB.m_strShare)

        If Not (System.IO.File.Exists(fnamePC)) Then
            Exit Sub
        End If

        If (strDateS = "") Then
            strDateS = g_strUSBStart
        End If
        If (strDateE = "") Then
            strDateE = g_strUSBEnd
        End If

        '  IDから
        Dim strSNo As String
        ' SerialNo
        strSNo = strID.ToUpper

        ' MD5
        Dim md5 As String
        md5 = makeMD5(strSNo)


        Dim sb As StringBuilder
        sb = New StringBuilder(1024)
        '  ini参照
        GetPrivateProfileString(md5, "Mode", "", sb, sb.Capacity, fnamePC)
        ' When the section or Mode key is missing, the empty default never equals "0", so nothing
        ' is written.
        If (sb.ToString = "0") Then
            If (md5 <> "") Then
                WritePrivateProfileString(md5, "DateS", strDateS, fnamePC)
                WritePrivateProfileString(md5, "DateE", strDateE, fnamePC)

                ' Passing Nothing for section, key and value flushes the cached profile data, so
                ' the two writes reach the file.
                WritePrivateProfileString(Nothing, Nothing, Nothing, fnamePC)
            End If
        End If

    End Sub

End Class
