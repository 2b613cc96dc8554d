Imports System
Imports System.Windows.Forms
Imports System.IO
Imports System.Diagnostics

Imports System.Xml.Linq

''' <summary>
''' Template for driving one R session: execRScript starts R, loads the input tables, runs the
''' script and saves the results, while subclasses supply process handling, command execution and
''' data transfer. A printer must be set through setMsgPrinter before any method that prints is
''' called.
''' </summary>
Public MustInherit Class clsRInterfaceBase
    Protected m_vmsObj As Object
    Protected m_msgPrinter As clsMsgPrinter
    Protected m_isInteractive As Boolean = False

    Const commandEndMessage As String = "VAPEndRCommand"
    Const maxprint As Integer = 200
    ''' <summary>
    ''' Sentinel commands sent after every command. Each one prints the end marker on its own
    ''' stream, so the reader knows that command's output is complete.
    ''' </summary>
    Protected commandStdout As String = "cat(" & VAPCommon.quote(commandEndMessage & "\n") & ",file=stdout())"
    Protected commandStderr As String = "cat(" & VAPCommon.quote(commandEndMessage & "\n") & ",file=stderr())"
    Const commandErrorMessage As String = "VAPErrorOccured"
    ''' <summary>
    ''' Installed as R's error handler so that any R error also writes the error marker to stderr,
    ''' which is how a failed command is detected.
    ''' </summary>
    Protected commandError As String = "options(error=function(){cat(" & VAPCommon.quote(commandErrorMessage & "\n") & ",file=stderr())})"

    Public MustOverride Function startRProcess() As Boolean
    Public MustOverride Function stopRProcess() As Boolean
    Protected MustOverride Function execOneRCommand(ByVal cmd As String, Optional ByVal silent As Boolean = False, Optional ByVal local As Boolean = False) As Boolean
    Public MustOverride Function saveData(ByVal RObjects() As String, ByVal outputPath() As String, ByVal outputType As String, Optional ByVal local As Boolean = False) As Boolean
    Protected MustOverride Function loadOneData(ByVal RObject As String, ByVal inputPath As String, Optional ByVal local As Boolean = False) As Boolean
    Public MustOverride Function forgetResult(ByVal vmsObj As Object) As Boolean

    Public Sub New(ByRef vmsObj As Object, ByVal isInteractive As Boolean)
        m_vmsObj = vmsObj
        m_isInteractive = isInteractive
    End Sub

    Public Sub setMsgPrinter(ByVal msgPrinter As clsMsgPrinter)
        m_msgPrinter = msgPrinter
    End Sub

    Public Sub printMsg(ByVal msg As String)
        m_msgPrinter.printMsg(msg)
    End Sub

    ''' <summary>
    ''' Wraps execOneRCommand with start and finish messages, which are skipped when silent is True
    ''' or surrounding is False. The result is passed back unchanged.
    ''' </summary>
    Public Function execRCommand(ByVal cmd As String, Optional ByVal silent As Boolean = False, Optional ByVal local As Boolean = False, Optional ByVal surrounding As Boolean = True) As Boolean
        If Not silent And surrounding Then
            m_msgPrinter.printMsg("Rスクリプト実行開始 …")
        End If
        Dim ret As Boolean = execOneRCommand(cmd, silent, local)
        If Not silent And surrounding Then
            If ret Then
                m_msgPrinter.printMsg("Rスクリプト実行完了")
            Else
                m_msgPrinter.printMsg("Rスクリプトの実行に失敗しました。")
            End If
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Counts occurrences of string2 in string1 with 1-based InStr, restarting one character after
    ''' each hit so that overlaps count. For example, nInStr("aaa","aa") gives 2, and no hit gives
    ''' 0.
    ''' </summary>
    Protected Function nInStr(ByVal string1 As String, ByVal string2 As String) As Integer
        Dim count As Integer = 0
        Dim pos As Integer = InStr(string1, string2)
        Do While 1 <= pos And pos <= string1.Length
            count += 1
            pos = InStr(pos + 1, string1, string2)
        Loop
        Return count
    End Function

    ''' <summary>
    ''' Tables and paths are paired by index, so arrays of different length are refused. Loading
    ''' stops at the first failed table and leaves the earlier ones loaded in R. Empty arrays print
    ''' both messages and succeed.
    ''' </summary>
    Public Function loadData(ByVal RObjects() As String, ByVal inputPath() As String, Optional ByVal local As Boolean = False) As Boolean
        If RObjects.Length <> inputPath.Length Then
            Return False
        End If
        m_msgPrinter.printMsg("データ読み込み開始 …")
        For i As Integer = 0 To inputPath.Length - 1
            If loadOneData(RObjects(i), inputPath(i), local) = False Then
                Return False
            End If
        Next
        m_msgPrinter.printMsg("データ読み込み完了")
        Return True
    End Function

    ''' <summary>
    ''' Kills the running R process and starts a new one, so all R objects are lost and the startup
    ''' commands run again.
    ''' </summary>
    Public Sub restartR(ByRef textbox As RichTextBox)
        stopRProcess()
        startRProcess()
    End Sub

    Public Function execRScript(ByVal vmsObj As Object, ByVal parameter As clsRScriptParameter) As Boolean
        If parameter Is Nothing Then
            Return False
        End If
        Dim inputTable() As String = parameter.m_inputTable
        Dim inputPath() As String
        Dim outputTable() As String = parameter.m_outputTable
        Dim outputPath() As String
        Dim outputType As String
        Dim script As String = parameter.m_script
        outputType = parameter.m_outputType

        ' A single trailing Nothing entry is dropped, so {"input", Nothing} becomes {"input"}.
        ' Only the last element is checked.
        If inputTable.Length > 1 AndAlso inputTable(inputTable.Length - 1) Is Nothing Then
            ReDim Preserve inputTable(inputTable.Length - 2)
        End If
        If outputTable.Length > 1 AndAlso outputTable(outputTable.Length - 1) Is Nothing Then
            ReDim Preserve outputTable(outputTable.Length - 2)
        End If
        ' An empty or Nothing first name means no tables at all, since VB treats Nothing as equal
        ' to "". The later ReDim to -1 then yields an empty path array.
        If inputTable.Length > 0 AndAlso (inputTable(0) = "" Or inputTable(0) = Nothing) Then
            inputTable = New String() {}
        End If
        If outputTable.Length > 0 AndAlso (outputTable(0) = "" Or outputTable(0) = Nothing) Then
            outputTable = New String() {}
        End If

        ReDim inputPath(inputTable.Length - 1)
        For i As Integer = 0 To inputTable.Length - 1
            ' Paths come from the host by position, so table i is always paired with the host's
            ' i-th input file.
            inputPath(i) = m_vmsObj.getInputVdtFile(i).ToString
        Next
        ReDim outputPath(outputTable.Length - 1)
        For i As Integer = 0 To outputTable.Length - 1
            outputPath(i) = m_vmsObj.getOutputVdtFile(i).ToString
        Next

        ' Order matters: R must be running before data loads, and results are saved only after the
        ' script succeeded. Any failing step aborts the rest. A start failure is reported to the
        ' host directly rather than through the printer.
        If startRProcess() = False Then
            m_vmsObj.printMsgToVms("Rの起動に失敗しました。R連携の設定が正しく行われているか確認してください。")
            Return False
        End If
        If loadData(inputTable, inputPath, True) = False Then
            m_msgPrinter.printMsg("データ読み込みに失敗したため、Rスクリプトの実行を強制終了しました。")
            Return False
        End If
        If execRCommand(script, False, True) = False Then
            Return False
        End If
        If saveData(outputTable, outputPath, outputType, True) = False Then
            m_msgPrinter.printMsg("結果の保存に失敗したため、Rスクリプトの実行を強制終了しました。")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Writes a default R-Script definition (input copied to result) as code page 932 text,
    ''' overwriting any existing file. The XML literal only carries the text, and its line feeds are
    ''' turned into CRLF before writing.
    ''' </summary>
    Public Function initIfo(ByVal ifoPath As String) As Boolean
        Dim str As String
        Dim sw As New StreamWriter(ifoPath, False, System.Text.Encoding.GetEncoding(932))
        Dim ifo As XElement
        ifo = <ifo>## R-Script
function=prjCommonActiveX.clsStart:VRPScript.RScript
key=0
icon_name=RScript
memo=RScript
関数名=RScript
タイプ=R-スクリプト
入力テーブル名=input
出力テーブル名=result
出力テーブル形式=VAP
出力データ形式=VAP
定義=
$$$start
result = input
$$$end
</ifo>
        str = ifo.Value.Replace(vbLf, vbCrLf)
        sw.Write(str)
        sw.Close()
        Return True
    End Function
End Class

Public Class clsRInterfaceVAP
	Inherits clsRInterfaceBase

    ''' <summary>
    ''' putRCommand compares lines with this class's markers, so these must stay equal to the base
    ''' class strings that the sentinel and error-handler commands print.
    ''' </summary>
    Const commandErrorMessage As String = "VAPErrorOccured" 'Rのコマンド実行時にエラーが発生したときにstderrに書かれる
    Protected RProcess As Process

    Const HKEY_CLASSES_ROOT As Integer = &H80000000
    Const HKEY_CURRENT_USER As Integer = &H80000001
    Const HKEY_LOCAL_MACHINE As Integer = &H80000002
    Const HKEY_USERS As Integer = &H80000003
    Const HKEY_PERFORMANCE_DATA As Integer = &H80000004
    Const HKEY_CURRENT_CONFIG As Integer = &H80000005
    Const HKEY_DYN_DATA As Integer = &H80000006
    Const KEY_QUERY_VALUE As Integer = &H1
    Const KEY_SET_VALUE As Integer = &H2
    Const KEY_CREATE_SUB_KEY As Integer = &H4
    Const KEY_ENUMERATE_SUB_KEYS As Integer = &H8
    Const KEY_NOTIFY As Integer = &H10
    Const KEY_CREATE_LINK As Integer = &H20
    ''' <summary>
    ''' Registry view flags: getRPath reads the 64-bit view first and then the 32-bit view.
    ''' </summary>
    Const KEY_WOW64_64KEY As Integer = &H100
    Const KEY_WOW64_32KEY As Integer = &H200
    Const KEY_WRITE As Integer = &H20006
    Const KEY_READ As Integer = &H20019
    Const KEY_ALL_ACCESS As Integer = &H1F003F
    Const commandEndMessage As String = "VAPEndRCommand"
    ''' <summary>
    ''' ANSI registry functions, where a zero return means success, as getRPath assumes.
    ''' </summary>
    Public Declare Function RegOpenKeyEx Lib "advapi32" Alias "RegOpenKeyExA" (ByVal hkey As Integer, _
                         ByVal lpSubKey As String, _
                         ByVal ulOptions As Integer, _
                         ByVal samDesired As Integer, _
                         ByRef phkResult As Integer) As Integer
    Public Declare Function RegCloseKey Lib "advapi32" Alias "RegCloseKey" (ByVal hkey As Integer) As Integer
    Public Declare Function RegQueryValueEx Lib "advapi32" Alias "RegQueryValueExA" ( _
    ByVal hkey As Integer, _
                                                            ByVal lpszValueName As String, _
                                                            ByVal dwReserved As Integer, _
                                                            ByRef lpdwType As Integer, _
                                                            ByVal lpbData As System.Text.StringBuilder, _
                                                            ByRef cbData As Integer) As Integer

	Public Sub New(ByVal vmsObj As Object, ByVal isInteractive As Boolean)
		MyBase.New(vmsObj, isInteractive)
		RProcess = New Process
	End Sub

    ''' <summary>
    ''' The error handler is installed only after startRProcessCore has run its setup commands, so
    ''' errors in those commands do not produce the error marker.
    ''' </summary>
    Public Overrides Function startRProcess() As Boolean
        Dim Rpath As String = getRPath()
        '別プロセスとしてRのプロセスを開始
        Dim ret As Boolean
        ret = startRProcessCore(Rpath)
        If Not ret Then
            Return False
        End If
        '「抑制」モード
        execRCommand(commandError, True)
        Return True
    End Function

    ''' <summary>
    ''' Looks up InstallPath under the R-core key in HKLM, preferring the x64 Rterm on a 64-bit OS
    ''' and falling back to i386. Any miss or error reaches the handler label, which returns the
    ''' bare name Rterm.exe and leaves process start to locate it.
    ''' </summary>
    Private Function getRPath() As String
        On Error GoTo ErrorHandler
        Dim hKey As Integer = 0
        Dim resultBuff As New System.Text.StringBuilder(1024, Integer.MaxValue)
        Dim retValue As Integer = 0

        retValue = RegOpenKeyEx(HKEY_LOCAL_MACHINE, "SOFTWARE\R-core\R", 0, KEY_QUERY_VALUE Or KEY_WOW64_64KEY, hKey)
        If retValue = 0 Then
            retValue = RegQueryValueEx(hKey, "InstallPath", 0, 0, resultBuff, 1024)
        End If
        RegCloseKey(hKey)
        If retValue <> 0 Then
            retValue = RegOpenKeyEx(HKEY_LOCAL_MACHINE, "SOFTWARE\R-core\R", 0, KEY_QUERY_VALUE Or KEY_WOW64_32KEY, hKey)
            If retValue = 0 Then
                retValue = RegQueryValueEx(hKey, "InstallPath", 0, 0, resultBuff, 1024)
            End If
            RegCloseKey(hKey)
        End If
        ' Reached with zero only when one of the two views returned the value, so the builder then
        ' holds the install folder.
        If retValue = 0 Then
            Dim installPath As String = resultBuff.ToString
            If VAPCommon.Is64BitOS() Then
                If File.Exists(Path.Combine(installPath, "bin\x64\Rterm.exe")) Then
                    Return Path.Combine(installPath, "bin\x64\Rterm.exe")
                ElseIf File.Exists(Path.Combine(installPath, "bin\i386\Rterm.exe")) Then
                    Return Path.Combine(installPath, "bin\i386\Rterm.exe")
                End If
            Else
                If File.Exists(Path.Combine(installPath, "bin\i386\Rterm.exe")) Then
                    Return Path.Combine(installPath, "bin\i386\Rterm.exe")
                End If
            End If
        End If

