Imports Sgry.Azuki.WinForms

''' <summary>
''' Search-and-replace window bound to one editor control. Closing it only hides it, so frmRScript
''' shows and activates the same window again on every Ctrl+F or menu click.
''' </summary>
Public Class frmSearchRScript

    Private m_editor As AzukiControl

    Public Sub New(ByVal editor As AzukiControl)
        InitializeComponent()
        m_editor = editor
    End Sub

    ''' <summary>
    ''' Selects the next match after the selection, going round to the top of the text; returns False
    ''' and says so when there is none.
    ''' </summary>
    Private Function findNext() As Boolean
        Dim key As String = TextBoxSearch.Text
        If key = "" Then Return False
        Dim selBegin As Integer
        Dim selEnd As Integer
        m_editor.GetSelection(selBegin, selEnd)
        Dim i As Integer = m_editor.Text.IndexOf(key, selEnd, StringComparison.Ordinal)
        If i < 0 Then i = m_editor.Text.IndexOf(key, StringComparison.Ordinal)
        If i < 0 Then
            LabelMessage.Text = "「" & key & "」が見つかりません。"
            Return False
        End If
        m_editor.SetSelection(i, i + key.Length)
        LabelMessage.Text = ""
        Return True
    End Function

    ''' <summary>
    ''' Replaces the selection when it is a match, then selects the next match.
    ''' </summary>
    Private Sub replace()
        If TextBoxSearch.Text <> "" AndAlso m_editor.GetSelectedText = TextBoxSearch.Text Then
            Dim selBegin As Integer
            Dim selEnd As Integer
            m_editor.GetSelection(selBegin, selEnd)
            m_editor.Text = m_editor.Text.Remove(selBegin, selEnd - selBegin).Insert(selBegin, TextBoxReplace.Text)
            m_editor.SetSelection(selBegin, selBegin + TextBoxReplace.Text.Length)
        End If
        findNext()
    End Sub

    Private Sub replaceAll()
        Dim key As String = TextBoxSearch.Text
        If key = "" Then Exit Sub
        Dim count As Integer = (m_editor.Text.Length - m_editor.Text.Replace(key, "").Length) \ key.Length
        m_editor.Text = m_editor.Text.Replace(key, TextBoxReplace.Text)
        LabelMessage.Text = count.ToString & " 件置換しました。"
    End Sub

    Private Sub ButtonFindNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonFindNext.Click
        findNext()
    End Sub

    Private Sub ButtonReplace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonReplace.Click
        replace()
    End Sub

    Private Sub ButtonReplaceAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonReplaceAll.Click
        replaceAll()
    End Sub

    Private Sub ButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub

    Private Sub frmSearchRScript_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub
End Class
