' Runs a report launcher as an invisible, disabled start-up form. Load starts the shared common
' object, opens or adopts the database connection, hands it to each master class and shared form,
' and copies initial settings and master-derived flags into globals. Shown sets up the shared
' print-range form's header, function keys, default options and command-line option, then shows it
' modally and closes this form when it returns, which ends Application.Run. FormClosed writes a
' few settings back, runs the common shutdown, closes the connection only if Load opened it, and
' releases the shared objects.
Imports System.Data.OracleClient
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Text

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class mFrmBK2401

    Inherits System.Windows.Forms.Form
#Region " Windows フォーム デザイナで生成されたコード "

    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'mFrmBK2401
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(104, 19)
        Me.ControlBox = False
        Me.Enabled = False
        Me.ForeColor = System.Drawing.Color.White
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "mFrmBK2401"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = ""
        Me.TransparencyKey = System.Drawing.Color.White
        Me.ResumeLayout(False)

    End Sub

#End Region

    ''' <summary>
    ''' True only when Load itself opened the connection through the common object; FormClosed uses
    ''' it to decide whether to close the connection, so a connection that was adopted is left open.
    ''' </summary>
    Dim mblnDBOpen As Boolean              'DB接続フラグ
    ''' <summary>
    ''' Relative path of the screen-definition XML, handed unchanged to the print-range form in
    ''' Shown.
    ''' </summary>
    Dim mstr画面定義_File As String = "\INI\BK2401_部門在庫詳細表.xml"   'XML画面定義Fileパス
    Dim mstrXml画面定義_File As String     'XML画面定義Fileパス
    Dim Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    Public mXml画面定義 As XmlData = New XmlData
    Dim serializer As New XmlSerializer(GetType(XmlData))

    Dim mdecRec_Cnt As Decimal = Decimal.Zero
    Dim mdecRec_Cnt_M As Decimal = Decimal.Zero   '件数
    Dim mdecRec_Cnt_T As Decimal = Decimal.Zero   '件数

    Dim mTxtBox As NnsTextBox.NnsTextBox    'ﾃﾞｰﾀが設定されるテキストボックス
    Dim mintTag As Integer                  '0-一件入力、1-複数入力

    '初期設定項目（I/Fは変更しないこと）
    Dim mstrCommand As String

#Region " Main() "
    ''' <summary>
    ''' Entry point: the program lives only as long as this hidden form, so closing it at the end of
    ''' Shown ends Run and the process.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        System.Windows.Forms.Application.Run(New mFrmBK2401)
    End Sub
#End Region

#Region " 終了処理 "
    ''' <summary>
    ''' Writes the operator back zero-padded to five digits (42 becomes "00042"), together with the
    ''' level and the last CSV write path, into the initial settings before the common shutdown
    ''' runs.
    ''' </summary>
    Private Sub mFrmBK2401_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        'IniファイルTagクリア
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast

        ' The common shutdown is called while gobjCommDB and the connection are still live, so it
        ' has to stay ahead of the Nothing assignments below.
        gobjCommDB.psb共通終了()   'CommonDB終了処理

        'マスター
        If mblnDBOpen = True Then
            ' Closed only when Load opened it; a connection that was already open when Load ran is
            ' not closed here.
            gobjCommDB.mcnnMate.Close()
        End If
        '共通クラス
        gobjCommDB = Nothing

        'BUNRI
        gobjTenpo = Nothing
        gobjDbnri = Nothing
        gobjBunri = Nothing
        gobjBumon = Nothing
        gobjTanto = Nothing
        gobjSiire = Nothing
        gobjMaker = Nothing
        gobjRegmf = Nothing
        gobjSystm = Nothing
        gobjClass = Nothing

        '共通Frm
        gFrmMs_Get = Nothing            'マスター参照画面（参照用）
        gFrm集計明細 = Nothing          '各種集計共通参照画面（参照用）
        gFrmプリント範囲 = Nothing      'プリント範囲入力

    End Sub
#End Region

