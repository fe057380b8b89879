''' <summary>F8 ＣＳＶ：見出し、タイトル行、結果一行ずつ。キャンセル、終了時の設定保存。</summary>
Public Class ＣＳＶTests

    ''' <summary>基本データ：期首在庫 10 点 売価 10000（原価無し）、4/10 に 2 点 売価 2000 を 1800 で売った売上、4/30 の在庫予算 原価 10400。</summary>
    Friend Shared Sub sub基本データ(ByVal 実行 As BK2401実行)
        実行.subマスター登録()
        実行.sub移動("IDOTZ", 20240401, 1, 1, 100, 1, 10, 0, 10000)
        実行.sub移動("URTZM", 20240410, 3, 1, 100, 1, -2, 0, -2000, -1800)
        実行.sub移動("IDOTZ", 20240430, 27, 1, 100, 0, 0, 10400, 0)
    End Sub

    ''' <summary>
    ''' Decodes as Shift_JIS so that the Japanese title and headers compare equal to the string
    ''' literals in the assertions.
    ''' </summary>
    Private Shared Function fncCSV(ByVal strFile As String) As String()
        Return File.ReadAllLines(strFile, System.Text.Encoding.GetEncoding("Shift_JIS"))
    End Function

    <Fact>
    Public Sub F8で見出しタイトル行と結果行を43列で書く()
        Using 実行 As New BK2401実行
            sub基本データ(実行)
            ' The path queued in mqueSave is where F8 writes, so the test can read the file back
            ' after Run returns.
            Dim strFile As String = Path.Combine(実行.mstrDir, "在庫.csv")
            実行.mqueSave.Enqueue(strFile)
            実行.Run(Sub(f)
                       BK2401実行.sub期間(f, "20240401", "20240430")
                       f.rbn3_1.Checked = True
                       BK2401実行.subKey(f, Keys.F8)
                   End Sub)
            Dim strLines() As String = fncCSV(strFile)
            Assert.Equal("部門別在庫詳細表(売価還元)(期間指定)(BK2401)", strLines(0))
            Dim strRows = strLines.Skip(2).ToArray()
            Assert.Equal(3, strRows.Length)
            ' Trailing commas are trimmed first, so empty tail fields don't count toward the 43
            ' columns.
            Assert.All(strRows, Sub(r) Assert.Equal(43, r.TrimEnd(","c).Split(","c).Length))
            Assert.StartsWith("店舗,店舗名称,大分類,大分類名称,分類,分類名称,部門,部門名称,繰越在庫_数量,", strRows(0))
            Dim str店 = strRows(1).Split(","c)
            Assert.Equal({"1", "本店", "1", "衣料", "10", "婦人", "100", "ブラウス"}, str店.Take(8))
            '期首在庫は原価率 0.65 で原価 6500、期末 8 点 売価 8000 → 原価 5200、予算 10400 → 達成率 50.00
            Assert.Equal({10D, 6500D, 10000D}, str店.Skip(8).Take(3).Select(Function(v) CDec(v)))
            ' Columns 29 to 31 show the sale as positive: 2 units, cost 2000 × 0.65 = 1300, amount
            ' 1800.
            Assert.Equal({2D, 1300D, 1800D}, str店.Skip(29).Take(3).Select(Function(v) CDec(v)))
            Assert.Equal({8D, 5200D, 8000D, 10400D}, str店.Skip(35).Take(4).Select(Function(v) CDec(v)))
            '売価の回転数は売上金額 1800 / 平均在庫 売価 9000
            Assert.Equal({"50.00", "500", "27.78", "0.20"}, str店.Skip(39).Take(4))
            ' The total row leaves the store code empty and puts the label in the second field.
            Assert.Equal({"", "店舗合計"}, strRows(2).Split(","c).Take(2))
        End Using
    End Sub

    <Fact>
    Public Sub 保存先をキャンセルするとメッセージ20で何も書かない()
        Using 実行 As New BK2401実行
            sub基本データ(実行)
            Dim str表示 As String = ""
            実行.mqueSave.Enqueue(Nothing)
            実行.Run(Sub(f)
                       BK2401実行.sub期間(f, "20240401", "20240430")
                       BK2401実行.subKey(f, Keys.F8)
                       ' Captured inside the callback, where f is still available, and checked
                       ' after Run returns.
                       str表示 = BK2401実行.fnc表示文字(f.CntFP)
                   End Sub)
            Assert.Contains("ファイル作成に失敗しました。終了しますか？", str表示)
            ' Relies on mstrDir holding no other .csv files before the test.
            Assert.Empty(Directory.GetFiles(実行.mstrDir, "*.csv"))
        End Using
    End Sub

    <Fact>
    Public Sub 終了で担当者と最後のＣＳＶ書出し先を設定に残す()
        Using 実行 As New BK2401実行
            sub基本データ(実行)
            実行.mqueSave.Enqueue(Path.Combine(実行.mstrDir, "在庫.csv"))
            実行.Run(Sub(f)
                       BK2401実行.sub期間(f, "20240401", "20240430")
                       BK2401実行.subKey(f, Keys.F8)
                   End Sub)
            Dim 設定 = BK2401実行.fnc設定読込()
            Assert.Equal("00007", 設定.Xml担当者)
            ' The stored value is the folder of the last export, not the file path that was
            ' queued.
            Assert.Equal(実行.mstrDir, 設定.XmlCSV_WRITE_PATHLast)
        End Using
    End Sub

End Class
