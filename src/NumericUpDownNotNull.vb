' A numeric up-down control that puts its text back to the current value when it loses focus, so
' the box is never left blank. When AutoChangeIncrement is on, each value change sets
' DecimalPlaces and Increment to match the digits of the new value. When PositiveNumber is on, a
' zero or negative value is replaced by the step. The precision update runs before the positive
' check, so the replacement uses the step just computed.
Imports System.Math
Partial Public Class NumericUpDownNotNull
    '自動インクリメント基本定義
    '自動インクリメントの設定を変更できるようにする.
    Private isAutoChangeIncrementEnabled As Boolean = False
    '0, マイナスの値を許可しないフラグを追加
    Private onlyPositiveNumber As Boolean = False

    '自動インクリメントの設定を変更できるようにする.
    Public Property AutoChangeIncrement() As Boolean
        Get
            Return isAutoChangeIncrementEnabled
        End Get
        Set(ByVal Value As Boolean)
            isAutoChangeIncrementEnabled = Value
        End Set
    End Property

    '0, マイナスの値を許可しないフラグを追加
    Public Property PositiveNumber() As Boolean
        Get
            Return onlyPositiveNumber
        End Get
        Set(ByVal Value As Boolean)
            onlyPositiveNumber = Value
        End Set
    End Property

    '空欄になっていたら戻す
    Private Sub NumericUpDownNotNull_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        '空欄にさせない
        Text = Value.ToString
    End Sub

    'resultの更新　snap, order
    Private Sub NumericUpDownNotNull_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.ValueChanged
        Dim countDigit As Integer              '小数点以下の桁数
        If AutoChangeIncrement Then
            'テキスト形式での取得による表示文字数の取得
            Dim str As String = Value.ToString()
            ' Digits after the point set both the shown precision and the step; for example, 1.25
            ' splits into "1" and "25", giving DecimalPlaces 2 and Increment 0.01. A whole value
            ' leaves countDigit at 0, so Increment becomes 1.
            Dim splitStr As String() = Strings.Split(str, ".")

            '表示の更新
            If splitStr.Length() = 2 Then
                countDigit = splitStr(1).Length()
                ' DecimalPlaces accepts at most 99, so longer fractions are capped there.
                If countDigit <= 99 Then
                    DecimalPlaces = countDigit
                Else
                    DecimalPlaces = 99
                End If
            Else
                DecimalPlaces = 0
            End If

            'setting increment
            Increment = CType(10 ^ (-1 * countDigit), Decimal)
        End If

        '0, マイナスの値を許可しないフラグ追加
        If onlyPositiveNumber AndAlso Value <= 0 Then
            ' Assigning Value raises ValueChanged again; with a positive Increment the second pass
            ' leaves the value alone.
            Value = Increment
        End If

    End Sub

End Class
