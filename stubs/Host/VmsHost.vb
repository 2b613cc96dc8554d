' Plain stand-in for the host program, which is not to be had here. Main creates VRPScript.RScript,
' hands it a VmsHost and calls initSet and then the verb given:
'   run|edit|export|forget|menu NODE.ifo [INPUT.vdt ...]
' The node folder (folder of NODE.ifo) is also the system and user root, the icon key comes from the
' name vdmNode<key>.ifo, the inputs are the files given, and outputs are vdmNode<key>.<name>.vdt in
' the node folder. What the host would show is printed. The exit code is 0 when the verb succeeded.
Imports System.Text.RegularExpressions

''' <summary>
''' The fields set in New answer the path and input queries. The output names last stored by
''' setIOInfoS or doAddonChangeOutput decide what getOutputVdtFile returns, so one of those calls
''' must come before it. For the run verb, Main takes the outcome from the public runisOK field.
''' </summary>
Public Class VmsHost
    Private ReadOnly m_ifo As String
    Private ReadOnly m_inputs() As String
    Private ReadOnly m_tempFile As String = Path.GetTempFileName()
    Private m_outputNames() As String = {}
    Private m_helpContext As String
    Private m_manualFilePath As String
    Public runisOK As Boolean

    Public Sub New(ByVal ifoPath As String, ByVal inputs() As String)
        m_ifo = Path.GetFullPath(ifoPath)
        m_inputs = inputs.Select(Function(f) Path.GetFullPath(f)).ToArray
    End Sub

    Public Function systemRoot() As String
        Return Path.GetDirectoryName(m_ifo)
    End Function

    Public Function systemUserRoot() As String
        Return systemRoot()
    End Function

    ''' <summary>This program's own folder, where the build put RVAP and dataViewer\gv2client.exe.</summary>
    Public Function systemCmd() As String
        Return AppDomain.CurrentDomain.BaseDirectory
    End Function

    Public Function systemIcon() As String
        Return Path.Combine(systemCmd(), "icon")
    End Function

    Public Function getMyInfoFile() As String
        Return m_ifo
    End Function

    Public Function getMyIconKey() As Short
        Return CShort(Regex.Match(Path.GetFileName(m_ifo), "^vdmNode(\d+)").Groups(1).Value)
    End Function

    Public Function getMyCaption(ByVal iconKey As Short, ByVal withKey As Boolean) As String
        Return "Rスクリプト" & iconKey.ToString
    End Function

    Public Function calledFromSysProc() As Boolean
        Return False
    End Function

    Public Function getOneTempFile() As String
        Return m_tempFile
    End Function

    Public Function getInputVdtFile(ByVal i As Integer) As String
        If i < m_inputs.Length Then Return m_inputs(i)
        Return ""
    End Function

    Public Function getOutputVdtFile(ByVal i As Integer) As String
        Return VAPCommon.getOutputFilePath(Me, {m_outputNames(i)})(0)
    End Function

    Public Sub setIOInfo_v2(ByVal nInput As Integer, ByVal inputNames() As String, ByVal inputChangeable As Boolean, _
                            ByVal nOutput As Integer, ByVal outputNames() As String, ByVal outputChangeable As Boolean, _
                            ByVal iconImageName As String, ByVal helpContext As String, ByVal manualFilePath As String)
        setIOInfoS(nInput, inputNames, inputChangeable, nOutput, outputNames, outputChangeable)
        m_helpContext = helpContext
        m_manualFilePath = manualFilePath
        Console.WriteLine("アイコン: {0}  ヘルプ: {1} {2}", iconImageName, helpContext, manualFilePath)
    End Sub

    Public Sub setIOInfoS(ByVal nInput As Integer, ByVal inputNames() As String, ByVal inputChangeable As Boolean, _
                          ByVal nOutput As Integer, ByVal outputNames() As String, ByVal outputChangeable As Boolean)
        m_outputNames = outputNames
        Console.WriteLine("入力: {0}  出力: {1}", String.Join(",", inputNames), String.Join(",", outputNames))
    End Sub

    Public Sub printMsgToVMS(ByVal msg As String)
        Console.WriteLine(msg)
    End Sub

    Public Sub showHelp(ByVal hWnd As Integer)
        Console.WriteLine("ヘルプ: {0} {1}", m_helpContext, m_manualFilePath)
    End Sub

    ''' <summary>The node's place in the project flow; this host's flow is the node alone.</summary>
    Public Function getVmsPrjFlow(ByVal iconKey As Short) As Object
        Return Me
    End Function

    Public Sub doAddonChangeInput(ByVal iconKey As Short, ByVal n As Integer, ByVal names() As String)
        Console.WriteLine("ノード{0}: 入力を {1} に変更", iconKey, String.Join(",", names))
    End Sub

    Public Sub doAddonChangeOutput(ByVal iconKey As Short, ByVal n As Integer, ByVal names() As String)
        m_outputNames = names
        Console.WriteLine("ノード{0}: 出力を {1} に変更", iconKey, String.Join(",", names))
    End Sub

    Public Sub mnuIconIOMatching()
        Console.WriteLine("入出力の対応付け")
    End Sub

    Public Sub hasresult(ByVal iconKey As Short, ByVal result As Boolean, ByVal info As String)
        Console.WriteLine("ノード{0}: 結果{1}", iconKey, If(result, "あり", "なし"))
    End Sub

    Public Function getMyRealInputTableNum(ByVal iconKey As Short) As Integer
        Return m_inputs.Length
    End Function

    ''' <summary>This host holds one node: another key leaves the arguments as they are.</summary>
    Public Sub getAddonCurrentInfo(ByVal iconKey As Short, ByRef nInput As Short, ByRef inputFiles() As String, ByRef ifoPath As String)
        If iconKey <> getMyIconKey() Then Return
        nInput = CShort(m_inputs.Length)
        inputFiles = CType(m_inputs.Clone, String())
        ifoPath = m_ifo
    End Sub

    ''' <summary>Parents are the nodes whose outputs (vdmNode&lt;key&gt;.&lt;name&gt;.vdt) are inputs here.</summary>
    Public Function getMyParentIconKey(ByVal iconKey As Short, ByRef n As Short, ByRef parentKeys() As Short) As Boolean
        parentKeys = m_inputs.Select(Function(f) Regex.Match(Path.GetFileName(f), "^vdmNode(\d+)\.")) _
                             .Where(Function(m) m.Success).Select(Function(m) CShort(m.Groups(1).Value)).ToArray
        n = CShort(parentKeys.Length)
        Return True
    End Function

    Public Sub runIfNecessary(ByVal iconKey As Short)
        Console.WriteLine("親ノード{0}: 結果があるため実行しません", iconKey)
    End Sub

    Public Sub forgetVdmNodeResult(ByVal iconKey As Short)
        For Each f As String In Directory.GetFiles(systemRoot(), "vdmNode" & iconKey.ToString & ".*.vdt")
            File.Delete(f)
        Next
        Console.WriteLine("ノード{0}: 結果を消去しました", iconKey)
    End Sub
End Class

Public Module Program
    <STAThread()> _
    Function Main(ByVal args() As String) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: VmsHost run|edit|export|forget|menu NODE.ifo [INPUT.vdt ...]")
            Return 2
        End If
        Dim host As New VmsHost(args(1), args.Skip(2).ToArray)
        Dim node As New VRPScript.RScript
        node.initSet(host)
        Dim ok As Boolean
        Select Case args(0)
            Case "run"
                node.loadObject(host)
                node.run()
                ok = host.runisOK
            Case "edit"
                ok = node.mnuEdit("", host.getMyInfoFile)
            Case "export"
                ok = node.RunMenu("Rソースエクスポート")
            Case "forget"
                node.loadObject(host)
                ok = node.forgetResult(host)
                host.forgetVdmNodeResult(host.getMyIconKey)
            Case "menu"
                Dim n As Integer
                Dim ids() As Short = {}
                Dim captions() As String = {}
                Dim visible() As Boolean = {}
                node.getNewPopupMenu(n, ids, captions, visible)
                For i As Integer = 1 To n
                    Console.WriteLine("{0} {1} {2}", ids(i), captions(i), If(visible(i), "表示", "非表示"))
                Next
                ok = True
        End Select
        Return If(ok, 0, 1)
    End Function
End Module
