''' <summary>The host's calls on RScript, through the host stand-in as a user starts it.</summary>
Public Class HostTests
    ''' <summary>
    ''' xUnit creates a new class instance for each test, so every test starts with its own temp
    ''' folder holding only a.vdt and b.vdt.
    ''' </summary>
    Private ReadOnly m_folder As New NodeFolder

    <Fact>
    Public Sub RegisterMovesAConvertedNodeFileAndReportsItsTables()
        ' The node file is placed under the name vdmNode1.x.ifo. After a menu start, the asserts
        ' expect it at vdmNode1.ifo, with its a,b inputs and result output printed.
        File.Move(m_folder.mergeNode("VAP"), m_folder.at("vdmNode1.x.ifo"))
        Assert.Equal(0, m_folder.start("menu", 1))
        Assert.True(File.Exists(m_folder.at("vdmNode1.ifo")))
        Assert.Contains("入力: a,b  出力: result", m_folder.Printed)
        Assert.Contains("アイコン: VRP_R-script.ico  ヘルプ: 9124", m_folder.Printed)
    End Sub

    <Fact>
    Public Sub MenuListsItsFourEntries()
        Assert.Equal(0, m_folder.start("menu", 1))
        ' Carriage returns are removed so the check holds for either line ending. Each entry
        ' prints its number, label and 表示 or 非表示, and entry 12 has an empty label.
        Assert.Contains("11 編集 表示" & vbLf & "13 パラメータの消去 非表示" & vbLf & "17 Rソースエクスポート 表示" & vbLf & "12  非表示", m_folder.Printed.Replace(vbCr, ""))
    End Sub

    <Fact>
    Public Sub RunMergesTwoInputsThroughTheRServer()
        m_folder.mergeNode("VAP")
        Assert.Equal(0, m_folder.start("run", 1, "a.vdt", "b.vdt"))
        ' Only ids 1 and 2 appear in both a and b, so a's id 3 and b's id 4 drop out. The script
        ' renames the third column, y, to 記号.
        Assert.Equal(NodeFolder.Merged, m_folder.lines("vdmNode1.result.vdt"))
    End Sub

    <Fact>
    Public Sub RunMergesTwoInputsThroughRterm()
        ' The user file lists only other add-ons, which sends this run through Rterm.exe instead
        ' of the R server.
        m_folder.useRterm()
        m_folder.mergeNode("VAP")
        Assert.Equal(0, m_folder.start("run", 1, "a.vdt", "b.vdt"))
        Assert.Equal(NodeFolder.Merged, m_folder.lines("vdmNode1.result.vdt"))

        ' More messages than a pipe holds, before the end of the script's output.
        m_folder.node(2, "a", "result", "VAP", "for (i in 1:200) message(strrep('x', 1000))" & vbCrLf & "result <- a")
        ' The start runs on a task with a 60 second bound. About 200 KB of messages go to the
        ' output, so a run that blocks on the full pipe fails the test instead of hanging it.
        Dim run As Task(Of Integer) = Task.Run(Function() m_folder.start("run", 2, "a.vdt"))
        Assert.True(run.Wait(60000))
        Assert.Equal(0, run.Result)
    End Sub

    <Fact>
    Public Sub RObjectOutputIsReadByTheNextNode()
        ' With output type R, the run also stores result as an .rdata file next to the .vdt file.
        m_folder.mergeNode("R")
        Assert.Equal(0, m_folder.start("run", 1, "a.vdt", "b.vdt"))
        Assert.True(File.Exists(m_folder.at("vdmNode1.result.rdata")))
        ' Node 2 reads node 1's .vdt output. Of the merged x values 10 and 20, only 20 is greater
        ' than 10, so the expected lines are the header and Merged(2).
        m_folder.node(2, "input", "picked", "VAP", "picked <- input[input$x > 10, ]")
        Assert.Equal(0, m_folder.start("run", 2, "vdmNode1.result.vdt"))
        Assert.Equal({NodeFolder.Merged(0), NodeFolder.Merged(2)}, m_folder.lines("vdmNode2.picked.vdt"))
    End Sub

    <Fact>
    Public Sub RErrorFailsTheRunAndPrintsRsMessage()
        m_folder.node(1, "a", "result", "VAP", "result <- nosuchfunction(a)")
        ' An R error gives exit code 1. R's own message reaches the printed output, and no output
        ' table is written.
        Assert.Equal(1, m_folder.start("run", 1, "a.vdt"))
        Assert.Contains("could not find function ""nosuchfunction""", m_folder.Printed)
        Assert.False(File.Exists(m_folder.at("vdmNode1.result.vdt")))
    End Sub

    <Fact>
    Public Sub RunIsSkippedWhileTheNodeIsEdited()
        ' mergeNode returns the node file path, so the .editing marker sits beside vdmNode1.ifo.
        ' The exit code is not checked, only that the run never starts.
        File.WriteAllText(m_folder.mergeNode("VAP") & ".editing", "now editing")
        m_folder.start("run", 1, "a.vdt", "b.vdt")
        Assert.DoesNotContain("Rスクリプト実行開始", m_folder.Printed)
        Assert.False(File.Exists(m_folder.at("vdmNode1.result.vdt")))
    End Sub

    <Fact>
    Public Sub ExportWritesTheRScriptOfAnRNodeOnly()
        m_folder.mergeNode("VAP")
        ' Export of a VAP-type node returns 1 and writes no .R file.
        Assert.Equal(1, m_folder.start("export", 1, "a.vdt", "b.vdt"))
        Assert.False(File.Exists(m_folder.at("vdmNode1.R")))

        m_folder.mergeNode("R")
        Assert.Equal(0, m_folder.start("export", 1, "a.vdt", "b.vdt"))
        Assert.Contains("Rスクリプトが(" & m_folder.at("vdmNode1.R") & ")にエクスポートされました", m_folder.Printed)
        Dim script As String() = m_folder.lines("vdmNode1.R")
        ' Skip(1) drops the first line of the export. Then comes one read.vdt line per input with
        ' its full path, followed by the node's script lines unchanged.
        Assert.Equal({"a = read.vdt(""" & m_folder.at("a.vdt") & """)", "b = read.vdt(""" & m_folder.at("b.vdt") & """)", "# id で結合", "result <- merge(a, b, by=""id"")", "names(result)[3] <- ""記号"""}, script.Skip(1))
    End Sub

    <Fact>
    Public Sub ForgetRemovesTheStoredRData()
        m_folder.mergeNode("R")
        m_folder.start("run", 1, "a.vdt", "b.vdt")
        ' Forget removes both the stored .rdata and the .vdt that the run wrote.
        Assert.Equal(0, m_folder.start("forget", 1))
        Assert.False(File.Exists(m_folder.at("vdmNode1.result.rdata")))
        Assert.False(File.Exists(m_folder.at("vdmNode1.result.vdt")))
    End Sub

    <Fact>
    Public Sub FailedStepsStopTheRunWithTheirMessage()
        ' The unclosed parenthesis makes the script fail to parse.
        m_folder.node(1, "a", "result", "VAP", "result <- (a")
        Assert.Equal(1, m_folder.start("run", 1, "a.vdt"))
        Assert.Contains("スクリプトが正しくありません。実行に失敗しました。", m_folder.Printed)

        m_folder.node(1, "a", "result", "VAP", "result <- a")
        ' none.vdt does not exist, so reading the input fails and the run stops.
        Assert.Equal(1, m_folder.start("run", 1, "none.vdt"))
        Assert.Contains("データ読み込みに失敗したため、Rスクリプトの実行を強制終了しました。", m_folder.Printed)

        ' A list result cannot be written as a VAP table, so the write fails and no .vdt is left
        ' behind.
        m_folder.node(1, "a", "result", "VAP", "result <- list(a)")
        Assert.Equal(1, m_folder.start("run", 1, "a.vdt"))
        Assert.Contains("VAPデータの書き込みに失敗しました", m_folder.Printed)
        Assert.False(File.Exists(m_folder.at("vdmNode1.result.vdt")))
    End Sub
End Class
