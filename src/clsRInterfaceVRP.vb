Imports System.IO
Imports System.IO.Path

''' <summary>
''' Runs R work through VRPCore.RUtils. It starts or attaches to the R server and runs each command
''' by writing it to a temp file, then parsing and evaluating it. Data moves in and out either as
''' vdt tables or as R objects kept in per-node result lists named vrp&lt;RID&gt;.
''' </summary>
Public Class clsRInterfaceVRP
    Inherits clsRInterfaceBase

    ''' <summary>
    ''' When False, saveData refuses the "R" output type and loadOneData refuses any input that
    ''' resolves to R data.
    ''' </summary>
    Private isVRPSelected As Boolean
    ''' <summary>
    ''' All traffic to the R server goes through this helper, built from the same vmsObj that is
    ''' passed to the base class.
    ''' </summary>
    Private m_ru As VRPCore.RUtils
    Private Const maxprint As Integer = 200
    ''' <summary>
    ''' Name of the R environment that setLocalEnvironment creates; commands run with local=True are
    ''' evaluated inside it, so their objects stay out of .GlobalEnv.
    ''' </summary>
    Private Const vrpEnvObject As String = "vrpEnv"

    Public Sub New(ByRef vmsObj As Object, ByVal _isVRPSelected As Boolean, _
                   ByVal _isInteractive As Boolean)
        MyBase.New(vmsObj, _isInteractive)
        m_ru = New VRPCore.RUtils(vmsObj)
        isVRPSelected = _isVRPSelected
        VRPCore.VRPLog.file.init()
    End Sub

    ''' <summary>
    ''' In interactive mode it uses connectRServerSpecial and then limits max.print. Otherwise it
    ''' calls setupRSrvCh, then connectRServerAlways, and then creates vrpEnv, which local commands
    ''' need. Each failing step is logged and returns False at once.
    ''' </summary>
    Public Overrides Function startRProcess() As Boolean
        Dim serverCmd As String
        Dim root As String
        Try
            ' Both values are read late-bound from the host object; any failure is logged with the
            ' current source file and line, and startup stops.
            serverCmd = m_vmsObj.systemCmd.ToString
            root = m_vmsObj.systemUserRoot.ToString
        Catch ex As Exception
            Dim st As New StackFrame(True)
            VRPCore.VRPLog.file.errLn(String.Format("vmsObj error [{0}:{1}]", st.GetFileName, st.GetFileLineNumber))
            Return False
        End Try

        If m_isInteractive Then
            If Not m_ru.connectRServerSpecial(serverCmd, root) Then
                VRPCore.VRPLog.file.errLn(String.Format("Failed to connect to RServer (RSrvCh={0})", m_ru.RSrvCh))
                Return False
            End If
            execRCommand("options(max.print=" & maxprint.ToString & ")", True, False, True)
        Else
            If Not m_ru.setupRSrvCh() Then
                VRPCore.VRPLog.file.errLn("setupRSrvCh failed")
                Return False
            End If
            If Not m_ru.connectRServerAlways(serverCmd, root) Then
                VRPCore.VRPLog.file.errLn(String.Format("Failed to connect to RServer (RSrvCh={0})", m_ru.RSrvCh))
                Return False
            End If
            setLocalEnvironment() 'vrpEnvを作成
        End If
        Return True

    End Function
    Public Overrides Function stopRProcess() As Boolean
        Return m_ru.closeRServer(True)
    End Function

    ''' <summary>
    ''' Every R command passes through here. It is trimmed, wrapped if local, written to a temp
    ''' file, parsed and then evaluated. The result is False if either the parse or the evaluation
    ''' fails.
    ''' </summary>
    Protected Overrides Function execOneRCommand(ByVal cmd As String, _
                                 Optional ByVal silent As Boolean = False, _
                                 Optional ByVal local As Boolean = False) As Boolean

        ' Trims only CR and LF characters at both ends; leading and trailing spaces stay.
        cmd = cmd.Trim(vbCr, vbLf)

        If local Then
            cmd = wrapRScriptForLocal(cmd)
        End If

        ' Backslashes become forward slashes so the path can sit inside an R string literal; for
        ' example C:\tmp\a.r becomes C:/tmp/a.r.
        Dim vapFp As String = m_vmsObj.getOneTempFile().replace("\", "/")

        ' The file is overwritten (append is False) and written in code page 932.
        Using sw As New System.IO.StreamWriter(vapFp, False, System.Text.Encoding.GetEncoding(932))
            Try
                sw.Write(cmd)

            Catch ex As Exception
            Finally
                '閉じる
                If Not sw Is Nothing Then
                    sw.Close()
                End If
            End Try
        End Using

        '一回 parse してからでないと、スクリプト中の関数定義などが
        '.GlobalEnv 以外にはなされない。
        Dim script As String
        ' Parsing into vap.expr as a separate step means a script with a syntax error is reported
        ' and never evaluated.
        script = _
<RScript>
vap.fp = file("<%= vapFp %>","r")
vap.expr = parse(file=vap.fp)
close(vap.fp)
</RScript>.Value
        script = script.Replace(vbCr, vbCr & vbLf)
        Dim parseResult As RServCommon.RCallResult = m_ru.execRCommand(script)
        ' A parse failure prints the R error lines between a header and a footer, then closes the
        ' connection.
        If Not parseResult.Succeeded Then
            m_msgPrinter.printMsg("スクリプトが正しくありません。実行に失敗しました。")
            m_msgPrinter.printMsg("=================エラーメッセージ=================")
            For Each s As String In parseResult.Err
                m_msgPrinter.printMsg(s)
            Next
            m_msgPrinter.printMsg("==================================================")
            ' The call is wrapped in try() so that a failure of this cleanup close is ignored.
            script = _
<RScript>
try(close(vap.fp))
</RScript>.Value
            script = script.Replace(vbCr, vbCr & vbLf)
            m_ru.execRCommand(script)
            Return False
        End If

        script = _
<RScript>
eval(vap.expr)
</RScript>.Value
        script = script.Replace(vbCr, vbCr & vbLf)
        ' For a local command, vap.expr holds the local({...},vrpEnv) wrapper, so evaluation
        ' happens inside vrpEnv.
        Dim evalResult As RServCommon.RCallResult = m_ru.execRCommand(script)
        ' silent only suppresses the echo; the success flag is returned either way.
        If Not silent Then printCmdMessageToVAP(evalResult, cmd)
        Return evalResult.Succeeded

    End Function

    ''' <summary>
    ''' Reconnects the same way as non-interactive startup. It then removes the node's stored R data
    ''' only when the ifo file exists, at least one vdmNode&lt;iconkey&gt;.*.vdt sits in its
    ''' directory, and the first of them has its .rdata beside it. It returns False only when setup,
    ''' connection or reading vmsObj fails.
    ''' </summary>
    Public Overrides Function forgetResult(ByVal vmsObj As Object) As Boolean
        If Not m_ru.setupRSrvCh() Then
            VRPCore.VRPLog.file.errLn("setupRSrvCh failed")
            Return False
        End If
        Dim serverCmd As String
        Dim root As String
        Try
            serverCmd = m_vmsObj.systemCmd.ToString
            root = m_vmsObj.systemUserRoot.ToString
        Catch ex As Exception
            Dim st As New StackFrame(True)
            VRPCore.VRPLog.file.errLn(String.Format("vmsObj error [{0}:{1}]", st.GetFileName, st.GetFileLineNumber))
            Return False
        End Try
        If Not m_ru.connectRServerAlways(serverCmd, root) Then
            VRPCore.VRPLog.file.errLn(String.Format("Failed to connect to RServer (RSrvCh={0})", m_ru.RSrvCh))
            Return False
        End If

        Dim ifoInfo As New FileInfo(m_ru.getIfoPath)
        If Not ifoInfo.Exists Then
            Return True
        End If
        Dim ifoKey As Short = m_vmsObj.getMyIconKey()
        ' With icon key 12, for example, the pattern is "vdmNode12.*.vdt".
        Dim exp As String = "vdmNode" & ifoKey.ToString & ".*.vdt"
        Dim vdts() As String = System.IO.Directory.GetFiles(ifoInfo.DirectoryName, exp)
        If vdts.Length < 1 Then
            Return True
        End If
        Dim rdata As String = ChangeExtension(vdts(0), ".rdata")
        ' ChangeExtension swaps the extension back, so vdmNode12.result.rdata becomes vdmNode12.result.vdt.
        Dim vdt As String = ChangeExtension(rdata, ".vdt")
        If File.Exists(rdata) AndAlso File.Exists(vdt) Then
            m_ru.removeRDataByVdt2(vdt)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Must run before any command with local=True, because wrapRScriptForLocal names this
    ''' environment.
    ''' </summary>
    Private Function setLocalEnvironment() As Boolean
        Dim cmd As String
        cmd = vrpEnvObject & " <- new.env()"
        Return execOneRCommand(cmd)
    End Function
    Private Function removeLocalEnvironment() As Boolean
        Dim cmd As String = "rm(" & vrpEnvObject & ")"
        Return execOneRCommand(cmd)
    End Function
    ''' <summary>
    ''' Builds vrp&lt;RID&gt; inside vrpEnv and then copies it into .GlobalEnv under the same name.
    ''' Because the assign itself runs locally, vrp&lt;RID&gt; is found in vrpEnv; with RID 3 it
    ''' runs assign("vrp3",vrp3,envir=.GlobalEnv).
    ''' </summary>
    Private Function assignGlobalEnvironment(ByVal RID As Integer, ByVal RObjects() As String) As Boolean
        If Not makeResultList(RID, RObjects, True, True) Then
            Return False
        End If
        Dim cmd As String
        cmd = _
