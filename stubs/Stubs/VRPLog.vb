' Stand-in for the host's log VRPCore.VRPLog, which is not to be had here: error lines go to
' VRPCore.log in the temp folder.
Namespace VRPCore
    Public Class VRPLog
        Public Shared ReadOnly file As New VRPLog
        Private m_path As String

        Public Sub init()
            m_path = Path.Combine(Path.GetTempPath(), "VRPCore.log")
        End Sub

        Public Sub errLn(ByVal msg As String)
            Global.System.IO.File.AppendAllText(m_path, String.Format("{0:yyyy/MM/dd HH:mm:ss} [ERR] {1}{2}", Now, msg, vbCrLf))
        End Sub
    End Class
End Namespace
