' Shared helpers: a MessageBox-like wrapper that runs FormMsg modally and returns its result, a
' routine that decrypts a product name from a file, and Win32 declarations for INI profile access,
' OS version lookup, finding a window and posting it a message. The wrapper builds the form, sets
' the default button, shows it and disposes it in that order.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Module Module1
    ''' <summary>
    ''' Passes 0 as the default button, which FormMsg's Shown handles like 1, focusing the first
    ''' button.
    ''' </summary>
    Public Function wbMessageBox(ByVal msg As String, ByVal title As String, _
        ByVal button As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult

        Return wbMessageBox(msg, title, button, icon, 0)
    End Function
    Public Function wbMessageBox(ByVal msg As String, ByVal title As String, _
        ByVal button As MessageBoxButtons, ByVal icon As MessageBoxIcon, defbutton As Integer) As DialogResult

        '戻り値を格納
        Dim result As DialogResult

        'MessageBoxの表示
        Dim fms As New FormMsg(icon, button, title, msg)
        fms.m_iDefButton = defbutton
        result = fms.ShowDialog()
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here; the
        ' result has already been read.
        fms.Dispose()

        Return result
    End Function

    ''' <summary>
    ''' Reads the product name from fff.dat: RC2 with a zero IV, keyed by the 16-byte MD5 of the
    ''' password's bytes (the key CryptDeriveKey derives for RC2 from MD5). The name is Shift_JIS up
    ''' to the first NUL.
    ''' </summary>
    Public Function decryptProduct(ByVal strPasswd As String, ByVal inputFileName As String, ByRef strName As String) As Boolean
        ' Cleared first so any failure before decoding leaves an empty name.
        strName = ""
        Try
            ' An empty path returns False without opening anything; a missing or unreadable file,
            ' or data the decryptor rejects, throws inside the Try and also returns False.
            If inputFileName = "" Then Return False
            Dim salt() As Byte = New Byte() {0, 0, 0, 0, 0, 0, 0, 0}
            Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider()
            Dim key() As Byte = md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(strPasswd))

            Dim fsi As New System.IO.FileStream(inputFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Dim r As New System.Security.Cryptography.RC2CryptoServiceProvider()
            r.Key = key
            r.IV = salt
            Dim cs As New System.Security.Cryptography.CryptoStream(fsi, r.CreateDecryptor(), System.Security.Cryptography.CryptoStreamMode.Read)

            ' 255-byte zero-filled buffer; a single Read may return fewer bytes, and the unread
            ' tail stays zero.
            Dim bWork(254) As Byte
            Dim iReadLen As Integer = cs.Read(bWork, 0, bWork.Length)
            If iReadLen > 0 Then
                ' Decodes all 255 bytes, not just iReadLen, then cuts at the first NUL: decrypted
                ' ABC then a NUL gives IndexOf 3 and ABC; a NUL at position 0, or none in the
                ' whole buffer, gives an empty name. A read of 0 bytes keeps the empty name but
                ' still returns True.
                strName = System.Text.Encoding.GetEncoding(932).GetString(bWork)
                Dim iEndPos As Integer = strName.IndexOf(ChrW(0))
                If iEndPos > 0 Then
                    strName = strName.Substring(0, iEndPos)
                Else
                    strName = ""
                End If
            End If
            cs.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sequential ANSI layout matches the Win32 OSVERSIONINFOEX; dwOSVersionInfoSize must be set to
    ''' Marshal.SizeOf of this structure before GetVersionEx, and szCSDVersion is a fixed
    ''' 128-character buffer.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
    Public Structure OSVERSIONINFOEX
        Public dwOSVersionInfoSize As Integer
        Public dwMajorVersion As Integer
        Public dwMinorVersion As Integer
        Public dwBuildNumber As Integer
        Public dwPlatformId As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=128)> _
        Public szCSDVersion As String
        Public wServicePackMajor As Short
        Public wServicePackMinor As Short
        Public wSuiteMask As Short
        Public wProductType As Byte
        Public wReserved As Byte
    End Structure

    ''' <summary>
    ''' The StringBuilder's capacity should be at least nSize; the return value is the count of
    ''' characters copied, not counting the terminating NUL.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "KERNEL32.dll" Alias "GetPrivateProfileString" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ' LPStr lets Nothing reach the call as NULL (for WritePrivateProfileString: delete the key or
    ' section, or flush); a plain ByVal String of a Declare is passed by reference, which Mono
    ' cannot do for Nothing.
    Public Declare Function WritePrivateProfileString Lib "KERNEL32.dll" Alias "WritePrivateProfileString" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpAppName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpString As String, ByVal lpFileName As String) As Integer
    Public Declare Function GetVersionEx Lib "KERNEL32.dll" Alias "GetVersionEx" (ByRef lpVersionInformation As OSVERSIONINFOEX) As Integer
    ''' <summary>
    ''' Either name may be Nothing, passed as NULL through LPStr, so a window can be found by title
    ''' or class alone; returns IntPtr.Zero when none matches.
    ''' </summary>
    Public Declare Function FindWindow Lib "user32.dll" Alias "FindWindow" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpClassName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpWindowName As String) As IntPtr
    ''' <summary>
    ''' Queues the message and returns without waiting for the target window to handle it; nonzero
    ''' means it was posted.
    ''' </summary>
    Public Declare Function PostMessage Lib "user32.dll" Alias "PostMessage" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
End Module
