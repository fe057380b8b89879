' Runs the inventory data fetch for this report form and folds the results into per-store,
' per-department summary rows. subデータ取得実行処理 reads the options on gFrmプリント範囲, works out the date
' range, and loads the department list into gdtbMain. It then runs a fixed chain of stages, and
' each stage starts only if the previous one returned True, while a progress bar counts steps 1 to
' 12. Fnc期首在庫取得 and Fnc初期データ取得 set query parameters on gFrm集計明細, show it as a dialog, and pass its
' results to subdtbData_To_dtbWork. FncWork_To_MainA folds gdtbWork rows into gdtbMain through
' subMain_Update and can add all-store rows under store 99999. The module-level tables and the
' flags gblnItemTenpo and gblnAllTenpo are shared state, so the flags must be set before
' aggregation runs.
Partial Public Class mFrmBK2401
    Inherits System.Windows.Forms.Form

    '*********************************************************************************
    '　処理名：データ取得処理
    '　関数名：Sub subデータ取得実行処理()
    '　引　数：None
    '　戻り値：None
    '　処理説明：１．プログレスバー編集
    '*********************************************************************************
    Private Sub subデータ取得実行処理()
        ' Gates every later stage: once a stage returns False, the remaining stages are skipped,
        ' but the progress reset at the end still runs.
        Dim blnRetValue As Boolean
        With gFrmプリント範囲
            ' Used at step 11 as a DataView sort, ascending by store, then DBNRI, BUNRI and
            ' department.
            Dim strSort As String = "TENPO , DBNRI , BUNRI , BUMON "

            blnRetValue = True

            '内部変数変換
            .CntFP.mcntFPintPbar(0) = 12
            .CntFP.mcntFPintPbar(1) = 1
            .CntFP.cntsubFP_Disp(6)
            With gobjCommDB
                ' Message 37 becomes the progress text, and cntsubFP_Disp(5) shows it; if the
                ' lookup fails, the previous text stays.
                If .FncGET_MSG(37, 37) Then gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End With
            .CntFP.cntsubFP_Disp(5)

            ' 店舗まとめて/[全店]選択
            gblnItemTenpo = .chk1_1.Checked
            gblnAllTenpo = .chk1_2.Checked
            ' All four tables are emptied, including the department cache gdtbBumonG, so a rerun
            ' does not add onto the totals of the previous run.
            gdtbWork.Clear()                          '在庫データ 
            gdtbMain.Clear()
            gdtbMainS.Clear()
            gdtbBumonG.Clear()
            mdecRec_Cnt = Decimal.Zero

            '時系列（月次）
            Select Case gintRbnFlag2
                ' Monthly mode. Start and end both come from txt日付From and the To field is
                ' ignored. Replace with Start 1 removes every slash, so yyyy/MM/dd text becomes an
                ' eight-digit integer, and CInt throws on text that is not numeric.
                Case 3
                    gobj日付管理.mintStartDate = CInt(Replace(.txt日付From.Text, "/", "", 1))
                    gobj日付管理.mintEndDate = CInt(Replace(.txt日付From.Text, "/", "", 1))
                    gobj日付管理.Fnc日付範囲取得()
                    gobj日付管理.Fnc年月範囲取得()
                    ' gintDateSK takes the year-start value from the date manager, and the report
                    ' range takes its month range.
                    gintDateSK = gobj日付管理.mintStart年日付
                    gintDateS = gobj日付管理.mintStart月日付
                    gintDateE = gobj日付管理.mintEnd月日付
                    '時系列（年次）
                Case 5
                    ' Yearly mode. Start and end are both taken from the year range, so gintDateS
                    ' ends up equal to gintDateSK.
                    gobj日付管理.mintStartDate = CInt(Replace(.txt日付From.Text, "/", "", 1))
                    gobj日付管理.mintEndDate = CInt(Replace(.txt日付From.Text, "/", "", 1))
                    gobj日付管理.Fnc日付範囲取得()
                    gobj日付管理.Fnc年月範囲取得()
                    gintDateSK = gobj日付管理.mintStart年日付
                    gintDateS = gobj日付管理.mintStart年日付
                    gintDateE = gobj日付管理.mintEnd年日付
                    '日次データ
                Case 6
                    ' Daily mode is the only mode that reads txt日付To: gintDateS and gintDateE are
                    ' the raw From and To values, while gintDateSK still comes from the year
                    ' start. Any other gintRbnFlag2 value leaves the three dates as they were.
                    gintDateS = CInt(Replace(.txt日付From.Text, "/", "", 1))
                    gobj日付管理.mintStartDate = gintDateS
                    gobj日付管理.mintEndDate = gintDateS
                    gobj日付管理.Fnc日付範囲取得()
                    gobj日付管理.Fnc年月範囲取得()
                    gintDateSK = gobj日付管理.mintStart年日付
                    gintDateE = CInt(Replace(.txt日付To.Text, "/", "", 1))
            End Select
            'ﾌﾟﾛｸﾞﾚｽﾊﾞｰ編集
            .CntFP.mcntFPintPbar(1) = 2
            .CntFP.cntsubFP_Disp(6)
            '部門別
            If gudt項目Data(0).mintFlag = 1 Then
                'テーブルデータの読込み
                gobjBumon.mintKaisya = gintIni会社              '1(会社)
                '全店選択orしない
                If gintIni処理店舗 = 99999 Then
                    ' Department-only mode asks for departments 0 to 9999. When gintIni処理店舗 is
                    ' 99999, the store range runs From to To. Otherwise From is passed as both
                    ' ends, which limits the fetch to one store.
                    gobjBumon.FncBUMON_DataTable_Get_A( _
                            gdtbMain, _
                            gblnItemTenpo, _
                            gblnAllTenpo, _
                            CInt(.txt店舗From.Text), _
                            CInt(.txt店舗To.Text), _
                            0, 9999 _
                            )
                Else
                    gobjBumon.FncBUMON_DataTable_Get_A( _
                            gdtbMain, _
                            gblnItemTenpo, _
                            gblnAllTenpo, _
                            CInt(.txt店舗From.Text), _
                            CInt(.txt店舗From.Text), _
                            0, 9999 _
                            )
                End If
            End If
            '店舗＋部門別
            If gudt項目Data(0).mintFlag = 2 Then
                ' Store-and-department mode uses the same store rule, but takes the department
                ' range from the form's text boxes.
                gobjBumon.mintKaisya = gintIni会社
                '全店選択orしない
                If gintIni処理店舗 = 99999 Then
                    gobjBumon.FncBUMON_DataTable_Get_A( _
                           gdtbMain, _
                           gblnItemTenpo, _
                           gblnAllTenpo, _
                           CInt(.txt店舗From.Text), _
                           CInt(.txt店舗To.Text), _
                           CInt(.txt部門From.Text), _
                           CInt(.txt部門To.Text) _
                           )
                Else
                    gobjBumon.FncBUMON_DataTable_Get_A( _
                    gdtbMain, _
                    gblnItemTenpo, _
                    gblnAllTenpo, _
                    CInt(.txt店舗From.Text), _
                    CInt(.txt店舗From.Text), _
                    CInt(.txt部門From.Text), _
                    CInt(.txt部門To.Text) _
                    )
                End If
            End If
            '期首在庫取得
            If blnRetValue Then
                ' Each stage sets its step number before its call, so the bar shows the stage that
                ' is running.
                .CntFP.mcntFPintPbar(1) = 3
                .CntFP.cntsubFP_Disp(6)
                ' Returns False when the user cancels the detail dialog, which stops every later
                ' stage.
                blnRetValue = Fnc期首在庫取得()
            End If
            '初期データ
            If blnRetValue Then
                .CntFP.mcntFPintPbar(1) = 4
                .CntFP.cntsubFP_Disp(6)
                blnRetValue = Fnc初期データ取得()
            End If
            '期間データ取得
            If blnRetValue Then
                .CntFP.mcntFPintPbar(1) = 5
                .CntFP.cntsubFP_Disp(6)
                blnRetValue = Fnc期間データ取得()
            End If
            ' Both filter flags are reset and then read from the check boxes here, after fetching;
            ' the step-10 filters below use them.
            gblnZAIKO = False

            If .chk2_1.Checked Then
                gblnZAIKO = True
            End If
            gbln変動商品_Only = False
            If .chk2_2.Checked Then
                gbln変動商品_Only = True
            End If

            '部門getAdd
            If blnRetValue Then
                .CntFP.mcntFPintPbar(1) = 6
                .CntFP.cntsubFP_Disp(6)
                ' If this returns False, valuation, aggregation and budget retrieval are all
                ' skipped.
                blnRetValue = Fnc部門原価率()
            End If
            '各評価額算出
            If blnRetValue Then
                .CntFP.mcntFPintPbar(1) = 7
                .CntFP.cntsubFP_Disp(6)
                blnRetValue = Fnc売価還元処理()
            End If
            '総括表作成
            If blnRetValue Then
                .CntFP.mcntFPintPbar(1) = 8
                .CntFP.cntsubFP_Disp(6)
                ' Builds the gdtbMain summary from gdtbWork; the two filters below act on its
                ' result.
                blnRetValue = FncWork_To_MainA()
            End If
            '在庫予算の関連取得
            If blnRetValue Then
                .CntFP.mcntFPintPbar(1) = 9
                .CntFP.cntsubFP_Disp(6)
                blnRetValue = Fnc在庫予算取得()
            End If
            '統計取得ありの場合在庫数0のデータを削除する
            If blnRetValue Then
                .CntFP.mcntFPintPbar(1) = 10
                .CntFP.cntsubFP_Disp(6)
                ' Both filter loops run backward, because removing a row shifts the indices after
                ' it, and a forward loop would skip rows.
                Dim i As Integer
                Dim R As DataRow
                If gblnZAIKO Then
                    For i = gdtbMain.Rows.Count - 1 To 0 Step -1 '部門リストをループ
                        R = gdtbMain.Rows(i)
                        ' Removes any row whose closing quantity is below 1, so a row with 0, 0.5
                        ' or a negative value is dropped. A DBNull here makes CDec throw.
                        If CDec(R("EZAI_TY_KOSU")) < 1 Then
                            gdtbMain.Rows.Remove(R)
                        End If
                    Next
                End If
                '変動ありのデータを抽出
                Dim D合計個数 As Decimal
                Dim D納品個数 As Decimal
                Dim D戻し個数 As Decimal
                Dim D売上個数 As Decimal
                If gbln変動商品_Only Then
                    For i = gdtbMain.Rows.Count - 1 To 0 Step -1 '部門リストをループ
                        R = gdtbMain.Rows(i)
                        D合計個数 = CDec(R("SIRALL_KOSU"))
                        ' Returns and receipts are sums, so values of opposite sign cancel:
                        ' IDO_O_KOSU of 3 and FUR_O_KOSU of -3 give 0 and count as no movement.
                        D戻し個数 = CDec(R("IDO_O_KOSU")) + CDec(R("FUR_O_KOSU"))
                        D納品個数 = CDec(R("IDO_I_KOSU")) + CDec(R("FUR_I_KOSU"))
                        D売上個数 = CDec(R("URIALL_KOSU"))

                        ' A row is removed only when all four totals are exactly zero; any nonzero
                        ' value keeps it.
                        If D合計個数 = 0 And D戻し個数 = 0 And D納品個数 = 0 And D売上個数 = 0 Then
                            gdtbMain.Rows.Remove(R)

                        End If

                    Next
                End If
            End If

            '並び替え
            If blnRetValue Then
                .CntFP.mcntFPintPbar(1) = 11
                .CntFP.cntsubFP_Disp(6)
                ' Sorting the DefaultView and importing its rows into a Clone gives a table whose
                ' physical row order follows strSort, while Clone keeps the schema and keys. The
                ' old table is cleared before gdtbMain is replaced, so any other holder of that
                ' old reference sees it empty.
                Dim dataV As DataView = gdtbMain.DefaultView
                Dim tbl As DataTable = gdtbMain.Clone
                'ソート条件を指定
                dataV.Sort = strSort
                For Each dataRV As DataRowView In dataV
                    tbl.ImportRow(dataRV.Row)
                Next
                gdtbMain.Clear()
                gdtbMain = tbl

                .CntFP.mcntFPintPbar(1) = 12
                .CntFP.cntsubFP_Disp(6)
                .CntFP.mcntFPstrMsg = ""
                .CntFP.cntsubFP_Disp(5)
                '*****MSGBOX表示用件数取得*****
                mdecRec_Cnt = gdtbMain.Rows.Count

                ' With no rows, message 15 is shown, focus goes to the store field if it is
                ' enabled or else to the date field, and the bar resets.
                If mdecRec_Cnt = 0 Then
                    With gobjCommDB
                        If .FncGET_MSG(15, 15) Then MsgBox(.mstrMsg_1)
                    End With
                    If .txt店舗From.Enabled Then
                        .txt店舗From.Focus()
                    Else
                        .txt日付From.Focus()
                    End If

                    .CntFP.mcntFPintPbar(1) = 0
                    .CntFP.cntsubFP_Disp(6)
                End If
            End If
            '変数の初期化
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)
        End With

    End Sub

    '*********************************************************************************
    '　関数名：Function FncWork_To_MainA() As Boolean
    '　機能　：ワークデータを店舗・部門別に集計（部門の名称、原価率は部門データより）
    '　返り値：True:成功 , False:失敗 
    '*********************************************************************************
    Private Function FncWork_To_MainA() As Boolean
        ' Returns True on every path shown.
        FncWork_To_MainA = True
        Dim intTENPO As Integer
        Dim intBUMON As Integer
        Dim RowT As DataRow
        Dim RowM As DataRow
        Dim RowS As DataRow
        Dim RowB As DataRow
        Dim i As Integer
        ' Rows.Find with a two-element array needs each searched table to have a primary key of
        ' TENPO then BUMON, in that order.
        Dim Key(1) As Object
        Dim keys(1) As Object
        '集計
        For r As Integer = 0 To gdtbWork.Rows.Count - 1
            RowT = gdtbWork.Rows(r)
            intTENPO = CInt(RowT("TENPO"))
            intBUMON = CInt(RowT("BUMON"))
            '部門別原価率
            keys(0) = intTENPO
            keys(1) = intBUMON
            ' gdtbBumonG works as a cache. The first time a store and department pair appears, a
            ' row is made with GENKARITU 0 and filled by subBumon_Get, and later rows for the same
            ' pair reuse it.
            RowB = gdtbBumonG.Rows.Find(keys)               '検索
            If RowB Is Nothing Then                               '未登録の部門は登録する
                RowB = gdtbBumonG.NewRow
                RowB("TENPO") = intTENPO
                RowB("BUMON") = intBUMON
                RowB("GENKARITU") = 0
                '部門マスターよりデータ取得
                Call subBumon_Get(intBUMON, RowB)                   '部門データ取得
                gdtbBumonG.Rows.Add(RowB)
            End If
            '商品別
            Key(0) = intTENPO
            Key(1) = intBUMON
            ' On the first hit, NAME, DBNRI and BUNRI are copied from the cache row and the totals
            ' are summed into it; later hits only add. The numeric columns of a new row must
            ' default to 0, because subMain_Update calls CDec on them.
            RowM = gdtbMain.Rows.Find(Key)               '検索
            If RowM Is Nothing Then                               '未登録の部門は登録する
                RowM = gdtbMain.NewRow
                RowM("TENPO") = intTENPO
                RowM("BUMON") = intBUMON
                RowM("NAME") = CStr(RowB("NAME"))
                RowM("DBNRI") = CInt(RowB("DBNRI"))
                RowM("BUNRI") = CInt(RowB("BUNRI"))
                Call subMain_Update(RowM, RowT)
                gdtbMain.Rows.Add(RowM)
            Else
                Call subMain_Update(RowM, RowT)
            End If
        Next
        'テーブルのtotal計算
        For i = 0 To gdtbMain.Rows.Count - 1
            RowM = gdtbMain.Rows(i)
            '売上なし、移動等のみ/在庫回転日数計算
            If CDec(RowM("URIALL_KOSU")) = 0 And CDec(RowM("URIALL_UKEI")) = 0 Then
                RowM("ZAI_R_DKEI") = CDec(RowM("ZAI_R_DKEI")) - CDec(RowM("URI_R_DKEI"))
            Else
                RowM("URIALL_DKEI") = CDec(RowM("URIALL_DKEI")) + CDec(RowM("URI_R_DKEI"))
            End If
        Next

        'テーブルのtotal計算
        '全店の時
        If gblnAllTenpo Then
            ' Rows are copied into gdtbMainS first, so the loop walks a fixed snapshot while new
            ' store-99999 rows are added to gdtbMain.
            gdtbMainS.Clear()
            'コピー
            For i = 0 To gdtbMain.Rows.Count - 1
                RowM = gdtbMain.Rows(i)
                gdtbMainS.ImportRow(RowM)
            Next
            For i = 0 To gdtbMainS.Rows.Count - 1
                RowS = gdtbMainS.Rows(i)
                ' Every snapshot row adds into the store-99999 row for its department: store 1
                ' with quantity 5 and store 2 with quantity 3 in department 10 give (99999, 10) a
                ' quantity of 8.
                intTENPO = 99999
                intBUMON = CInt(RowS("BUMON"))
                '部門＋品種
                Key(0) = intTENPO
                Key(1) = intBUMON
                RowM = gdtbMain.Rows.Find(Key)               '検索
                If RowM Is Nothing Then                               '未登録の部門は登録する
                    RowM = gdtbMain.NewRow
                    RowM("TENPO") = intTENPO
                    RowM("BUMON") = intBUMON
                    RowM("NAME") = CStr(RowS("NAME"))
                    RowM("DBNRI") = CInt(RowS("DBNRI"))
                    RowM("BUNRI") = CInt(RowS("BUNRI"))
                    Call subMain_Update(RowM, RowS)
                    gdtbMain.Rows.Add(RowM)
                Else
                    Call subMain_Update(RowM, RowS)
                End If
            Next
        End If
        '店舗別でない時は店舗ごとの明細を削除する
        For i = gdtbMain.Rows.Count - 1 To 0 Step -1
            RowM = gdtbMain.Rows(i)
            intTENPO = CInt(RowM("TENPO"))
            If Not gblnItemTenpo Then
                If intTENPO < 99999 Then
                    gdtbMain.Rows.Remove(RowM)
                End If
            End If
        Next
    End Function

    '*********************************************************************************
    '　機能：MAINのデータテーブルの集計
    '*********************************************************************************
    Private Sub subMain_Update(ByRef RowM As DataRow, ByVal Row As DataRow)
        ' Adds each quantity (KOSU), DKEI and UKEI column of Row into RowM. It serves both the
        ' work-to-main fold and the all-store rollup, so both tables need these columns, and a
        ' DBNull in either row makes CDec throw.
        RowM("SZAI_TA_KOSU") = CDec(RowM("SZAI_TA_KOSU")) + CDec(Row("SZAI_TA_KOSU"))                       '期首　　 
        RowM("SZAI_TA_DKEI") = CDec(RowM("SZAI_TA_DKEI")) + CDec(Row("SZAI_TA_DKEI"))
        RowM("SZAI_TA_UKEI") = CDec(RowM("SZAI_TA_UKEI")) + CDec(Row("SZAI_TA_UKEI"))
        RowM("SIRALL_KOSU") = CDec(RowM("SIRALL_KOSU")) + CDec(Row("SIRALL_KOSU"))                          '仕入
        RowM("SIRALL_DKEI") = CDec(RowM("SIRALL_DKEI")) + CDec(Row("SIRALL_DKEI"))
        RowM("SIRALL_UKEI") = CDec(RowM("SIRALL_UKEI")) + CDec(Row("SIRALL_UKEI"))
        RowM("IDO_O_KOSU") = CDec(RowM("IDO_O_KOSU")) + CDec(Row("IDO_O_KOSU"))                             '移動戻し 
        RowM("IDO_O_DKEI") = CDec(RowM("IDO_O_DKEI")) + CDec(Row("IDO_O_DKEI"))
        RowM("IDO_O_UKEI") = CDec(RowM("IDO_O_UKEI")) + CDec(Row("IDO_O_UKEI"))
        RowM("IDO_I_KOSU") = CDec(RowM("IDO_I_KOSU")) + CDec(Row("IDO_I_KOSU"))                             '移動入り 計
        RowM("IDO_I_DKEI") = CDec(RowM("IDO_I_DKEI")) + CDec(Row("IDO_I_DKEI"))
        RowM("IDO_I_UKEI") = CDec(RowM("IDO_I_UKEI")) + CDec(Row("IDO_I_UKEI"))
        RowM("FUR_O_KOSU") = CDec(RowM("FUR_O_KOSU")) + CDec(Row("FUR_O_KOSU"))                             '不明戻し 
        RowM("FUR_O_DKEI") = CDec(RowM("FUR_O_DKEI")) + CDec(Row("FUR_O_DKEI"))
        RowM("FUR_O_UKEI") = CDec(RowM("FUR_O_UKEI")) + CDec(Row("FUR_O_UKEI"))
        RowM("FUR_I_KOSU") = CDec(RowM("FUR_I_KOSU")) + CDec(Row("FUR_I_KOSU"))                             '不明入り 
        RowM("FUR_I_DKEI") = CDec(RowM("FUR_I_DKEI")) + CDec(Row("FUR_I_DKEI"))
        RowM("FUR_I_UKEI") = CDec(RowM("FUR_I_UKEI")) + CDec(Row("FUR_I_UKEI"))
        RowM("URIALL_KOSU") = CDec(RowM("URIALL_KOSU")) + CDec(Row("URIALL_KOSU"))                          '売上　　 
        RowM("URIALL_DKEI") = CDec(RowM("URIALL_DKEI")) + CDec(Row("URIALL_DKEI"))
        RowM("URIALL_URKEI") = CDec(RowM("URIALL_URKEI")) + CDec(Row("URIALL_URKEI"))
        RowM("URIALL_UKEI") = CDec(RowM("URIALL_UKEI")) + CDec(Row("URIALL_UKEI"))
        RowM("ZAI_R_KOSU") = CDec(RowM("ZAI_R_KOSU")) + CDec(Row("ZAI_R_KOSU"))                             '在庫      
        RowM("ZAI_R_DKEI") = CDec(RowM("ZAI_R_DKEI")) + CDec(Row("ZAI_R_DKEI"))
        RowM("ZAI_R_UKEI") = CDec(RowM("ZAI_R_UKEI")) + CDec(Row("ZAI_R_UKEI"))
        ' URI_R_DKEI is summed here and then used in the second pass of FncWork_To_MainA, which
        ' either subtracts it from stock or adds it to sales.
        RowM("URI_R_DKEI") = CDec(RowM("URI_R_DKEI")) + CDec(Row("URI_R_DKEI"))
        RowM("EZAI_TY_KOSU") = CDec(RowM("EZAI_TY_KOSU")) + CDec(Row("EZAI_TY_KOSU"))                       '期末在庫 
        RowM("EZAI_TY_DKEI") = CDec(RowM("EZAI_TY_DKEI")) + CDec(Row("EZAI_TY_DKEI"))
        RowM("EZAI_TY_UKEI") = CDec(RowM("EZAI_TY_UKEI")) + CDec(Row("EZAI_TY_UKEI"))
    End Sub

    '*********************************************************************************
    '　関数：Function Fnc期首在庫取得() As Boolean
    '　機能：期首在庫の取得
    '*********************************************************************************
    Private Function Fnc期首在庫取得() As Boolean
        ' Sets the parameters on gFrm集計明細, shows it modally, and treats gblnCancel as failure.
        Fnc期首在庫取得 = True
        '初期データ
        With gFrm集計明細
            '共通
            Call sub集計明細_共通項目作成()

            .gParaヒント(4).strHinto = " /*+ INDEX(urtzm urtzm_idx_3) */ "
            .gParaヒント(6).strHinto = " /*+ INDEX(sitzm sitzm_idx_3) */ "
            .gParaヒント(8).strHinto = " /*+ INDEX(idotz idotz_idx_3) */ "
            '並び設定
            .gPara基本(3).intGroup = 0
            .gPara基本(6).intGroup = 1
            .gPara基本(10).intGroup = 2

            ' 期首時点の在庫
            .gPara基本(1).blnWhereFlag = True
            ' From and To are both gintDateSK, so only the stock at that single date is fetched.
            .gPara基本(1).lngFrom = gintDateSK
            .gPara基本(1).lngTo = gintDateSK

            .gPara取得(1).blnGetFlag = True
            .gPara明細(1).blnGetFlag = True
            .gPara明細(2).blnGetFlag = True
            .gPara明細(3).blnGetFlag = True

            ' 表示
            .ShowDialog()

            ' 計算
            If Not .gblnCancel Then
                ' Mode 1 tells subdtbData_To_dtbWork that the dialog's data is opening stock.
                Call subdtbData_To_dtbWork(1)
            Else
                Fnc期首在庫取得 = False
            End If
        End With
    End Function

    '*********************************************************************************
    '　関数名：Function　Fnc初期データ取得() As Boolean
    '　機能　：在庫集計処理の実行（総括表の集計処理となっている）
    '      ：gFrm集計明細の表示
    '      ：在庫、返品、売上関連、仕入、移動関連を取得する
    '    　：期間データの売上関連の集計、他の変数へのセット
    '　返り値：True:成功 , False:失敗 
    '*********************************************************************************
    Public Function Fnc初期データ取得() As Boolean
        ' Fetches the figures from the year start up to the day before the report start, using the
        ' same dialog-driven flow as Fnc期首在庫取得.
        Fnc初期データ取得 = True
        '初期データ
        With gFrm集計明細
            '共通
            Call sub集計明細_共通項目作成()

            '並び設定
            .gPara基本(3).intGroup = 0
            .gPara基本(6).intGroup = 1
            .gPara基本(10).intGroup = 2

            .gPara基本(1).blnWhereFlag = True
            .gPara基本(1).lngFrom = gintDateSK
            ' gintDateS is formatted as yyyy/MM/dd text, parsed with CDate, moved back one day and
            ' written back as yyyyMMdd, so a start on the first of a month gives the last day of
            ' the month before.
            .gPara基本(1).lngTo = CInt(Format(CDate(Format(gintDateS, "0000/00/00")).AddDays(-1), "yyyyMMdd"))
            .gPara取得(41).blnGetFlag = True                                                 '有効在庫取得
            '　　実売上 
            .gPara取得(53).blnGetFlag = True                                                 'IDO_O
            ' intTotal41 gives each enabled item a sign, +1 or -1; of items 53, 51, 3 and 54, only
            ' 51 (FUR_O) has -1.
            .gPara取得(53).intTotal41 = 1
            .gPara取得(51).blnGetFlag = True                                                 'FUR_O
            .gPara取得(51).intTotal41 = -1
            .gPara取得(3).blnGetFlag = True                                                  'URIAGE_I
            .gPara取得(3).intTotal41 = 1
            .gPara取得(54).blnGetFlag = True                                                 'IDO_I
            .gPara取得(54).intTotal41 = 1


            .gPara明細(1).blnGetFlag = True
            .gPara明細(2).blnGetFlag = True
            .gPara明細(3).blnGetFlag = True
            .gPara明細(4).blnGetFlag = True
            .gPara明細(11).blnGetFlag = True

            '表示&計算
            .ShowDialog()

            If Not .gblnCancel Then
                ' Mode 11 tells subdtbData_To_dtbWork that the data covers the range before the
                ' report period.
                Call subdtbData_To_dtbWork(11)
            Else
                Fnc初期データ取得 = False
            End If
        End With
    End Function

End Class
