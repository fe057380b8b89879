''' <summary>開始：設定を読み、データベースに接続し、プリント範囲画面を出す。</summary>
Public Class 開始Tests

    <Fact>
    Public Sub 開始でプリント範囲画面にヘッダーとキーが出る()
        Using 実行 As New BK2401実行
            Dim str表示 As String = ""
            実行.Run(Sub(f) str表示 = BK2401実行.fnc表示文字(f))
            Assert.Contains("部門別在庫詳細表(売価還元)", str表示)
            Assert.Contains("試験商事", str表示)
            Assert.Contains("Ver ", str表示)
            Assert.Contains("00007", str表示)
            For Each strKey As String In {"終了", "表示", "即印字", "ＰＤＦ", "ＣＳＶ"}
                Assert.Contains(strKey, str表示)
            Next
        End Using
    End Sub

End Class