#Region " 起動時処理 "
    ''' <summary>
    ''' The order matters: common start, connection, handing the connection out, SYSDATE, settings,
    ''' master lookups, screen definition, system master, then table setup.
    ''' </summary>
    Private Sub mFrmBK2401_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'バージョン表示
        gstrVER = "Ver " & Me.ProductVersion
        gstrAPL_PATH = Application.StartupPath

        gobjCommDB.mstrPATH = gstrAPL_PATH    'アプリケーションPATH
        '共通クラス初期処理
        If gobjCommDB.pfc共通開始(Nothing) = False Then
            ' End stops the program immediately rather than closing the form normally.
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If

        'データベース接続
        If mcnnMate.State = ConnectionState.Closed Then
            ' Only a closed connection is opened here; on success the common object's connection
            ' is copied back and ownership is recorded in mblnDBOpen.
            If gobjCommDB.pfcDBOpen() = False Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
            Else
                mcnnMate = gobjCommDB.mcnnMate
                mblnDBOpen = True
            End If
        Else
            ' An already open connection is adopted instead: the common object is pointed at it
            ' and mblnDBOpen is False, so FormClosed will not close it.
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False
        End If

        'マスターCLASS
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        ' Every master class and shared form receives the same connection object; a new master
        ' class needs a line here and a matching mobjcommDB line below.
        gobjDbnri.mcnnMate = gobjCommDB.mcnnMate
        gobjBunri.mcnnMate = gobjCommDB.mcnnMate
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate
        gobjSiire.mcnnMate = gobjCommDB.mcnnMate
        gobjMaker.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjKmf.mcnnMate = gobjCommDB.mcnnMate
        gobjClass.mcnnMate = gobjCommDB.mcnnMate
        gobjSname.mcnnMate = gobjCommDB.mcnnMate
        gobjRegmf.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate
        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrm集計明細.gcnnMate = gobjCommDB.mcnnMate
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate

        gobjTenpo.mobjcommDB = gobjCommDB
        gobjDbnri.mobjcommDB = gobjCommDB
        gobjBunri.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gobjTanto.mobjcommDB = gobjCommDB
        gobjSiire.mobjcommDB = gobjCommDB
        gobjMaker.mobjcommDB = gobjCommDB
        gobjRegmf.mobjcommDB = gobjCommDB
        gobjSystm.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjKmf.mobjcommDB = gobjCommDB
        gobjClass.mobjcommDB = gobjCommDB
        gobjSname.mobjcommDB = gobjCommDB

        ' Of the shared forms, only the print-range form is also given the common object; the
        ' other two receive just the connection.
        gFrmプリント範囲.gobjCommDB = gobjCommDB


        'システム日付取得
        gobjCommDB.pfcGetSysdate()    'SYSDATE取得

        '開始時間Set（共通処理の中でシステム日付取得後に行うこと）
        gintSTART_Date = gobjCommDB.mintSYSDATE       '開始日付Set
        ' Both start values come from the database SYSDATE read just above, so these lines must
        ' stay after pfcGetSysdate.
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time  '開始時間(ms)Set

        'Ini値のセット
        '***********************************************************************
        gintIni会社 = gobjCommDB.Xml初期設定.Xml会社
        gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = gobjCommDB.Xml初期設定.Xml端末
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = gobjCommDB.Xml初期設定.Xml担当者
        gintIni複数起動 = gobjCommDB.Xml初期設定.Xml複数起動

        'TAG領域
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = gobjCommDB.Xml初期設定.XmlCSV_READ_Last
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
        gintIni端末Level = gobjCommDB.Xml初期設定.Xml端末Level
        gintIni担当Level = gobjCommDB.Xml初期設定.Xml担当Level
        gintIniメンテMode = gobjCommDB.Xml初期設定.XmlメンテMode
        gblnIni実行chk = gobjCommDB.Xml初期設定.Xml実行チェック
        gintIniSuperPassWord = gobjCommDB.Xml初期設定.XmlSuperPassWord

        gintIniPrintNo = gobjCommDB.Xml初期設定.XmlPrintNo
        gintIni検索 = gobjCommDB.Xml初期設定.Xml検索
        gintIni処理店舗 = gobjCommDB.Xml初期設定.Xml処理店舗
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni週開始曜日 = gobjCommDB.Xml初期設定.Xml週開始曜日

        gintIniTotalPage = gobjCommDB.Xml初期設定.XmlTotalPage

        '売上管理で使用区分（0-計上日(商品券計上売上)不在、１-計上日(返品不能)不在、2-計上日(返品不能不在計上売上)、
        '                   3-販売区分(商品券売上:計上外売上)、4-税込区分(上代+消費税)、5-販売区分(商品券のみ計上外)
        '                   6-事業日(販売区分商品券計上外事業外収入)）
        gintSORI_Type = 0              '0-通常、1-商品券上代+消費税売上処理 (OnBK動作にする) 2-TC商品券売上=商品券売上＋精算機分(返品時）
        ' gintSORI_Type keeps its default 0 unless the other-name entry with main 999 and sub 96
        ' for this company is found, in which case its VALUE1 is used.
        With gobjSname
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 96
            If .fncその他名_get() = True Then
                gintSORI_Type = .mudtSNAME(0).mdecVALUE1
            End If
        End With

        '所属計表示設定
        gblnBumonZkubnNot2 = False   '始は X

        ' Same lookup with sub 97; VALUE1 goes through CBool, so 0 gives False and any nonzero
        ' value, such as 1 or 2, gives True, while a missing entry leaves False.
        With gobjSname
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 97
            If .fncその他名_get() = True Then
                'gblnBumonZkubnNot2：始は false
                gblnBumonZkubnNot2 = CBool(.mudtSNAME(0).mdecVALUE1)
            End If
        End With

        'コマンド情報取得    
        mstrCommand = Command()
        'XML画面定義 Set
        Call subXml_画面定義_Read()

        ' Clears the system buffers, keys entry 0 by company and reads it; the period start and
        ' closing day from that row go to the date manager along with the weekly start day from
        ' the settings.
        gobjSystm.subシステム_Clear_All()
        gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社
        gobjSystm.fncシステム_get()

        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME

        gobj日付管理.mint週開始 = gintIni週開始曜日
        gobj日付管理.mint期首 = gint期首
        gobj日付管理.mint締日 = gint締日

        Call subMainDataTable_Set()                   '一覧 表設定
        Call subWorkDataTable_Set()                   '作業一覧 表設定
        Call subBumonGDataTable_Set()                 '所属表設定 2013/06/20

    End Sub

    ''' <summary>
    ''' Raised by the print-range form through Frmプリント範囲_ShownGo; for any store other than 99999 it
    ''' sets item 1's To-text flag to 0 and selects the whole From year-month text so typing
    ''' replaces it.
    ''' </summary>
    Private Sub gFrmプリント範囲_ShownGo()

        If gintIni処理店舗 <> 99999 Then
            gFrmプリント範囲.gudt項目Data(1).mintToTxtFlag = 0
            gFrmプリント範囲.txt年月From.SelectAll()
        End If
    End Sub
    ''' <summary>
    ''' Both handlers are attached before ShowDialog so the print-range form can raise them while it
    ''' is being shown.
    ''' </summary>
    Private Sub FrmBK2401_Shown(ByVal sender As Object, ByVal e As System.EventArgs) _
                                Handles MyBase.Shown


        With gFrmプリント範囲
            AddHandler .Frmプリント範囲_Out, AddressOf gFrmプリント範囲_Out
            AddHandler .Frmプリント範囲_ShownGo, AddressOf gFrmプリント範囲_ShownGo

            .mstr画面定義_File = mstr画面定義_File

            ' After each assignment the print-range form and this form refer to the same array, so
            ' the defaults set below through the With block also change the global arrays.
            ReDim .gudtCommandData(gudtCommandData.Length)
            .gudtCommandData = gudtCommandData

            ReDim .gudtチェックボックス項目Data(gudtチェックボックス項目Data.Length)
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data
            ReDim .gudtラジオボックス項目Data(gudtラジオボックス項目Data.Length)
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data
            ReDim .gudt項目Data(gudt項目Data.Length)
            .gudt項目Data = gudt項目Data

            'ヘッダーに表示する帳票タイトル
            gHeaderTitle = gudt項目Data(0).mstrMemo1.TrimEnd
            .Text = gstrPGMID & Replace(Replace(gHeaderTitle, "　", ""), " ", "")

            '*** HPｾｯﾄ ***
            .CntHP.mcntHP_Init()   '初期化
            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_NAME(1) = gstrIni名称
            .CntHP.mcntHP_NAME(2) = gstrVER
            .CntHP.mcntHP_NAME(3) = "店舗番号:"
            ' "####0" prints the number without padding, so store 7 shows as "7".
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")
            .CntHP.mcntHP_NAME(5) = "端末番号:"
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
            .CntHP.mcntHP_NAME(7) = "担当者:"
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")
            ' Slot 11 shows the printer named in the screen definition and is left as initialised
            ' when that name is blank or only spaces.
            If Len(mXml画面定義.Xmlプリンター.Trim()) > 0 Then
                .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター
            End If
            .CntHP.mcntHP_Disp()

            '*** F-Key ***
            .CntFP.mcntFP_Init()   '初期化
            .CntFP.mcntFPintF_FUNC(0) = True  '★変更可 False:無効
            .CntFP.mcntFPintF_FUNC(1) = True
            .CntFP.mcntFPstrL_NAME(1) = "F1"
            .CntFP.mcntFPstrB_NAME(1) = "終了"
            .CntFP.mcntFPcolBColor(1) = Color.LightCoral  '★変更可番号はFｷｰNOと合わせる
            .CntFP.mcntFPcolFColor(1) = Color.Black       '★変更可番号はFｷｰNOと合わせる
            .CntFP.mcntFPintF_FUNC(3) = False  '★change(ctrl1)
            .CntFP.mcntFPstrL_NAME(3) = "F3"
            .CntFP.mcntFPstrB_NAME(3) = "中止"
            .CntFP.mcntFPcolBColor(3) = Color.LightPink
            .CntFP.mcntFPcolFColor(3) = Color.Red         '★change(ctrl1)
            .CntFP.mcntFPintF_FUNC(5) = True
            .CntFP.mcntFPstrL_NAME(5) = "F5"
            .CntFP.mcntFPstrB_NAME(5) = "表示"
            .CntFP.mcntFPcolBColor(5) = gcolB表示         '★change(ctrl1)
            .CntFP.mcntFPcolFColor(5) = gcolF表示         '★change(ctrl1)
            .CntFP.mcntFPintF_FUNC(6) = True
            .CntFP.mcntFPstrL_NAME(6) = "F6"
            .CntFP.mcntFPstrB_NAME(6) = "即印字"
            .CntFP.mcntFPcolBColor(6) = gcolB即印字       '★change(ctrl1)
            .CntFP.mcntFPcolFColor(6) = gcolF即印字       '★change(ctrl1)
            .CntFP.mcntFPintF_FUNC(7) = True
            .CntFP.mcntFPstrL_NAME(7) = "F7"
            .CntFP.mcntFPstrB_NAME(7) = "ＰＤＦ"
            .CntFP.mcntFPcolBColor(7) = gcolBＰＤＦ       '★change(ctrl1)
            .CntFP.mcntFPcolFColor(7) = gcolFＰＤＦ       '★change(ctrl1)
            .CntFP.mcntFPintF_FUNC(8) = True
            .CntFP.mcntFPstrL_NAME(8) = "F8"
            .CntFP.mcntFPstrB_NAME(8) = "ＣＳＶ"
            .CntFP.mcntFPcolBColor(8) = gcolBＣＳＶ       '★change(ctrl1)
            .CntFP.mcntFPcolFColor(8) = gcolFＣＳＶ       '★change(ctrl1)
            .CntFP.mcntFPintF_FUNC(13) = False
            .CntFP.mcntFPstrL_NAME(13) = "F1 "
            .CntFP.mcntFPstrB_NAME(13) = "担当者"
            .CntFP.mcntFPcolBColor(13) = Color.LightGray
            .CntFP.mcntFPcolFColor(13) = Color.Black
            .CntFP.mcntFPintF_FUNC(17) = False
            .CntFP.mcntFPstrL_NAME(17) = "F5 "
            .CntFP.mcntFPstrB_NAME(17) = "設定"
            .CntFP.mcntFPcolBColor(17) = Color.LightGray
            .CntFP.mcntFPcolFColor(17) = Color.Black

            Dim intCnt As Integer
            ' Copies the enable flags for keys 1 to 24 into Fkey, then draws the key panel from
            ' those flags.
            For intCnt = 1 To 24
                .Fkey(intCnt) = .CntFP.mcntFPintF_FUNC(intCnt)
            Next
            .CntFP.cntsubFP_Disp(1)
            .mblnChk_Cancel = False

            ' The operator slot is rewritten zero-padded, so 42, shown as "42" above, becomes
            ' "00042".
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            .CntHP.mcntHP_Disp()

            ' These eight Fkey flags are set True after the panel has been drawn from the FUNC
            ' flags and before subFkey_Function runs.
            .Fkey(1) = True
            .Fkey(3) = True
            .Fkey(5) = True
            .Fkey(6) = True
            .Fkey(7) = True
            .Fkey(8) = True
            .Fkey(13) = True
            .Fkey(17) = True

            .subFkey_Function()

            ' Store 99999 starts with both options of check group 1 ticked; any other store ticks
            ' only the first.
            If gintIni処理店舗 = 99999 Then
                .gudtチェックボックス項目Data(1).mblnchkNm1_Chk = True
                .gudtチェックボックス項目Data(1).mblnchkNm2_Chk = True

            Else
                .gudtチェックボックス項目Data(1).mblnchkNm1_Chk = True
                .gudtチェックボックス項目Data(1).mblnchkNm2_Chk = False
            End If
            '商品
            .gudtラジオボックス項目Data(1).mblnchkNm1_Chk = True
            '行計 (商品計・所属計・総合計)
            .gudtラジオボックス項目Data(3).mblnchkNm1_Chk = True
            'クリア時に実行 CHK
            .gudtチェックボックス項目Data(2).mblnchkNm1_Chk = False
            .gudtチェックボックス項目Data(2).mblnchkNm2_Chk = False

            'ｺﾏﾝﾄﾞ処理
            subCommand_処理()

            ' ShowDialog blocks until the print-range form closes; only then is this form enabled
            ' and closed, which ends the application.
            Call .ShowDialog()
            Me.Enabled = True   'Mono は無効なフォームの Close を無視するため
            Me.Close()
        End With
    End Sub

    ''' <summary>
    ''' Maps the first command-line argument onto radio group 2, and only when that group's mintFlag
    ''' is 1; otherwise the group is left untouched.
    ''' </summary>
    Private Sub subCommand_処理()

        Dim intNo As Integer
        With gFrmプリント範囲

            intNo = 2
            If .gudtラジオボックス項目Data(intNo).mintFlag = 1 Then
                ' Comparing a String with Nothing using = is also true for an empty string, so
                ' both fall back to option 6.
                If gudtCommandData(1).mstrCommand = Nothing Then
                    .gudtラジオボックス項目Data(intNo).mblnchkNm6_Chk = True
                Else
                    ' Non-numeric text, zero, negative values and anything above 6 all select
                    ' option 6: "3" selects option 3, while "9", "-1" and "abc" select option 6.
                    If IsNumeric(gudtCommandData(1).mstrCommand) = False Then
                        .gudtラジオボックス項目Data(intNo).mblnchkNm6_Chk = True
                    Else
                        If CInt(gudtCommandData(1).mstrCommand) = 0 Then
                            .gudtラジオボックス項目Data(intNo).mblnchkNm6_Chk = True
                        Else
                            ' CInt rounds halves to even, so "2.5" gives 2 and option 2; a numeric
                            ' string beyond the Integer range makes CInt throw an
                            ' OverflowException.
                            Select Case CInt(gudtCommandData(1).mstrCommand)
                                Case 1
                                    .gudtラジオボックス項目Data(intNo).mblnchkNm1_Chk = True
                                Case 2
                                    .gudtラジオボックス項目Data(intNo).mblnchkNm2_Chk = True
                                Case 3
                                    .gudtラジオボックス項目Data(intNo).mblnchkNm3_Chk = True
                                Case 4
                                    .gudtラジオボックス項目Data(intNo).mblnchkNm4_Chk = True
                                Case 5
                                    .gudtラジオボックス項目Data(intNo).mblnchkNm5_Chk = True
                                Case 6
                                    .gudtラジオボックス項目Data(intNo).mblnchkNm6_Chk = True
                                Case Else
                                    .gudtラジオボックス項目Data(intNo).mblnchkNm6_Chk = True
                            End Select
                        End If
                    End If
                End If
            End If

        End With

    End Sub

#End Region

End Class
