' Stand-in for the host's common module VAPCommon, which is not to be had here: only the members
' that VRPScript calls.
Public Module VAPCommon

    ''' <summary>
    ''' Wraps s in double quotes for R; escapes such as \n are left for R to read.
    ''' </summary>
    Public Function quote(ByVal s As String) As String
        Return """" & s & """"
    End Function

    Public Function Is64BitOS() As Boolean
        Return Environment.Is64BitOperatingSystem
    End Function

    ''' <summary>
    ''' The host's output file of each name: &lt;node folder&gt;\vdmNode&lt;icon key&gt;.&lt;name&gt;.vdt.
    ''' </summary>
    Public Function getOutputFilePath(ByVal vmsObj As Object, ByVal names() As String) As String()
        Dim nodeDir As String = Path.GetDirectoryName(vmsObj.getMyInfoFile.ToString)
        Dim key As String = vmsObj.getMyIconKey.ToString
        Return names.Select(Function(name) Path.Combine(nodeDir, "vdmNode" & key & "." & name & ".vdt")).ToArray
    End Function
End Module