<RScript>assign("vrp<%= RID %>",vrp<%= RID %>,envir=.GlobalEnv)</RScript>.Value
        If Not execRCommand(cmd, True, True, True) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds R text such as "vrp3 = list(" followed by "a = a," and "b = b" on separate lines and
    ''' then ")". Each object is stored under its own name, and no comma follows the last one. An
    ''' empty RObjects gives an empty list.
    ''' </summary>
    Private Function makeResultList(ByVal RID As Integer, ByVal RObjects As String(), _
                                    Optional ByVal silent As Boolean = False, _
                                    Optional ByVal local As Boolean = False) As Boolean
        ' 作成中の結果リストvrpに決まった連番IDを代入して保存する。
        ' そのvrp保存用連番がランダムでなく任意、決定的である（どのアイコンでも
        ' nodeごとにシークエンシャルに一意）であることが肝要。
        Dim str As String = ""

        str &= _
<RScript>vrp<%= RID %> = list(</RScript>.Value & vbCrLf


        For i As Integer = 0 To RObjects.Length - 1
            str &= _
<RScript><%= RObjects(i) %> = <%= RObjects(i) %></RScript>.Value
            If i < RObjects.Length - 1 Then
                str &= ","
            End If
            str &= vbCrLf
        Next
        str &= ")"

        If Not execRCommand(str, silent, local, True) Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' In interactive mode it echoes each command line with a "&gt; " prefix, like the R console,
    ''' before the output lines and then the error lines.
    ''' </summary>
    Private Sub printCmdMessageToVAP(ByVal ret As RServCommon.RCallResult, ByVal cmd As String)
        If m_isInteractive Then
            Dim cmds() As String = Split(cmd, vbCrLf)
            For Each s As String In cmds
                m_msgPrinter.printMsg("> " & s)
            Next
        End If
        For Each s As String In ret.Result
            m_msgPrinter.printMsg(s)
        Next
        For Each s As String In ret.Err
            m_msgPrinter.printMsg(s)
        Next
    End Sub

    ''' <summary>
    ''' The checks run in this order: the license gate for "R", then both arrays empty returns True,
    ''' then a count mismatch returns False. For example, RObjects {"a","b"} with one path fails.
    ''' Any type other than "VAP" or "R" also returns False.
    ''' </summary>
    Public Overrides Function saveData(ByVal RObjects() As String, _
                            ByVal outputPath() As String, _
                            ByVal type As String, _
                            Optional ByVal local As Boolean = False _
                            ) As Boolean
        If Not isVRPSelected And type = "R" Then
            'VRP ライセンスが有効でないとき、R形式での出力はできない。
            m_msgPrinter.printMsg("VRPのライセンスが有効になっていないため、R形式出力でのスクリプト実行はできません。")
            m_msgPrinter.printMsg("VRPのライセンスを有効にするか、VAP形式出力で実行してください。")
            Return False
        End If

        If RObjects.Length = 0 And outputPath.Length = 0 Then
            Return True
        ElseIf RObjects.Length < 1 Or RObjects.Length <> outputPath.Length Then
            Return False
        End If
        If type = "VAP" Then
            Return saveVAPData(RObjects, outputPath, local)
        ElseIf type = "R" Then
            Return saveRData(RObjects, outputPath, local)
        End If
        Return False
    End Function


    ''' <summary>
    ''' Resolves inputPath to a real vdt first. realizeRObjByVdt reports whether that vdt describes
    ''' R data; if so, the object is taken by name from its vrp&lt;RID&gt; list, and otherwise
    ''' read.vdt loads the table.
    ''' </summary>
    Protected Overrides Function loadOneData _
                                (ByVal RObject As String, _
                                 ByVal inputPath As String, _
                                 Optional ByVal local As Boolean = False) As Boolean

        Dim isVdt(0) As Boolean
        Dim REnvID As Long
        Dim RIDs(0) As Integer
        Dim RObjectNames(0) As String
        Dim vdts(0) As String
        Dim vdtPath As String = ""
        If Not m_ru.safeGetRealVdtPath(inputPath, vdtPath) Then
            m_msgPrinter.printMsg("入力データが存在しません。")
            Return False
        End If
        vdts(0) = vdtPath
        Dim bRData As Boolean = m_ru.realizeRObjByVdt(vdts, REnvID, _
                                                 RIDs, RObjectNames, isVdt)

        If bRData And Not isVRPSelected Then
            m_msgPrinter.printMsg("VRPのライセンスが有効になっていないため、R形式のデータの入力はできません。")
            m_msgPrinter.printMsg("VRPのライセンスを有効にするか、VAP形式データだけを入力してください。")
            Return False
        End If


        If bRData Then
            Dim cmd As String
            ' With RObject "input", RIDs(0)=3 and name "result", this produces input =
            ' vrp3[["result"]].
            cmd = _
<RScript>
<%= RObject %> = vrp<%= RIDs(0) %>[["<%= RObjectNames(0) %>"]]
</RScript>.Value

            If Not execRCommand(cmd, True, local, True) Then

                m_msgPrinter.printMsg("Rデータの読み込みに失敗しました")

                Return False
            End If


            Return True
        Else
            'VDTを読み込む場合
            Dim cmd As String = _
<RScript>
<%= RObject %> = read.vdt("<%= inputPath.Replace("\"c, "/"c) %>")
</RScript>.Value

            If Not execRCommand(cmd, True, local, True) Then
                m_msgPrinter.printMsg("VAPデータの読み込みに失敗しました")
                Return False
            End If

            Return True
        End If

    End Function

    ''' <summary>
    ''' All write.vdt calls are joined, one per line, into a single command. One failure makes the
    ''' whole result False, although writes evaluated before it have already run.
    ''' </summary>
    Private Function saveVAPData(ByVal RObjects() As String, _
                            ByVal outputPath() As String, _
                            Optional ByVal local As Boolean = False) As Boolean
        Dim ret As Boolean
        Dim cmd As String = ""
        For i As Integer = 0 To RObjects.Length - 1
            cmd &= _
<RScripts>write.vdt(<%= RObjects(i) %>,"<%= outputPath(i).Replace("\"c, "/"c) %>")</RScripts>.Value & vbCrLf
        Next
        m_msgPrinter.printMsg("VAPデータの書き込み開始 …")
        ret = execRCommand(cmd, True, local, True)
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
    ''' Gets this node's REnvID and RID, validates them and builds the vrp&lt;RID&gt; list. For each
    ''' output it then saves the object to an .rdata file beside the .vdt path and has makeVdtForR
    ''' write the descriptor.
    ''' </summary>
    Private Function saveRData(ByVal RObjects() As String, _
                            ByVal outputPath() As String, _
                            Optional ByVal local As Boolean = False) As Boolean
        'まず、Rオブジェクトの代入をやる。
        m_msgPrinter.printMsg("RデータのVRP出力開始 …")

        Dim REnvID As Long
        Dim RID As Integer
        Dim bNewIDGenerated As Boolean
        Dim str As String
        getROutputInfo(REnvID, RID, bNewIDGenerated)

        Dim toAssignList As Boolean = False
        m_ru.validateRObjInfo(REnvID, RID, toAssignList)

        If local Then
            ' With local set, the objects live in vrpEnv, so the list is built there and copied to
            ' .GlobalEnv.
            assignGlobalEnvironment(RID, RObjects)
        Else
            makeResultList(RID, RObjects, True)
        End If

        'ここから先は local objectsはすでにグローバルに代入されていること。
        For i As Integer = 0 To outputPath.Length - 1
            ' Each output path must end in ".vdt"; a path shorter than four characters makes
            ' Substring throw.
            If outputPath(i).Substring(outputPath(i).Length - 4) <> ".vdt" Then
                m_msgPrinter.printMsg("出力先が正しくありません。VRP出力に失敗しました。")
                Return False
            End If
            ' For example, C:\w\out.vdt gives C:/w/out.rdata.
            Dim rdata As String = outputPath(i).Substring(0, outputPath(i).Length - 4).Replace("\"c, "/"c) & ".rdata"
            str = _
<RScript>save(<%= RObjects(i) %>,file="<%= rdata %>")</RScript>.Value

            ' Passing local lets save() find the object inside vrpEnv.
            If Not execOneRCommand(str, True, local) Then
                m_msgPrinter.printMsg("Rデータの保存に失敗しました。VRP出力に失敗しました。")
                Return False
            End If

            If Not m_ru.makeVdtForR(REnvID, RID, RObjects(i), outputPath(i).Replace("\"c, "/"c)) Then
                m_msgPrinter.printMsg("VRP出力に失敗しました。")
                Return False
            End If

        Next

        m_msgPrinter.printMsg("RデータのVRP出力完了")

        Return True
    End Function

    ''' <summary>
    ''' For example, "x &lt;- 1" becomes local({, x &lt;- 1, },vrpEnv) on three lines, so
    ''' assignments land in vrpEnv.
    ''' </summary>
    Private Function wrapRScriptForLocal(ByVal cmd As String) As String
        cmd = "local({" & vbCrLf & cmd & vbCrLf & "}," & vrpEnvObject & ")"
        Return cmd
    End Function


    ''' <summary>
    ''' Scans the work directory for this node's vdmNode&lt;iconkey&gt;.*.vdt files and takes the
    ''' first one that resolves to a real vdt. If that vdt yields R objects, its REnvID and RID are
    ''' reused and bNewIDGenerated is set to False. Otherwise both IDs are set to 0 and
    ''' validateRObjInfo assigns them, and bNewIDGenerated is left untouched.
    ''' </summary>
    Private Sub getROutputInfo(ByRef REnvID As Long, ByRef RID As Integer, _
                               ByRef bNewIDGenerated As Boolean)
        Dim iconkey As Short
        iconkey = m_vmsObj.getMyIconKey()
        Dim exp As String = "vdmNode" & iconkey.ToString & ".*.vdt"
        Dim wkdir As String = m_ru.getWorkDir()
        Dim files() As String = System.IO.Directory.GetFiles(wkdir, exp)
        Dim realVdtPath As String = ""
        Dim success As Boolean
        For Each s As String In files
            success = m_ru.safeGetRealVdtPath(s, realVdtPath)
            If success Then
                Exit For
            End If
        Next

        Dim vdts(0) As String : vdts(0) = realVdtPath
        Dim RIDs(-1) As Integer
        Dim RObjects(-1) As String
        Dim isVdt(-1) As Boolean

        ' success starts as False, so when no files match, control goes straight to the fallback.
        If success AndAlso m_ru.realizeRObjByVdt(vdts, REnvID, _
                                                 RIDs, RObjects, isVdt) Then

            '以下realizeRObj,validateRObjを経ることで、レコードをアップデートし、
            RID = RIDs(0) : bNewIDGenerated = False
            Return

        End If
        RID = 0 : REnvID = 0L
        Dim tmp As Boolean = False 'ダミーの変数
        m_ru.validateRObjInfo(REnvID, RID, tmp)

    End Sub

End Class
