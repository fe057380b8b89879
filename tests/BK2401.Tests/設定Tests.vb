''' <summary>設定画面（Shift+F5）：監督者パスワードが合えば開き F1 で閉じる。違えば閉じる。</summary>
Public Class 設定Tests

    <Fact>
    Public Sub パスワードが合えば設定画面を開きF1で閉じ違えば閉じる()
        Using 実行 As New BK2401実行
            ' The first password is the correct one and the second is wrong.
            Dim quePass As New Queue(Of String)({"4321", "1111"})
            Dim bln正 As Boolean, str表示 As String = "", int回 As Integer
            実行.mfncForm = Function(frm)
                              If TypeOf frm Is FrmPassWord Then
                                  Dim frmPass As FrmPassWord = frm
                                  ' Peek and then Dequeue use the same entry, once to type it and
                                  ' once to decide whether it is correct.
                                  frmPass.txtPassWord.Text = quePass.Peek()
                                  bln正 = (quePass.Dequeue() = "4321")
                                  frmPass.btnOK.PerformClick()
                                  Return True
                              End If
                              ' The settings form is handled only after a correct password and
                              ' once the password form is hidden.
                              If TypeOf frm Is FrmBK2401_設定 AndAlso bln正 AndAlso Not gobjPassWord.Visible Then
                                  str表示 = BK2401実行.fnc表示文字(frm)
                                  int回 += 1
                                  BK2401実行.subKey(frm, Keys.F1)
                                  Return True
                              End If
                              Return False
                          End Function
            実行.Run(Sub(f)
                       BK2401実行.subKey(f, Keys.F5 Or Keys.Shift)
                       BK2401実行.subKey(f, Keys.F5 Or Keys.Shift)
                   End Sub)
            ' The settings form opened only once; the second Shift+F5, with the wrong password,
            ' produced only the message.
            Assert.Equal(1, int回)
            Assert.Contains("部門別在庫詳細表　設定", str表示)
            Assert.Contains("終了", str表示)
            Assert.Equal({"パスワードが違います。処理を終了します。"}, 実行.mlstMsg)
            Assert.Empty(quePass)
        End Using
    End Sub

End Class
