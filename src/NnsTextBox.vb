Namespace NnsTextBox
    ''' <summary>入力テキストボックス（Shift_JISでのバイト数制限付き）</summary>
    Public Class NnsTextBox
        Inherits TextBox

        Public mintMaxByte As Integer           '最大バイト数(0:制限なし)

        '入力時にバイト数を超える文字は受け付けない
        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            If mintMaxByte > 0 AndAlso Not Char.IsControl(e.KeyChar) Then
                ' Builds the text as it would be after the key replaces the selection and counts
                ' its Shift_JIS bytes, so with a limit of 4, "ab" plus a full-width character (2
                ' bytes) is accepted but a fifth byte is refused; control keys such as Backspace
                ' always pass.
                Dim strNew As String = Text.Remove(SelectionStart, SelectionLength).Insert(SelectionStart, e.KeyChar)
                If System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(strNew) > mintMaxByte Then e.Handled = True
            End If
            MyBase.OnKeyPress(e)
        End Sub
    End Class
End Namespace
