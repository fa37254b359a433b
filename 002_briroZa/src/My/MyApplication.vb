' Runs at startup to fix the culture to ja-JP, find and create the Data and Env folders, read the
' product name from fff.dat, record OS details, and load the saved user and password into globals
' before calling InitParam. An empty product name ends the application.
Imports System.Globalization
Imports System.Threading
Imports System.IO

Namespace My
    Partial Friend Class MyApplication
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            Dim osInfo As OSVERSIONINFOEX
            Dim iRet As Integer
            Dim cultureInfo As CultureInfo = New CultureInfo("ja-JP", False)
            Thread.CurrentThread.CurrentCulture = cultureInfo
            g_AppPath = My.Application.Info.DirectoryPath

            ' Adding 7, the length of "WinBird", keeps that folder in the base. For
            ' C:\Apps\WinBird\Bin, data goes to C:\Apps\WinBird\Data\ plus PROJECT_DIRECTORY. A
            ' match at position 0 takes the else branch.
            Dim nIndex As Integer = g_AppPath.IndexOf("WinBird")
            If (nIndex > 0) Then
                Dim strBase As String = g_AppPath.Substring(0, nIndex + 7)
                ' 指定のファイルが保存されているパス名を求める
                g_DataPath = String.Format("{0}\Data\{1}", strBase, PROJECT_DIRECTORY)

                g_EnvPath = String.Format("{0}\Env\{1}", strBase, PROJECT_DIRECTORY)

            Else
                ' Otherwise, the folders sit two levels above the application folder, and
                ' GetFullPath resolves the ".." segments.
                g_DataPath = String.Format("{0}\..\..\Data\{1}", g_AppPath, PROJECT_DIRECTORY)
                g_DataPath = System.IO.Path.GetFullPath(g_DataPath)

                g_EnvPath = String.Format("{0}\..\..\Env\{1}", g_AppPath, PROJECT_DIRECTORY)
                g_EnvPath = System.IO.Path.GetFullPath(g_EnvPath)
            End If

            If Directory.Exists(g_DataPath) = False Then
                Directory.CreateDirectory(g_DataPath)
            End If
            If Directory.Exists(g_EnvPath) = False Then
                Directory.CreateDirectory(g_EnvPath)
            End If

            Dim strRet As String = ""
            Dim strFullPath As String = String.Format("{0}\fff.dat", g_AppPath)
            If File.Exists(strFullPath) = True Then
                decryptProduct("Win Bird", strFullPath, strRet)
            End If
            ' strRet stays empty if the file is absent or decryptProduct yields nothing, and End
            ' then stops the application at once.
            If strRet = "" Then
                MessageBox.Show("ファイルが不足しています。", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                End
            End If
            g_APPName = strRet
            Dim strOSVer As String = My.Computer.Info.OSVersion
            g_OSType = Nothing
            ' Only three characters are compared, so "10.0" gives "10." and matches no case,
            ' leaving g_OSType as Nothing.
            Dim strMajorMinor As String = strOSVer.Substring(0, 3)
            Select Case strMajorMinor
                Case "6.0"
                    g_OSType = 1
                Case "6.1"
                    g_OSType = 1
                Case "6.2"
                    g_OSType = 1
            End Select

            g_OSVersion = String.Format("{0} <{1}>", strOSVer, g_OSType)
            g_bServerOS = True
            osInfo = New OSVERSIONINFOEX()
            osInfo.dwOSVersionInfoSize = 156
            iRet = GetVersionEx(osInfo)
            ' The flag becomes False only when the call succeeds and reports product type 1, the
            ' workstation type.
            If 0 <> iRet Then
                If 1 = osInfo.wProductType Then
                    g_bServerOS = False
                End If
            End If

            g_strUser = My.Settings.Setting1
            ' Setting2 is protected as FormE saves it; a value saved before that is plain text.
            Try
                ' Base64 decoding, then DPAPI unprotect for the current user, then UTF-8; a
                ' failure at any step lands in the catch.
                g_strPass = System.Text.Encoding.UTF8.GetString(System.Security.Cryptography.ProtectedData.Unprotect(Convert.FromBase64String(My.Settings.Setting2), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser))
            Catch ex As Exception
                g_strPass = My.Settings.Setting2
            End Try

            Call InitParam()

        End Sub
    End Class
End Namespace
