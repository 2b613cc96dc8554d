' Stand-in for the host's VRPCore.VRPNetwork, which is not to be had here: exports a node's flow as an
' R script.
Namespace VRPCore
    Public Class VRPNetwork

        ''' <summary>
        ''' Writes &lt;node file&gt;.R: RVAP loaded from the command folder, each input table read with
        ''' read.vdt from the host's input file, then the node's script.
        ''' </summary>
        Public Function ExportPrjFlowToRScript(ByVal vmsObj As Object, ByRef filePath As String) As Boolean
            Dim ifo As String = vmsObj.getMyInfoFile.ToString
            Dim enc As Text.Encoding = Text.Encoding.GetEncoding(932)
            Dim lines() As String = File.ReadAllLines(ifo, enc)
            Dim inputs() As String = lines.First(Function(l) l.StartsWith("入力テーブル名=")).Split("="c)(1).Split(","c)
            Dim scriptStart As Integer = Array.IndexOf(lines, "$$$start") + 1
            Dim script As New List(Of String)
            script.Add("library(RVAP, lib.loc=""" & vmsObj.systemCmd.ToString.Replace("\", "/") & """)")
            For i As Integer = 0 To inputs.Length - 1
                If inputs(i) <> "" Then script.Add(inputs(i) & " = read.vdt(""" & vmsObj.getInputVdtFile(i).ToString.Replace("\", "/") & """)")
            Next
            script.AddRange(lines.Skip(scriptStart).TakeWhile(Function(l) l <> "$$$end"))
            filePath = Path.ChangeExtension(ifo, ".R")
            File.WriteAllLines(filePath, script, enc)
            Return True
        End Function
    End Class
End Namespace
