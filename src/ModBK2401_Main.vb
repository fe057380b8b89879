Imports System.Data.OracleClient

''' <summary>
''' The globals that the start form, the print-range dialog, the totals dialog and the report share:
''' copies of the settings, the shared objects, the work tables and the screen definitions.
''' </summary>
Public Module ModBK2401_Main

    Public Const gstrPGMID As String = "BK2401"

#Region "画面定義"
    ''' <summary>
    ''' Per-item screen definition indexed by item number; the print-range form reads mintFlag (0
    ''' hidden, 10 or 11 list), mintNoteFlag (2 date), mintToTxtFlag (1 To box), position,
    ''' mintIndex, mintTabStop, mintNnsMaxByte, mstrInitFrom/To for item 16, mlngInitFrom/To as both
    ''' defaults and allowed range, and mstrMemo1 as the error guidance.
    ''' </summary>
    Public Structure udt項目Data
        Dim mstrName As String
        Dim mintFlag As Integer
        Dim mintKey As Integer
        Dim mintPosX As Integer
        Dim mintPosY As Integer
        Dim mintIndex As Integer
        Dim mintTabStop As Integer
        Dim mintHome As Integer
        Dim mintOrder As Integer
        Dim mintNoteFlag As Integer
        Dim mstrNoteContents As String
        Dim mintToTxtFlag As Integer
        Dim mstrInitFrom As String
        Dim mstrInitTo As String
        Dim mlngInitFrom As Long
        Dim mlngInitTo As Long
        Dim mintNnsMaxByte As Integer
        Dim mintCopyFlag As Integer
        Dim mstrMemo1 As String
        Dim mstrMemo2 As String
    End Structure

    ''' <summary>A check or radio group: its box, and eight options of flag, position, caption and state.</summary>
    Public Structure udtボックス項目Data
        ''' <summary>
        ''' A nonzero mintFlag shows the group box; the option fields are read by name through
        ''' reflection, so each field name must keep its exact spelling for that lookup.
        ''' </summary>
        Dim mintFlag As Integer
        Dim mstrGbxNm As String
        Dim mintLocationX As Integer
        Dim mintLocationY As Integer
        Dim mintSizeWidth As Integer
        Dim mintSizeHeight As Integer
        Dim mblnchkNm1Flag As Boolean
        Dim mintchkNm1_X As Integer
        Dim mintchkNm1_Y As Integer
        Dim mstrchkNm1 As String
        Dim mblnchkNm1_Chk As Boolean
        Dim mblnchkNm2Flag As Boolean
        Dim mintchkNm2_X As Integer
        Dim mintchkNm2_Y As Integer
        Dim mstrchkNm2 As String
        Dim mblnchkNm2_Chk As Boolean
        Dim mblnchkNm3Flag As Boolean
        Dim mintchkNm3_X As Integer
        Dim mintchkNm3_Y As Integer
        Dim mstrchkNm3 As String
        Dim mblnchkNm3_Chk As Boolean
        Dim mblnchkNm4Flag As Boolean
        Dim mintchkNm4_X As Integer
        Dim mintchkNm4_Y As Integer
        Dim mstrchkNm4 As String
        Dim mblnchkNm4_Chk As Boolean
        Dim mblnchkNm5Flag As Boolean
        Dim mintchkNm5_X As Integer
        Dim mintchkNm5_Y As Integer
        Dim mstrchkNm5 As String
        Dim mblnchkNm5_Chk As Boolean
        Dim mblnchkNm6Flag As Boolean
        Dim mintchkNm6_X As Integer
        Dim mintchkNm6_Y As Integer
        Dim mstrchkNm6 As String
        Dim mblnchkNm6_Chk As Boolean
        Dim mblnchkNm7Flag As Boolean
        Dim mintchkNm7_X As Integer
        Dim mintchkNm7_Y As Integer
        Dim mstrchkNm7 As String
        Dim mblnchkNm7_Chk As Boolean
        Dim mblnchkNm8Flag As Boolean
        Dim mintchkNm8_X As Integer
        Dim mintchkNm8_Y As Integer
        Dim mstrchkNm8 As String
        Dim mblnchkNm8_Chk As Boolean
    End Structure

    Public Structure udt帳票ヘッダー項目Data
        Dim mstrHeaderNm1 As String
        Dim mstrHeaderNm2 As String
        Dim mstrHeaderNm3 As String
        Dim mstrHeaderNm4 As String
        Dim mstrHeaderNm5 As String
        Dim mstrHeaderNm6 As String
        Dim mstrHeaderNm7 As String
        Dim mstrHeaderNm8 As String
        Dim mstrHeaderNm9 As String
        Dim mstrHeaderNm10 As String
        Dim mstrHeaderNm11 As String
        Dim mstrHeaderNm12 As String
        Dim mstrHeaderNm13 As String
        Dim mstrHeaderNm14 As String
        Dim mstrHeaderNm15 As String
        Dim mstrHeaderNm16 As String
        Dim mstrHeaderNm17 As String
        Dim mstrHeaderNm18 As String
        Dim mstrHeaderNm19 As String
        Dim mstrHeaderNm20 As String
        Dim mstrHeaderNm21 As String
        Dim mstrHeaderNm22 As String
        Dim mstrHeaderNm23 As String
        Dim mstrHeaderNm24 As String
        Dim mstrHeaderNm25 As String
        Dim mstrHeaderNm26 As String
        Dim mstrHeaderNm27 As String
        Dim mstrHeaderNm28 As String
        Dim mstrHeaderNm29 As String
        Dim mstrHeaderNm30 As String
    End Structure

    Public Structure udtCommandData
        Dim mstrCommand As String
    End Structure

    ''' <summary>
    ''' 24 slots; the print-range form has same-named fields that hide these inside it, so the
    ''' caller must pass the arrays on, and it reads items 1–19.
    ''' </summary>
    Public gudt項目Data(23) As udt項目Data
    ''' <summary>
    ''' The form reads check definitions 1–2 and radio definitions 2–3.
    ''' </summary>
    Public gudtチェックボックス項目Data(2) As udtボックス項目Data
    Public gudtラジオボックス項目Data(3) As udtボックス項目Data
    Public gudt帳票ヘッダー項目Data(4) As udt帳票ヘッダー項目Data
    ''' <summary>
    ''' The print-range form has its own field of this name as well, filled by the caller like the
    ''' item definitions.
    ''' </summary>
    Public gudtCommandData(5) As udtCommandData
#End Region

#Region "Ini値"
    ''' <summary>
    ''' Company code placed into every master lookup and list request.
    ''' </summary>
    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String = ""
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String = ""
    ''' <summary>
    ''' Read by the print-range form at each layout into its own field of the same name.
    ''' </summary>
    Public glngIni担当者 As Long
    Public gintIni複数起動 As Integer
    Public gstrIniオラクル As String = ""
    Public gstrIniCSV_READ_PATH As String = ""
    Public gstrIniCSV_READ_PATHLast As String = ""
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String = ""
    Public gstrIniCSV_WRITE_PATHLast As String = ""
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String = ""
    Public gstrIniPDF_PATH As String = ""
    Public gstrIniLOG_PATH As String = ""
    Public gstrIniLOG As String = ""
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gstrIniプリンター As String = ""
    Public gintIni週開始曜日 As Integer
    Public gintIniTotalPage As Integer
#End Region

#Region "処理条件"
    Public gstrVER As String = ""
    Public gstrAPL_PATH As String = ""
    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
    Public gint期首 As Integer
    Public gint締日 As Integer
    Public gintSORI_Type As Integer
    Public gblnBumonZkubnNot2 As Boolean
    Public gHeaderTitle As String = ""
    Public gstrPrinterNm As String = ""
    Public gintPrintType As Integer             '1-プレビュー、2-即印字、3-PDF
    Public gintRbnFlag2 As Integer              '期間 3-月次、5-年次、6-期間指定
    Public gintRbn2_Type As Integer
    Public gintRbn3_Type As Integer             '回転数 1-売価、2-原価、3-数量
    Public gblnZAIKO As Boolean
    Public gbln変動商品_Only As Boolean
    Public gblnItemTenpo As Boolean             '個別店舗
    Public gblnAllTenpo As Boolean              '店舗合計
    Public gintDateSK As Integer                '期首日
    Public gintDateS As Integer
    Public gintDateE As Integer
    Public gintTenpo As Integer
    Public gintBumon As Integer
    Public glngSyohn As Long
#End Region

#Region "一覧表"
    Public gdtbMain As New DataTable
    Public gdtbMainS As New DataTable
    Public gdtbWork As New DataTable
    Public gdtbBumonG As New DataTable
#End Region

#Region "キー色"
    Public gcolB表示 As Color = Color.LightSkyBlue
    Public gcolF表示 As Color = Color.Black
    Public gcolB即印字 As Color = Color.LightGreen
    Public gcolF即印字 As Color = Color.Black
    Public gcolBＰＤＦ As Color = Color.Khaki
    Public gcolFＰＤＦ As Color = Color.Black
    Public gcolBＣＳＶ As Color = Color.PaleTurquoise
    Public gcolFＣＳＶ As Color = Color.Black
#End Region

#Region "共通オブジェクト"
    ''' <summary>
    ''' Created here unopened; the forms have their own connection fields, which the caller fills.
    ''' </summary>
    Public mcnnMate As New OracleConnection
    Public gobjCommDB As New MyNNSvb.CommDB.clsCommDB
    Public gobj日付管理 As New MyNNSvb.cls共通処理.cls日付管理
    Public gobj4Out5in As New MyNNSvb.cls共通処理.cls4Out5in

    ''' <summary>
    ''' Each master object holds a slot array for request and result; the lookups below and the
    ''' form's operator lookup reuse slot 0, so each call clears what was there.
    ''' </summary>
    Public gobjTenpo As New clsTENPO.mclsTENPO
    Public gobjDbnri As New clsDBNRI.mclsDBNRI
    Public gobjBunri As New clsBUNRI.mclsBUNRI
    Public gobjBumon As New clsBUMON.mclsBUMON
    Public gobjTanto As New clsTANTO.mclsTANTO
    Public gobjSiire As New clsSIIRE.mclsSIIRE
    Public gobjMaker As New clsMAKER.mclsMAKER
    Public gobjSyohn As New clsSYOHN.mclsSYOHN
    Public gobjKmf As New clsKMF.mclsKMF
    Public gobjClass As New clsCLASS.mclsCLASS
    Public gobjSname As New clsSNAME.mclsSNAME
    Public gobjRegmf As New clsREGMF.mclsREGMF
    Public gobjSystm As New clsSYSTM.mclsSYSTM

    ''' <summary>
    ''' Each form exists once for the whole run, so whatever it kept from an earlier show is still
    ''' there at the next: the password form clears itself when shown, and the totals dialog resets
    ''' through subPara_new.
    ''' </summary>
    Public gobjPassWord As New FrmPassWord
    Public gFrmMs_Get As New FrmMs_Get
    Public gFrm集計明細 As New Frm集計明細.mFrm集計明細
    Public gFrmプリント範囲 As New Frmプリント範囲
#End Region

#Region "名称取得"
    ''' <summary>
    ''' Looks up the store name for the configured company and returns "" when fnc店舗_get fails.
    ''' </summary>
    Public Function gFnc店舗名称取得(ByVal intCD As Integer) As String
        gobjTenpo.sub店舗_Clear_All()
        gobjTenpo.mudtTENPO(0).mintKAISYA = gintIni会社
        gobjTenpo.mudtTENPO(0).mintCD = intCD
        If gobjTenpo.fnc店舗_get() Then Return gobjTenpo.mudtTENPO(0).mstrNM
        Return ""
    End Function

    ''' <summary>
    ''' Same request pattern against the 大分類 master; returns "" when fnc大分類_get fails.
    ''' </summary>
    Public Function gFnc大分類名称取得(ByVal intCD As Integer) As String
        gobjDbnri.sub大分類_Clear_All()
        gobjDbnri.mudtDBNRI(0).mintKAISYA = gintIni会社
        gobjDbnri.mudtDBNRI(0).mintCD = intCD
        If gobjDbnri.fnc大分類_get() Then Return gobjDbnri.mudtDBNRI(0).mstrNM
        Return ""
    End Function

    ''' <summary>
    ''' Same request pattern against the 分類 master; returns "" when fnc分類_get fails.
    ''' </summary>
    Public Function gFnc分類名称取得(ByVal intCD As Integer) As String
        gobjBunri.sub分類_Clear_All()
        gobjBunri.mudtBUNRI(0).mintKAISYA = gintIni会社
        gobjBunri.mudtBUNRI(0).mintCD = intCD
        If gobjBunri.fnc分類_get() Then Return gobjBunri.mudtBUNRI(0).mstrNM
        Return ""
    End Function

    ''' <summary>
    ''' Same request pattern against the 部門 master; returns "" when fnc部門_get fails.
    ''' </summary>
    Public Function gFnc部門名称取得(ByVal intCD As Integer) As String
        gobjBumon.sub部門_Clear_All()
        gobjBumon.mudtBUMON(0).mintKAISYA = gintIni会社
        gobjBumon.mudtBUMON(0).mintCD = intCD
        If gobjBumon.fnc部門_get() Then Return gobjBumon.mudtBUMON(0).mstrNM
        Return ""
    End Function
#End Region

End Module
