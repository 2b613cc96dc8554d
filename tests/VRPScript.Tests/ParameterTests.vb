''' <summary>
''' Checks how clsRScriptParameter saves and loads a node file. The test sets the script, tables and
''' output type, calls writeIfo, and builds a new parameter from m_ifoPath. It expects every field
''' to read back the same and compareRScript to match the two. A path with no file gives the
''' defaults "result &lt;- input", input, result and VAP, or R when True is passed.
''' clsRInterfaceVAP.initIfo writes a default file whose script reads back as "result = input". Each
''' test instance gets its own random temp folder.
''' </summary>
Public Class ParameterTests
    Private ReadOnly m_dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    <Fact>
    Public Sub WrittenNodeFileReadsBack()
        Dim written As New clsRScriptParameter(Nothing)
        written.m_ifoPath = Path.Combine(m_dir, "vdmNode1.ifo")
        written.m_script = "x <- 1" & vbCrLf & "result <- merge(a, b)"
        written.m_inputTable = {"a", "b"}
        written.m_outputTable = {}
        written.m_outputType = "R"
        written.writeIfo()

        Dim read As New clsRScriptParameter(written.m_ifoPath)
        Assert.Equal(written.m_script, read.m_script)
        Assert.Equal({"a", "b"}, read.m_inputTable)
        Assert.Empty(read.m_outputTable)
        Assert.Equal("R", read.m_outputType)
        Assert.True(read.compareRScript(written))
    End Sub

    <Fact>
    Public Sub MissingNodeFileGivesDefaults()
        Dim missing As String = Path.Combine(m_dir, "none.ifo")
        Dim plain As New clsRScriptParameter(missing)
        Assert.Equal("result <- input", plain.m_script)
        Assert.Equal({"input"}, plain.m_inputTable)
        Assert.Equal({"result"}, plain.m_outputTable)
        Assert.Equal("VAP", plain.m_outputType)
        Assert.Equal("R", New clsRScriptParameter(missing, True).m_outputType)
    End Sub

    <Fact>
    Public Sub InitIfoWritesADefaultNodeFile()
        Dim ifo As String = Path.Combine(m_dir, "vdmNode2.ifo")
        Dim rInterface As New clsRInterfaceVAP(New VmsHost(ifo, {}), False)
        rInterface.initIfo(ifo)
        Dim read As New clsRScriptParameter(ifo, True)
        Assert.Equal("result = input", read.m_script)
        Assert.Equal({"input"}, read.m_inputTable)
        Assert.Equal({"result"}, read.m_outputTable)
        Assert.Equal("VAP", read.m_outputType)
    End Sub
End Class
