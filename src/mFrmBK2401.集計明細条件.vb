' Configures the shared aggregation-detail form gFrm集計明細, shows it and passes its result on to a
' work table, in two variants: a period pull and a stock-budget pull. Each public function calls
' sub集計明細_共通項目作成, sets its own grouping, date filter and item flags on the form's gPara基本, gPara取得
' and gPara明細 arrays, and then opens the form modally. The common routine calls subPara_new, sets
' fixed options and query hint strings, and copies each range entered on gFrmプリント範囲 into gPara基本
' according to the flags in gudt項目Data. Stores chosen as a list, rather than as a range, go
' through sub店舗_範囲_To_集計, which copies the ticked store codes onto the form. All state lives on
' that one global form, so each function's own settings are written after the common build.
Option Explicit On 

Imports System.Windows.Forms

Partial Public Class mFrmBK2401
    Inherits System.Windows.Forms.Form

#Region "メソッド"

#Region "Ｆ５：期間データ取得"
    ''' <summary>
    ''' Returns True when the dialog was not cancelled and the data was handed to work table 21, and
    ''' False when the user cancelled.
    ''' </summary>
    Public Function Fnc期間データ取得() As Boolean
        Dim cFrm As Frm集計明細.mFrm集計明細
        Dim blnRtn As Boolean

        blnRtn = True

        ' cFrm is only a local alias for the global form, so setting it to Nothing at the end
        ' releases this reference alone and leaves gFrm集計明細 in place.
        cFrm = gFrm集計明細

        ' Runs the common build first, so the period-specific writes below are applied on top of
        ' the parameter set that subPara_new and the range copying leave behind.
        Call sub集計明細_共通項目作成()

        'データ設定
        cFrm.gPara基本(3).intGroup = 0 '店番
        ' intGroup positions 0, 1 and 2 are given to store, department and product kind; entries
        ' not set here keep whatever value the common build left.
        cFrm.gPara基本(6).intGroup = 1 '部門番号
        cFrm.gPara基本(10).intGroup = 2 '商品種別

        cFrm.gPara基本(1).blnWhereFlag = True '日付
        ' The date filter spans gintDateS to gintDateE, which must already be set by the caller.
        cFrm.gPara基本(1).lngFrom = gintDateS
        cFrm.gPara基本(1).lngTo = gintDateE

        '取得
        cFrm.gPara取得(41).blnGetFlag = True    '売価金額
        ' intTotal41 is 1 for items 53 and 3 and -1 for item 51, so the consignment-return amount
        ' carries the opposite sign from the two sales amounts.
        cFrm.gPara取得(53).blnGetFlag = True    '受注売上金額
        cFrm.gPara取得(53).intTotal41 = 1
        cFrm.gPara取得(51).blnGetFlag = True    '委託返品金額
        cFrm.gPara取得(51).intTotal41 = -1
        cFrm.gPara取得(3).blnGetFlag = True     '売上金額
        cFrm.gPara取得(3).intTotal41 = 1

        '集計の取得項目（在庫調整)
        cFrm.gPara取得(17).blnGetFlag = True
        ' The six stock-adjustment items 17 to 22 are each switched on with weight 1.
        cFrm.gPara取得(17).intTotal41 = 1
        cFrm.gPara取得(18).blnGetFlag = True
        cFrm.gPara取得(18).intTotal41 = 1
        cFrm.gPara取得(19).blnGetFlag = True
        cFrm.gPara取得(19).intTotal41 = 1
        cFrm.gPara取得(20).blnGetFlag = True
        cFrm.gPara取得(20).intTotal41 = 1
        cFrm.gPara取得(21).blnGetFlag = True
        cFrm.gPara取得(21).intTotal41 = 1
        cFrm.gPara取得(22).blnGetFlag = True
        cFrm.gPara取得(22).intTotal41 = 1

        '明細取得
        cFrm.gPara明細(1).blnGetFlag = True
        cFrm.gPara明細(2).blnGetFlag = True
        cFrm.gPara明細(3).blnGetFlag = True
        cFrm.gPara明細(4).blnGetFlag = True
        cFrm.gPara明細(11).blnGetFlag = True

        ' ShowDialog blocks until the form closes, and only then is gblnCancel read to choose
        ' between copying the data and failing.
        cFrm.ShowDialog()

        If cFrm.gblnCancel = False Then
            ' Work-table number 21 marks this period pull; the stock-budget pull uses 31.
            Call subdtbData_To_dtbWork(21)

        Else
            blnRtn = False

        End If

        cFrm = Nothing

        Fnc期間データ取得 = blnRtn
    End Function
