''' <summary>売価還元：部門の原価率、仕入による原価率、在庫区分 2 の棚卸への振替。</summary>
Public Class 売価還元Tests

    ''' <summary>
    ''' Queues Nothing as the answer to the save prompt, so F8 over April 2024 runs the fetch and
    ''' then writes nothing; the result is read from the shared gdtbMain after Run returns.
    ''' </summary>
    Private Shared Function fnc取得(ByVal 実行 As BK2401実行) As DataTable
        実行.mqueSave.Enqueue(Nothing)
        実行.Run(Sub(f)
                   BK2401実行.sub期間(f, "20240401", "20240430")
                   BK2401実行.subKey(f, Keys.F8)
               End Sub)
        Return gdtbMain
    End Function

    ''' <summary>
    ''' Converts each named column to Decimal in the order given, so one Assert.Equal can compare
    ''' several columns of a row at once.
    ''' </summary>
    Private Shared Function fnc値(ByVal dr As DataRow, ByVal ParamArray strCols() As String) As Decimal()
        Return strCols.Select(Function(c) CDec(dr(c))).ToArray()
    End Function

    <Fact>
    Public Sub 原価が無ければ部門の原価率で仕入があれば原価と売価の比で評価する()
        Using 実行 As New BK2401実行
            実行.subマスター登録()
            実行.sub移動("IDOTZ", 20240401, 1, 1, 100, 1, 10, 0, 10000)        '原価無し → 0.65
            実行.sub移動("IDOTZ", 20240401, 1, 1, 200, 2, 10, 6000, 10000)     '期首 0.6
            実行.sub移動("SITZM", 20240410, 41, 1, 200, 2, 5, 4000, 5000)      '期末 10000 / 15000
            Dim dtb As DataTable = fnc取得(実行)
            ' Rows.Find takes the primary key as store then department; with no cost the opening
            ' and closing cost both come from the department rate.
            Assert.Equal({6500D, 6500D}, fnc値(dtb.Rows.Find({1, 100}), "SZAI_TA_DKEI", "EZAI_TY_DKEI"))
            '15000 × 0.66667 = 10000.05 → 10000
            Assert.Equal({6000D, 4000D, 10000D}, fnc値(dtb.Rows.Find({1, 200}), "SZAI_TA_DKEI", "SIRALL_DKEI", "EZAI_TY_DKEI"))
        End Using
    End Sub

    <Fact>
    Public Sub 在庫区分2は所属計設定で期末在庫を棚卸へ移す()
        Using 実行 As New BK2401実行
            ＣＳＶTests.sub基本データ(実行)
            実行.SQL("UPDATE BUMON SET ZKUBN = :p0 WHERE CD = :p1", 2, 100)
            実行.Insert("SNAME", "KAISYA", 1, "MAIN", 999, "SUB", 97, "NM", "所属計", "VALUE1", 1)
            ' The row of store 1, department 100 is checked after the class 2 transfer.
            Dim dr As DataRow = fnc取得(実行).Rows.Find({1, 100})
            ' The transfer columns hold the closing stock with a minus sign: 8 units, sales 8000,
            ' and cost 5200, which is 8000 × 0.65.
            Assert.Equal({-8D, -5200D, -8000D}, fnc値(dr, "ZAI_R_KOSU", "ZAI_R_DKEI", "ZAI_R_UKEI"))
            ' After the transfer, the closing stock columns are zero.
            Assert.Equal({0D, 0D, 0D}, fnc値(dr, "EZAI_TY_KOSU", "EZAI_TY_DKEI", "EZAI_TY_UKEI"))
            '売上原価は変わらない
            Assert.Equal(1300D, CDec(dr("URIALL_DKEI")))
        End Using
    End Sub

End Class
