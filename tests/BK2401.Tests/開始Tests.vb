''' <summary>開始：設定を読み、データベースに接続し、画面定義を用意してプリント範囲画面を出す。</summary>
Public Class 開始Tests

    ''' <summary>
    ''' 範囲Tests also uses this path to delete and edit the screen definition.
    ''' </summary>
    Public Shared ReadOnly mstr画面定義File As String = Path.Combine(BK2401実行.mstrBin, "INI", "BK2401_部門在庫詳細表.xml")

    <Fact>
    Public Sub 開始でプリント範囲画面にヘッダーとキーが出る()
        Using 実行 As New BK2401実行
            実行.SQL("UPDATE SYSTM SET HAJIME = :p0, SIME = :p1", 3, 20)
            ' The definition file is deleted first, so start-up has to write the default one.
            File.Delete(mstr画面定義File)
            Dim str表示 As String = "", str店舗 As String = "", bln期間指定 As Boolean
            実行.Run(Sub(f)
                       str表示 = BK2401実行.fnc表示文字(f)
                       str店舗 = f.txt店舗From.Text & "-" & f.txt店舗To.Text
                       bln期間指定 = f.rbn2_6.Checked
                   End Sub)
            For Each str As String In {"部門別在庫詳細表(売価還元)", "試験商事", "Ver ", "00007", "終了", "表示", "即印字", "ＰＤＦ", "ＣＳＶ"}
                Assert.Contains(str, str表示)
            Next
            ' With nothing entered, the store range runs from 0 to 99999.
            Assert.Equal("0-99999", str店舗)
            '数値でない起動引数（試験ではテストホストの引数）は期間指定
            Assert.True(bln期間指定)
            'システムマスターの期首と締日
            Assert.Equal({3, 20}, {gint期首, gint締日})
            '画面定義が無ければ既定の定義を Shift_JIS で書く
            Assert.Contains("部門別在庫詳細表(売価還元)", File.ReadAllText(mstr画面定義File, System.Text.Encoding.GetEncoding("Shift_JIS")))
        End Using
    End Sub

End Class