#End Region

#Region "Ｆ５：在庫予算デ取得"
    ''' <summary>
    ''' Same flow as Fnc期間データ取得, but it groups only by store and department, fetches item 27, and
    ''' copies the result to work table 31.
    ''' </summary>
    Public Function Fnc在庫予算取得() As Boolean
        Dim cFrm As Frm集計明細.mFrm集計明細
        Dim blnRtn As Boolean

        blnRtn = True

        ' Calling the common build before assigning cFrm is harmless, because both names refer to
        ' the same global form.
        Call sub集計明細_共通項目作成()

        cFrm = gFrm集計明細

        'データ設定
        cFrm.gPara基本(3).intGroup = 0 '店番
        cFrm.gPara基本(6).intGroup = 1 '部門番号

        cFrm.gPara基本(1).blnWhereFlag = True '年月
        ' From and To are both gintDateE, so only the single ending period is selected, and
        ' gintDateS plays no part here.
        cFrm.gPara基本(1).lngFrom = gintDateE
        cFrm.gPara基本(1).lngTo = gintDateE

        '取得
        cFrm.gPara取得(27).blnGetFlag = True    '粗利益高
        '明細取得
        cFrm.gPara明細(5).blnGetFlag = True

        cFrm.ShowDialog()

        If cFrm.gblnCancel = False Then
            Call subdtbData_To_dtbWork(31)

        Else
            blnRtn = False

        End If

        cFrm = Nothing

        Fnc在庫予算取得 = blnRtn
    End Function
#End Region

