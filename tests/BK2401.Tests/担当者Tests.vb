''' <summary>担当者キー（Shift+F1）：番号を担当者マスターで確かめてヘッダーに出し、終了時に設定へ残す。</summary>
Public Class 担当者Tests

    <Fact>
    Public Sub 担当者キーでマスターにある担当者に替わり無ければ替わらない()
        Using 実行 As New BK2401実行
            実行.subマスター登録()
            実行.m設定.Xml担当者 = "00003"
            ' The two entries are used in order: "99" is not in the master, and "7" is expected to
            ' be shown padded as 00007.
            Dim que番号 As New Queue(Of String)({"99", "7"})
            Dim lst表示 As New List(Of String)
            '入力画面（InputBox）に番号を入れて OK
            実行.mfncForm = Function(frm)
                              Dim txt As TextBox = frm.Controls.OfType(Of TextBox)().FirstOrDefault()
                              ' Frmプリント範囲 is skipped because it also has text boxes; once both
                              ' numbers are used, later forms are left alone.
                              If TypeOf frm Is Frmプリント範囲 OrElse txt Is Nothing OrElse que番号.Count = 0 Then Return False
                              txt.Text = que番号.Dequeue()
                              frm.Controls.OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
                              Return True
                          End Function
            実行.Run(Sub(f)
                       For intI As Integer = 1 To 2
                           BK2401実行.subKey(f, Keys.F1 Or Keys.Shift)
                           lst表示.Add(BK2401実行.fnc表示文字(f))
                       Next
                   End Sub)
            Assert.Contains("担当者が登録されていません。", lst表示(0))
            Assert.Contains("00003", lst表示(0))
            Assert.Contains("00007", lst表示(1))
            Assert.Contains("山田", lst表示(1))
            ' The settings are read back from disk after Run ends, which shows the new person was
            ' saved when the program exited.
            Assert.Equal("00007", BK2401実行.fnc設定読込().Xml担当者)
        End Using
    End Sub

End Class
