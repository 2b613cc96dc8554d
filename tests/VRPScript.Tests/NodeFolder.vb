<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A temp folder with two input tables that share the column id, where nodes are written with the
''' plug-in's own node file writer and the host stand-in is started as a user starts it.
''' </summary>
Public Class NodeFolder
    Public ReadOnly Dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    ''' <summary>The rows of a and b merged by id, as the merge node writes them.</summary>
    Public Shared ReadOnly Merged As String() = {"id" & vbTab & "x" & vbTab & "記号", "1" & vbTab & "10" & vbTab & "A", "2" & vbTab & "20" & vbTab & "B"}
    ''' <summary>What the host printed in the last start.</summary>
    Public Printed As String

    Public Sub New()
        File.WriteAllText(at("a.vdt"), "id" & vbTab & "x" & vbLf & "1" & vbTab & "10" & vbLf & "2" & vbTab & "20" & vbLf & "3" & vbTab & "30" & vbLf)
        File.WriteAllText(at("b.vdt"), "id" & vbTab & "y" & vbLf & "1" & vbTab & "A" & vbLf & "2" & vbTab & "B" & vbLf & "4" & vbTab & "D" & vbLf)
    End Sub

    Public Function at(ByVal name As String) As String
        Return Path.Combine(Dir, name)
    End Function

    Public Function node(ByVal key As Integer, ByVal inputs As String, ByVal outputs As String, ByVal type As String, ByVal script As String) As String
        Dim parameter As New clsRScriptParameter(Nothing)
        parameter.m_ifoPath = at("vdmNode" & key & ".ifo")
        parameter.m_inputTable = inputs.Split({","c}, StringSplitOptions.RemoveEmptyEntries)
        parameter.m_outputTable = outputs.Split({","c}, StringSplitOptions.RemoveEmptyEntries)
        parameter.m_outputType = type
        parameter.m_script = script
        parameter.writeIfo()
        Return parameter.m_ifoPath
    End Function

    ''' <summary>The merge node 1: a and b joined by id into result, with Japanese text in its script.</summary>
    Public Function mergeNode(ByVal type As String) As String
        Return node(1, "a,b", "result", type, "# id で結合" & vbCrLf & "result <- merge(a, b, by=""id"")" & vbCrLf & "names(result)[3] <- ""記号""")
    End Function

    ''' <summary>The lines of a file that R or the plug-in wrote in the folder, in code page 932.</summary>
    Public Function lines(ByVal name As String) As String()
        Return File.ReadAllLines(at(name), Text.Encoding.GetEncoding(932))
    End Function

    ''' <summary>Starts the host stand-in on vdmNode&lt;key&gt;.ifo; returns its exit code.</summary>
    Public Function start(ByVal verb As String, ByVal key As Integer, ParamArray inputs() As String) As Integer
        Dim console As TextWriter = System.Console.Out
        Dim output As New StringWriter
        System.Console.SetOut(output)
        Try
            Return Program.Main({verb, at("vdmNode" & key & ".ifo")}.Concat(inputs.Select(AddressOf at)).ToArray)
        Finally
            System.Console.SetOut(console)
            Printed = output.ToString
        End Try
    End Function

    ''' <summary>Makes the node run through Rterm.exe: the third line of the user file lists other add-ons only.</summary>
    Public Sub useRterm()
        Directory.CreateDirectory(at("SimultaneousRun"))
        File.WriteAllLines(Path.Combine(at("SimultaneousRun"), "user." & Environment.UserName), {"user", "0", "Other Addon"})
    End Sub
End Class
