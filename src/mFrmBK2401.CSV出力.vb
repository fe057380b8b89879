' Builds a CSV export for this form: first a title line built from report header settings, then
' one data line for each row of gdtbMain, each passed to gobjCommDB.pfcCSV_Write_Item under
' gstrPGMID. fncCSV_Write_Title takes the eight key column names from header set 2 and the
' figure-group names from header set 1, giving 43 columns that match, by position, the 43 fields
' fncCSV_Write_Item writes per row. Adding or moving a column in one function therefore needs the
' same change at the same position in the other. Both read gintRbn3_Type to pick the sales-price,
' cost or quantity basis for the final turnover column. A separate routine loads the screen
' definition XML into mXml画面定義 and then copies it into item data.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Partial Public Class mFrmBK2401
    Inherits System.Windows.Forms.Form

    'ＣＳＶ出力(タイトル行)



    Private Function fncCSV_Write_Title() As Boolean
        Dim strData As String = ""

        ' Header set 2 supplies the names for the store, major class, class and department
        ' code/name pairs, which are the eight columns written below.
        Dim wno As Integer = 2

        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm1.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm2.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm3.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm4.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm5.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm6.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm7.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm8.Trim & ","

        '期首在庫
        wno = 1
        ' From here header set 1 is used, and each figure group gets three columns named
        ' "<group>_<suffix>", with the suffixes taken from Nm3, Nm4 and Nm5 in the same order as
        ' the quantity, price and unit-price fields written for each group in the data line.
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm6.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm3.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm6.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm4.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm6.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm5.Trim & ","

        ' By position, the Nm7 group lines up with the SIRALL fields in the data line, the Nm10
        ' group with the IDO_I fields and the Nm11 group with the IDO_O fields.
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm7.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm3.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm7.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm4.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm7.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm5.Trim & ","

        '仕入
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm10.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm3.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm10.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm4.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm10.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm5.Trim & ","

        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm11.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm3.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm11.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm4.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm11.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm5.Trim & ","

        '振替仮対応
        If gudt帳票ヘッダー項目Data(wno).mstrHeaderNm29 = "" Then
            ' When Nm29 is empty, the fixed label 振替＋ is used instead. The test is on the
            ' untrimmed value, so a value of only spaces takes the Else branch and gives an empty
            ' label before the underscore. These three columns pair with the FUR_I fields.
            strData = strData & "振替＋" & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm3.Trim & ","
            strData = strData & "振替＋" & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm4.Trim & ","
            strData = strData & "振替＋" & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm5.Trim & ","
        Else
            strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm29.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm3.Trim & ","
            strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm29.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm4.Trim & ","
            strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm29.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm5.Trim & ","
        End If
        If gudt帳票ヘッダー項目Data(wno).mstrHeaderNm30 = "" Then
            ' The same fallback applies to Nm30, using the fixed label 振替－, and these columns pair
            ' with the FUR_O fields.
            strData = strData & "振替－" & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm3.Trim & ","
            strData = strData & "振替－" & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm4.Trim & ","
            strData = strData & "振替－" & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm5.Trim & ","
        Else
            strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm30.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm3.Trim & ","
            strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm30.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm4.Trim & ","
            strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm30.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm5.Trim & ","
        End If

        ' Nm18 heads the three summed columns of the data line, where purchase, both move figures
        ' and both transfer figures are added together.
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm18.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm3.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm18.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm4.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm18.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm5.Trim & ","

        '11.09.05
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm8.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm3.Trim & ","
        ' This Nm8 comes from header set 1, not the set-2 Nm8 used for the key columns, and it
        ' heads the URIALL sales fields.
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm8.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm4.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm8.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm5.Trim & ","

        '11.09.05

        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm12.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm3.Trim & ","
        ' The Nm12 group lines up with the ZAI_R fields.
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm12.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm4.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm12.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm5.Trim & ","

        ' The Nm13 group lines up with the EZAI_TY fields.
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm13.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm3.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm13.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm4.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm13.Trim & "_" & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm5.Trim & ","

        '11.04.28
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm14.Trim & ","
        ' Nm14 through Nm17 are single columns, matching the four single fields written after the
        ' EZAI_TY group: YOS_B_ZAIKO, the ratio of EZAI_TY_DKEI to it, the margin amount and the
        ' margin rate.
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm15.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm16.Trim & ","
        strData = strData & gudt帳票ヘッダー項目Data(wno).mstrHeaderNm17.Trim & ","


        '合計欄＋タイトル変更対応
        Dim strTtl As String

        ' The last column title is Nm19 as stored, without trimming, or 回転数 when Nm19 is empty.
        If gudt帳票ヘッダー項目Data(wno).mstrHeaderNm19 = "" Then
            strTtl = "回転数"
        Else
            strTtl = gudt帳票ヘッダー項目Data(wno).mstrHeaderNm19
        End If

        ' The suffix names the basis used for turnover in the data lines. For a gintRbn3_Type
        ' outside 1 to 3, nothing is appended.
        Select Case gintRbn3_Type
            Case 1
                strData = strData & strTtl & "(売価),"
            Case 2
                strData = strData & strTtl & "(原価),"
            Case 3
                strData = strData & strTtl & "(数量),"
        End Select

        'ＣＳＶファイルへＷｒｉｔｅ
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) = True Then
            fncCSV_Write_Title = True
        Else
            ' On a failed write, message 20 is shown only when FncGET_MSG returns True. In either
            ' case the function returns False.
            If gobjCommDB.FncGET_MSG(20, 20) Then                           'ＭＳＧの取得 G=          0020    \ﾌｧｲﾙ作成に失敗しました。終了しますか？
                MsgBox(gobjCommDB.mstrMsg_1)
            End If
            fncCSV_Write_Title = False
        End If
    End Function

    'ＣＳＶ出力(データ行)
    Private Function fncCSV_Write_Item() As Boolean
        ' Writes one line per row of gdtbMain in table order and returns True when every write
        ' succeeds, which includes the case of a table with no rows. The first failed write shows
        ' message 20 and returns False at once, so no later rows are written.
        Dim strData As String = ""
        Dim dcm期首在庫, dcm売上計 As Decimal
        Dim dcmAVE在庫, reitu As Decimal


        '処理中件数表示処理
        Dim intRecCnt As Integer = 0
        ' For the progress display, slot 0 holds the total row count and slot 1 holds the rows
        ' done so far. Slot 1 is updated and redisplayed on each pass before the line is built.
        gFrmプリント範囲.CntFP.mcntFPintPbar(0) = gdtbMain.Rows.Count
        gFrmプリント範囲.CntFP.mcntFPintPbar(1) = intRecCnt

        fncCSV_Write_Item = True

        For Each iRow As DataRow In gdtbMain.Rows
            intRecCnt = intRecCnt + 1
            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = intRecCnt

            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)

            strData = ""

            '店舗
            If CInt(iRow("TENPO")) = 99999 Then
                ' Store code 99999 marks the all-store total row. Its code column is left empty
                ' and its name column holds 店舗合計, so the line keeps the same column count as
                ' ordinary rows.
                strData = strData & ","
                strData = strData & "店舗合計" & ","
            Else
                strData = strData & iRow("TENPO").ToString & ","
                strData = strData & gFnc店舗名称取得(CInt(iRow("TENPO"))) & ","
            End If


            '大分類
            strData = strData & iRow("DBNRI").ToString & ","
            ' Each code column is written with ToString unchanged, while the name lookup receives
            ' the code converted with CInt.
            strData = strData & gFnc大分類名称取得(CInt(iRow("DBNRI"))) & ","
            '分類
            strData = strData & iRow("BUNRI").ToString & ","
            strData = strData & gFnc分類名称取得(CInt(iRow("BUNRI"))) & ","
            '部門
            strData = strData & iRow("BUMON").ToString & ","
            strData = strData & gFnc部門名称取得(CInt(iRow("BUMON"))) & ","

            '期首在庫（点数）
            strData = strData & iRow("SZAI_TA_KOSU").ToString & ","
            '期首在庫（売価）
            strData = strData & iRow("SZAI_TA_DKEI").ToString & ","
            '期首在庫（売単価）
            strData = strData & iRow("SZAI_TA_UKEI").ToString & ","
            '仕入（点数）
            strData = strData & iRow("SIRALL_KOSU").ToString & ","
            '仕入（売価）
            strData = strData & iRow("SIRALL_DKEI").ToString & ","
            '仕入（売単価）
            strData = strData & iRow("SIRALL_UKEI").ToString & ","

            '振替処理（入）対応  振替処理開始対応

            '振替処理（入）（点数）
            strData = strData & iRow("IDO_I_KOSU").ToString & ","
            '振替処理（入）（売価）
            strData = strData & iRow("IDO_I_DKEI").ToString & ","
            '振替処理（入）（売単価）
            strData = strData & iRow("IDO_I_UKEI").ToString & ","

            '振替処理（出）（点数）
            strData = strData & iRow("IDO_O_KOSU").ToString & ","
            '振替処理（出）（売価）
            strData = strData & iRow("IDO_O_DKEI").ToString & ","
            '振替処理（出）（売単価）
            strData = strData & iRow("IDO_O_UKEI").ToString & ","

            '振替＋（点数）
            strData = strData & Format(iRow("FUR_I_KOSU"), "0") & ","
            '振替＋（売価）
            strData = strData & Format(iRow("FUR_I_DKEI"), "0") & ","
            '振替＋（売単価）
            strData = strData & Format(iRow("FUR_I_UKEI"), "0") & ","

            '振替－（点数）
            strData = strData & Format(iRow("FUR_O_KOSU"), "0") & ","
            '振替－（売価）
            strData = strData & Format(iRow("FUR_O_DKEI"), "0") & ","
            '振替－（売単価）
            strData = strData & Format(iRow("FUR_O_UKEI"), "0") & ","

            '振替処理も入れる

            strData = strData & Format(CDec(iRow("SIRALL_KOSU")) + CDec(iRow("IDO_I_KOSU")) + CDec(iRow("IDO_O_KOSU")) + CDec(iRow("FUR_I_KOSU")) + CDec(iRow("FUR_O_KOSU")), "0") & ","
            '11.07.27
            strData = strData & Format(CDec(iRow("SIRALL_DKEI")) + CDec(iRow("IDO_I_DKEI")) + CDec(iRow("IDO_O_DKEI")) + CDec(iRow("FUR_I_DKEI")) + CDec(iRow("FUR_O_DKEI")), "0") & ","
            ' Like the two lines above, this adds the purchase, move-in, move-out and both
            ' transfer figures exactly as stored. Format "0" rounds to a whole number, so 10 + 2 +
            ' (−3) + 0 + 1.4 gives 10.4, written as "10".
            strData = strData & Format(CDec(iRow("SIRALL_UKEI")) + CDec(iRow("IDO_I_UKEI")) + CDec(iRow("IDO_O_UKEI")) + CDec(iRow("FUR_I_UKEI")) + CDec(iRow("FUR_O_UKEI")), "0") & ","
            '振替処理開始対応　終わり

            '売上（点数）
            strData = strData & iRow("URIALL_KOSU").ToString & ","
            '売上（売価）
            strData = strData & iRow("URIALL_DKEI").ToString & ","
            '売上（売上単価）
            strData = strData & iRow("URIALL_URKEI").ToString & ","
            '期末在庫（点数）
            strData = strData & iRow("ZAI_R_KOSU").ToString & ","
            '期末在庫（売価）
            strData = strData & iRow("ZAI_R_DKEI").ToString & ","
            '期末在庫（売単価）
            strData = strData & iRow("ZAI_R_UKEI").ToString & ","
            '平均在庫（点数）
            strData = strData & iRow("EZAI_TY_KOSU").ToString & ","
            '平均在庫（売価）
            strData = strData & iRow("EZAI_TY_DKEI").ToString & ","
            '平均在庫（売単価）
            strData = strData & iRow("EZAI_TY_UKEI").ToString & ","
            '付加
            strData = strData & iRow("YOS_B_ZAIKO").ToString & ","
            '粗利率
            If CDec(iRow("YOS_B_ZAIKO")) = 0 Or CDec(iRow("EZAI_TY_DKEI")) = 0 Then
                ' When either YOS_B_ZAIKO or EZAI_TY_DKEI is zero, the column is written as 0.00
                ' instead of dividing.
                strData = strData & Format(0, "###0.00") & ","

            Else
                strData = strData & Format((CDec(iRow("EZAI_TY_DKEI")) / CDec(iRow("YOS_B_ZAIKO"))) * 100, "###0.00,") & ","
            End If
            '値入額
            Dim dcm売上原価 As Decimal
            Dim dcm売上売価 As Decimal

            ' Both values are reset for each row. With gintSORI_Type 0 the cost is URIALL_DKEI as
            ' stored; otherwise ROSS is subtracted from it first.
            dcm売上原価 = 0 : dcm売上売価 = 0
            If gintSORI_Type = 0 Then
                dcm売上原価 = CDec(iRow("URIALL_DKEI"))
            Else
                dcm売上原価 = CDec(iRow("URIALL_DKEI")) - CDec(iRow("ROSS"))
            End If

            dcm売上売価 = CDec(iRow("URIALL_URKEI"))
            ' The margin amount is sales price minus that cost; for example, URIALL_URKEI 1000 and
            ' a cost of 700 give 300.
            strData = strData & Format(dcm売上売価 - dcm売上原価, "#0") & ","
            '値入率
            If dcm売上売価 - dcm売上原価 < 1 Or dcm売上売価 < 1 Then
                ' The rate falls back to 0 when the margin is below 1 (including any negative
                ' margin) or the sales price is below 1, which also avoids dividing by zero. With
                ' 1000 and 700, the Else branch writes 30.00.
                strData = strData & "0" & ","
            Else
                strData = strData & Format((dcm売上売価 - dcm売上原価) / dcm売上売価 * 100, "##0.00") & ","
            End If

            '回転数
            Select Case gintRbn3_Type
                Case 1
                    ' gintRbn3_Type picks the turnover basis: 1 uses the UKEI fields, 2 the DKEI
                    ' fields and 3 the KOSU fields, matching the title suffix chosen in
                    ' fncCSV_Write_Title.
                    dcm期首在庫 = CDec(iRow("SZAI_TA_UKEI"))
                    dcmAVE在庫 = CDec(iRow("EZAI_TY_UKEI"))
                    dcm売上計 = CDec(iRow("URIALL_URKEI"))

                Case 2
                    dcm期首在庫 = CDec(iRow("SZAI_TA_DKEI"))
                    dcmAVE在庫 = CDec(iRow("EZAI_TY_DKEI"))
                    dcm売上計 = CDec(iRow("URIALL_DKEI"))

                Case 3
                    dcm期首在庫 = CDec(iRow("SZAI_TA_KOSU"))
                    dcmAVE在庫 = CDec(iRow("EZAI_TY_KOSU"))
                    dcm売上計 = CDec(iRow("URIALL_KOSU"))
            End Select

            ' reitu is the mean of opening inventory and average inventory, so opening 100 and
            ' average 60 give 80.
            reitu = (dcm期首在庫 + dcmAVE在庫) / 2

            If reitu < 1 Or dcm売上計 < 1 Then
                ' If either reitu or sales is below 1, the column is 0. Otherwise it is sales
                ' divided by reitu, so 200 / 80 writes 2.50.
                strData = strData & "0" & ","
            Else
                strData = strData & Format(dcm売上計 / reitu, "#0.00") & ","
            End If


            ' Each line is written as soon as it is built, so rows before a failure are already
            ' handed to pfcCSV_Write_Item.
            If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) = True Then
            Else
                If gobjCommDB.FncGET_MSG(20, 20) Then                           'ＭＳＧの取得 G=          0020    \ﾌｧｲﾙ作成に失敗しました。終了しますか？
                    MsgBox(gobjCommDB.mstrMsg_1)
                End If
                fncCSV_Write_Item = False
                Exit Function
            End If
        Next
    End Function

    ''' <summary>
    ''' Loads the screen definition from gstrAPL_PATH plus mstr画面定義_File into mXml画面定義, reading it
    ''' as Shift_JIS with the shared serializer, then copies it into item data. When the file is
    ''' missing, subXML_NoFile runs first and the copy still follows.
    ''' </summary>
    Private Sub subXml_画面定義_Read()

        '画面定義ファイル 
        mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File

        If File.Exists(mstrXml画面定義_File) Then

            '実行 
            Dim reader As StreamReader = New StreamReader(mstrXml画面定義_File, Shift_JIS)
            ' Any exception from deserializing or from subXml_to_項目Data lands in the Catch, which
            ' shows message 90 when available, closes the reader and closes the form.
            Try
                'XML を FileStream オブジェクトに逆シリアル化 
                mXml画面定義 = DirectCast(serializer.Deserialize(reader), XmlData)

                ' The reader is closed before the copy step, so the file is released even if that
                ' step fails. In that case the Catch closes the reader a second time.
                reader.Close()

                Call subXml_to_項目Data()

            Catch ex As Exception
                If gobjCommDB.FncGET_MSG(90, 90) Then                           'ＭＳＧの取得 G=          0090    \ファイルの読込に失敗しました。
                    MsgBox(gobjCommDB.mstrMsg_1)
                End If

                reader.Close()
                Me.Close()
            End Try
        Else
            'ファイル無し 
            Call subXML_NoFile()

            '項目データへの移送 
            Call subXml_to_項目Data()
        End If
    End Sub

End Class
