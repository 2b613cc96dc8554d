' Checks the package license through the host's native library. vrpCheckPasswdCore reads the major
' version from a registry key and the host install directory from a second key. It then loads
' vmsTools.dll from that directory and calls its CheckPasswd export. vrpCheckLicense chooses the
' full or runtime key from a comma-separated name list and maps the numeric outcome to a status
' code and a message. The runtime key is tried only when the full check was not requested or gave
' a negative result.
Imports Microsoft.VisualBasic
Imports System
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Module VRPLicense

    Private Const PACKAGE_NAME As String = "Visual R Platform"
    Private Const PACKAGE_NAME_RUNTIME As String = "Visual R Platform Runtime"
    Private Const PACKAGE_REGKEY As String = "SOFTWARE\MivaRen.\Visual R Platform\INFO"
    Private Const PACKAGE_REGKEY_RUNTIME As String = "SOFTWARE\MivaRen.\Visual R Platform\RUNTIME"

    Private Const VAP_REGKEY As String = "SOFTWARE\MivaRen.\Visual Analytics Platform\INFO"

    ''' <summary>
    ''' StdCall delegate matching the native export; the function pointer is turned into it with
    ''' Marshal.GetDelegateForFunctionPointer.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.StdCall)> _
    Private Delegate Function CheckPasswd(ByVal version As String, ByVal path As String) As Integer

    ''' <summary>
    ''' The ANSI entry point is used, so the DLL path is passed as an ANSI string.
    ''' </summary>
    Private Declare Function LoadLibrary Lib "kernel32" Alias "LoadLibraryA" (ByVal dllToLoad As String) As IntPtr
    Private Declare Function GetProcAddress Lib "kernel32" (ByVal hModule As IntPtr, ByVal procedureName As String) As IntPtr
    Private Declare Function FreeLibrary Lib "kernel32" (ByVal hModule As IntPtr) As Boolean

    Private Sub showMessage(ByVal msgWindow As Object, ByVal msg As String)
        If Not msg Is Nothing Then
            msgWindow.prtMessage(msg)
        End If
    End Sub

    ''' <summary>
    ''' Returns -3 when the version key or value is missing and -4 when the host directory, DLL or
    ''' export cannot be found. Otherwise it passes through the export's result.
    ''' </summary>
    Private Function vrpCheckPasswdCore(ByVal key As String) As Integer

        Dim hVers As IntPtr
        Dim cpVers As IntPtr
        Dim checkPasswdFunc As CheckPasswd

        Dim regkey As RegistryKey = Registry.LocalMachine.OpenSubKey(key, False)
        If regkey Is Nothing Then
            Return -3
        End If
        Dim vers As String = DirectCast(regkey.GetValue("VERSION"), String)
        regkey.Close()
        If vers Is Nothing OrElse vers.Length = 0 Then
            Return -3
        End If
        ' Keeps only the text before the first dot, so "3.1.2" becomes "3".
        If vers.Length > 0 Then
            Dim v() As String = vers.Split(".")
            vers = v(0)
        End If

        regkey = Registry.LocalMachine.OpenSubKey(VAP_REGKEY, False)
        If regkey Is Nothing Then
            Return -4
        End If
        Dim vma As String = DirectCast(regkey.GetValue("ROOTDIR"), String)
        regkey.Close()
        If vma Is Nothing OrElse Len(vma) = 0 Then
            Return -4
        End If

        Try
            hVers = LoadLibrary(String.Format("{0}\Cmd\vmsTools.dll", vma))
            If hVers = IntPtr.Zero Then
                Return -4
            End If

            cpVers = GetProcAddress(hVers, "CheckPasswd")
            If cpVers = IntPtr.Zero Then
                Return -4
            End If

            checkPasswdFunc = Marshal.GetDelegateForFunctionPointer(cpVers, GetType(CheckPasswd))

            Return checkPasswdFunc(vers, key)
        Finally
            ' Finally runs on every exit from the Try, including the early -4 returns, and frees
            ' the library only after the delegate call has returned.
            FreeLibrary(hVers)
        End Try
    End Function

    Public Function vrpCheckPasswd(ByVal isRuntime As Boolean) As Integer
        Dim regkey As String

        If isRuntime Then
            regkey = PACKAGE_REGKEY_RUNTIME
        Else
            regkey = PACKAGE_REGKEY
        End If

        Return vrpCheckPasswdCore(regkey)
    End Function

    Public Function vrpCheckLicense(ByVal addonNames As String, ByRef msgWindow As Object) As Integer
        If addonNames Is Nothing Then Return 999

        Dim addons() As String = addonNames.Split(",")
        ' -1000 marks the case where neither package name was listed.
        Dim rv As Integer = -1000

        If Array.IndexOf(addons, PACKAGE_NAME) > -1 Then
            rv = vrpCheckPasswd(False)
        End If
        ' When both names are listed and the full check returns, for example, -2, the runtime
        ' check runs and its result replaces the first.
        If rv < 0 And Array.IndexOf(addons, PACKAGE_NAME_RUNTIME) > -1 Then
            rv = vrpCheckPasswd(True)
        End If

        ' -1000 maps to 101, -4/-3 to 201, -2/-1 to 202 and any non-negative value to 0. Other
        ' negatives map to 999 with no message, as does a Nothing list.
        Select Case rv
            Case -1000
                showMessage(msgWindow, "実行するには Visual R Platform の利用設定が必要です。")
                Return 101
            Case -4, -3
                showMessage(msgWindow, "Visual R Platform のライセンス情報が取得できませんでした。")
                Return 201
            Case -2, -1
                showMessage(msgWindow, "Visual R Platform のライセンス情報が正しくありません。")
                Return 202
            Case Is >= 0
                Return 0
            Case Else
                Return 999
        End Select
    End Function
End Module
