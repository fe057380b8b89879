''' <summary>パスワード入力画面。OKで数値を mintPassWord に、取消・数値以外は 0。</summary>
Public Class FrmPassWord
    Inherits Form

    ''' <summary>
    ''' Result read by the caller: the typed number after OK, or 0 after 取消, an empty entry or text
    ''' that does not parse.
    ''' </summary>
    Public mintPassWord As Integer
    Friend WithEvents txtPassWord As New TextBox
    Friend WithEvents btnOK As New Button
    Friend WithEvents btnCancel As New Button

    Public Sub New()
        Text = "パスワード"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False : MinimizeBox = False : ShowInTaskbar = False
        ClientSize = New Size(260, 100)
        Dim lbl As New Label With {.Text = "パスワード:", .Location = New Point(16, 20), .AutoSize = True}
        txtPassWord.SetBounds(100, 16, 140, 20)
        txtPassWord.PasswordChar = "*"c
        ' Nine digits stay below Integer's maximum of 2,147,483,647, so a digit-only entry never
        ' overflows in TryParse.
        txtPassWord.MaxLength = 9
        btnOK.Text = "OK" : btnOK.SetBounds(64, 60, 80, 26)
        btnCancel.Text = "取消" : btnCancel.SetBounds(160, 60, 80, 26)
        Controls.AddRange(New Control() {lbl, txtPassWord, btnOK, btnCancel})
        ' These make Enter press OK and Esc press 取消.
        AcceptButton = btnOK
        CancelButton = btnCancel
    End Sub

    '表示の都度クリア
    Private Sub FrmPassWord_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        ' The module keeps a single instance, so each show must clear the previous result and
        ' text.
        If Visible Then
            mintPassWord = 0
            txtPassWord.Text = ""
            txtPassWord.Focus()
        End If
    End Sub

    '数字のみ入力
    Private Sub txtPassWord_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtPassWord.KeyPress
        ' Control characters such as Backspace pass, so the box stays editable.
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then e.Handled = True
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' On failure TryParse itself stores 0, so an empty box yields 0.
        Integer.TryParse(txtPassWord.Text, mintPassWord)    '数値以外は 0
        DialogResult = DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        mintPassWord = 0
        DialogResult = DialogResult.Cancel
    End Sub
End Class
