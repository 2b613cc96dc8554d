Imports System
Imports System.Windows.Forms


''' <summary>
''' Output sink for status lines and R output. The R interface classes send every message through
''' printMsg, so the choice of subclass decides where all output goes.
''' </summary>
Public MustInherit Class clsMsgPrinter
    Public MustOverride Sub printMsg(ByVal msg As String)
End Class

Public Class clsPrintMsgVAP
    Inherits clsMsgPrinter

    Dim m_vmsObj As Object 'Vmsモジュール

    Public Sub New(ByRef vmsObj As Object)
        m_vmsObj = vmsObj
    End Sub

    Public Overrides Sub printMsg(ByVal msg As String)
        ' Late-bound call, so the host object must provide printMsgToVMS at run time.
        m_vmsObj.printMsgToVMS(msg)
    End Sub
End Class

Public Class clsPrintMsgRScriptForm
    Inherits clsMsgPrinter

    Dim m_textbox As RichTextBox
    Dim m_maxprint As Integer '表示する最大行数

    Public Sub New(ByRef textbox As RichTextBox, ByVal maxPrint As Integer)
        m_textbox = textbox
        m_maxprint = maxPrint
    End Sub

    Public Overrides Sub printMsg(ByVal msg As String)
        Dim nrow As Integer

        m_textbox.Text = (m_textbox.Text & msg & vbCrLf)

        nrow = m_textbox.Lines.Length
        If nrow > m_maxprint Then
            m_textbox.Select(0, m_textbox.GetFirstCharIndexFromLine(nrow - m_maxprint))
            m_textbox.SelectedText = ""
        End If
        m_textbox.Select(m_textbox.Text.Length, 0)
        m_textbox.ScrollToCaret()
    End Sub
End Class
