''' <summary>プリント範囲画面：実行条件の検査、年度の検査、選択一覧。</summary>
Public Class 範囲Tests

    <Fact>
    Public Sub 店舗の指定が無いか範囲が逆なら取得せずメッセージ17()
        Using 実行 As New BK2401実行
            ＣＳＶTests.sub基本データ(実行)
            Dim int取得 As Integer, str表示1 As String = "", str表示2 As String = ""
            実行.Run(Sub(f)
                       ' This counts how many times the aggregation form is shown; a count of 0
                       ' means no fetch ever started.
                       AddHandler gFrm集計明細.Shown, Sub() int取得 += 1
                       BK2401実行.sub期間(f, "20240401", "20240430")
                       ' With both store check boxes cleared, no store is given.
                       f.chk1_1.Checked = False : f.chk1_2.Checked = False
                       BK2401実行.subKey(f, Keys.F5)
                       str表示1 = BK2401実行.fnc表示文字(f.CntFP)
                       f.chk1_1.Checked = True
                       ' The department range is reversed: 200 to 100.
                       f.txt部門From.Text = "200" : f.txt部門To.Text = "100"
                       BK2401実行.subKey(f, Keys.F5)
                       str表示2 = BK2401実行.fnc表示文字(f.CntFP)
                   End Sub)
            Assert.Contains("入力内容に誤りがあります。", str表示1)
            Assert.Contains("入力内容に誤りがあります。", str表示2)
            Assert.Equal(0, int取得)
        End Using
    End Sub

    <Fact>
    Public Sub 期間指定は同一年度内()
        Using 実行 As New BK2401実行
            ＣＳＶTests.sub基本データ(実行)
            Dim bln日付To As Boolean
            実行.Run(Sub(f)
                       ' The period runs from March into April, which crosses the fiscal year
                       ' start.
                       BK2401実行.sub期間(f, "20240301", "20240410")
                       ' Visibility is read before F5, so the end date box is confirmed to be
                       ' visible in period mode.
                       bln日付To = f.txt日付To.Visible
                       BK2401実行.subKey(f, Keys.F5)
                   End Sub)
            Assert.True(bln日付To)
            Assert.Contains("同一年度内でお願いします。", 実行.mlstMsg)
            ' The rejected period leaves gdtbMain with no rows.
            Assert.Equal(0, gdtbMain.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub 店舗一覧で選んだ店舗だけを集計する()
        Using 実行 As New BK2401実行
            ＣＳＶTests.sub基本データ(実行)
            実行.sub移動("IDOTZ", 20240401, 1, 2, 100, 1, 5, 0, 5000)
            '画面定義の店舗を一覧（フラグ 11）にする
            File.Delete(開始Tests.mstr画面定義File)
            実行.Run(Sub(f)
                   End Sub)
            ' The empty Run above recreated the default definition file; its store entry is now
            ' changed from flag 0001 to 0011.
            Dim str定義 As String = File.ReadAllText(開始Tests.mstr画面定義File, System.Text.Encoding.GetEncoding("Shift_JIS"))
            File.WriteAllText(開始Tests.mstr画面定義File, str定義.Replace("店舗コード*:   ,0001,", "店舗コード*:   ,0011,"), System.Text.Encoding.GetEncoding("Shift_JIS"))
            実行.mqueSave.Enqueue(Nothing)
            Dim str一覧 As String = ""
            実行.Run(Sub(f)
                       BK2401実行.sub期間(f, "20240401", "20240430")
                       ' The list items are captured as text, to show which stores the list
                       ' offers.
                       str一覧 = String.Join(",", f.gFrm店舗選択.Items.Cast(Of Object))
                       ' Index 1 is "2 駅前店", so only store 2 is selected.
                       f.gFrm店舗選択.SetItemChecked(1, True)
                       BK2401実行.subKey(f, Keys.F8)
                   End Sub)
            ' The edited definition is deleted, so later runs write the default again.
            File.Delete(開始Tests.mstr画面定義File)
            Assert.Equal("1 本店,2 駅前店", str一覧)
            ' Only store 2's 5 units appear; the total row 99999 also holds 5, which shows store 1
            ' was left out.
            Assert.Equal({"2:5", "99999:5"}, gdtbMain.Rows.Cast(Of DataRow).Select(Function(r) r("TENPO") & ":" & CInt(r("SZAI_TA_KOSU"))))
        End Using
    End Sub

End Class