#Region "集計明細の項目セット"
    Private Sub sub集計明細_共通項目作成()
        Dim cFrm As Frm集計明細.mFrm集計明細

        cFrm = gFrm集計明細

        ' Every later write in this routine lands on the parameter set produced by this call.
        cFrm.subPara_new()

        cFrm.gintDataTableNo = 1 'ワークテーブル
        cFrm.gintBaraType = 1

        cFrm.gblnFrmDisp = True

        cFrm.gintTanaDate = 0 '棚卸日の指定

        'ヒントパス句
        cFrm.gParaヒント(4).strHinto = " /*+ INDEX(urtzm urtzm_idx_3) */ " '受信在庫ヒント句
        cFrm.gParaヒント(6).strHinto = " /*+ INDEX(sitzm sitzm_idx_3) */ " '指示在庫ヒント句
        cFrm.gParaヒント(8).strHinto = " /*+ INDEX(idotz idotz_idx_3) */ " '移動在庫

        '-----------------------------------------------------------------------
        '②　店番　①
        If gudt項目Data(1).mintFlag <> 0 Then
            ' Only when gintIni処理店舗 equals 99999 does the user's input decide; any other value
            ' pins both ends of the filter to that one store.
            If gintIni処理店舗 = 99999 Then
                If gudt項目Data(1).mintFlag = 10 Or gudt項目Data(1).mintFlag = 11 Then
                    Call sub店舗_範囲_To_集計()

                Else
                    ' Both text boxes must hold numeric text for CLng to succeed. For example,
                    ' From 0 and To 99999 gives no store filter, while From 0 and To 500 gives a
                    ' filter from 0 to 500.
                    If CLng(gFrmプリント範囲.txt店舗From.Text) = 0 And CLng(gFrmプリント範囲.txt店舗To.Text) >= 99999 Then
                        'どちらも未入力、または全てが入力された場合指定なしとする
                        cFrm.gPara基本(3).blnWhereFlag = False

                    Else
                        cFrm.gPara基本(3).blnWhereFlag = True

                        '店コード 
                        cFrm.gPara基本(3).lngFrom = gFrmプリント範囲.txt店舗From.Text
                        cFrm.gPara基本(3).lngTo = gFrmプリント範囲.txt店舗To.Text

                    End If
                End If
            Else
                cFrm.gPara基本(3).blnWhereFlag = True

                '店コード 
                cFrm.gPara基本(3).lngFrom = gintIni処理店舗
                cFrm.gPara基本(3).lngTo = gintIni処理店舗
            End If
        End If

        '-----------------------------------------------------------------------
        '④　商品大分類　一般コメント　③
        If gudt項目Data(4).mintFlag = 1 Then
            ' Same pattern for the major class, with the open-ended threshold at 9999 and the
            ' check running only when the flag is exactly 1.
            If CLng(gFrmプリント範囲.txt大分類From.Text) = 0 And CLng(gFrmプリント範囲.txt大分類To.Text) >= 9999 Then
                'どちらも未入力、または全てが入力された場合指定なしとする

            Else
                cFrm.gPara基本(4).blnWhereFlag = True
                ' With mintToTxtFlag = 1 the range is From to To; otherwise From is used for both
                ' ends, so From 12 gives a filter from 12 to 12.
                If gudt項目Data(4).mintToTxtFlag = 1 Then
                    cFrm.gPara基本(4).lngFrom = gFrmプリント範囲.txt大分類From.Text
                    cFrm.gPara基本(4).lngTo = gFrmプリント範囲.txt大分類To.Text
                Else
                    cFrm.gPara基本(4).lngFrom = gFrmプリント範囲.txt大分類From.Text
                    cFrm.gPara基本(4).lngTo = gFrmプリント範囲.txt大分類From.Text

                End If
            End If
        End If
        '-----------------------------------------------------------------------
        '⑦　商品中分類　一般コメント　③
        If gudt項目Data(5).mintFlag = 1 Then
            If CLng(gFrmプリント範囲.txt分類From.Text) = 0 And CLng(gFrmプリント範囲.txt分類To.Text) >= 9999 Then
                'どちらも未入力、または全てが入力された場合指定なしとする

            Else
                cFrm.gPara基本(5).blnWhereFlag = True
                If gudt項目Data(5).mintToTxtFlag = 1 Then
                    cFrm.gPara基本(5).lngFrom = gFrmプリント範囲.txt分類From.Text
                    cFrm.gPara基本(5).lngTo = gFrmプリント範囲.txt分類To.Text
                Else
                    cFrm.gPara基本(5).lngFrom = gFrmプリント範囲.txt分類From.Text
                    cFrm.gPara基本(5).lngTo = gFrmプリント範囲.txt分類From.Text

                End If
            End If
        End If


        '-----------------------------------------------------------------------
        '⑥　部門番号　一般コメント　②
        If gudt項目Data(6).mintFlag <> 0 Then
            If gudt項目Data(6).mintFlag = 10 Or gudt項目Data(6).mintFlag = 11 Then
                Call sub部門_範囲_To_集計()

            Else
                If CLng(gFrmプリント範囲.txt部門From.Text) = 0 And CLng(gFrmプリント範囲.txt部門To.Text) >= 9999 Then
                    'どちらも未入力、または全てが入力された場合指定なしとする

                Else
                    cFrm.gPara基本(6).blnWhereFlag = True 'あり
                    If gudt項目Data(6).mintToTxtFlag = 1 Then 'ToTextあり
                        cFrm.gPara基本(6).lngFrom = gFrmプリント範囲.txt部門From.Text
                        cFrm.gPara基本(6).lngTo = gFrmプリント範囲.txt部門To.Text
                    Else
                        cFrm.gPara基本(6).lngFrom = gFrmプリント範囲.txt部門From.Text
                        cFrm.gPara基本(6).lngTo = gFrmプリント範囲.txt部門From.Text

                    End If
                End If
            End If
        End If
        '-----------------------------------------------------------------------
        '⑨　仕入先コード　一般コメント　②
        If gudt項目Data(7).mintFlag <> 0 Then
            If gudt項目Data(7).mintFlag = 10 Or gudt項目Data(7).mintFlag = 11 Then
                Call sub仕入先_範囲_To_集計()

            Else
                ' The supplier threshold is 999999 and the maker threshold is 999999999; each item
                ' has its own upper value for treating the range as open.
                If CLng(gFrmプリント範囲.txt仕入先From.Text) = 0 And CLng(gFrmプリント範囲.txt仕入先To.Text) >= 999999 Then
                    'どちらも未入力、または全てが入力された場合指定なしとする

                Else
                    cFrm.gPara基本(7).blnWhereFlag = True
                    If gudt項目Data(7).mintToTxtFlag = 1 Then
                        cFrm.gPara基本(7).lngFrom = gFrmプリント範囲.txt仕入先From.Text
                        cFrm.gPara基本(7).lngTo = gFrmプリント範囲.txt仕入先To.Text
                    Else
                        cFrm.gPara基本(7).lngFrom = gFrmプリント範囲.txt仕入先From.Text
                        cFrm.gPara基本(7).lngTo = gFrmプリント範囲.txt仕入先From.Text

                    End If
                End If
            End If
        End If
        '-----------------------------------------------------------------------
        '⑩　メーカーコード　一般コメント　②
        If gudt項目Data(8).mintFlag <> 0 Then
            If gudt項目Data(8).mintFlag = 10 Or gudt項目Data(8).mintFlag = 11 Then
                Call subメーカー_範囲_To_集計()

            Else
                If CLng(gFrmプリント範囲.txtメーカーFrom.Text) = 0 And CLng(gFrmプリント範囲.txtメーカーTo.Text) >= 999999999 Then
                    'どちらも未入力、または全てが入力された場合指定なしとする

                Else
                    cFrm.gPara基本(8).blnWhereFlag = True
                    If gudt項目Data(8).mintToTxtFlag = 1 Then
                        cFrm.gPara基本(8).lngFrom = gFrmプリント範囲.txtメーカーFrom.Text
                        cFrm.gPara基本(8).lngTo = gFrmプリント範囲.txtメーカーTo.Text
                    Else
                        cFrm.gPara基本(8).lngFrom = gFrmプリント範囲.txtメーカーFrom.Text
                        cFrm.gPara基本(8).lngTo = gFrmプリント範囲.txtメーカーFrom.Text

                    End If
                End If
            End If
        End If


        '-----------------------------------------------------------------------
        '⑩　クラスコード　一般コメント　②
        If gudt項目Data(12).mintFlag = 1 Then
            If CLng(gFrmプリント範囲.txtクラスFrom.Text) = 0 And CLng(gFrmプリント範囲.txtクラスTo.Text) >= 9999 Then
                'どちらも未入力、または全てが入力された場合指定なしとする

            Else
                cFrm.gPara基本(9).blnWhereFlag = True
                If gudt項目Data(12).mintToTxtFlag = 1 Then
                    cFrm.gPara基本(9).lngFrom = gFrmプリント範囲.txtクラスFrom.Text
                    cFrm.gPara基本(9).lngTo = gFrmプリント範囲.txtクラスTo.Text
                Else
                    cFrm.gPara基本(9).lngFrom = gFrmプリント範囲.txtクラスFrom.Text
                    cFrm.gPara基本(9).lngTo = gFrmプリント範囲.txtクラスFrom.Text

                End If
            End If
        End If

        '-----------------------------------------------------------------------
        '㉑　商品コード　一般コメント　②
        If gudt項目Data(9).mintFlag <> 0 Then
            If CLng(gFrmプリント範囲.txt商品From.Text) = 0 And CLng(gFrmプリント範囲.txt商品To.Text) >= 9999999999999 Then
                'どちらも未入力、または全てが入力された場合指定なしとする

            Else
                ' Item 9 fills slot 10, the slot that Fnc期間データ取得 also groups on.
                cFrm.gPara基本(10).blnWhereFlag = True
                If gudt項目Data(9).mintToTxtFlag = 1 Then
                    cFrm.gPara基本(10).lngFrom = gFrmプリント範囲.txt商品From.Text
                    cFrm.gPara基本(10).lngTo = gFrmプリント範囲.txt商品To.Text
                Else
                    cFrm.gPara基本(10).lngFrom = gFrmプリント範囲.txt商品From.Text
                    cFrm.gPara基本(10).lngTo = gFrmプリント範囲.txt商品From.Text

                End If
            End If
        End If

        '-----------------------------------------------------------------------
        '⑪　バイヤーコード　一般コメント　②
        If gudt項目Data(11).mintFlag = 1 Then
            If CLng(gFrmプリント範囲.txt担当者From.Text) = 0 And CLng(gFrmプリント範囲.txt担当者To.Text) >= 9999999999999 Then
                'どちらも未入力、または全てが入力された場合指定なしとする

            Else
                ' Item 11 fills slot 11; the next block maps item 10 to slot 12.
                cFrm.gPara基本(11).blnWhereFlag = True
                If gudt項目Data(11).mintToTxtFlag = 1 Then
                    cFrm.gPara基本(11).lngFrom = gFrmプリント範囲.txt担当者From.Text
                    cFrm.gPara基本(11).lngTo = gFrmプリント範囲.txt担当者To.Text
                Else
                    cFrm.gPara基本(11).lngFrom = gFrmプリント範囲.txt担当者From.Text
                    cFrm.gPara基本(11).lngTo = gFrmプリント範囲.txt担当者From.Text

                End If
            End If
        End If

        '-----------------------------------------------------------------------
        '⑪　得意先コード　一般コメント
        If gudt項目Data(10).mintFlag = 1 Then
            If CLng(gFrmプリント範囲.txt得意先From.Text) = 0 And CLng(gFrmプリント範囲.txt得意先To.Text) >= 9999999999999 Then
                'どちらも未入力、または全てが入力された場合指定なしとする

            Else
                cFrm.gPara基本(12).blnWhereFlag = True
                If gudt項目Data(10).mintToTxtFlag = 1 Then
                    cFrm.gPara基本(12).lngFrom = gFrmプリント範囲.txt得意先From.Text
                    cFrm.gPara基本(12).lngTo = gFrmプリント範囲.txt得意先To.Text
                Else
                    cFrm.gPara基本(12).lngFrom = gFrmプリント範囲.txt得意先From.Text
                    cFrm.gPara基本(12).lngTo = gFrmプリント範囲.txt得意先From.Text

                End If
            End If
        End If
        '-----------------------------------------------------------------------
        '⑫　レポート番号　一般コメント　③
        If gudt項目Data(14).mintFlag = 1 Then
            If CLng(gFrmプリント範囲.txtレポートFrom.Text) = 0 And CLng(gFrmプリント範囲.txtレポートTo.Text) >= 9999 Then
                'どちらも未入力、または全てが入力された場合指定なしとする

            Else
                ' Item 14 maps to slot 15 and item 15 maps to slot 20.
                cFrm.gPara基本(15).blnWhereFlag = True
                If gudt項目Data(14).mintToTxtFlag = 1 Then
                    cFrm.gPara基本(15).lngFrom = gFrmプリント範囲.txtレポートFrom.Text
                    cFrm.gPara基本(15).lngTo = gFrmプリント範囲.txtレポートTo.Text
                Else
                    cFrm.gPara基本(15).lngFrom = gFrmプリント範囲.txtレポートFrom.Text
                    cFrm.gPara基本(15).lngTo = gFrmプリント範囲.txtレポートFrom.Text

                End If
            End If
        End If
        '-----------------------------------------------------------------------
        '⑬　レジ番号　一般コメント　③　37127
        If gudt項目Data(15).mintFlag = 1 Then
            If CLng(gFrmプリント範囲.txtレジFrom.Text) = 0 And CLng(gFrmプリント範囲.txtレジTo.Text) >= 9999 Then
                'どちらも未入力、または全てが入力された場合指定なしとする

            Else
                cFrm.gPara基本(20).blnWhereFlag = True
                If gudt項目Data(15).mintToTxtFlag = 1 Then
                    cFrm.gPara基本(20).lngFrom = gFrmプリント範囲.txtレジFrom.Text
                    cFrm.gPara基本(20).lngTo = gFrmプリント範囲.txtレジTo.Text
                Else
                    cFrm.gPara基本(20).lngFrom = gFrmプリント範囲.txtレジFrom.Text
                    cFrm.gPara基本(20).lngTo = gFrmプリント範囲.txtレジFrom.Text

                End If
            End If
        End If
        '-----------------------------------------------------------------------
        '⑨　品番
        If gudt項目Data(16).mintFlag = 1 Then
            ' Product numbers are text, so the check compares strings: From is trimmed before the
            ' empty test, but To is compared as entered.
            If gFrmプリント範囲.txt品番From.Text.Trim = "" And gFrmプリント範囲.txt品番to.Text >= "zzzzzzzzzzzzzzz" Then
                'どちらも未入力、または全てが入力された場合指定なしとする

            Else
                cFrm.gPara基本(26).blnWhereFlag = True
                If gudt項目Data(16).mintToTxtFlag = 1 Then
                    ' Text ranges go into gstrHINBANFrom/To instead of lngFrom/lngTo, and From is
                    ' stored untrimmed.
                    cFrm.gstrHINBANFrom = gFrmプリント範囲.txt品番From.Text
                    cFrm.gstrHINBANTo = gFrmプリント範囲.txt品番to.Text
                Else
                    cFrm.gstrHINBANFrom = gFrmプリント範囲.txt品番From.Text
                    cFrm.gstrHINBANTo = gFrmプリント範囲.txt品番From.Text

                End If
            End If
        End If
        '-----------------------------------------------------------------------
        '⑨　カラー
        If gudt項目Data(17).mintFlag = 1 Then

            ' Colour and size map to slots 27 and 28 and use 999 as the open-ended threshold.
            If CLng(gFrmプリント範囲.txtカラーFrom.Text) = 0 And CLng(gFrmプリント範囲.txtカラーTo.Text) >= 999 Then
                'どちらも未入力、または全てが入力された場合指定なしとする

            Else
                cFrm.gPara基本(27).blnWhereFlag = True
                If gudt項目Data(17).mintToTxtFlag = 1 Then
                    cFrm.gPara基本(27).lngFrom = gFrmプリント範囲.txtカラーFrom.Text
                    cFrm.gPara基本(27).lngTo = gFrmプリント範囲.txtカラーTo.Text
                Else
                    cFrm.gPara基本(27).lngFrom = gFrmプリント範囲.txtカラーFrom.Text
                    cFrm.gPara基本(27).lngTo = gFrmプリント範囲.txtカラーFrom.Text

                End If
            End If
        End If
        '-----------------------------------------------------------------------
        '⑨　サイズ
        If gudt項目Data(18).mintFlag = 1 Then

            If CLng(gFrmプリント範囲.txtサイズFrom.Text) = 0 And CLng(gFrmプリント範囲.txtサイズTo.Text) >= 999 Then
                'どちらも未入力、または全てが入力された場合指定なしとする

            Else
                cFrm.gPara基本(28).blnWhereFlag = True
                If gudt項目Data(18).mintToTxtFlag = 1 Then
                    cFrm.gPara基本(28).lngFrom = gFrmプリント範囲.txtサイズFrom.Text
                    cFrm.gPara基本(28).lngTo = gFrmプリント範囲.txtサイズTo.Text
                Else
                    cFrm.gPara基本(28).lngFrom = gFrmプリント範囲.txtサイズFrom.Text
                    cFrm.gPara基本(28).lngTo = gFrmプリント範囲.txtサイズFrom.Text

                End If
            End If
        End If
        '-----------------------------------------------------------------------
        '⑨　季節　一般コメント　②
        If gudt項目Data(19).mintFlag <> 0 Then
            If gudt項目Data(19).mintFlag = 10 Or gudt項目Data(19).mintFlag = 11 Then
                Call sub季節_範囲_To_集計()

            Else
                If CLng(gFrmプリント範囲.txt季節From.Text) = 0 And CLng(gFrmプリント範囲.txt季節To.Text) >= 999 Then
                    'どちらも未入力、または全てが入力された場合指定なしとする

                Else
                    ' Season maps to slot 29.
                    cFrm.gPara基本(29).blnWhereFlag = True
                    If gudt項目Data(19).mintToTxtFlag = 1 Then
                        cFrm.gPara基本(29).lngFrom = gFrmプリント範囲.txt季節From.Text
                        cFrm.gPara基本(29).lngTo = gFrmプリント範囲.txt季節To.Text
                    Else
                        cFrm.gPara基本(29).lngFrom = gFrmプリント範囲.txt季節From.Text
                        cFrm.gPara基本(29).lngTo = gFrmプリント範囲.txt季節From.Text

                    End If
                End If
            End If
        End If

        cFrm = Nothing

    End Sub
