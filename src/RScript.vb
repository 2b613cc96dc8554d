' A plug-in object driven by a late-bound host object (vmsObj). initSet stores the host and
' registers the input and output tables, icon, help context and manual path. mnuEdit opens the
' editing form while a ".editing" lock file exists beside the host's info file. loadObject chooses
' the R interface and routes its messages to the host. run executes the script unless that lock is
' present. Each entry point first moves an .ifo file found by getPreIfoPath onto the host's
' info-file path and reads parameters through clsRScriptParameter. run and forgetResult use
' m_rInterface, which is assigned only by mnuEdit and loadObject through initRInterface.
Imports System.IO
Imports Microsoft.VisualBasic

Public Class RScript

    'vmsObj: VMS object
    Private m_vmsObj As Object
    ''' <summary>
    ''' Holds either the VRP or the VAP interface variant, chosen from the license check in
    ''' initRInterface.
    ''' </summary>
    Private m_rInterface As clsRInterfaceBase

    'VMSObject が読み込む．
    Public Sub initSet(ByVal vmsObj As Object)
        '本スクリプトのiconimageバインディング
        Dim iconImageName As String = geticonimagename()
        Dim helpContext As String = getHelpContext()

        Dim manualFilePath As String = IO.Path.Combine(vmsObj.systemRoot(), "help\Visual R Platform\VRPHELP.chm")

        '内部データの保存（vmsObjの保存)
        m_vmsObj = vmsObj

        '1. ifoのアップデート
        '   入力用...
        '   出力用...
        Dim InputTable As String() = {}    'インプットオブジェクトテーブル
        Dim OutputTable As String() = {}   '出力オブジェクトテーブル

        'set param
        Dim myinfoFullPath As String = getPreIfoPath(vmsObj)
        ' getPreIfoPath returns "" when it finds nothing, so File.Exists is false and no file is
        ' moved.
        If File.Exists(myinfoFullPath) Then
            File.Move(myinfoFullPath, m_vmsObj.getMyInfoFile)
        End If

        ' This is also True when the license file cannot be read, because checkVRPLisense returns
        ' True on any exception.
        Dim isVRP As Boolean = checkVRPLisense()
        Dim rParams As New clsRScriptParameter(m_vmsObj.getMyInfoFile, isVRP)

        InputTable = rParams.m_inputTable
        OutputTable = rParams.m_outputTable

        ' Input and output counts are taken from the table lengths, so the counts always match the
        ' arrays.
        m_vmsObj.setIOInfo_v2(InputTable.Length(), InputTable, False, OutputTable.Length(), OutputTable, True, iconImageName, helpContext, manualFilePath)

    End Sub

    'インターフェース関連
    Public Function mnuEdit(ByVal systemInfoForActiveXFile As String, ByVal getMyInfoFullPath As String) As Boolean
        'Create editing lock file
        Dim myinfoFullPath As String = getPreIfoPath(m_vmsObj)
        If File.Exists(myinfoFullPath) Then
            File.Move(myinfoFullPath, m_vmsObj.getMyInfoFile)
        End If

        ' While this lock file exists, run returns at once without executing, so the object is not
        ' run during editing.
        Dim editLock As String = m_vmsObj.getMyInfofile.ToString + ".editing"
        Dim writer As New StreamWriter(editLock)
        writer.Write("now editing")
        writer.Close()

        Dim isVRP As Boolean = checkVRPLisense()

        Dim rParams As New clsRScriptParameter(m_vmsObj.getMyInfoFile, isVRP)
        initRInterface(isVRP, True)

        ' RunMenu acts only when m_outputType is "R", so a new, empty script under VRP starts in
        ' that mode.
        If isVRP AndAlso rParams.m_script = "" Then
            rParams.m_outputType = "R"
        End If

        Dim frm As New frmRScript
        Dim msgPrinter As New clsPrintMsgRScriptForm(frm.RichTextBoxMessage, 200)
        m_rInterface.setMsgPrinter(msgPrinter)
        ' On a failed load the lock is removed before returning; otherwise run would keep skipping
        ' this object.
        If Not frm.loadObject(m_vmsObj, m_rInterface, rParams, isVRP) Then
            System.IO.File.Delete(editLock)
            Return False
        End If
        frm.TopMost = True
        ' ShowDialog blocks until the form closes, and the lock is deleted only after that.
        frm.ShowDialog()

        System.IO.File.Delete(editLock)

        Return True
    End Function

    ''' <summary>
    ''' Reads m_vmsObj, which initSet stored, rather than the argument, so initSet has to run first.
    ''' </summary>
    Public Function loadObject(ByRef vmsObj As Object) As Boolean
        Dim myinfoFullPath As String = getPreIfoPath(m_vmsObj)
        If File.Exists(myinfoFullPath) Then
            File.Move(myinfoFullPath, m_vmsObj.getMyInfoFile)
        End If

        Dim isVRP As Boolean = checkVRPLisense()
        initRInterface(isVRP, False)

        ' Messages go to the host here, whereas mnuEdit sends them to the form's rich text box.
        Dim msgPrinter As New clsPrintMsgVAP(m_vmsObj)
        m_rInterface.setMsgPrinter(msgPrinter)

        Return True
    End Function

    Public Function show() As Boolean
        Return run()
    End Function
    'シナリオの逐次実行関数
    Public Function run() As Boolean

        Dim editLock As String = m_vmsObj.getMyInfofile.ToString + ".editing"
        ' A run during editing reports success without executing anything.
        If File.Exists(editLock) Then
            Return True
        End If

        'if called from syschain-procedure, use default myinfo-file instead of /tmp one.
        Dim myInfofile As String = m_vmsObj.getMyInfoFile
        ' From a system procedure, the path comes from getPreIfoPath, which then searches for any
        ' "*.ifo" in the directory.
        If m_vmsObj.calledFromSysProc Then
            myInfofile = getPreIfoPath(m_vmsObj)
        End If

        Dim isVRP As Boolean = checkVRPLisense()

        Dim rParams As New clsRScriptParameter(myInfofile, isVRP)

        Dim inputTable As String() = rParams.m_inputTable
        Dim outputTable As String() = rParams.m_outputTable

        m_vmsObj.setIOInfoS(inputTable.Length, inputTable, False, outputTable.Length, outputTable, False)

        Dim runIsOK As Boolean = m_rInterface.execRScript(m_vmsObj, rParams)

        ' The result is stored on the host as well as returned.
        m_vmsObj.runisOK = runIsOK

        Return runIsOK

    End Function

    Public Function RunMenu(ByVal Caption As String) As Boolean
        ' Parameters are read with the VRP flag False, whatever the license says.
        Dim rParams As New clsRScriptParameter(m_vmsObj.getMyInfoFile, False)

        ' Returns False for non-R output types; otherwise True, even when the caption matches no
        ' action.
        If rParams.m_outputType <> "R" Then
            Return False
        End If

        ' Matches the caption given to menu entry 3 in getNewPopupMenu exactly.
        If Caption = "Rソースエクスポート" Then
            Dim net As New VRPCore.VRPNetwork()
            Dim filePath As String = ""
            If net.ExportPrjFlowToRScript(m_vmsObj, filePath) Then
                m_vmsObj.printMsgToVMS(String.Format("Rスクリプトが({0})にエクスポートされました", filePath))
            End If
        End If

        Return True
    End Function

    'メニュー関連
    Public Sub getNewPopupMenu(ByRef nMenuList As Integer, ByRef menuList As Short(), ByRef menuCaptionList As String(), ByRef menuVisibleFG() As Boolean)
        ' The arrays are used from index 1: ReDim (4) makes indices 0 to 4, and index 0 is left
        ' unset. Only the edit and export entries are visible.
        nMenuList = 4

        ReDim menuList(nMenuList)
        menuList(1) = 11
        menuList(2) = 13
        menuList(3) = 17
        menuList(4) = 12

        ReDim menuCaptionList(nMenuList)
        menuCaptionList(1) = "編集"
        menuCaptionList(2) = "パラメータの消去"
        menuCaptionList(3) = "Rソースエクスポート"
        menuCaptionList(4) = ""

        ReDim menuVisibleFG(nMenuList)
        menuVisibleFG(1) = True
        menuVisibleFG(2) = False
        menuVisibleFG(3) = True
        menuVisibleFG(4) = False

    End Sub

    Public Function forgetResult(ByVal vmsObj As Object) As Boolean
        Return m_rInterface.forgetResult(vmsObj)
    End Function

    'ユーザーが　cancel ボタンを押した確認
    '押すと　true が返される.

    Public Function paramFormCancelIsPushed() As Boolean
        ' Always False, so a cancel is never reported.
        Return False
    End Function


    'iconimageのバインディング
    Protected Function geticonimagename() As String
        Return "VRP_R-script.ico"
    End Function
    Protected Function getHelpContext() As String
        Return "9124"
    End Function

    '本スクリプトの入力オブジェクトにします.
    'nInputは複数の場合,25がVRPの限界,または配列定義の時点でエラーが発生する.
    'それ以上の入力が見込まれる場合は,入力用の集合オブジェクトを使うか,入力数分の再帰処理で対応します.
    Protected Sub getInput(ByRef nInput As Integer, ByRef inputNames() As String, ByRef inputChangeable As Boolean)
        ' ReDim (nInput - 1) yields a zero-based array with exactly one name.
        nInput = 1
        ReDim inputNames(nInput - 1)
        inputNames(0) = "input"
        inputChangeable = False 'mms非依存.  入力数は1です．
    End Sub

    '本スクリプトの出力オブジェクトにします．
    'nOutputの上限は不明です.複数の場合,１０がVRPのデフォルトオブジェクト数,または配列定義の時点でエラーが発生する.
    'それ以上の入力が見込まれる場合は,入力用の集合オブジェクトを使うか,入力数分の再帰処理で対応します.
    Protected Sub getOutput(ByRef nOutput As Integer, ByRef outputNames() As String, ByRef outputChangeable As Boolean)
        nOutput = 1
        ReDim outputNames(nOutput - 1)
        outputNames(0) = "result"
        outputChangeable = False 'mms非依存.  入力数は1です.
    End Sub

    ''' <summary>
    ''' Returns the info file itself if it exists. Otherwise it searches that file's directory for
    ''' "&lt;name before first dot&gt;.*.ifo", or "*.ifo" from a system procedure, and returns the
    ''' most recently written match, or "" if there is none. For example, with obj1.ifo missing,
    ''' obj1.a.ifo is picked over obj1.b.ifo when it was written later.
    ''' </summary>
    Private Function getPreIfoPath(ByRef vmsObj As Object) As String
        Dim myInfoFile As Object = vmsObj.getMyInfoFile()
        If myInfoFile Is Nothing Then
            Return ""
        End If

        Dim path As String = ""
        If File.Exists(myInfoFile) Then
            path = myInfoFile
        Else
            myInfoFile.Replace("/", "\")
            Dim myInfoFI As New FileInfo(myInfoFile)
            Dim myInfoDir As String = myInfoFI.DirectoryName

            Dim searchStr As String
            If vmsObj.calledFromSysProc Then
                searchStr = "*.ifo"
            Else
                ' Split(".")(0) keeps only the text before the first dot, so "obj.v2.ifo" gives
                ' the pattern "obj.*.ifo".
                searchStr = myInfoFI.Name().Split(".")(0) & ".*.ifo"
            End If

            ' 該当ファイルが複数ある場合は最もタイムスタンプが最近のものとする。
            Dim files() As String = Directory.GetFiles(myInfoDir, searchStr)
            If files.Length < 1 Then
                Return ""
            End If
            ' Starting from DateTime.MinValue lets the first file win. The strict > keeps the
            ' earlier-listed file when write times tie.
            Dim latestWriteTime As DateTime = DateTime.MinValue
            For Each f As String In files
                Dim writeTime As DateTime = File.GetLastWriteTime(f)
                If writeTime > latestWriteTime Then
                    latestWriteTime = writeTime
                    path = f
                End If
            Next
        End If

        Return path
    End Function

    'VRPLisense Check
    Private Function checkVRPLisense() As Boolean
        Dim fs As FileStream
        Dim packageFilePath As String
        Dim myAddons As String
        Dim packageDate As String()

        '現在のライセンス情報取得

        Try
            Dim sysRoot As String = m_vmsObj.systemRoot
            Dim loginName As String = Environment.UserName()

            packageFilePath = Path.Combine(sysRoot, "SimultaneousRun\user." & loginName)

            ' FileShare.ReadWrite lets the file open while another process has it open for
            ' writing.
            fs = New System.IO.FileStream(packageFilePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            Dim strmReader As New StreamReader(fs)


            '読み込むデータはコンマ区切りの一行テキストである3行目
            strmReader.ReadLine()
            strmReader.ReadLine()
            ' Only the third line is checked; the result is True when any comma-separated entry
            ' equals the package name exactly.
            myAddons = strmReader.ReadLine()
            packageDate = Strings.Split(myAddons, ",")

            For Each day As String In packageDate
                If day = "Visual R Platform" Then
                    Return True
                End If
            Next

            Return False
        Catch ex As Exception
            ' Any failure in opening or reading the file counts as licensed.
            Return True
        End Try

    End Function

    '実行用インターフェースの初期設定
    Private Function initRInterface(ByVal isVRP As Boolean, ByVal isInteractive As Boolean) As Boolean
        ' The VRP variant also receives the isVRP flag; the VAP variant does not.
        If isVRP Then
            m_rInterface = New clsRInterfaceVRP(m_vmsObj, isVRP, isInteractive)
        Else
            m_rInterface = New clsRInterfaceVAP(m_vmsObj, isInteractive)
        End If

    End Function

End Class
