Imports System.Reflection

''' <summary>
''' The editor as RScript.mnuEdit sets it up on node 1 of a NodeFolder, shown without a modal loop so
''' that a test can use its buttons, menu items and keys. What the host prints is kept.
''' </summary>
Public Class EditorSession
    Implements IDisposable

    Public ReadOnly Form As New frmRScript
    Public ReadOnly Host As VmsHost
    Private ReadOnly m_console As TextWriter = Console.Out
    Private ReadOnly m_output As New StringWriter

    Public Sub New(ByVal folder As NodeFolder, ByVal isVRP As Boolean, ParamArray inputs() As String)
        Console.SetOut(m_output)
        Host = New VmsHost(folder.at("vdmNode1.ifo"), inputs.Select(AddressOf folder.at).ToArray)
        Call New RScript().initSet(Host)
        Dim rInterface As clsRInterfaceBase
        If isVRP Then
            rInterface = New clsRInterfaceVRP(Host, True, True)
        Else
            rInterface = New clsRInterfaceVAP(Host, True)
        End If
        rInterface.setMsgPrinter(New clsPrintMsgRScriptForm(Form.RichTextBoxMessage, 200))
        Assert.True(Form.loadObject(Host, rInterface, New clsRScriptParameter(Host.getMyInfoFile, isVRP), isVRP))
        Form.Show()
    End Sub

    ''' <summary>What the host printed so far.</summary>
    Public ReadOnly Property HostPrinted As String
        Get
            Return m_output.ToString
        End Get
    End Property

    Public ReadOnly Property Messages As String
        Get
            Return Form.RichTextBoxMessage.Text
        End Get
    End Property

    ''' <summary>A key pressed on the control (the form sees it first, as its KeyPreview is on).</summary>
    Public Shared Sub press(ByVal target As Control, ByVal keys As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {New KeyEventArgs(keys)})
    End Sub

    Public Sub press(ByVal keys As Keys)
        press(Form, keys)
    End Sub

    Public Sub clickMenu(ByVal name As String)
        GetType(ToolStrip).GetMethod("OnItemClicked", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(Form.ContextMenuStrip1, {New ToolStripItemClickedEventArgs(Form.ContextMenuStrip1.Items(name))})
    End Sub

    ''' <summary>Runs a command in the one-line box.</summary>
    Public Sub oneLine(ByVal command As String)
        Form.TextBoxOneLine.Text = command
        press(Form.TextBoxOneLine, Keys.Enter)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Form.IsDisposed Then Form.Close()
        Console.SetOut(m_console)
    End Sub
End Class