#End Region

#Region "店舗範囲集計項目セット"
    '---------------------------------------------------------------
    ' 機能  : 範囲項目　=>  項目セット
    ' 引数  : なし
    ' 戻り値: なし
    ' 機能説明: 選択項目(店舗)　=>  集計
    ' 備考  : なし
    ' 流れ  : なし
    '---------------------------------------------------------------
    Private Sub sub店舗_範囲_To_集計()
        ' Copies the stores ticked on the store-selection form into the aggregation form's list
        ' filter, in their original order.
        Dim intCnt As Integer
        Dim intFreeCNT As Integer
        Dim intMax As Integer
        Dim cFrm As Frm集計明細.mFrm集計明細

        ' Only the first mintTenpo_Max entries of the selection array are scanned.
        intMax = gFrmプリント範囲.gFrm店舗選択.mintTenpo_Max
        cFrm = gFrm集計明細

        ' The counter starts at -1 so that the first ticked store lands at index 0.
        intFreeCNT = -1
        cFrm.gPara基本(3).blnWhereFlag = True
        ' ReDim to -1 leaves an empty array. If no store is ticked, the array stays empty and the
        ' count stays 0, while blnWhereFlag and mblnTenpoFree are still set to True.
        ReDim cFrm.mudtTENPO_SET(-1)
        cFrm.mintTENPO_Free_MAX = 0
        cFrm.mblnTenpoFree = True
        For intCnt = 0 To intMax - 1
            If gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(intCnt).blnTSEL = True Then
                intFreeCNT = intFreeCNT + 1
                ' The count is kept one above the last index. For example, with stores ticked at
                ' positions 0 and 3, the array ends as the codes of those two stores and the count
                ' ends as 2.
                cFrm.mintTENPO_Free_MAX = intFreeCNT + 1
                ' Preserve keeps the codes already copied while the array grows by one slot for
                ' each ticked store.
                ReDim Preserve cFrm.mudtTENPO_SET(intFreeCNT)
                cFrm.mudtTENPO_SET(intFreeCNT) = gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(intCnt).intCd
            End If
        Next

        cFrm = Nothing

    End Sub


#End Region


#End Region


End Class
