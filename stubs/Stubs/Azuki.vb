' Plain stand-in for the Sgry.Azuki editor control, which no registry serves: a multi-line TextBox
' with the members that VRPScript's forms use. It colours nothing and draws no ruler.
Namespace Sgry.Azuki
    Public Enum DrawingOption
        None = 0
    End Enum

    Public Enum HRulerIndicatorType
        None = 0
    End Enum

    Public Class FontInfo
        Public Property Name As String
        Public Property Size As Integer
        Public Property Style As FontStyle
    End Class
End Namespace

Namespace Sgry.Azuki.Highlighter
    Public Interface IHighlighter
    End Interface

    Public NotInheritable Class Highlighters
        Private Class Plain
            Implements IHighlighter
        End Class

        ''' <summary>The R highlighter as the editor is asked for it.</summary>
        Public Shared ReadOnly R As IHighlighter = New Plain()
    End Class
End Namespace

Namespace Sgry.Azuki.WinForms
    Public Class AzukiControl
        Inherits TextBox

        Public Sub New()
            Multiline = True
            AcceptsReturn = True
            AcceptsTab = True
            WordWrap = False
            ScrollBars = ScrollBars.Both
            HideSelection = False
        End Sub

        Public Property DrawingOption As Sgry.Azuki.DrawingOption
        Public Property HRulerIndicatorType As Sgry.Azuki.HRulerIndicatorType
        Public Property FirstVisibleLine As Integer
        Public Property ScrollPos As Point
        Public Property ScrollsBeyondLastLine As Boolean
        Public Property ShowsDirtBar As Boolean
        Public Property ViewWidth As Integer
        Public Property Highlighter As Sgry.Azuki.Highlighter.IHighlighter

        Public WriteOnly Property FontInfo As Sgry.Azuki.FontInfo
            Set(ByVal value As Sgry.Azuki.FontInfo)
                Font = New Font(value.Name, value.Size, value.Style)
            End Set
        End Property

        ''' <summary>The end is taken from the selected text, as Mono's SelectionLength miscounts line breaks.</summary>
        Public Sub GetSelection(ByRef begin As Integer, ByRef [end] As Integer)
            begin = SelectionStart
            [end] = SelectionStart + SelectedText.Length
        End Sub

        ''' <summary>Clears the selection first: after Text changes, Mono's Select fails to replace the old one.</summary>
        Public Sub SetSelection(ByVal anchor As Integer, ByVal caret As Integer)
            [Select](0, 0)
            [Select](Math.Min(anchor, caret), Math.Abs(caret - anchor))
        End Sub

        Public Function GetSelectedText() As String
            Return SelectedText
        End Function

        Public Function GetTextInRange(ByVal begin As Integer, ByVal [end] As Integer) As String
            Return Text.Substring(begin, [end] - begin)
        End Function

        Public Function GetLineIndexFromCharIndex(ByVal charIndex As Integer) As Integer
            Return Text.Substring(0, charIndex).Count(Function(c) c = ControlChars.Lf)
        End Function

        ''' <summary>The index of the line's first character; the text's length past its last line.</summary>
        Public Function GetLineHeadIndex(ByVal lineIndex As Integer) As Integer
            Dim head As Integer = 0
            For i As Integer = 1 To lineIndex
                head = Text.IndexOf(ControlChars.Lf, head) + 1
                If head = 0 Then Return Text.Length
            Next
            Return head
        End Function
    End Class
End Namespace
