' Exercises the R script editor end to end. Each test sets up node 1 in a fresh NodeFolder with
' mergeNode. It then either runs the edit verb through m_folder.start or opens an EditorSession
' and drives the form through its buttons, context-menu items and keys. Outcomes are read back
' from the node's files, from what the host printed, from the message pane and from the controls.
' Two helpers catch what escapes the session: viewerOutput sends a child viewer's standard output
' into a file, and messageBoxes closes and counts modal message boxes that would otherwise block
' the test.
Imports System.Reflection

''' <summary>The editor's commands, each from one of its buttons, menu items or keys.</summary>
Public Class EditorTests
    ''' <summary>
    ''' xUnit makes a new EditorTests for each Fact, so every test works in a NodeFolder of its own.
    ''' </summary>
    Private ReadOnly m_folder As New NodeFolder

    ''' <summary>
    ''' The C library's dup and dup2 act on raw descriptors beneath Console, so a redirection made
    ''' with them is what a child process inherits as its standard output.
    ''' </summary>
    Private Declare Function dup Lib "libc" (ByVal fd As Integer) As Integer
    Private Declare Function dup2 Lib "libc" (ByVal fd As Integer, ByVal fd2 As Integer) As Integer

    ''' <summary>
    ''' The viewer stand-in prints to the standard output that it inherits, so that goes to a file
    ''' while show runs; returns what the viewer printed.
    ''' </summary>
    Private Function viewerOutput(ByVal show As Action) As String
        Dim printed As String = m_folder.at("viewer.txt")
        Using target As New FileStream(printed, FileMode.Create)
            ' A copy of descriptor 1 keeps the real standard output so it can be put back once
            ' show returns.
            Dim stdout As Integer = dup(1)
            ' From here descriptor 1 is the file, and a viewer process started inside show
            ' inherits it and prints there.
            dup2(target.SafeFileHandle.DangerousGetHandle().ToInt32, 1)
            show()
            ' The real output is restored before the Using closes the file; the child holds its
            ' own inherited descriptor, so it can keep writing after this stream is closed.
            dup2(stdout, 1)
        End Using
        ' The viewer runs on its own, so its output may come late. This polls until the viewer's
        ' last line, the one with 名前, shows up or 30 seconds pass, then returns whatever was
        ' written.
        Dim waited As Stopwatch = Stopwatch.StartNew
        While Not File.ReadAllText(printed).Contains("名前") AndAlso waited.Elapsed.TotalSeconds < 30
            Threading.Thread.Sleep(100)
        End While
        Return File.ReadAllText(printed)
    End Function

    ''' <summary>Runs action while a timer closes each message box it shows; returns how many it showed.</summary>
    Private Shared Function messageBoxes(ByVal action As Action) As Integer
        ' A set, so a box still open on a later tick is counted once.
        Dim shown As New HashSet(Of Form)
        ' A Windows Forms timer ticks through the message loop, and a modal message box runs a
        ' loop of its own, so the ticks keep coming while action waits in the box.
        Dim closer As New Timer With {.Interval = 100}
        AddHandler closer.Tick, Sub()
                                    ' Boxes are picked out of the open forms by that type name;
                                    ' ToArray copies the list first, as closing a form changes
                                    ' OpenForms.
                                    For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType.Name = "MessageBoxForm").ToArray
                                        shown.Add(box)
                                        box.Close()
                                    Next
                                End Sub
        closer.Start()
        action()
        ' Stopped right after action, so no box shown later is closed or counted.
        closer.Stop()
        Return shown.Count
    End Function

    <Fact>
    Public Sub EditVerbOpensTheEditorOnTheNodeWithRRunning()
        m_folder.mergeNode("VAP")
        Dim seen As String = Nothing
        ' start runs the edit verb, which does not return while the editor is open. This timer,
        ' ticking in the editor's message loop, finds the form, runs one command, records the
        ' script and messages, and cancels so that the verb can return.
        Dim opener As New Timer With {.Interval = 300}
        AddHandler opener.Tick, Sub()
                                    Dim editor As frmRScript = Application.OpenForms.OfType(Of frmRScript).FirstOrDefault
                                    If editor Is Nothing Then Return
                                    ' Stopped first, so no later tick acts on the editor while the
                                    ' cancel is being handled.
                                    opener.Stop()
                                    editor.TextBoxOneLine.Text = "cat('R is', 'running')"
                                    EditorSession.press(editor.TextBoxOneLine, Keys.Enter)
                                    seen = editor.TextBoxScript.Text & vbLf & editor.RichTextBoxMessage.Text
                                    editor.ButtonCancel.PerformClick()
                                End Sub
        opener.Start()
        ' Main's exit code 0 means the verb succeeded.
        Assert.Equal(0, m_folder.start("edit", 1, "a.vdt", "b.vdt"))
        Assert.Contains("result <- merge(a, b, by=""id"")", seen)
        Assert.Contains("R is running", seen)
        Assert.False(File.Exists(m_folder.at("vdmNode1.ifo.editing")))

        Dim path As String = Environment.GetEnvironmentVariable("PATH")
        ' With PATH empty, the R executable, which is started by name, cannot be found, so the
        ' editor gets no R and the verb fails with exit code 1.
        Environment.SetEnvironmentVariable("PATH", "")
        Try
            Assert.Equal(1, m_folder.start("edit", 1, "a.vdt", "b.vdt"))
        Finally
            Environment.SetEnvironmentVariable("PATH", path)
        End Try
        Assert.Contains("Rの起動に失敗しました。", m_folder.Printed)
        Assert.False(File.Exists(m_folder.at("vdmNode1.ifo.editing")))
    End Sub

    <Fact>
    Public Sub LoadDataPutsTheInputsIntoRUnderTheGridNames()
        m_folder.mergeNode("VAP")
        Using editor As New EditorSession(m_folder, True, "a.vdt", "b.vdt")
            ' Load puts each input into R under its name in the input grid, so the one-line
            ' command can refer to a and b.
            editor.Form.ButtonLoad.PerformClick()
            editor.oneLine("cat(nrow(a), names(b))")
            Assert.Contains("3 id y", editor.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub RunSavesTheResultAndAnRErrorKeepsTheOldOne()
        m_folder.mergeNode("VAP")
        Using editor As New EditorSession(m_folder, True, "a.vdt", "b.vdt")
            ' F5 runs the script on the inputs and writes the node's result file, and the host is
            ' told there is a result.
            editor.press(Keys.F5)
            Assert.Equal(NodeFolder.Merged, m_folder.lines("vdmNode1.result.vdt"))
            Assert.Contains("ノード1: 結果あり", editor.HostPrinted)

            ' A script that fails in R: the message pane gets R's error, and the result file keeps
            ' the earlier rows.
            editor.Form.TextBoxScript.Text = "result <- nosuchfunction(a)"
            editor.clickMenu("ToolStripMenuItemRun")
            Assert.Contains("could not find function ""nosuchfunction""", editor.Messages)
            Assert.Equal(NodeFolder.Merged, m_folder.lines("vdmNode1.result.vdt"))

            ' The saved script did not make that result.
            editor.press(Keys.Control Or Keys.S)
            Assert.False(File.Exists(m_folder.at("vdmNode1.result.vdt")))
        End Using
    End Sub

    <Fact>
    Public Sub EditorRunsThroughRtermToo()
        m_folder.useRterm()
        m_folder.mergeNode("VAP")
        Using editor As New EditorSession(m_folder, False, "a.vdt", "b.vdt")
            ' Here the editor reaches R through clsRInterfaceVAP rather than the VRP interface.
            editor.Form.ButtonRun.PerformClick()
            Assert.Equal(NodeFolder.Merged, m_folder.lines("vdmNode1.result.vdt"))

            ' q() ends that R from inside, so the command after Restart prints only if Restart
            ' started a new one.
            editor.oneLine("q()")
            editor.Form.ButtonRestart.PerformClick()
            editor.oneLine("cat('R is back')")
            Assert.Contains("R is back", editor.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub CtrlRRunsTheWholeTextAndCtrlEnterTheSelection()
        m_folder.mergeNode("VAP")
        Using editor As New EditorSession(m_folder, True)
            Dim script As Sgry.Azuki.WinForms.AzukiControl = editor.Form.TextBoxScript
            script.Text = "print('whole')" & vbCrLf & "print('part')"
            ' With an empty selection, Ctrl+R still runs the whole text, both lines.
            script.SetSelection(0, 0)
            editor.press(Keys.Control Or Keys.R)
            Assert.Contains("[1] ""whole""", editor.Messages)
            Assert.Contains("[1] ""part""", editor.Messages)

            ' Cleared so that the next checks see only what the selection run printed.
            editor.Form.RichTextBoxMessage.Text = ""
            ' GetLineHeadIndex(1) is the index after the first line feed. "print('whole')" is 14
            ' characters, with CR at 14 and LF at 15, so the selection runs from 16 to 29, exactly
            ' "print('part')".
            script.SetSelection(script.GetLineHeadIndex(1), script.Text.Length)
            editor.press(Keys.Control Or Keys.Enter)
            Assert.Contains("[1] ""part""", editor.Messages)
            Assert.DoesNotContain("whole", editor.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub OneLineBoxRunsAndWalksItsHistory()
        m_folder.mergeNode("VAP")
        Using editor As New EditorSession(m_folder, True)
            Dim box As TextBox = editor.Form.TextBoxOneLine
            ' Enter in the box and the button both run the text and empty the box.
            editor.oneLine("cat('first')")
            box.Text = "cat('second')"
            editor.Form.ButtonOneLine.PerformClick()
            Assert.Contains("first", editor.Messages)
            Assert.Contains("second", editor.Messages)
            Assert.Equal("", box.Text)

            ' Up steps back from the newest command; Down steps forward, and past the newest the
            ' box is empty again.
            EditorSession.press(box, Keys.Up)
            Assert.Equal("cat('second')", box.Text)
            EditorSession.press(box, Keys.Up)
            Assert.Equal("cat('first')", box.Text)
            EditorSession.press(box, Keys.Down)
            Assert.Equal("cat('second')", box.Text)
            EditorSession.press(box, Keys.Down)
            Assert.Equal("", box.Text)
        End Using
    End Sub

    <Fact>
    Public Sub RestartStartsAFreshR()
        m_folder.mergeNode("VAP")
        Using editor As New EditorSession(m_folder, True)
            editor.oneLine("x <- 5")
            editor.Form.ButtonRestart.PerformClick()
            ' A new R has no x, so exists gives FALSE: the old session's objects are gone.
            editor.oneLine("cat('x exists:', exists('x'))")
            Assert.Contains("x exists: FALSE", editor.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub CtrlSWritesTheNodeFile()
        Dim ifo As String = m_folder.mergeNode("VAP")
        Using editor As New EditorSession(m_folder, True)
            editor.Form.TextBoxScript.Text = "result <- a" & vbCrLf & "result$z <- 1"
            editor.press(Keys.Control Or Keys.S)
            ' The node file is read back through a new clsRScriptParameter, so this checks what
            ' was written, line breaks included.
            Assert.Equal("result <- a" & vbCrLf & "result$z <- 1", New clsRScriptParameter(ifo).m_script)
            Assert.Contains("スクリプトを保存しました。", editor.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub OkSavesReportsTheTablesAndCloses()
        Dim ifo As String = m_folder.mergeNode("VAP")
        Using editor As New EditorSession(m_folder, True)
            ' A third input name goes straight into the grid's DataTable. F12 then saves all three
            ' names, reports them to the host, whose setIOInfoS prints the 入力/出力 line, and closes
            ' the form.
            CType(editor.Form.DataGridViewInput.DataSource, DataTable).Rows.Add("c")
            editor.press(Keys.F12)
            Assert.Equal({"a", "b", "c"}, New clsRScriptParameter(ifo).m_inputTable)
            Assert.Contains("入力: a,b,c  出力: result", editor.HostPrinted)
            Assert.True(editor.Form.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub CancelForgetsOnlyAResultThatTheSavedScriptDidNotMake()
        m_folder.mergeNode("VAP")
        Using editor As New EditorSession(m_folder, True)
            ' Ctrl+Q cancels, and the host is told to forget the node's result.
            editor.press(Keys.Control Or Keys.Q)
            Assert.True(editor.Form.IsDisposed)
            Assert.Contains("ノード1: 結果を消去しました", editor.HostPrinted)
        End Using

        ' The second session starts with a result file already there and changes nothing, so
        ' Cancel must leave that file alone.
        File.WriteAllLines(m_folder.at("vdmNode1.result.vdt"), NodeFolder.Merged)
        Using editor As New EditorSession(m_folder, True)
            editor.Form.ButtonCancel.PerformClick()
            Assert.DoesNotContain("結果を消去しました", editor.HostPrinted)
            Assert.True(File.Exists(m_folder.at("vdmNode1.result.vdt")))
        End Using
    End Sub

    <Fact>
    Public Sub SearchWindowFindsReplacesAndOpensAgain()
        m_folder.mergeNode("VAP")
        Using editor As New EditorSession(m_folder, True)
            Dim script As Sgry.Azuki.WinForms.AzukiControl = editor.Form.TextBoxScript
            script.Text = "a <- 1" & vbCrLf & "b <- a + a + a"
            ' The caret is at the top, so findNext searches from the selection's end, 0, and
            ' selects the "a" at 0.
            script.SetSelection(0, 0)
            editor.press(Keys.Control Or Keys.F)
            Dim search As frmSearchRScript = Application.OpenForms.OfType(Of frmSearchRScript).Single
            Assert.True(search.Visible)

            search.TextBoxSearch.Text = "a"
            search.TextBoxReplace.Text = "z"
            search.ButtonFindNext.PerformClick()
            Assert.Equal("a", script.GetSelectedText)
            search.ButtonReplace.PerformClick()
            Assert.Equal("z <- 1" & vbCrLf & "b <- a + a + a", script.Text)
            Assert.Equal(script.GetLineHeadIndex(1) + 5, script.SelectionStart)
            ' Replace All counts matches by length: removing the three one-character "a"s shortens
            ' the text by 3, and 3 \ 1 = 3.
            search.ButtonReplaceAll.PerformClick()
            Assert.Equal("z <- 1" & vbCrLf & "b <- z + z + z", script.Text)
            Assert.Equal("3 件置換しました。", search.LabelMessage.Text)
            ' No "a" is left anywhere, even after wrapping to the top, so the not-found message
            ' shows.
            search.ButtonFindNext.PerformClick()
            Assert.Equal("「a」が見つかりません。", search.LabelMessage.Text)

            ' Close from the button arrives as UserClosing, which the window cancels and turns
            ' into Hide, so the menu item shows the same instance again.
            search.ButtonClose.PerformClick()
            Assert.False(search.Visible)
            editor.clickMenu("ToolStripMenuItemSearch")
            Assert.True(search.Visible)
            Assert.Same(search, Application.OpenForms.OfType(Of frmSearchRScript).Single)
            ' Hiding kept the window alive, so it is disposed here explicitly.
            search.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub F2AndF3CommentAndUncommentTheSelectedLines()
        m_folder.mergeNode("VAP")
        Using editor As New EditorSession(m_folder, True)
            Dim script As Sgry.Azuki.WinForms.AzukiControl = editor.Form.TextBoxScript
            script.Text = "a <- 1" & vbCrLf & "b <- 2" & vbCrLf & "c <- 3"
            script.SetSelection(2, 10)
            editor.press(Keys.F2)
            Assert.Equal("#a <- 1" & vbCrLf & "#b <- 2" & vbCrLf & "c <- 3", script.Text)
            Assert.Equal("<- 1" & vbCrLf & "#b ", script.GetSelectedText)
            ' F3 takes the # back off the same two lines.
            editor.press(Keys.F3)
            Assert.Equal("a <- 1" & vbCrLf & "b <- 2" & vbCrLf & "c <- 3", script.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ShowResultStartsTheViewerOnTheResultTables()
        m_folder.mergeNode("VAP")
        Using editor As New EditorSession(m_folder, True, "a.vdt", "b.vdt")
            ' Before any run there is no result to view, so only a message appears.
            editor.Form.ButtonViewTable.PerformClick()
            Assert.Contains("出力結果がないため結果表示できません。", editor.Messages)

            editor.press(Keys.F5)
            ' F6 starts the viewer as a process of its own, so its printing reaches descriptor 1
            ' and viewerOutput catches it. The table it receives is the host's output file for the
            ' name result.
            Dim viewer As String = viewerOutput(Sub() editor.press(Keys.F6))
            Assert.Contains("gv2client キャプション: Rスクリプト1 --- データ&グラフビュー", viewer)
            Assert.Contains("gv2client テーブル: " & m_folder.at("vdmNode1.result.vdt"), viewer)
            Assert.Contains("gv2client 名前: result", viewer)
        End Using
    End Sub

    <Fact>
    Public Sub HelpAsksTheHost()
        m_folder.mergeNode("VAP")
        Using editor As New EditorSession(m_folder, True)
            editor.Form.ButtonHelp.PerformClick()
            ' setIOInfo_v2 also printed a ヘルプ line during setup. Only the last non-empty line,
            ' trimmed of any CR, proves that the button called showHelp.
            Assert.Contains("ヘルプ: 9124", editor.HostPrinted.Split({vbLf}, StringSplitOptions.None).Last(Function(l) l <> "").Trim)
        End Using
    End Sub

    <Fact>
    Public Sub TopMostCheckBoxKeepsTheWindowOnTop()
        m_folder.mergeNode("VAP")
        Using editor As New EditorSession(m_folder, True)
            ' The checkbox drives the form's TopMost both ways.
            editor.Form.CheckBoxTopMost.Checked = True
            Assert.True(editor.Form.TopMost)
            editor.Form.CheckBoxTopMost.Checked = False
            Assert.False(editor.Form.TopMost)
        End Using
    End Sub

    <Fact>
    Public Sub OutputTypeROnlyInRServerMode()
        m_folder.mergeNode("R")
        Using editor As New EditorSession(m_folder, True)
            ' With the R-server interface, both formats are offered and the node's saved R is
            ' kept.
            Assert.Equal({"VAP", "R"}, editor.Form.ComboBoxOutputFormat.Items.Cast(Of String))
            Assert.Equal("R", editor.Form.ComboBoxOutputFormat.Text)
        End Using
        ' With Rterm and the VAP interface, only VAP is offered, and the same node shows VAP.
        m_folder.useRterm()
        Using editor As New EditorSession(m_folder, False)
            Assert.Equal({"VAP"}, editor.Form.ComboBoxOutputFormat.Items.Cast(Of String))
            Assert.Equal("VAP", editor.Form.ComboBoxOutputFormat.Text)
        End Using
    End Sub

    <Fact>
    Public Sub GridNamesRefuseDotsCommasAndFileNameCharacters()
        m_folder.mergeNode("VAP")
        Using editor As New EditorSession(m_folder, True)
            Dim refused = Function(grid As DataGridView, name As String) As Boolean
                              ' The event args' constructor is not public, so reflection builds
                              ' them for column 0, row 0 and the given name.
                              Dim e As DataGridViewCellValidatingEventArgs = CType(Activator.CreateInstance(GetType(DataGridViewCellValidatingEventArgs), _
                                  BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance, Nothing, New Object() {0, 0, name}, Nothing), DataGridViewCellValidatingEventArgs)
                              ' OnCellValidating raises CellValidating, so the form's own handler
                              ' judges the name; any box it shows is closed and counted.
                              Dim boxes As Integer = messageBoxes(Sub() GetType(DataGridView).GetMethod("OnCellValidating", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {e}))
                              ' A refused name shows exactly one message box, and an accepted one
                              ' shows none.
                              Assert.Equal(If(e.Cancel, 1, 0), boxes)
                              Return e.Cancel
                          End Function
            Assert.True(refused(editor.Form.DataGridViewOutput, "a.b"))
            Assert.True(refused(editor.Form.DataGridViewOutput, "a,b"))
            Assert.True(refused(editor.Form.DataGridViewOutput, "a/b"))
            Assert.False(refused(editor.Form.DataGridViewOutput, "a_b"))
            ' The input grid is laxer: it refuses commas but takes dots, which the output grid
            ' refuses.
            Assert.True(refused(editor.Form.DataGridViewInput, "a,b"))
            Assert.False(refused(editor.Form.DataGridViewInput, "a.b"))
        End Using
    End Sub

    <Fact>
    Public Sub CtrlCAndCtrlXCopyFromTheMessagePane()
        m_folder.mergeNode("VAP")
        Using editor As New EditorSession(m_folder, True)
            editor.oneLine("cat('copy me')")
            Dim pane As RichTextBox = editor.Form.RichTextBoxMessage
            pane.Select(pane.Text.IndexOf("copy me"), 7)
            EditorSession.press(pane, Keys.Control Or Keys.C)
            Assert.Equal("copy me", Clipboard.GetText)
            pane.Select(pane.Text.IndexOf("copy"), 4)
            ' Ctrl+X in the pane copies like Ctrl+C and leaves the text in place.
            EditorSession.press(pane, Keys.Control Or Keys.X)
            Assert.Equal("copy", Clipboard.GetText)
            Assert.Contains("copy me", pane.Text)
        End Using
    End Sub

    <Fact>
    Public Sub WindowSizePositionAndFontSizeAreKept()
        m_folder.mergeNode("VAP")
        Using editor As New EditorSession(m_folder, True)
            ' Values set in one session must come back in the next, which builds a new frmRScript.
            editor.Form.Size = New Size(700, 450)
            editor.Form.Location = New Point(30, 40)
            editor.Form.NumericUpDownNotNullFontSize.Value = 12
        End Using
        Using editor As New EditorSession(m_folder, True)
            Assert.Equal(New Size(700, 450), editor.Form.Size)
            Assert.Equal(New Point(30, 40), editor.Form.Location)
            Assert.Equal(12.0F, editor.Form.TextBoxScript.Font.Size)
        End Using
    End Sub

    <Fact>
    Public Sub MessagePaneKeepsTheLast200Lines()
        m_folder.mergeNode("VAP")
        Using editor As New EditorSession(m_folder, True)
            ' 250 lines go into a pane that EditorSession set to keep 200. The range allows a few
            ' lines of other text, and "1", the first line, must be gone while "250" stays. Lines
            ' are matched whole, so "10" or "100" do not count as "1".
            editor.oneLine("cat(1:250, sep='\n')")
            Dim lines As String() = editor.Form.RichTextBoxMessage.Lines
            Assert.InRange(lines.Length, 190, 200)
            Assert.Contains("250", lines)
            Assert.DoesNotContain("1", lines)
        End Using
    End Sub
End Class
