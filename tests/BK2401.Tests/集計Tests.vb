''' <summary>集計明細の取得：期首在庫、期間前の移動、範囲、集計の単位、店舗合計、中止。</summary>
Public Class 集計Tests

    ''' <summary>データを取得させ、保存先をキャンセルして書かずに終える（取得の結果は作業表と一覧表に残る）。</summary>
    Private Shared Sub sub取得(ByVal 実行 As BK2401実行, ByVal strFrom As String, ByVal strTo As String, Optional ByVal sub条件 As Action(Of Frmプリント範囲) = Nothing)
        実行.mqueSave.Enqueue(Nothing)
        実行.Run(Sub(f)
                   ' The period is set first, then any extra conditions, and F8 is pressed last,
                   ' so conditions can change fields that depend on the period.
                   BK2401実行.sub期間(f, strFrom, strTo)
                   If sub条件 IsNot Nothing Then sub条件(f)
                   BK2401実行.subKey(f, Keys.F8)
               End Sub)
    End Sub

    Private Shared Function fnc行(ByVal dtb As DataTable, ByVal ParamArray objKey() As Object) As DataRow
        ' The key values must be given in the table's primary-key column order.
        Return dtb.Rows.Find(objKey)
    End Function

    <Fact>
    Public Sub 期首在庫と期間前の移動で期首在庫を作る()
        Using 実行 As New BK2401実行
            実行.subマスター登録()
            実行.sub移動("IDOTZ", 20240401, 1, 1, 100, 1, 10, 0, 10000)         '期首在庫
            実行.sub移動("SITZM", 20240410, 41, 1, 100, 1, 5, 3000, 5000)       '仕入
            実行.sub移動("IDOTZ", 20240412, 53, 1, 100, 1, -1, 0, -1000)        '移動出（符号 +1）
            実行.sub移動("IDOTZ", 20240413, 51, 1, 100, 1, -1, 0, -1000)        '振替出（符号 -1）
            実行.sub移動("URTZM", 20240420, 3, 1, 100, 1, -2, 0, -2000, -2000)  '売上
            実行.sub移動("URTZM", 20240510, 3, 1, 100, 1, -3, 0, -3000, -3000)  '期間の売上
            Dim lst進捗 As New List(Of String)
            sub取得(実行, "20240501", "20240531", Sub(f)
                                                   ' The progress bar in the footer is found, and its
                                                   ' value is recorded each time the aggregation form
                                                   ' appears.
                                                   Dim pbr As ProgressBar = f.CntFP.Controls.OfType(Of ProgressBar)().First()
                                                   AddHandler gFrm集計明細.Shown, Sub() lst進捗.Add(pbr.Value & "/" & pbr.Maximum)
                                               End Sub)
            '足元の進捗は取得のたびに 12 段階の 3, 4, 5, 9
            Assert.Equal({"3/12", "4/12", "5/12", "9/12"}, lst進捗)
            ' gdtbWork is keyed by store, department and product.
            Dim dr As DataRow = fnc行(gdtbWork, 1, 100, 1L)
            '10 + 5 - 1 + 1 - 2 = 13 点、10000 + 5000 - 1000 + 1000 - 2000 = 13000
            Assert.Equal({13D, 13000D}, {CDec(dr("SZAI_TA_KOSU")), CDec(dr("SZAI_TA_UKEI"))})
            ' Only the May sale falls in the period; the April sale went into the opening stock
            ' instead.
            Assert.Equal({3D, 3000D}, {CDec(dr("URIALL_KOSU")), CDec(dr("URIALL_UKEI"))})
            ' The closing stock is 13 opening units minus the 3 sold, which is 10.
            Assert.Equal(10D, CDec(dr("EZAI_TY_KOSU")))
        End Using
    End Sub

    <Fact>
    Public Sub 店舗と部門の範囲で行を絞る()
        Using 実行 As New BK2401実行
            実行.subマスター登録()
            ' One opening row is created for each store and department pair: four rows in all.
            For Each intTenpo In {1, 2}
                For Each intBumon In {100, 200}
                    実行.sub移動("IDOTZ", 20240401, 1, intTenpo, intBumon, 1, 1, 0, 1000)
                Next
            Next
            sub取得(実行, "20240401", "20240430", Sub(f)
                                                   f.txt店舗From.Text = "2" : f.txt店舗To.Text = "2"
                                                   f.txt部門From.Text = "200" : f.txt部門To.Text = "200"
                                               End Sub)
            ' Only store 2, department 200 is left, plus its total row under store 99999.
            Assert.Equal({"2/200", "99999/200"}, gdtbMain.Rows.Cast(Of DataRow).Select(Function(r) r("TENPO") & "/" & r("BUMON")))
        End Using
    End Sub

    <Fact>
    Public Sub 店舗部門商品ごとに一行で集計し店舗合計は店舗をまとめる()
        Using 実行 As New BK2401実行
            実行.subマスター登録()
            実行.sub移動("IDOTZ", 20240401, 1, 1, 100, 1, 1, 0, 1000)
            実行.sub移動("IDOTZ", 20240401, 1, 1, 100, 1, 2, 0, 2000)
            実行.sub移動("IDOTZ", 20240401, 1, 1, 100, 2, 4, 0, 4000)
            実行.sub移動("IDOTZ", 20240401, 1, 2, 100, 1, 8, 0, 8000)
            sub取得(実行, "20240401", "20240430", Sub(f) f.chk1_1.Checked = False)
            ' The two moves of store 1, department 100, product 1 merge into one row of 3 units.
            Assert.Equal({"1/100/1:3", "1/100/2:4", "2/100/1:8"}, gdtbWork.Rows.Cast(Of DataRow).
                         Select(Function(r) r("TENPO") & "/" & r("BUMON") & "/" & r("SYOHN") & ":" & CInt(r("SZAI_TA_KOSU"))).OrderBy(Function(s) s))
            '個別店舗なし、店舗合計のみ
            Dim dr As DataRow = gdtbMain.Rows.Cast(Of DataRow).Single()
            ' The total row adds all stores: 3 + 4 + 8 = 15 units.
            Assert.Equal({99999D, 15D}, {CDec(dr("TENPO")), CDec(dr("SZAI_TA_KOSU"))})
        End Using
    End Sub

    <Fact>
    Public Sub 取得を中止すると帳票を出さない()
        Using 実行 As New BK2401実行
            ＣＳＶTests.sub基本データ(実行)
            Dim int帳票 As Integer
            Dim bln中止 As Boolean
            Dim frm集計 As Frm集計明細.mFrm集計明細 = Nothing
            実行.mfncForm = Function(frm)
                              ' Each report preview is counted and closed at once; every form is
                              ' reported as handled.
                              If TypeOf frm Is mFrmRptPrint Then int帳票 += 1 : frm.Close()
                              Return True
                          End Function
            '行のある取得の後に中止しても、前の件数で帳票を出さない
            実行.Run(Sub(f)
                       BK2401実行.sub期間(f, "20240401", "20240430")
                       frm集計 = gFrm集計明細
                       ' The handler stays attached through both F5 presses but cancels only after
                       ' bln中止 is set, so only the second fetch is stopped.
                       AddHandler frm集計.Shown, Sub() If bln中止 Then frm集計.btn中止.PerformClick()
                       BK2401実行.subKey(f, Keys.F5)
                       bln中止 = True
                       BK2401実行.subKey(f, Keys.F5)
                   End Sub)
            Assert.True(frm集計.gblnCancel)
            ' Only the first F5 produced a report, because the cancelled one did not reuse the
            ' earlier rows.
            Assert.Equal(1, int帳票)
            ' The cancel also empties gdtbMain.
            Assert.Equal(0, gdtbMain.Rows.Count)
        End Using
    End Sub

End Class
