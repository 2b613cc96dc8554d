' Stand-in for the host's R server helper VRPCore.RUtils, which is not to be had here. The "R server"
' is a real R child process on piped streams; only the members that VRPScript calls are here.
Namespace VRPCore
    Public Class RUtils
        Private Const EndMarker As String = "RUtilsEndOfCommand"
        Private Const ErrorMarker As String = "RUtilsErrorOccurred"
        ''' <summary>First line of a descriptor .vdt, which stands for R objects saved in the .rdata beside it.</summary>
        Private Const DescriptorHeader As String = "#VRP R object"

        ''' <summary>The server that batch runs share; an editor session has one of its own.</summary>
        Private Shared s_server As Process
        Private m_server As Process
        Private m_vmsObj As Object

        Public Sub New(ByVal vmsObj As Object)
            m_vmsObj = vmsObj
        End Sub

        ''' <summary>The channel in use: the process id of its server, 0 while none runs.</summary>
        Public ReadOnly Property RSrvCh() As Integer
            Get
                If m_server Is Nothing OrElse m_server.HasExited Then Return 0
                Return m_server.Id
            End Get
        End Property

        ''' <summary>Takes the shared channel, whose server connectRServerAlways starts when none runs.</summary>
        Public Function setupRSrvCh() As Boolean
            m_server = s_server
            Return True
        End Function

        Public Function connectRServerAlways(ByVal serverCmd As String, ByVal root As String) As Boolean
            If s_server Is Nothing OrElse s_server.HasExited Then s_server = startServer(serverCmd, root)
            m_server = s_server
            Return m_server IsNot Nothing
        End Function

        Public Function connectRServerSpecial(ByVal serverCmd As String, ByVal root As String) As Boolean
            m_server = startServer(serverCmd, root)
            Return m_server IsNot Nothing
        End Function

        Public Function closeRServer(ByVal force As Boolean) As Boolean
            If m_server IsNot Nothing AndAlso Not m_server.HasExited Then
                If force Then
                    m_server.Kill()
                Else
                    m_server.StandardInput.WriteLine("q()")
                End If
                m_server.WaitForExit()
            End If
            If m_server Is s_server Then s_server = Nothing
            m_server = Nothing
            Return True
        End Function

        ''' <summary>
        ''' Starts R in the folder root, with an error handler that marks a failed command on stderr and
        ''' keeps R alive, with files read and written in code page 932 as R on Japanese Windows does, and
        ''' with RVAP loaded from serverCmd.
        ''' </summary>
        Private Shared Function startServer(ByVal serverCmd As String, ByVal root As String) As Process
            Dim p As New Process
            p.StartInfo.FileName = "R"
            p.StartInfo.Arguments = "--no-save --no-restore --no-echo"
            p.StartInfo.UseShellExecute = False
            p.StartInfo.RedirectStandardInput = True
            p.StartInfo.RedirectStandardOutput = True
            p.StartInfo.RedirectStandardError = True
            p.StartInfo.WorkingDirectory = root
            Try
                p.Start()
            Catch ex As Exception
                Return Nothing
            End Try
            Dim setup As RServCommon.RCallResult = run(p, "options(error=function() cat(""" & ErrorMarker & "\n"", file=stderr()))" & vbLf & _
                                                          "options(encoding=""CP932"")" & vbLf & _
                                                          "library(RVAP, lib.loc=""" & serverCmd.Replace("\", "/") & """)")
            If Not setup.Succeeded Then
                p.Kill()
                Return Nothing
            End If
            Return p
        End Function

        ''' <summary>
        ''' Sends the script and then a sentinel to each stream, and reads both streams up to it at once,
        ''' so R never waits on a full pipe. The command is not echoed, so Result holds R's output only.
        ''' </summary>
        Private Shared Function run(ByVal p As Process, ByVal script As String) As RServCommon.RCallResult
            Dim res As New RServCommon.RCallResult
            p.StandardInput.WriteLine(script.Replace(vbCr, ""))
            p.StandardInput.WriteLine("cat(""" & EndMarker & "\n"")")
            p.StandardInput.WriteLine("cat(""" & EndMarker & "\n"", file=stderr())")
            p.StandardInput.Flush()
            Dim errRead As Task(Of Boolean) = Task.Run(Function() readToMarker(p.StandardError, res.Err))
            res.Succeeded = readToMarker(p.StandardOutput, res.Result) And errRead.Result
            If res.Err.RemoveAll(Function(line) line = ErrorMarker) > 0 Then res.Succeeded = False
            Return res
        End Function

        ''' <summary>Adds each line up to the sentinel; False when the stream ends before it.</summary>
        Private Shared Function readToMarker(ByVal reader As StreamReader, ByVal lines As List(Of String)) As Boolean
            Dim line As String = reader.ReadLine()
            While line IsNot Nothing
                If line.EndsWith(EndMarker) Then
                    If line.Length > EndMarker.Length Then lines.Add(line.Substring(0, line.Length - EndMarker.Length))
                    Return True
                End If
                lines.Add(line)
                line = reader.ReadLine()
            End While
            Return False
        End Function

        Public Function execRCommand(ByVal script As String) As RServCommon.RCallResult
            If m_server Is Nothing OrElse m_server.HasExited Then
                Dim res As New RServCommon.RCallResult
                res.Err.Add("R server is not running")
                Return res
            End If
            Return run(m_server, script)
        End Function

        Public Function getIfoPath() As String
            Return m_vmsObj.getMyInfoFile.ToString
        End Function

        Public Function getWorkDir() As String
            Return Path.GetDirectoryName(getIfoPath())
        End Function

        Public Function safeGetRealVdtPath(ByVal vdtPath As String, ByRef realPath As String) As Boolean
            If String.IsNullOrEmpty(vdtPath) OrElse Not File.Exists(vdtPath) Then Return False
            realPath = Path.GetFullPath(vdtPath)
            Return True
        End Function

        ''' <summary>The REnvID, RID and object name that a descriptor holds, or Nothing for a table.</summary>
        Private Shared Function readDescriptor(ByVal vdt As String) As String()
            If String.IsNullOrEmpty(vdt) OrElse Not File.Exists(vdt) Then Return Nothing
            Dim lines() As String = File.ReadAllLines(vdt)
            If lines.Length < 2 OrElse lines(0) <> DescriptorHeader Then Return Nothing
            Return lines(1).Split(ControlChars.Tab)
        End Function

        ''' <summary>
        ''' For each descriptor among vdts, loads its object from the .rdata beside it into
        ''' vrp&lt;RID&gt;[[name]] in this server. True when any of them was R data.
        ''' </summary>
        Public Function realizeRObjByVdt(ByVal vdts() As String, ByRef REnvID As Long, ByRef RIDs() As Integer, _
                                         ByRef names() As String, ByRef isVdt() As Boolean) As Boolean
            ReDim RIDs(vdts.Length - 1)
            ReDim names(vdts.Length - 1)
            ReDim isVdt(vdts.Length - 1)
            Dim found As Boolean = False
            For i As Integer = 0 To vdts.Length - 1
                Dim d() As String = readDescriptor(vdts(i))
                isVdt(i) = d Is Nothing
                If d Is Nothing Then Continue For
                REnvID = CLng(d(0))
                RIDs(i) = CInt(d(1))
                names(i) = d(2)
                Dim rdata As String = Path.ChangeExtension(vdts(i), ".rdata").Replace("\", "/")
                Dim cmd As String = String.Format("if (!exists(""vrp{0}"")) vrp{0} <- list()" & vbLf & _
                                                  "vrp{0}[[""{1}""]] <- local({{load(""{2}""); get(""{1}"")}})", RIDs(i), names(i), rdata)
                If Not execRCommand(cmd).Succeeded Then Return False
                found = True
            Next
            Return found
        End Function

        ''' <summary>
        ''' A zero REnvID or one of another server becomes this server's; a zero RID becomes the node's
        ''' icon key, the same on every run. flag tells whether either changed.
        ''' </summary>
        Public Sub validateRObjInfo(ByRef REnvID As Long, ByRef RID As Integer, ByRef flag As Boolean)
            flag = False
            If REnvID <> RSrvCh Then
                REnvID = RSrvCh
                flag = True
            End If
            If RID = 0 Then
                RID = CInt(m_vmsObj.getMyIconKey())
                flag = True
            End If
        End Sub

        ''' <summary>Writes the descriptor of the object name, saved in the .rdata beside vdtPath.</summary>
        Public Function makeVdtForR(ByVal REnvID As Long, ByVal RID As Integer, ByVal name As String, ByVal vdtPath As String) As Boolean
            File.WriteAllLines(vdtPath, {DescriptorHeader, String.Join(ControlChars.Tab, REnvID, RID, name)})
            Return True
        End Function

        ''' <summary>Deletes the .rdata files of the descriptor's node and its list vrp&lt;RID&gt; in this server.</summary>
        Public Function removeRDataByVdt2(ByVal vdt As String) As Boolean
            Dim d() As String = readDescriptor(vdt)
            If d Is Nothing Then Return False
            Dim node As String = Path.GetFileName(vdt).Split("."c)(0)
            For Each rdata As String In Directory.GetFiles(Path.GetDirectoryName(vdt), node & ".*.rdata")
                File.Delete(rdata)
            Next
            Return execRCommand(String.Format("if (exists(""vrp{0}"")) rm(vrp{0})", d(1))).Succeeded
        End Function
    End Class
End Namespace
