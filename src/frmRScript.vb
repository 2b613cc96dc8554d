Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Sgry.Azuki

''' <summary>
''' Modal editor for one R script node. loadObject must run first: it stores the host object and R
''' interface and starts R. Every button, menu item and shortcut then goes through the same few
''' private routines, so the mouse and the keyboard always do the same thing. m_previousParameter
''' holds the last saved form contents and m_executedParameter the last run ones; comparing the two
''' decides when the host must forget the node's results.
''' </summary>
Public Class frmRScript

    ''' <summary>
    ''' Win32 message call used once in loadObject to change an Azuki display option through the
    ''' editor's window handle.
    ''' </summary>
    <DllImport("User32.dll")> _
    Public Shared Overloads Function SendMessage( _
         ByVal hWnd As IntPtr, _
         ByVal msg As Integer, _
         ByVal wParam As Integer, _
         ByVal lParam As Integer()) _
    As IntPtr
    End Function

    ''' <summary>
    ''' Session wrapper for the R process: started in loadObject, restarted before a full run, and
    ''' stopped in FormClosing.
    ''' </summary>
    Private m_rInterface As clsRInterfaceBase
    ''' <summary>
    ''' Chosen by the caller. When False, the output format list holds only "VAP" and
    ''' setOutputFormat forces that value.
    ''' </summary>
    Private m_isVRPSelected As Boolean
    ''' <summary>
    ''' Late-bound host object; every call on it resolves at run time, so member names here are not
    ''' checked at compile time.
    ''' </summary>
    Private m_vmsObj As Object
    ''' <summary>
    ''' Window-settings file under the host's user root, read on load and rewritten on every close.
    ''' </summary>
    Private m_prefPath As String
    ''' <summary>
    ''' Kept from the incoming parameter and copied into each parameter that form2parameter builds,
    ''' so saves write back to the same file.
    ''' </summary>
    Private m_ifoPath As String

    ''' <summary>
    ''' One-line command history, oldest first, capped at m_nHistory entries by saveCommand.
    ''' </summary>
    Private m_commandHistory As List(Of String)
    ''' <summary>
    ''' Maximum history length; saveCommand drops entries from the front beyond this.
    ''' </summary>
    Private m_nHistory As Integer
    ''' <summary>
    ''' Cursor into m_commandHistory; equal to Count means "past the newest entry", which is where
    ''' saveCommand leaves it.
    ''' </summary>
    Private m_pHistory As Integer

    'フォームでキャンセル時に実行済み状態を消去するために使う
    Private m_previousParameter As clsRScriptParameter = Nothing
    ''' <summary>
    ''' Form contents at the last run, or Nothing if nothing has run and no complete result files
    ''' were found on load. showTable reads output names from it, and cancel and saveScript compare
    ''' against it.
    ''' </summary>
    Private m_executedParameter As clsRScriptParameter = Nothing

    Private searchForm As frmSearchRScript

    ''' <summary>
    ''' Returns False only when R fails to start; the caller must then not show the form. The order
    ''' matters: the output format list must exist before parameter2form selects a format, and the
    ''' result-file check needs the output grid filled by parameter2form.
    ''' </summary>
    Public Function loadObject( _
            ByRef vmsObj As Object, ByRef _rInterface As clsRInterfaceBase, _
            ByRef parameter As clsRScriptParameter, ByVal isVRP As Boolean) As Boolean

        If isVRP Then
            Me.Icon = My.Resources.VRP
        Else
            Me.Icon = My.Resources.RScript
        End If

        m_vmsObj = vmsObj
        m_rInterface = _rInterface
        m_isVRPSelected = isVRP

        ' The preference file is shared by every script node, because it sits in the user root
        ' rather than next to the node's file.
        m_prefPath = Path.Combine(vmsObj.SystemUserRoot.ToString, "RScriptPref.txt")
        m_ifoPath = parameter.m_ifoPath

        'Azukiエディタの行数表示オプション部分を非表示に
        Dim n As Integer() = {&H10}
        SendMessage(TextBoxScript.Handle, &HCB, 1, n)

        'コマンド履歴のセットアップ
        m_commandHistory = New List(Of String)
        m_nHistory = 20
        ' Starts at 0, past the end of the empty list, so the first Up key has nothing to recall.
        m_pHistory = m_commandHistory.Count

        'シンタックスハイライトを設定
        TextBoxScript.Highlighter = Highlighter.Highlighters.R

        ' Fills the combo before parameter2form, because setOutputFormat can only select an item
        ' that is already in the list.
        initOutputFormat()
        ' readPref may set the font-size control, and its ValueChanged handler resizes both text
        ' areas, even though the control is hidden below.
        readPref()
        parameter2form(parameter)

        ' Failure is reported to the host and the form is left without a search window.
        If Not m_rInterface.startRProcess() Then
            m_vmsObj.printMsgToVms("Rの起動に失敗しました。R連係の設定が正しく行われているか確認してください。")
            Return False
        End If

        'VRPで結果が得られており, かつ, 出力されるファイルがすべて存在するならば, 結果を表示しマーク
        Dim resultExists As Boolean = True
        ' An empty output list leaves resultExists True, so a node with no outputs counts as
        ' already executed.
        For Each outputPath As String In VAPCommon.getOutputFilePath(m_vmsObj, getOutputRDataFrames.ToArray)
            If Not File.Exists(outputPath) Then resultExists = False
        Next
        If resultExists Then
            ' Treats the loaded script as already run, so showTable works at once and cancel does
            ' not discard existing results.
            m_executedParameter = parameter
        Else
            m_executedParameter = Nothing
        End If
        ' Baseline for later saves; cancel compares it with m_executedParameter.
        m_previousParameter = parameter

        ' A single search window is bound to the editor and reused by Ctrl+F and the menu item.
        searchForm = New frmSearchRScript(TextBoxScript)

        Label2.Visible = False
        NumericUpDownNotNullFontSize.Visible = False

        Return True
    End Function

    ''' <summary>
    ''' Copies a parameter into the editor, both grids and the format combo; always returns True.
    ''' </summary>
    Private Function parameter2form(ByVal parameter As clsRScriptParameter) As Boolean
        TextBoxScript.Text = parameter.m_script
        setInputRDataFrames(parameter.m_inputTable)
        setOutputRDataFrames(parameter.m_outputTable)
        setOutputFormat(parameter.m_outputType)
        Return True
    End Function

    ''' <summary>
    ''' Builds a fresh parameter from the current form. Grid names are trimmed and blank rows are
    ''' dropped, so two forms that differ only in whitespace rows give equal lists.
    ''' </summary>
    Private Function form2parameter() As clsRScriptParameter
        'フォームの情報をパラメータに格納
        Dim parameter As New clsRScriptParameter(Nothing, False)
        parameter.m_script = TextBoxScript.Text
        parameter.m_outputType = ComboBoxOutputFormat.Text
        parameter.m_inputTable = getInputRDataFrames.ToArray
        parameter.m_outputTable = getOutputRDataFrames.ToArray

        parameter.m_ifoPath = m_ifoPath

        Return parameter
    End Function

    ''' <summary>
    ''' Index 0 is always "VAP", which setOutputFormat uses as its fallback.
    ''' </summary>
    Private Function initOutputFormat() As Boolean
        ComboBoxOutputFormat.Items.Clear()
        ComboBoxOutputFormat.Items.Add("VAP")
        'VRP系であればRが使用に可能
        If m_isVRPSelected Then ComboBoxOutputFormat.Items.Add("R")

        ComboBoxOutputFormat.SelectedIndex = 0
        Return True
    End Function


    ''' <summary>
    ''' Unknown or empty formats fall back to index 0. Example: "R" on a non-VRP node becomes "VAP";
    ''' "X" on a VRP node finds -1 and selects "VAP".
    ''' </summary>
    Private Function setOutputFormat(ByVal format As String) As Boolean
        'VRP以外ではVAPのみが選択肢としてあるため固定
        If Not m_isVRPSelected Then format = "VAP"

        Dim i As Integer = ComboBoxOutputFormat.FindStringExact(format)
        If i >= 0 Then
            ComboBoxOutputFormat.SelectedIndex = i
        Else
            ComboBoxOutputFormat.SelectedIndex = 0
        End If
    End Function

    ''' <summary>
    ''' Reads a key=value file in code page 932 and skips its first line. Only arguments whose keys
    ''' appear are overwritten, and a missing file returns False without touching any of them.
    ''' </summary>
    Public Function getIOInfoFromIfo(ByVal ifoPath As String, ByRef inputTables As String(), ByRef outputTables As String(), _
            ByRef script As String, ByRef type As String) As Boolean
        If File.Exists(ifoPath) Then
            Dim key As String
            Dim line As String = ""
            Dim sr As New StreamReader(ifoPath, System.Text.Encoding.GetEncoding(932))

            sr.ReadLine()
            ' line starts as "" so the loop reads at least once. When ReadLine returns Nothing, VB
            ' treats Nothing <> "" as False, the body is skipped and the loop ends.
            While line IsNot Nothing
                line = sr.ReadLine
                If line <> "" Then
                    ' Only the text between the first and second "=" is used as the value.
                    Dim lineSp As String() = Split(line, "=")
                    key = lineSp(0)

                    Dim valueLine As String
                    Select Case key
                        Case "入力テーブル名"
                            If lineSp(1) = "" Then
                                ' An empty value gives a zero-length array, not Nothing.
                                ReDim inputTables(-1)
                            Else
                                inputTables = Split(lineSp(1), ",")
                            End If
                        Case "出力テーブル名"
                            If lineSp(1) = "" Then
                                ReDim outputTables(-1)
                            Else
                                outputTables = Split(lineSp(1), ",")
                            End If

                        Case "出力データ形式"
                            If lineSp(1) = "" Then
                                type = ""
                            Else
                                type = lineSp(1)
                            End If

                        ' The script block starts one line after its key and runs until a "$$$end"
                        ' line or the end of the file.
                        Case "定義"
                            sr.ReadLine()
                            valueLine = sr.ReadLine
                            While valueLine IsNot Nothing
                                If valueLine = "$$$end" Then
                                    Exit While
                                Else
                                    ' Each line is prefixed with CRLF, then the leading two
                                    ' characters are cut off below. Example: lines "a" and "b"
                                    ' build CRLF a CRLF b, and the result is "a" CRLF "b".
                                    script &= vbCrLf & valueLine
                                End If
                                valueLine = sr.ReadLine
                            End While
                            If script.Length > 1 Then script = script.Substring(2)
                    End Select
                End If
            End While

            sr.Close()
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Any parse error, missing key or duplicate key (Dictionary.Add throws) is caught: a host
    ''' message is printed, False is returned, and the settings applied so far remain.
    ''' </summary>
    Private Function readPref() As Boolean
        If Not File.Exists(m_prefPath) Then Return False

        Try
            Dim sr As New StreamReader(m_prefPath, System.Text.Encoding.GetEncoding(932))
            Dim lineSp As String()
            Dim dic As New Dictionary(Of String, String)
            Dim line As String = sr.ReadLine

            While line IsNot Nothing
                lineSp = Split(line, "=")
                dic.Add(lineSp(0), lineSp(1))
                line = sr.ReadLine
            End While
            sr.Close()

            Me.Size = New Size(CInt(dic("width")), CInt(dic("height")))
            'Rスクリプト設定ファイルの位置が、モニターの外になっていないか判定
            Dim newX As Integer = CInt(dic("x"))
            Dim newY As Integer = CInt(dic("y"))
            Dim p As New Point(newX, newY)
            Dim screenBounds As Rectangle = Screen.FromPoint(p).Bounds

            ' Restores the saved position only if the point lies inside the bounds, edges
            ' included, of the screen nearest to it. Example: x=5000 on a single 1920-wide screen
            ' fails the test and the default start position is kept.
            If (screenBounds.Left <= newX And newX <= screenBounds.Right) And (screenBounds.Top <= newY And newY <= screenBounds.Bottom) Then
                Me.StartPosition = FormStartPosition.Manual
                Me.Location = New Point(CInt(dic("x")), CInt(dic("y")))
            End If

            Dim fontSize As Decimal
            Try
                ' A missing fontSize key throws KeyNotFoundException, which is turned into 12
                ' here; zero or negative values leave the control unchanged.
                fontSize = CType(dic("fontSize"), Decimal)
            Catch ex As Exception
                fontSize = 12
            End Try
            If fontSize > 0 Then
                NumericUpDownNotNullFontSize.Value = fontSize
            End If

        Catch ex As Exception
            m_vmsObj.printMsgToVms("Rスクリプト設定ファイルの読み込みに失敗しました。")
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Overwrites the file with the five key=value lines that readPref expects; XML literals are
    ''' only used to build each line.
    ''' </summary>
    Private Function writePref() As Boolean
        Dim sw As New StreamWriter(m_prefPath, False, System.Text.Encoding.GetEncoding(932))
        sw.WriteLine(<pref>width=<%= Me.Size.Width.ToString %></pref>.Value)
        sw.WriteLine(<pref>height=<%= Me.Size.Height.ToString %></pref>.Value)
        sw.WriteLine(<pref>x=<%= Me.Location.X.ToString %></pref>.Value)
        sw.WriteLine(<pref>y=<%= Me.Location.Y.ToString %></pref>.Value)
        sw.WriteLine(<pref>fontSize=<%= NumericUpDownNotNullFontSize.Value %></pref>.Value)
        sw.Close()
        Return True
    End Function

    ''' <summary>
    ''' Stops one row short of RowCount because of the grid's trailing new-row placeholder. Empty
    ''' cells bound to the DataTable give "" after Trim and are skipped.
    ''' </summary>
    Private Function getInputRDataFrames() As List(Of String)
        Dim inputRDataFrame As New List(Of String)

        For row As Integer = 0 To DataGridViewInput.RowCount - 2
            Dim name As String = Trim(DataGridViewInput.Item(0, row).Value.ToString)
            If name <> "" Then inputRDataFrame.Add(name)
        Next

        Return inputRDataFrame
    End Function

    Private Function getOutputRDataFrames() As List(Of String)
        Dim outputRDataFrame As New List(Of String)

        For row As Integer = 0 To DataGridViewOutput.RowCount - 2
            'Rdataフレーム名に半角スペースは入っていたらトリムで消しておく
            Dim name As String = Trim(DataGridViewOutput.Item(0, row).Value.ToString)
            If name <> "" Then outputRDataFrame.Add(name)
        Next

        Return outputRDataFrame
    End Function

    ''' <summary>
    ''' Binds a one-column DataTable so that edits and new rows go into it. Sorting is turned off so
    ''' that the row order, which is the order sent to the host and to R, stays as the user typed
    ''' it.
    ''' </summary>
    Private Sub setInputRDataFrames(ByVal tables As String())
        Dim dt As New DataTable
        dt.Columns.Add("入力データ名")
        For Each t As String In tables
            dt.Rows.Add(t)
        Next
        DataGridViewInput.DataSource = dt
        DataGridViewInput.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
    End Sub

    Private Sub setOutputRDataFrames(ByVal tables As String())
        Dim dt As New DataTable
        dt.Columns.Add("出力結果名")
        For Each t As String In tables
            dt.Rows.Add(t)
        Next
        DataGridViewOutput.DataSource = dt
        DataGridViewOutput.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
    End Sub

    ''' <summary>
    ''' Example with cap 20: the 21st command removes the oldest, and the cursor is reset to Count,
    ''' just past the newest entry.
    ''' </summary>
    Private Sub saveCommand(ByVal cmd As String)
        m_commandHistory.Add(cmd)
        While m_commandHistory.Count > m_nHistory
            m_commandHistory.RemoveAt(0)
        End While
        m_pHistory = m_commandHistory.Count
    End Sub

    Private Sub ButtonSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSave.Click
        saveScript()
    End Sub

    Private Sub ButtonRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRun.Click
        runAndSaveResultVdt()
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        OK()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        cancel()
    End Sub

    ''' <summary>
    ''' Parent nodes run first so their output tables exist before the inputs are loaded into R.
    ''' </summary>
    Private Sub ButtonLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonLoad.Click
        runParentIcons()
        loadData()
    End Sub

    Private Sub ButtonRestart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRestart.Click
        m_rInterface.restartR(RichTextBoxMessage)
    End Sub

    Private Sub ButtonOneLine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOneLine.Click
        execOneLine()
    End Sub

    ''' <summary>
    ''' Full run: parents run, the I/O lists go to the host, R restarts for a clean session, inputs
    ''' load, and the whole script runs. Only on success is the old result forgotten, the new data
    ''' frames saved and the node marked as having a result.
    ''' </summary>
    Private Sub runAndSaveResultVdt()
        Dim iconKey As Short
        Dim dataTables As List(Of String) = getOutputRDataFrames()
        ' Output names and paths are taken before anything runs, so later grid edits do not change
        ' where results go.
        Dim outputDataPath As String() = VAPCommon.getOutputFilePath(m_vmsObj, dataTables.ToArray)

        runParentIcons()

        If Not setIOInfo() Then
            ' Setting and clearing TopMost brings the form back in front after parent runs and
            ' host messages.
            TopMost = True
            TopMost = False
            Exit Sub
        End If

        m_rInterface.restartR(RichTextBoxMessage)

        loadData()

        ' On failure the prompt is printed and the previous node result is kept, because
        ' forgetVdmNodeResult has not been called yet.
        If Not runScript(TextBoxScript.Text) Then
            m_rInterface.printMsg(">")
            Exit Sub
        End If

        m_vmsObj.forgetVdmNodeResult(m_vmsObj.getMyIconKey)

        ' Paths line up with dataTables by index, because both come from the same list.
        m_rInterface.saveData(dataTables.ToArray, outputDataPath, ComboBoxOutputFormat.SelectedItem.ToString)

        iconKey = m_vmsObj.getMyIconKey
        Dim flowList As Object = m_vmsObj.getVmsPrjFlow(iconKey)
        flowList.hasresult(iconKey, True, "")

        m_rInterface.printMsg(">")
    End Sub


    ''' <summary>
    ''' Saves the script, sends the final I/O lists to the host and closes the form; FormClosing
    ''' then writes the preferences and stops R.
    ''' </summary>
    Private Sub OK()

        Dim inputRDataFrames As List(Of String) = getInputRDataFrames()
        Dim myIconKey As Short
        Dim outputRDataFrames As List(Of String) = getOutputRDataFrames()

        saveScript()

        myIconKey = m_vmsObj.getMyIconKey
        Dim prjFlow As Object
        ' With no inputs, the change goes through the project flow object instead of the host
        ' object.
        If inputRDataFrames.Count > 0 Then
            m_vmsObj.doAddonChangeInput(myIconKey, _
                inputRDataFrames.Count, _
                inputRDataFrames.ToArray)
        Else
            prjFlow = m_vmsObj.getVmsPrjFlow(myIconKey)
            prjFlow.doAddonChangeInput(myIconKey, _
                inputRDataFrames.Count, _
                inputRDataFrames.ToArray)
        End If
        m_vmsObj.doAddonChangeOutput(myIconKey, _
            outputRDataFrames.Count, _
            outputRDataFrames.ToArray)
        m_vmsObj.setIOInfoS(inputRDataFrames.Count, inputRDataFrames.ToArray, False, _
            outputRDataFrames.Count, outputRDataFrames.ToArray, False)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Forgets the node result when the last saved script differs from the last run one, so the
    ''' node is not left marked with results from a different script.
    ''' </summary>
    Private Sub cancel()

        If Not m_previousParameter.compareRScript(m_executedParameter) Then
            m_vmsObj.forgetVdmNodeResult(m_vmsObj.getMyIconKey)
        End If

        Me.Close()

    End Sub

    ''' <summary>
    ''' Writes the node file and makes it the new baseline. If the saved script differs from the
    ''' last run one, the stale result is forgotten.
    ''' </summary>
    Private Sub saveScript()

        Dim parameter As clsRScriptParameter = form2parameter()
        parameter.writeIfo()

        If Not parameter.compareRScript(m_previousParameter) Then m_previousParameter = parameter
        If Not parameter.compareRScript(m_executedParameter) Then m_vmsObj.forgetVdmNodeResult(m_vmsObj.getMyIconKey)

        m_rInterface.printMsg("スクリプトを保存しました。")

    End Sub

    ''' <summary>
    ''' Pushes the grid lists first, then reads this node's current input info from the host; the
    ''' array is trimmed to the reported count and sent to R together with the grid names.
    ''' </summary>
    Private Sub loadData()

        Dim myIconKey As Short = m_vmsObj.getMyIconKey
        Dim nInputFile As Short = 0
        Dim inputFiles As String() = New String() {}
        Dim dummy4 As String = ""

        'Rへデータを送る
        Dim inputRDataFrames As List(Of String) = getInputRDataFrames()

        If Not setIOInfo() Then Exit Sub

        m_vmsObj.getAddonCurrentInfo(myIconKey, nInputFile, inputFiles, dummy4)

        ' Example: if the host reports 2 entries, inputFiles keeps indexes 0 and 1; a count of 0
        ' leaves it empty.
        ReDim Preserve inputFiles(nInputFile - 1)
        m_rInterface.loadData(inputRDataFrames.ToArray, inputFiles)

    End Sub

    Private Sub execOneLine()
        ' Sent to R even when empty; only non-empty commands enter the history.
        m_rInterface.execRCommand(TextBoxOneLine.Text)
        If TextBoxOneLine.Text <> "" Then saveCommand(TextBoxOneLine.Text)
        TextBoxOneLine.Text = ""
    End Sub

    ''' <summary>
    ''' Up and Down walk the history. Example with [a, b, c] and cursor 3: Up gives c (cursor 2), Up
    ''' gives b (1), Down gives c (2), and another Down clears the box while the cursor stays at 2.
    ''' </summary>
    Private Sub TextBoxOneLine_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBoxOneLine.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                execOneLine()

            'ヒストリー機能
            Case Keys.Up
                If m_pHistory > 0 Then
                    m_pHistory -= 1
                    TextBoxOneLine.Text = m_commandHistory(m_pHistory)
                End If
            Case Keys.Down
                If m_pHistory >= m_commandHistory.Count - 1 Then
                    TextBoxOneLine.Text = ""
                Else
                    m_pHistory += 1
                    TextBoxOneLine.Text = m_commandHistory(m_pHistory)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' With no selection the whole text goes straight to R, which does not update
    ''' m_executedParameter. A selection goes through runScript, which does.
    ''' </summary>
    Private Sub execSelectedScript()
        If TextBoxScript.GetSelectedText = "" Then
            m_rInterface.execRCommand(TextBoxScript.Text, False, False, True)
        Else
            runScript(TextBoxScript.GetSelectedText)
        End If

        m_rInterface.printMsg(">")
    End Sub

    ''' <summary>
    ''' Returns False for empty input or input made only of line breaks; otherwise returns the
    ''' result of execRCommand.
    ''' </summary>
    Private Function runScript(ByVal cmd As String) As Boolean

        Dim lastWord As String
        'スクリプトの最後に改行が入っているとエラーになるため削除
        If cmd = "" Then Exit Function
        Do
            ' One character is taken at a time, so a trailing CRLF is removed in two passes: LF
            ' first, then CR.
            lastWord = cmd.Substring(cmd.Length - 1)
            If lastWord = vbCrLf Or lastWord = vbCr Or lastWord = vbLf Then
                cmd = cmd.Substring(0, cmd.Length - 1)
                If cmd.Length < 1 Then Exit Function
            Else
                Exit Do
            End If
        Loop

        Dim r As Boolean = m_rInterface.execRCommand(cmd, False, False, True)
        ' Records the form as executed only when R succeeded, which affects later cancel, save and
        ' showTable decisions.
        If r Then m_executedParameter = form2parameter()

        Return r
    End Function

    ''' <summary>
    ''' Puts "#" at the start of every line touched by the selection, then shifts the selection ends
    ''' so they keep covering the same text. Example: selection 0–10 over lines starting at 0 and 6
    ''' becomes 0–12.
    ''' </summary>
    Private Sub commentRegion()
        Dim fcharIndex As Integer
        Dim flineNo As Integer
        Dim lcharIndex As Integer
        Dim llineNo As Integer

        'Azukiコントロールでの選択での区分取得
        TextBoxScript.GetSelection(fcharIndex, lcharIndex)
        flineNo = TextBoxScript.GetLineIndexFromCharIndex(fcharIndex)
        llineNo = TextBoxScript.GetLineIndexFromCharIndex(lcharIndex)

        For lineNo As Integer = flineNo To llineNo
            Dim lineTopCharIndex As Integer = TextBoxScript.GetLineHeadIndex(lineNo)
            'Azukiの場合、行番号のみのケースでは
            If lineTopCharIndex >= TextBoxScript.Text.Length Then Exit For
            ' Replacing the whole text means each GetLineHeadIndex call in the next pass sees the
            ' earlier inserts.
            TextBoxScript.Text = TextBoxScript.Text.Insert(lineTopCharIndex, "#")
            ' A selection end sitting exactly on the line head does not move, so the new "#" falls
            ' inside the selection.
            If fcharIndex > lineTopCharIndex Then
                fcharIndex = fcharIndex + 1
            End If
            If lcharIndex > lineTopCharIndex Then
                lcharIndex = lcharIndex + 1
            End If
        Next lineNo
        TextBoxScript.SetSelection(fcharIndex, lcharIndex)
    End Sub

    ''' <summary>
    ''' Reverse of commentRegion: removes one leading "#" per line if present and pulls selection
    ''' ends after it back by one. Lines without "#" are left alone.
    ''' </summary>
    Private Sub unCommentRegion()
        Dim fcharIndex As Integer
        Dim flineNo As Integer
        Dim lcharIndex As Integer = 0
        Dim llineNo As Integer

        'Azukiコントロールでの選択での区分取得
        TextBoxScript.GetSelection(fcharIndex, lcharIndex)
        flineNo = TextBoxScript.GetLineIndexFromCharIndex(fcharIndex)
        llineNo = TextBoxScript.GetLineIndexFromCharIndex(lcharIndex)

        For lineNo As Integer = flineNo To llineNo
            Dim lineTopCharIndex As Integer = TextBoxScript.GetLineHeadIndex(lineNo)
            'Azukiの場合、行番号のみのケースでは
            If lineTopCharIndex >= TextBoxScript.Text.Length Then Exit For
            If TextBoxScript.GetTextInRange(lineTopCharIndex, lineTopCharIndex + 1) = "#" Then
                TextBoxScript.Text = TextBoxScript.Text.Remove(lineTopCharIndex, 1)
                If fcharIndex > lineTopCharIndex Then
                    fcharIndex = fcharIndex - 1
                End If
                If lcharIndex > lineTopCharIndex Then
                    lcharIndex = lcharIndex - 1
                End If
            End If
        Next lineNo
        TextBoxScript.SetSelection(fcharIndex, lcharIndex)
    End Sub

    ''' <summary>
    ''' Runs for OK, cancel and the window close box alike, so preferences are always saved and R is
    ''' always stopped.
    ''' </summary>
    Private Sub frmRScript_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        writePref()
        m_rInterface.stopRProcess()
    End Sub

    ''' <summary>
    ''' KeyPreview is on, so these shortcuts work while the editor or any grid has focus; Ctrl+Enter
    ''' also runs the selection.
    ''' </summary>
    Private Sub frmRScript_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If (e.Modifiers And Keys.Control) = Keys.Control And (e.KeyCode = Keys.R Or e.KeyCode = Keys.Enter) Then
            execSelectedScript()
        ElseIf (e.Modifiers And Keys.Control) = Keys.Control And e.KeyCode = Keys.S Then
            saveScript()
        ElseIf (e.Modifiers And Keys.Control) = Keys.Control And e.KeyCode = Keys.F Then
            searchForm.Show()
            searchForm.Activate()
        ElseIf e.KeyCode = Keys.F2 Then
            commentRegion()
        ElseIf e.KeyCode = Keys.F3 Then
            unCommentRegion()
        ElseIf e.KeyCode = Keys.F5 Then
            runAndSaveResultVdt()
        ElseIf e.KeyCode = Keys.F12 Then
            OK()
        ElseIf (e.Modifiers And Keys.Control) = Keys.Control And e.KeyCode = Keys.Q Then
            cancel()
        ElseIf e.KeyCode = Keys.F1 Then
            m_vmsObj.showHelp(Me.Handle.ToInt32)
        ElseIf e.KeyCode = Keys.F6 Then
            showTable()
        End If
    End Sub

    ''' <summary>
    ''' Pushes the grid lists to the host and checks that the host can supply one table per input
    ''' name; returns False after printing two messages when it cannot.
    ''' </summary>
    Private Function setIOInfo() As Boolean
        Dim inputRDataFrames As List(Of String) = getInputRDataFrames()
        Dim myIconKey As Short
        Dim outputRDataFrames As List(Of String) = getOutputRDataFrames()

        myIconKey = m_vmsObj.getMyIconKey

        Dim nInputFile As Short = 0
        Dim inputFiles As String() = New String() {}
        Dim dummy3 As String = ""
        Dim prjFlow As Object

        m_vmsObj.setIOInfoS(inputRDataFrames.Count, inputRDataFrames.ToArray, False, _
            outputRDataFrames.Count, outputRDataFrames.ToArray, False)
        If inputRDataFrames.Count > 0 Then
            m_vmsObj.doAddonChangeInput(myIconKey, inputRDataFrames.Count, inputRDataFrames.ToArray)
        Else
            prjFlow = m_vmsObj.getVmsPrjFlow(myIconKey)
            prjFlow.doAddonChangeInput(myIconKey, inputRDataFrames.Count, inputRDataFrames.ToArray)
        End If
        m_vmsObj.doAddonChangeOutput(myIconKey, outputRDataFrames.Count, outputRDataFrames.ToArray)

        ' When the host already has more real inputs than listed, I/O matching runs instead, and
        ' inputFiles stays the empty array; any non-empty input list then fails the check below.
        If m_vmsObj.getMyRealInputTableNum(myIconKey) > inputRDataFrames.Count Then
            prjFlow = m_vmsObj.getVmsPrjFlow(myIconKey)
            prjFlow.mnuIconIOMatching()
        Else
            m_vmsObj.getAddonCurrentInfo(myIconKey, nInputFile, inputFiles, dummy3)
        End If

        ' The last expected entry must be present. Example: 3 input names need inputFiles of length
        ' at least 3 with index 2 not Nothing.
        If inputRDataFrames.Count > 0 AndAlso _
            (inputFiles Is Nothing OrElse inputFiles.Length < inputRDataFrames.Count OrElse inputFiles(inputRDataFrames.Count - 1) Is Nothing) Then
            m_rInterface.printMsg("入力データの個数がマッチしません。")
            m_rInterface.printMsg("VAPのテーブルの読み込みに失敗しました。")
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' The form shows as not topmost no matter how the checkbox was left.
    ''' </summary>
    Private Sub frmRScript_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown

        TopMost = False

    End Sub

    Private Sub CheckBoxTopMost_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxTopMost.CheckedChanged
        If CheckBoxTopMost.Checked Then
            TopMost = True
        Else
            TopMost = False
        End If
    End Sub

    ''' <summary>
    ''' Menu items are matched by control Name, so renaming an item in the designer silently
    ''' disables its case.
    ''' </summary>
    Private Sub ContextMenuStrip1_ItemClicked( _
            ByVal sender As Object, _
            ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) _
            Handles ContextMenuStrip1.ItemClicked

        Select Case e.ClickedItem.Name
            Case "ToolStripMenuItemCopy"
                If TextBoxScript.GetSelectedText <> "" Then
                    TextBoxScript.Copy()
                End If
            Case "ToolStripMenuItemPaste"
                TextBoxScript.Paste()
            Case "ToolStripMenuItemExecSelectedScript"
                execSelectedScript()
            Case "ToolStripMenuItemRun"
                runAndSaveResultVdt()
            Case "ToolStripMenuItemSave"
                saveScript()
            Case "ToolStripMenuItemOK"
                OK()
            Case "ToolStripMenuItemCancel"
                cancel()
            Case "ToolStripMenuItemHelp"
                showHelp()
            Case "ToolStripMenuItemShowResult"
                showTable()
            Case "ToolStripMenuItemSearch"
                searchForm.Show()
                searchForm.Activate()
            Case "ToolStripMenuItemComment"
                commentRegion()
            Case "ToolStripMenuItemUnComment"
                unCommentRegion()
        End Select
    End Sub

    Private Sub showHelp()
        m_vmsObj.showHelp(Me.Handle.ToInt32)
    End Sub

    Private Sub ButtonHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
        showHelp()
    End Sub

    ''' <summary>
    ''' Opens the viewer only when every output of the last run has a file named like
    ''' vdmNode&lt;key&gt;.&lt;name&gt;.vdt in the node directory. Otherwise it prints a message and
    ''' returns.
    ''' </summary>
    Private Sub showTable()
        ' The directory comes from the saved parameter, but the table names come from the executed
        ' one.
        Dim iofi As FileInfo = New FileInfo(m_previousParameter.m_ifoPath)
        Dim myIconDir As String = iofi.Directory.FullName
        'スクリプト実行時のカレントディレクトリー

        Dim args As String
        Dim caption As String
        Dim iconPath As String
        Dim tablePathes As String()
        Dim quotedTablePaths As String

        'アイコン名変更の見かけ用対応(内部的な名前とビューアに表示したい名前が異なることがある)
        Dim inputDataNames As String
        Dim tableName As String
        Dim tableFileInfo As FileInfo
        Dim nameRegex As Regex
        Dim m As Match

        Dim iconKey As Short = m_vmsObj.getMyIconKey

        'スクリプト実行前の確認１スクリプトが正常に終了していない
        tablePathes = New String() {}

        If IsNothing(m_executedParameter) OrElse m_executedParameter.m_outputTable.Length <= 0 Then
            m_rInterface.printMsg("出力結果がないため結果表示できません。")
            Exit Sub
        Else
            ReDim tablePathes(m_executedParameter.m_outputTable.Length - 1)
            For i As Integer = 0 To m_executedParameter.m_outputTable.Length - 1
                tablePathes(i) = System.IO.Path.Combine(myIconDir, "vdmNode" & iconKey.ToString & "." & _
                    m_executedParameter.m_outputTable(i) & ".vdt")
                If Not File.Exists(tablePathes(i)) Then
                    m_rInterface.printMsg("出力結果がないため結果表示できません。")
                    Exit Sub
                End If
            Next i
        End If

        If tablePathes.Length < 1 Then
            Exit Sub
        End If

        'gv2clientを実行するプロセスを定義
        Dim pi As ProcessStartInfo = New ProcessStartInfo()

        '標準入力を受け付けない
        pi.RedirectStandardInput = False
        '標準エラー出力を取得する
        pi.RedirectStandardOutput = False
        ' Error output is redirected, which requires UseShellExecute to be False.
        pi.RedirectStandardError = True
        'シェル機能を使用しない
        pi.UseShellExecute = False
        '上記「標準出力を取得する」場合は必ずfalseにしなければいけない。
        'ウィンドウを表示しない
        pi.CreateNoWindow = True
        pi.FileName = IO.Path.Combine(m_vmsObj.SystemCmd.ToString, "dataViewer\gv2client.exe")

        caption = """" & m_vmsObj.getMyCaption(m_vmsObj.getMyIconKey, False).ToString & " --- データ&グラフビュー"""
        iconPath = """" & IO.Path.Combine(m_vmsObj.systemIcon.ToString, "display_data_viewer.ico") & """"
        ' Each path is wrapped in quotes and joined with a space, giving "p1" "p2".
        quotedTablePaths = """" & Join(tablePathes, """ """) & """"

        inputDataNames = ""
        nameRegex = New Regex("[.].*")

        For i As Integer = 0 To tablePathes.Length - 1
            tableFileInfo = New FileInfo(tablePathes(i))
            tableName = tableFileInfo.Name
            m = nameRegex.Match(tableName)
            ' The regex takes everything from the first dot. Example: vdmNode3.result.vdt gives
            ' .result.vdt (length 11), and Substring(1, 6) gives result. This works because output
            ' names cannot contain dots.
            tableName = m.Value.Substring(1, m.Value.Length - 5)
            inputDataNames = inputDataNames & tableName & " "
        Next i

        ' Argument order: -t caption, -i icon followed by the quoted table paths, then -n names
        ' separated by spaces.
        args = <arg>-t <%= caption %> -i <%= iconPath & " " %><%= quotedTablePaths %> -n <%= inputDataNames %></arg>.Value

        pi.Arguments = args
        Dim p As Process = Process.Start(pi)
        p.BeginErrorReadLine()

    End Sub

    Private Sub ButtonViewTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonViewTable.Click
        showTable()
    End Sub

    ''' <summary>
    ''' Asks the host for this node's parents and runs each one if needed. Returns False if they
    ''' cannot be found; the success path returns without setting a value, which also gives False.
    ''' </summary>
    Private Function runParentIcons() As Boolean
        Dim iconKey As Short = m_vmsObj.getMyIconKey
        Dim nParent As Short
        Dim pikeys As Short() = New Short() {}
        Dim i As Short
        Dim ret As Boolean

        ret = m_vmsObj.getMyParentIconKey(iconKey, nParent, pikeys)
        If Not ret Then
            m_rInterface.printMsg("親アイコンの情報の取得に失敗しました。")
            Return Nothing
        End If

        ' nParent is the number of valid entries in pikeys; only those entries are run.
        If nParent > 0 Then
            For i = 0 To nParent - 1
                m_vmsObj.runIfNecessary(pikeys(i))
            Next
        End If
        TopMost = True
        TopMost = False
    End Function

    Private Sub RichTextBoxMessage_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RichTextBoxMessage.KeyDown
        ' The message box is read-only, so both Ctrl+X and Ctrl+C copy the selection to the
        ' clipboard, and the data stays there after the form closes.
        If (e.Modifiers And Keys.Control) = Keys.Control And (e.KeyCode = Keys.X Or e.KeyCode = Keys.C) Then
            If RichTextBoxMessage.SelectedText <> "" Then
                Clipboard.SetDataObject(RichTextBoxMessage.SelectedText, True)
            End If
        End If
    End Sub

    Private Sub NumericUpDownNotNullFontSize_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDownNotNullFontSize.ValueChanged
        ' Keeps the editor's font family and changes only its size; the message box takes that
        ' same family too.
        TextBoxScript.Font = New Font(TextBoxScript.Font.FontFamily.Name, CSng(NumericUpDownNotNullFontSize.Value))
        RichTextBoxMessage.Font = New Font(TextBoxScript.Font.FontFamily.Name, CSng(NumericUpDownNotNullFontSize.Value))
    End Sub

    ''' <summary>
    ''' Setting e.Cancel keeps focus in the cell until the name is valid. Commas are refused because
    ''' name lists are split on "," when the node file is read.
    ''' </summary>
    Private Sub DataGridViewOutput_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles DataGridViewOutput.CellValidating
        Dim postValue As String = CStr(e.FormattedValue)

        Dim invalidChars() As Char = System.IO.Path.GetInvalidFileNameChars

        'vmsでSaveRDataを行う際のdframe名にcService.getFileNameで.を自動附加しているため
        If postValue.IndexOf(".") >= 0 Or postValue.IndexOf(",") >= 0 Then
            MsgBox("出力結果名に「.(ドット)」「,(カンマ)」は使用できません。出力結果名を変更してください。", MsgBoxStyle.MsgBoxSetForeground, "Rスクリプト")
            e.Cancel = True
        End If

        If postValue.IndexOfAny(invalidChars) >= 0 Then
            MsgBox("出力結果名にファイル名に使用できない文字は使用できません。出力結果名を変更してください。", MsgBoxStyle.MsgBoxSetForeground, "Rスクリプト")
            e.Cancel = True
        End If

    End Sub

    ''' <summary>
    ''' Only commas are refused for input names, since they are joined and split on "," like the
    ''' output names.
    ''' </summary>
    Private Sub DataGridViewInput_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles DataGridViewInput.CellValidating

        Dim postValue As String = CStr(e.FormattedValue)

        If postValue.IndexOf(",") >= 0 Then
            MsgBox("入力データ名に「,(カンマ)」は使用できません。入力データ名を変更してください。", MsgBoxStyle.MsgBoxSetForeground, "Rスクリプト")
            e.Cancel = True
        End If

    End Sub

End Class
