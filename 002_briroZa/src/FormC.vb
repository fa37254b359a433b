' Reads change-log rows from the LogData table over the caller's ADODB connection, newest first
' and filtered to one ID when m_strID is set, and fills ListView1 with one item per row. The
' caller must assign m_cn, and optionally m_strID, before the form loads; with no connection the
' form closes itself at once. Stored codes for update mode, type and function are turned into
' display text as each row is read. Any error is logged and ends the load, leaving the rows
' already added in the list.
Imports ADODB

Public Class FormC
    '変更履歴
    Public m_strID As String            'ID(空なら全て)
    ''' <summary>
    ''' Must be set before the form is shown; this form only reads through it and never opens or
    ''' closes it.
    ''' </summary>
    Public m_cn As ADODB.Connection = Nothing

    Private Sub FormC_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        g_Log.Print(LL_INFO, "------------------------------------------- FormC_FormClosed")
    End Sub

    Private Sub FormC_Load(sender As Object, e As EventArgs) Handles Me.Load
        g_Log.Print(LL_INFO, "FormC_Load -------------------------------------------")

        Dim strSQL As String
        Dim strWhere As String = ""
        Dim rs As ADODB.Recordset

        ' Closing from Load still ends the form, so nothing is queried without a connection.
        If IsNothing(m_cn) Then
            Me.Close()
            Exit Sub
        End If


        If m_strID <> "" Then
            ' Single quotes are doubled so the ID stays one SQL literal, e.g. A'1 becomes
            ' [ID]='A''1'.
            strWhere = String.Format(" WHERE [ID]='{0}'", m_strID.Replace("'", "''"))
        End If

        ' The field indexes read below depend on this column order; index 4, [ID], is selected but
        ' never shown.
        strSQL = "SELECT [UpDate],[UpHost],[UpUser],[UpMode],[ID],[Purchase],[Maker],[Mode],[Num],[Type],[User],[Invalid],[Note],[UseDateS],[UseDateE],[Func],[PCs] From LogData" & strWhere & " Order By [UpDate] DESC"


        rs = New ADODB.Recordset

        Try
            With rs
                .Open(strSQL, m_cn, ADODB.CursorTypeEnum.adOpenStatic)

                Dim strUpDate As String     '更新日
                Dim strUpHost As String
                Dim strUpUser As String
                Dim strUpMode As String
                Dim strPurchase As String   '購入日
                Dim strMaker As String      'メーカー
                Dim strMode As String       '型番
                Dim strNum As String        '管理番号
                Dim strType As String       '形態
                Dim strUser As String       '使用者
                Dim strInvalid As String    '無効化日
                Dim strNote As String       '無効化理由
                Dim strUse As String        '使用可能期間
                Dim strFunc As String       '機能
                Dim strPCs As String        '許可PC

                Dim nFunc As Integer        '機能

                While Not .EOF
                    ' A NULL column becomes an empty string so every row still gets all its
                    ' subitems.
                    strUpDate = IIf(IsDBNull(.Fields(0).Value), "", .Fields(0).Value)   '更新日
                    strUpHost = IIf(IsDBNull(.Fields(1).Value), "", .Fields(1).Value)
                    strUpUser = IIf(IsDBNull(.Fields(2).Value), "", .Fields(2).Value)
                    strUpMode = IIf(IsDBNull(.Fields(3).Value), "", .Fields(3).Value)
                    strPurchase = IIf(IsDBNull(.Fields(5).Value), "", .Fields(5).Value) '購入日
                    strMaker = IIf(IsDBNull(.Fields(6).Value), "", .Fields(6).Value)    'メーカー
                    strMode = IIf(IsDBNull(.Fields(7).Value), "", .Fields(7).Value)     '型番
                    strNum = IIf(IsDBNull(.Fields(8).Value), "", .Fields(8).Value)      '管理番号
                    strType = IIf(IsDBNull(.Fields(9).Value), "", .Fields(9).Value)     '形態
                    strUser = IIf(IsDBNull(.Fields(10).Value), "", .Fields(10).Value)   '使用者
                    strInvalid = IIf(IsDBNull(.Fields(11).Value), "", .Fields(11).Value)'無効化日
                    strNote = IIf(IsDBNull(.Fields(12).Value), "", .Fields(12).Value)   '無効化理由
                    strUse = ""                                                         '使用可能期間
                    ' The period is shown only when both ends are present: start S and end E give
                    ' "S - E", while one NULL leaves the column empty.
                    If Not IsDBNull(.Fields(13).Value) AndAlso Not IsDBNull(.Fields(14).Value) Then     'nNull(13):使用可能期間( From～To )
                        strUse = String.Format("{0} - {1}", .Fields(13).Value, .Fields(14).Value)           'nNull(14):使用可能期間(    ～To )
                    End If
                    ' A NULL or non-numeric [Func] becomes 0 instead of stopping the load.
                    Try
                        nFunc = IIf(IsDBNull(.Fields(15).Value), 0, .Fields(15).Value)
                    Catch y As Exception
                        nFunc = 0
                    End Try
                    strFunc = FunctionToString(nFunc)                                   '機能
                    strPCs = IIf(IsDBNull(.Fields(16).Value), "", .Fields(16).Value)    '許可PC

                    Dim item As New ListViewItem(strUpDate)     '更新日
                    item.SubItems.Add(strUpHost)
                    item.SubItems.Add(strUpUser)
                    ' Codes "0" to "10" map to labels; any other value, including an empty one
                    ' from NULL, shows as an empty column.
                    Select Case strUpMode
                        Case "0"
                            strUpMode = "新規"
                        Case "1"
                            strUpMode = "変更"
                        Case "2"
                            strUpMode = "許可"
                        Case "3"
                            strUpMode = "返却"
                        Case "4"
                            strUpMode = "禁止"
                        Case "5"
                            strUpMode = "ＰＣ許可"
                        Case "6"
                            strUpMode = "使用停止"
                        Case "7"
                            strUpMode = "使用再開"
                        Case "8"
                            strUpMode = "禁止解除"
                        Case "9"
                            strUpMode = "削除"
                        Case "10"
                            strUpMode = "追加"
                        Case Else
                            strUpMode = ""
                    End Select
                    item.SubItems.Add(strUpMode)
                    item.SubItems.Add(strPurchase)              '購入日
                    item.SubItems.Add(strMaker)                 'メーカー
                    item.SubItems.Add(strMode)                  '型番
                    item.SubItems.Add(strNum)                   '管理番号
                    ' CInt throws on a non-numeric type, which the outer Catch handles, so that
                    ' row and all later rows are not added.
                    If strType <> "" Then
                        strType = TypeToString(CInt(strType))   '形態
                    End If
                    item.SubItems.Add(strType)                  '形態
                    item.SubItems.Add(strUser)                  '使用者
                    item.SubItems.Add(strInvalid)               '無効化日
                    item.SubItems.Add(strNote)                  '無効化理由
                    item.SubItems.Add(strUse)                   '使用期間
                    item.SubItems.Add(strFunc)                  '機能
                    item.SubItems.Add(strPCs)                   '許可PC
                    ' The order of the SubItems.Add calls fixes which column each value appears
                    ' in, so it must match the ListView's column layout.
                    ListView1.Items.Add(item)

                    ' Without MoveNext the loop would never reach EOF.
                    .MoveNext()
                End While
            End With
        Catch ex As Exception
            ' Logs the SQL with the message so a failing query can be rerun by hand.
            g_Log.Print(LL_ERR, " *FormC::Load() [{0}] {1}", strSQL, ex.Message)
        End Try

        ' The state check is needed because Open may have failed and left the recordset closed.
        If rs.State = ADODB.ObjectStateEnum.adStateOpen Then rs.Close()
        rs = Nothing
    End Sub

End Class