ErrorHandler:
        Return "Rterm.exe"
    End Function
	''' <summary>
	''' Starts Rterm with all three streams redirected and no window. --no-save --no-restore keeps R
	''' from restoring or saving a workspace image. The working directory is the host's user root.
	''' </summary>
	Public Overridable Function startRProcessCore(ByVal RtermPath As String) As Boolean
		Dim ret As Boolean = True

		' A new Process is created on each start, so a restart never reuses the old streams.
		RProcess = New Process
        RProcess.StartInfo.FileName = RtermPath
		RProcess.StartInfo.Arguments = "--no-save --no-restore"
		RProcess.StartInfo.CreateNoWindow = True
		RProcess.StartInfo.UseShellExecute = False
		RProcess.StartInfo.RedirectStandardInput = True
		RProcess.StartInfo.RedirectStandardOutput = True
		RProcess.StartInfo.RedirectStandardError = True
        RProcess.StartInfo.WorkingDirectory = m_vmsObj.systemUserRoot().ToString

		Try
			ret = RProcess.Start()
		Catch ex As Exception
			Return False
		End Try

		If ret = False Then
			Return False
		End If

        If m_isInteractive Then
            ' Interactive sessions get HTML help and a larger print limit, and load RVAP from the
            ' host's command folder, using forward slashes for R. They also redefine help and ? so
            ' the help page is printed and given two seconds before returning.
            Dim commands() As String = {"options(help_type=""html"",max.print=500)", _
                                        "library(RVAP,lib.loc=""" & m_vmsObj.systemCmd.ToString.Replace("\", "/") & """)", _
                                        vbLf & "help = function(...){" & vbLf & _
                                            "    x = utils::help(...,help_type=""html"")" & vbLf & _
                                            "    print(x)" & vbLf & _
                                            "    Sys.sleep(2)" & vbLf & _
                                            "    invisible(x)" & vbLf & _
                                        "}" & vbLf & _
                                        """?"" = help" & vbLf}
            For Each command As String In commands
                ret = execRCommand(command, True)
                If ret = False Then
                    Return False
                End If
            Next
        Else
            ' Batch runs cap printed output, suppress warnings with warn=-1 and shorten deparsed
            ' calls, then load the same package.
            Dim commands() As String = {"options(max.print=100,warn=-1,deparse.max.lines=5)", _
                                        "library(RVAP,lib.loc=""" & m_vmsObj.systemCmd.ToString.Replace("\", "/") & """)"}
            For Each command As String In commands
                ret = execRCommand(command, True)
                If ret = False Then
                    Return False
                End If
            Next
        End If
        Return True
    End Function
    ''' <summary>
    ''' Kills the process outright, so nothing is saved and R gets no chance to clean up.
    ''' </summary>
    Public Overrides Function stopRProcess() As Boolean
        ' R may have ended already (q() or a crash), or never started.
        Try
            RProcess.Kill()
        Catch ex As InvalidOperationException
        End Try
        Return True
    End Function
	''' <summary>
	''' Runs a command in two stages: the text is written to a temp file in code page 932 and parsed
	''' whole in R, and only then evaluated. A syntax error anywhere therefore stops the script
	''' before any line runs. Returns False at once if R has already exited.
	''' </summary>
	Protected Overrides Function execOneRCommand(ByVal cmd As String, Optional ByVal silent As Boolean = False, Optional ByVal local As Boolean = False) As Boolean
        If RProcess.HasExited Then
            Return False
        End If
        ' Backslashes become forward slashes because the path is embedded in an R string literal,
        ' where a backslash starts an escape.
        Dim path As String = m_vmsObj.getOneTempFile.replace("\", "/")
        Using stw As New StreamWriter(path, False, System.Text.Encoding.GetEncoding(932))
            Try
                stw.Write(cmd)
            Catch ex As Exception
            Finally
                stw.Close()
            End Try
        End Using

        Dim realcmd As String = _
        <RScript>
vap.fp = file("<%= path %>","r")
vap.expr = parse(file=vap.fp)
close(vap.fp)
</RScript>.Value.Replace(vbCr, vbCrLf)

        If putRCommand(realcmd, silent) = False Then
            m_msgPrinter.printMsg("スクリプトのパースに失敗しました。")
            m_msgPrinter.printMsg("文法に誤りがないか確認してください。")
            ' A failed parse can leave the file connection open, so it is closed here inside try,
            ' which also covers the case where it is already closed.
            realcmd = _
<RScript>
try(close(vap.fp))
</RScript>.Value.Replace(vbCr, vbCrLf)

            putRCommand(realcmd, silent)
            Return False
        End If

        realcmd = _
<RScript>
eval(vap.expr)
</RScript>.Value.Replace(vbCr, vbCrLf)

        If putRCommand(realcmd, silent) = False Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Sends the command followed by the two sentinels, then reads stdout up to its marker while
    ''' stderr is gathered up to its marker, and prints stdout's lines first. Empty lines and prompt
    ''' echoes starting with "&gt; " are dropped. The result is False if stdout ends before its
    ''' marker or stderr shows the error marker, and in that case a traceback is requested.
    ''' </summary>
    Private Function putRCommand(ByVal cmd As String, ByVal silent As Boolean) As Boolean
        Dim ret As Boolean = True
        Dim str As String

        RProcess.StandardInput.WriteLine(cmd)
        RProcess.StandardInput.WriteLine(commandStdout)
        RProcess.StandardInput.WriteLine(commandStderr)

        RProcess.StandardInput.Flush()

        ' stderr is gathered up to its marker while stdout is read, so R never waits on a full pipe.
        Dim stderr As Task(Of StringReader) = Task.Run(Function()
                Dim lines As New System.Text.StringBuilder
                Dim line As String = RProcess.StandardError.ReadLine()
                Do Until line Is Nothing
                    lines.AppendLine(line)
                    If line = commandEndMessage Then Exit Do
                    line = RProcess.StandardError.ReadLine()
                Loop
                Return New StringReader(lines.ToString)
            End Function)

        str = RProcess.StandardOutput.ReadLine()
        Do Until str Is Nothing Or str = commandEndMessage
            If str <> "" AndAlso Not str.StartsWith("> ", StringComparison.Ordinal) Then
                If silent = False Then
                    m_msgPrinter.printMsg(str)
                End If
            End If
            str = RProcess.StandardOutput.ReadLine()
        Loop
        ' End of stream without the marker means the R process stopped producing output.
        If str Is Nothing Then
            ret = False
        End If

        str = stderr.Result.ReadLine()
        Do Until str Is Nothing Or str = commandEndMessage
            ' This line comes from the error handler installed by startRProcess and is never
            ' printed.
            If str = commandErrorMessage Then
                ret = False
            Else
                If silent = False Then
                    m_msgPrinter.printMsg(str)
                End If
            End If
            str = stderr.Result.ReadLine()
        Loop


        If ret = False Then
            doTraceBack()
        End If
        Return ret
    End Function

    '独自の命令をRサーバ側に送ってトレースバックを出す
    Public Overridable Sub doTraceBack()
        If m_isInteractive = False Then
            m_msgPrinter.printMsg("--- traceback ---")
            execOneRCommand("traceback()", False)
        End If
    End Sub

    Public Overrides Function forgetResult(ByVal vmsObj As Object) As Boolean
        Return True
        'ウィンドウが閉じられるときに何もする必要は無い。
    End Function

    ''' <summary>
    ''' All tables are written by one silent command with one line per table. For example, result
    ''' and C:\w\out.vdt give write.vdt(result,"C:/w/out.vdt"). One failing write fails the whole
    ''' save. No tables and no paths counts as success without contacting R, and any other count
    ''' mismatch fails.
    ''' </summary>
    Public Overrides Function saveData(ByVal RObjects() As String, ByVal outputPath() As String, ByVal type As String, Optional ByVal local As Boolean = False) As Boolean
        Dim str As String = ""
        Dim ret As Boolean

        '中身のない結果は保存対象外

        If RObjects.Length = 0 And outputPath.Length = 0 Then
            Return True
        Else
            If RObjects.Length < 1 Or (RObjects.Length <> outputPath.Length) Then
                Return False
            End If
            For i As Integer = 0 To RObjects.Length - 1
                str = str & _
<RScripts>write.vdt(<%= RObjects(i) %>,"<%= outputPath(i).Replace("\", "/") %>")</RScripts>.Value & vbCrLf
            Next

        End If
        m_msgPrinter.printMsg("VAPデータの書き込み開始 …")
        ret = execRCommand(str, True)
        If ret Then
            m_msgPrinter.printMsg("VAPデータの書き込み完了")
        Else
            m_msgPrinter.printMsg("VAPデータの書き込みに失敗しました")
            m_msgPrinter.printMsg("出力結果名で指定した変数が存在しないか、出力可能な型ではない可能性があります。")
            m_msgPrinter.printMsg("出力可能な型は、data.frame, matrix, numeric, integer, character, factor です。")
        End If
        Return ret
    End Function


    ''' <summary>
    ''' Builds an assignment such as input = read.vdt("C:/w/in.vdt") and runs it silently. The
    ''' object name is inserted exactly as given, so it must be a valid R name.
    ''' </summary>
    Protected Overrides Function loadOneData(ByVal RObject As String, ByVal inputPath As String, Optional ByVal local As Boolean = False) As Boolean
        Dim str As String
        str = _
<RScript><%= RObject %> = read.vdt("<%= inputPath.Replace("\", "/") %>")</RScript>.Value & vbCrLf
        If execRCommand(str, True, local) = False Then
            m_msgPrinter.printMsg("VAPデータの読み込みに失敗しました")
            Return False
        End If
        Return True
    End Function

End Class
