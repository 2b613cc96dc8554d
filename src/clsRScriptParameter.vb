''' <summary>
''' Holds the node's script settings (script text, input and output table names, output type) and
''' reads and writes them in the ifo file using code page 932.
''' </summary>
Public Class clsRScriptParameter
    Public m_ifoPath As String = ""
    ''' <summary>
    ''' With these defaults, a new node runs "result &lt;- input" with one input "input", one output
    ''' "result" and output type "VAP".
    ''' </summary>
    Public m_script As String = "result <- input"
    Public m_inputTable() As String = New String() {"input"}
    Public m_outputTable() As String = New String() {"result"}
    Public m_outputType As String = "VAP"

    ''' <summary>
    ''' When the ifo file is missing, the defaults stay in place, and isVRP switches the output type
    ''' to "R".
    ''' </summary>
    Public Sub New(ByVal ifoPath As String, Optional ByVal isVRP As Boolean = False)
        If Not Me.readIfo(ifoPath, isVRP) Then
            If isVRP Then
                m_outputType = "R"
            End If
        End If
    End Sub

    ''' <summary>
    ''' When isVRP is False, m_outputType keeps its current value instead of returning to "VAP".
    ''' </summary>
    Private Sub reset(Optional ByVal isVRP As Boolean = False)
        m_ifoPath = ""
        m_script = "result <- input"
        m_inputTable = New String() {"input"}
        m_outputTable = New String() {"result"}
        If isVRP Then
            m_outputType = "R"
        End If
    End Sub


    ''' <summary>
    ''' Skips the first line as a header and then splits each line at "=" by field name. The 定義 key
    ''' starts the script block: the line after it is skipped and the lines up to $$$end are joined
    ''' with CRLF. Unknown keys are ignored. It returns False only when the path is Nothing or the
    ''' file is missing.
    ''' </summary>
    Public Function readIfo(ByVal ifoPath As String, Optional ByVal isVRP As Boolean = False) As Boolean
        If ifoPath Is Nothing OrElse Not IO.File.Exists(ifoPath) Then
            Me.reset(isVRP)
            m_ifoPath = ifoPath
            Return False
        End If
        m_ifoPath = ifoPath

        m_script = ""
        Dim token As String
        Dim line As String = ""
        Dim reader As New IO.StreamReader(ifoPath, System.Text.Encoding.GetEncoding(932))
        reader.ReadLine() 'set aside "## R-Script"
        While Not line Is Nothing
            line = reader.ReadLine()
            ' At end of file, line is Nothing, which VB compares equal to "", so the loop
            ' continues and its condition then ends it.
            If line = "" Then Continue While

            ' Only params(1) is used, so a value that contains "=" is cut at its first "=".
            Dim params() As String = Split(line, "=")
            token = params(0)

            Select Case token

            Case "入力テーブル名"
                If params(1) = "" Then
                    m_inputTable = New String() {}
                Else
                    ' For example, "a,b" gives {"a","b"}; an empty value gives an empty array,
                    ' meaning no tables.
                    m_inputTable = Split(params(1), ",")
                End If

            Case "出力テーブル名"
                If params(1) = "" Then
                    m_outputTable = New String() {}
                Else
                    m_outputTable = Split(params(1), ",")
                End If

            Case "出力データ形式"
                If params(1) = "" Then
                    m_outputType = ""
                Else
                    m_outputType = params(1)
                End If

            Case "定義"
                reader.ReadLine()
                Dim scriptLine As String = reader.ReadLine()
                While Not scriptLine Is Nothing
                    If scriptLine = "$$$end" Then
                        Exit While
                    End If
                    m_script &= vbCrLf & scriptLine
                    scriptLine = reader.ReadLine
                End While
                ' Every line was prefixed with CRLF, so the first two characters are dropped;
                ' lines "x<-1" and "y<-2" become x<-1 CRLF y<-2.
                If m_script.Length > 1 Then
                    m_script = m_script.Substring(2)
                End If
            End Select
        End While
        reader.Close()
        Return True
    End Function
    ''' <summary>
    ''' Deletes the files in the same directory that match "&lt;head&gt;.*.ifo", where head is the
    ''' name up to its first dot. It then rewrites the ifo with fixed header lines and the current
    ''' fields.
    ''' </summary>
    Public Function writeIfo() As Boolean
        Dim ifoInfo As New IO.FileInfo(m_ifoPath)
        Dim dirname As String = ifoInfo.DirectoryName
        Dim basename As String = ifoInfo.Name
        Dim head As String = basename.Split(New Char() {"."c})(0)
        Dim exp As String = head & ".*.ifo"
        Dim oldConverted() As String = System.IO.Directory.GetFiles(dirname, exp)
        For Each f As String In oldConverted
            IO.File.Delete(IO.Path.Combine(dirname, f))
        Next
        Dim inputTString As String = Join(m_inputTable, ",")
        Dim outputTString As String = Join(m_outputTable, ",")
        Dim writer As New IO.StreamWriter(m_ifoPath, False, System.Text.Encoding.GetEncoding(932))
        ' The script's CRLFs are first turned into LF, so the final LF-to-CRLF replace gives
        ' uniform CRLF line endings without doubled CRs.
        Dim ifoContent As String = _
<ifo>## R-Script
function=prjCommonActiveX.clsStart:VRPScript.RScript
key=0
icon_name=RScript
memo=RScript
関数名=RScript
タイプ=R-スクリプト
入力テーブル名=<%= inputTString %>
出力テーブル名=<%= outputTString %>
出力データ形式=<%= m_outputType %>
定義=
$$$start
<%= m_script.Replace(vbCrLf, vbLf) %>
$$$end
</ifo>.Value.Replace(vbLf, vbCrLf)

        writer.Write(ifoContent)
        writer.Close()
        Return True
    End Function

    ''' <summary>
    ''' Compares the script, the input and output table names in order, and the output type, but not
    ''' the ifo path. Nothing gives False.
    ''' </summary>
    Public Function compareRScript(ByVal RScript As clsRScriptParameter) As Boolean
        If RScript Is Nothing Then
            Return False
        End If
        If m_script <> RScript.m_script Or _
            m_inputTable.Count <> RScript.m_inputTable.Count Or _
            m_outputTable.Count <> RScript.m_outputTable.Count Then
            Return False
        End If
        If m_inputTable.Count > 0 Then
            For i As Integer = 0 To m_inputTable.Count - 1
                If m_inputTable(i) <> RScript.m_inputTable(i) Then
                    Return False
                End If
            Next
        End If

        If m_outputTable.Count > 0 Then
            For j As Integer = 0 To m_outputTable.Count - 1
                If m_outputTable(j) <> RScript.m_outputTable(j) Then
                    Return False
                End If
            Next
        End If

        If m_outputType <> RScript.m_outputType Then
            Return False
        End If
        Return True
    End Function
End Class
