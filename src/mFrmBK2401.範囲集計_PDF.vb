' Copies the operator's choices from the print-range selection forms into the summary-detail form
' gFrm集計明細, and runs the PDF export that reports its result in the footer. Each 範囲_To_集計 routine
' follows the same steps. It marks one gPara基本 slot's where-flag, empties the target code array,
' and then appends the code of every selected row in source order. The matching count field always
' ends equal to the number of codes copied. subPDFFile_Out sets up the shared gobjCommDB writer
' (title, folder, file name, filter), runs it, and maps its status to a message in the print-range
' form's footer. It then returns the status to the caller.
Imports System.Data.OracleClient
Imports System.IO

Partial Public Class mFrmBK2401
    Inherits System.Windows.Forms.Form

    '**********************************************************************
    '処 理 名：
    '関 数 名：
    '戻 り 値：
    '処理説明：
    '**********************************************************************
    Public Structure XmlData
        ''' <summary>
        ''' Every member is a String, and the Structure is a value type, so assigning an XmlData
        ''' variable copies all members.
        ''' </summary>
        Dim Xml名称 As String
        Dim Xmlタイトル As String
        Dim Xml店舗 As String
        Dim Xml年月 As String
        Dim Xml日付 As String
        Dim Xml大分類 As String
        Dim Xml分類 As String
        Dim Xml部門 As String
        Dim Xml仕入先 As String
        Dim Xmlメーカー As String
        Dim Xml商品 As String
        Dim Xml得意先 As String
        Dim Xml担当者 As String
        Dim Xmlクラス As String
        Dim Xml委託 As String
        Dim Xmlレポート As String
        Dim Xmlレジ As String
        Dim Xml品番 As String
        Dim Xmlカラー As String
        Dim Xmlサイズ As String
        Dim Xml季節 As String
        Dim Xml年月日 As String
        Dim Xml年月日２ As String
        Dim Xml年月日３ As String
        Dim Xml年月日４ As String
        Dim Xmlチェック1 As String
        Dim Xmlチェック2 As String
        Dim Xmlラジオ1 As String
        Dim Xmlラジオ2 As String
        Dim Xmlラジオ3 As String
        Dim Xml帳票ヘッダーA As String
        Dim Xml帳票ヘッダーB As String
        Dim Xml帳票ヘッダーC As String
        Dim Xml帳票ヘッダーD As String
        Dim Xmlプリンター As String
    End Structure

    '**********************************************************************
    '処 理 名：部門 範囲→集計処理
    '関 数 名：sub 部門_範囲_To_集計
    '戻 り 値：
    '処理説明：
    '**********************************************************************
    Private Sub sub部門_範囲_To_集計()
        Dim intLoopCnt As Integer
        Dim intLoopCnt2 As Integer
        Dim intMax As Integer

        ' The loop bound is the number of department rows on the selection form, not the length of
        ' its array.
        intMax = gFrmプリント範囲.gFrm部門選択.mintBumon_Max

        Dim frmObj As Frm集計明細.mFrm集計明細 = gFrm集計明細
        With frmObj

            ' The write index starts at -1 so that the first selected row lands at index 0.
            intLoopCnt2 = -1

            ' Slot 6 is the department where-flag, and it is set even when no row ends up
            ' selected.
            .gPara基本(6).blnWhereFlag = True
            '配列クリア
            .mudtBUMON_SET = New Integer() {}
            .mintBUMON_Free_MAX = 0
            .mblnBumonFree = True

            For intLoopCnt = 0 To intMax - 1
                ' Only rows whose blnBSEL is True are copied, in order. For example, flags (True,
                ' False, True) with codes (10, 20, 30) give mudtBUMON_SET = {10, 30} and
                ' mintBUMON_Free_MAX = 2.
                If gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(intLoopCnt).blnBSEL = True Then
                    intLoopCnt2 = intLoopCnt2 + 1
                    .mintBUMON_Free_MAX = intLoopCnt2 + 1

                    '表示配列拡張
                    ReDim Preserve .mudtBUMON_SET(intLoopCnt2)

                    '設定（部門）
                    .mudtBUMON_SET(intLoopCnt2) = gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(intLoopCnt).intCd

                End If

            Next intLoopCnt
        End With

    End Sub

    '**********************************************************************
    '処 理 名：仕入先 範囲→集計処理
    '関 数 名：sub仕入先_範囲_To_集計
    '戻 り 値：
    '処理説明：
    '**********************************************************************
    Private Sub sub仕入先_範囲_To_集計()
        Dim intLoopCnt As Integer
        Dim intLoopCnt2 As Integer
        Dim intMax As Integer

        intMax = gFrmプリント範囲.gFrm仕入選択.mintSiire_Max

        Dim frmObj As Frm集計明細.mFrm集計明細 = gFrm集計明細
        With frmObj

            intLoopCnt2 = -1

            ' Slot 7 is the supplier where-flag. The supplier rows test blnSEL rather than
            ' blnBSEL.
            .gPara基本(7).blnWhereFlag = True
            '配列クリア
            .mudtSIIRE_SET = New Integer() {}
            .mintSIIRE_Free_MAX = 0
            .mblnSiireFree = True

            For intLoopCnt = 0 To intMax - 1
                If gFrmプリント範囲.gFrm仕入選択.mudtSiire_SET(intLoopCnt).blnSEL = True Then
                    intLoopCnt2 = intLoopCnt2 + 1
                    .mintSIIRE_Free_MAX = intLoopCnt2 + 1

                    '表示配列拡張
                    ReDim Preserve .mudtSIIRE_SET(intLoopCnt2)

                    '設定（仕入先）
                    .mudtSIIRE_SET(intLoopCnt2) = gFrmプリント範囲.gFrm仕入選択.mudtSiire_SET(intLoopCnt).intCd

                End If

            Next intLoopCnt
        End With

    End Sub

    '**********************************************************************
    '処 理 名：メーカー 範囲→集計処理
    '関 数 名：subメーカー_範囲_To_集計
    '戻 り 値：
    '処理説明：
    '**********************************************************************
    Private Sub subメーカー_範囲_To_集計()
        Dim intLoopCnt As Integer
        Dim intLoopCnt2 As Integer
        Dim intMax As Integer

        intMax = gFrmプリント範囲.gFrmメーカー選択.mintmaker_Max

        Dim frmObj As Frm集計明細.mFrm集計明細 = gFrm集計明細
        With frmObj

            intLoopCnt2 = -1

            ' Slot 8 is used for makers, with the same clear-then-append steps as the department
            ' routine.
            .gPara基本(8).blnWhereFlag = True
            '配列クリア
            .mudtMAKER_SET = New Integer() {}
            .mintMAKER_Free_MAX = 0
            .mblnMakerFree = True

            For intLoopCnt = 0 To intMax - 1
                If gFrmプリント範囲.gFrmメーカー選択.mudtmaker_SET(intLoopCnt).blnSEL = True Then
                    intLoopCnt2 = intLoopCnt2 + 1
                    .mintMAKER_Free_MAX = intLoopCnt2 + 1

                    '表示配列拡張
                    ReDim Preserve .mudtMAKER_SET(intLoopCnt2)

                    '設定（メーカー）
                    .mudtMAKER_SET(intLoopCnt2) = gFrmプリント範囲.gFrmメーカー選択.mudtmaker_SET(intLoopCnt).intCd

                End If

            Next intLoopCnt
        End With

    End Sub

    '**********************************************************************
    '処 理 名：季節 範囲→集計処理
    '関 数 名：sub季節_範囲_To_集計
    '戻 り 値：
    '処理説明：
    '**********************************************************************
    Private Sub sub季節_範囲_To_集計()
        Dim intLoopCnt As Integer
        Dim intLoopCnt2 As Integer
        Dim intMax As Integer

        intMax = gFrmプリント範囲.gFrm季節選択.mintKisetu_Max

        Dim frmObj As Frm集計明細.mFrm集計明細 = gFrm集計明細
        With frmObj

            intLoopCnt2 = -1

            ' Slot 29 is used for seasons, and the codes are taken from mudtKISETU_SET of the
            ' season selection form.
            .gPara基本(29).blnWhereFlag = True
            '配列クリア
            .mudtKISETU_SET = New Integer() {}
            .mintKISETU_Free_MAX = 0
            .mblnKisetuFree = True

            For intLoopCnt = 0 To intMax - 1
                If gFrmプリント範囲.gFrm季節選択.mudtKISETU_SET(intLoopCnt).blnSEL = True Then
                    intLoopCnt2 = intLoopCnt2 + 1
                    .mintKISETU_Free_MAX = intLoopCnt2 + 1

                    '表示配列拡張
                    ReDim Preserve .mudtKISETU_SET(intLoopCnt2)

                    '設定（季節）
                    .mudtKISETU_SET(intLoopCnt2) = gFrmプリント範囲.gFrm季節選択.mudtKISETU_SET(intLoopCnt).intCd

                End If

            Next intLoopCnt
        End With

    End Sub


    '**********************************************************************
    '処 理 名：PDFファイル書出し
    '関 数 名：subPDFFile_Out
    '戻 り 値：書出し処理の結果
    '処理説明：PDFファイルの書出し先を取得し、結果をメッセージ表示する
    '**********************************************************************
    Private Function subPDFFile_Out() As Integer
        Dim Retn_Status As Integer

        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ書出し"
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH

        ' The default file name is the same space-stripped title plus "_" and the program ID, for
        ' example "部門別在庫表_<gstrPGMID>.PDF".
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".PDF"
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"

        ' All five mstrCSV_Write_* settings above must be assigned before this call, because the
        ' routine reads them from the shared gobjCommDB.
        gobjCommDB.pfcCSV_Write_Main()

        Retn_Status = gobjCommDB.mintCSV_Write_Status

        '戻り値を判定
        '   0:OK 
        '   1:File missed
        '   2:Path missed
        '   その他:Cancel
        Select Case Retn_Status

            '書出し処理の成功メッセージ
            Case 0

                With gobjCommDB
                    ' If FncGET_MSG returns False, mcntFPstrMsg keeps its previous text, but the
                    ' footer is still redisplayed in mode 5.
                    If .FncGET_MSG(29, 29) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                'ファイル項目なし
            Case 1
                With gobjCommDB
                    If .FncGET_MSG(21, 21) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With

                'パス項目なし
            Case 2
                With gobjCommDB
                    If .FncGET_MSG(23, 23) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With

                'キャンセル       
            Case Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With

        End Select

        '処理結果を返す
        Return Retn_Status

    End Function


End Class
