Imports System.Data.OracleClient

Namespace Frm集計明細
    '*********************************************************************************
    '　各種集計共通画面：パラメータを受けて URTZM/SITZM/IDOTZ を集計し gudtOutTable_1 に出す
    '*********************************************************************************
    Public Class mFrm集計明細
        Inherits System.Windows.Forms.Form

        Public Structure udtヒント
            Public strHinto As String
        End Structure
        ''' <summary>
        ''' One per mstr列 number: blnWhereFlag adds a WHERE condition, lngFrom and lngTo give its
        ''' inclusive bounds, and intGroup gives the grouping order.
        ''' </summary>
        Public Structure udt基本
            Public blnWhereFlag As Boolean
            Public lngFrom As Long
            Public lngTo As Long
            Public intGroup As Integer      '-1:集計しない 0～:並び順
        End Structure
        Public Structure udt取得
            Public blnGetFlag As Boolean
            ''' <summary>
            ''' Multiplier used when adding this KUBN's KOSU, DKEI and UKEI into TOT1; KUBN 41
            ''' always uses 1 instead.
            ''' </summary>
            Public intTotal41 As Integer
        End Structure
        Public Structure udt明細
            Public blnGetFlag As Boolean
        End Structure

        ''' <summary>
        ''' gParaヒント is read at indexes 4, 6 and 8 only, one per table; gPara取得 is indexed by KUBN
        ''' value and gPara明細 by amount number.
        ''' </summary>
        Public gParaヒント(10) As udtヒント
        Public gPara基本(30) As udt基本
        Public gPara取得(60) As udt取得
        Public gPara明細(20) As udt明細
        Public gintDataTableNo As Integer
        Public gintBaraType As Integer
        Public gblnFrmDisp As Boolean
        Public gintTanaDate As Integer
        Public gstrHINBANFrom As String
        Public gstrHINBANTo As String
        ''' <summary>
        ''' Codes for a list filter, used only while the matching Free flag is True; only the first
        ''' mintXXX_Free_MAX entries go into the query.
        ''' </summary>
        Public mudtTENPO_SET() As Integer
        Public mintTENPO_Free_MAX As Integer
        Public mblnTenpoFree As Boolean
        Public mudtBUMON_SET() As Integer
        Public mintBUMON_Free_MAX As Integer
        Public mblnBumonFree As Boolean
        Public mudtSIIRE_SET() As Integer
        Public mintSIIRE_Free_MAX As Integer
        Public mblnSiireFree As Boolean
        Public mudtMAKER_SET() As Integer
        Public mintMAKER_Free_MAX As Integer
        Public mblnMakerFree As Boolean
        Public mudtKISETU_SET() As Integer
        Public mintKISETU_Free_MAX As Integer
        Public mblnKisetuFree As Boolean
        Public gcnnMate As OracleConnection
        Public gblnCancel As Boolean
        ''' <summary>
        ''' Replaced only when the whole run finishes; a cancel or error leaves the previous table.
        ''' </summary>
        Public gudtOutTable_1 As New DataTable

        Friend WithEvents btn中止 As New Button
        Private mlbl処理 As New Label
        Private mlbl件数 As New Label
        Private mlng件数 As Long
        ''' <summary>
        ''' Incremented on each Load, so queued calls from an earlier show can recognise that they
        ''' are stale.
        ''' </summary>
        Private mint表示No As Integer

        'gPara基本の番号→列名
        Private Shared ReadOnly mstr列() As String = Split(",YMD,,TENPO,DBNRI,BUNRI,BUMON,SIIRE,MAKER,CLASS,SYOHN,TANTO,TOKUI,,,REPORT,,,,,REGI,,,,,,HINBAN,COLOR,SIZE,KISETU", ",")
        '出力金額列（_KOSU/_DKEI/_UKEI は明細1/2/3、URIALLのみ _URKEI/_UNEBIK は明細4/11）
        Private Shared ReadOnly mstr金額() As String = {"KOSU", "DKEI", "UKEI", "URKEI", "UNEBIK"}
        ''' <summary>
        ''' Parallel to mstr金額: amount i is added only when gPara明細(mint明細(i)) is set.
        ''' </summary>
        Private Shared ReadOnly mint明細() As Integer = {1, 2, 3, 4, 11}
        ''' <summary>
        ''' Output column prefixes; indexes 2–7 are reached from KUBN 51–56 as intK - 49, so 53
        ''' gives IDO_O.
        ''' </summary>
        Private Shared ReadOnly mstr種別() As String = {"SZAI_TA", "SIRALL", "FUR_O", "FUR_I", "IDO_O", "IDO_I", "BFUR_O", "BFUR_I", "ZAI_R", "URIALL", "TOT1"}

        Public Sub New()
            Text = "集計中"
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterScreen
            ControlBox = False
            ClientSize = New Size(300, 110)
            mlbl処理.SetBounds(12, 12, 276, 20)
            mlbl件数.SetBounds(12, 40, 276, 20)
            btn中止.SetBounds(200, 72, 88, 28)
            btn中止.Text = "中止"
            Controls.AddRange(New Control() {mlbl処理, mlbl件数, btn中止})
            subPara_new()
        End Sub

        '*****************************************************************
        '　パラメータ初期化
        '*****************************************************************
        Public Sub subPara_new()
            ' ReDim without Preserve resets every flag and bound to its default.
            ReDim gParaヒント(10)
            ReDim gPara基本(30)
            ReDim gPara取得(60)
            ReDim gPara明細(20)
            ' intGroup would default to 0, which would put every column in the grouping, so -1
            ' marks "not grouped".
            For intI As Integer = 0 To gPara基本.Length - 1
                gPara基本(intI).intGroup = -1
            Next
            gstrHINBANFrom = "" : gstrHINBANTo = ""
            ' Empty arrays with Free off mean that the range conditions apply.
            mudtTENPO_SET = New Integer() {} : mintTENPO_Free_MAX = 0 : mblnTenpoFree = False
            mudtBUMON_SET = New Integer() {} : mintBUMON_Free_MAX = 0 : mblnBumonFree = False
            mudtSIIRE_SET = New Integer() {} : mintSIIRE_Free_MAX = 0 : mblnSiireFree = False
            mudtMAKER_SET = New Integer() {} : mintMAKER_Free_MAX = 0 : mblnMakerFree = False
            mudtKISETU_SET = New Integer() {} : mintKISETU_Free_MAX = 0 : mblnKisetuFree = False
            gintDataTableNo = 0 : gintBaraType = 0 : gblnFrmDisp = False : gintTanaDate = 0
        End Sub

        Private Sub mFrm集計明細_Load(sender As Object, e As EventArgs) Handles Me.Load
            gblnCancel = False
            mlng件数 = 0
            mlbl処理.Text = "" : mlbl件数.Text = "0 件"
            '表示（Shown）の後に集計開始：中止ボタンを先に受けられるよう二段で遅らせる
            mint表示No += 1
            ' Captured so that the queued call can tell whether this show is still current when it
            ' finally runs.
            Dim intNo As Integer = mint表示No
            BeginInvoke(New MethodInvoker(Sub() BeginInvoke(New MethodInvoker(Sub() sub集計_Main(intNo)))))
        End Sub

        Private Sub btn中止_Click(sender As Object, e As EventArgs) Handles btn中止.Click
            gblnCancel = True
            '閉じるのは後で（Shown処理中に閉じると次回のShownが出ない）
            Dim intNo As Integer = mint表示No
            ' Re-checks the show number, so a late click cannot close a later showing.
            BeginInvoke(New MethodInvoker(Sub() If intNo = mint表示No Then DialogResult = DialogResult.Cancel))
        End Sub

        '*****************************************************************
        '　集計本体
        '*****************************************************************
        Private Sub sub集計_Main(intNo As Integer)
            '前回表示の残り・中止済みは何もしない
            If intNo <> mint表示No OrElse gblnCancel Then Exit Sub
            ' Any exception is written to standard error and treated as a cancel, so the caller
            ' sees Cancel.
            Try
                Call sub集計_実行()
            Catch ex As Exception
                Console.Error.WriteLine(ex.ToString)
                gblnCancel = True
            End Try
            'Close は他のモーダル画面がアクティブだと Mono で無視されるため DialogResult で閉じる
            DialogResult = If(gblnCancel, DialogResult.Cancel, DialogResult.OK)
        End Sub

        Private Sub sub集計_実行()
            Dim lstG As New List(Of Integer)
            Dim dtb As New DataTable
            Dim dic As New Dictionary(Of String, DataRow)
            Dim strKubn As String = ""
            Dim intI As Integer

            '集計キー（intGroup順）
            For intI = 1 To mstr列.Length - 1
                ' Numbers with no column name (2, 13, 14 and others) never become keys.
                If mstr列(intI) <> "" AndAlso gPara基本(intI).intGroup >= 0 Then lstG.Add(intI)
            Next
            ' Keys are ordered by intGroup: TENPO with 1 and BUMON with 0 give columns GBUMON and
            ' then GTENPO.
            lstG.Sort(Function(a, b) gPara基本(a).intGroup.CompareTo(gPara基本(b).intGroup))
            For Each intG As Integer In lstG
                ' Key columns come first and in reader order, so sub行_加算 can fill them by
                ' position; HINBAN (26) is text and the rest are Long.
                dtb.Columns.Add("G" & mstr列(intG), If(intG = 26, GetType(String), GetType(Long)))
            Next
            ' 11 kinds × 3 amounts; only URIALL also carries URKEI and UNEBIK, which are added
            ' below.
            For Each str As String In mstr種別
                For intI = 0 To 2
                    dtb.Columns.Add(str & "_" & mstr金額(intI), GetType(Decimal)).DefaultValue = 0D
                Next
            Next
            dtb.Columns.Add("URIALL_URKEI", GetType(Decimal)).DefaultValue = 0D
            dtb.Columns.Add("URIALL_UNEBIK", GetType(Decimal)).DefaultValue = 0D
            dtb.Columns.Add("YOS_B_ZAIKO", GetType(Decimal)).DefaultValue = 0D

            '取得種別
            For intI = 1 To gPara取得.Length - 1
                ' Builds ",1,41" for kinds 1 and 41; the leading comma is cut off when the string
                ' is passed on.
                If gPara取得(intI).blnGetFlag Then strKubn &= "," & intI
            Next

            ' With no kind requested no query runs, and the output is an empty table with all its
            ' columns.
            If strKubn <> "" Then
                If gcnnMate.State <> ConnectionState.Open Then gcnnMate.Open()
                For Each intT As Integer In New Integer() {4, 6, 8}
                    ' URTZM, SITZM and IDOTZ share dic, so rows with equal keys from different
                    ' tables merge; a cancel returns before the output is replaced.
                    If Not fncTable_読込(intT, lstG, strKubn.Substring(1), dtb, dic) Then Exit Sub
                Next
            End If

            ' With no key columns the sort string is empty and every reader row lands in one
            ' output row, since its key is "".
            dtb.DefaultView.Sort = String.Join(",", lstG.ConvertAll(Function(n) "G" & mstr列(n)).ToArray)
            gudtOutTable_1 = dtb.DefaultView.ToTable
        End Sub

        '*****************************************************************
        '　1テーブル読込（ヒント句付き、種別＋キーで集計）→ dtb へ振分け
        '*****************************************************************
        Private Function fncTable_読込(intT As Integer, lstG As List(Of Integer), strKubn As String, dtb As DataTable, dic As Dictionary(Of String, DataRow)) As Boolean
            Dim strTbl As String = If(intT = 4, "URTZM", If(intT = 6, "SITZM", "IDOTZ"))
            Dim strG As String = ""
            Dim strW As String = ""
            Dim cmd As New OracleCommand("", gcnnMate)
            Dim intI As Integer

            For Each intG As Integer In lstG
                strG &= mstr列(intG) & ","
            Next
            'KUBN
            For Each str As String In strKubn.Split(","c)
                ' Every value is a bind parameter, so kinds 1 and 41 give KUBN IN (:k1,:k41).
                strW &= ",:k" & str
                cmd.Parameters.AddWithValue(":k" & str, CInt(str))
            Next
            strW = " WHERE KUBN IN (" & strW.Substring(1) & ")"
            '範囲・一覧
            For intI = 1 To mstr列.Length - 1
                ' Numbers with no column name are skipped even when flagged.
                If mstr列(intI) = "" OrElse Not gPara基本(intI).blnWhereFlag Then Continue For
                Dim intSet() As Integer = Nothing
                Dim intMax As Integer
                Select Case intI
                    ' Only 店舗 (3), 部門, 仕入先, メーカー and 季節 (29) can switch to a code list.
                    Case 3 : If mblnTenpoFree Then intSet = mudtTENPO_SET : intMax = mintTENPO_Free_MAX
                    Case 6 : If mblnBumonFree Then intSet = mudtBUMON_SET : intMax = mintBUMON_Free_MAX
                    Case 7 : If mblnSiireFree Then intSet = mudtSIIRE_SET : intMax = mintSIIRE_Free_MAX
                    Case 8 : If mblnMakerFree Then intSet = mudtMAKER_SET : intMax = mintMAKER_Free_MAX
                    Case 29 : If mblnKisetuFree Then intSet = mudtKISETU_SET : intMax = mintKISETU_Free_MAX
                End Select
                If intSet IsNot Nothing Then
                    '選択なしは該当なし
                    Dim strL As String = ""
                    For intJ As Integer = 0 To intMax - 1
                        strL &= ",:l" & intI & "_" & intJ
                        cmd.Parameters.AddWithValue(":l" & intI & "_" & intJ, intSet(intJ))
                    Next
                    ' An empty selection adds 1=0 and so yields no rows from this table.
                    strW &= If(intMax = 0, " AND 1=0", " AND " & mstr列(intI) & " IN (" & strL.Substring(1) & ")")
                Else
                    ' BETWEEN is inclusive at both ends; HINBAN (26) binds its string bounds and
                    ' the others bind the Long ones.
                    strW &= " AND " & mstr列(intI) & " BETWEEN :f" & intI & " AND :t" & intI
                    cmd.Parameters.AddWithValue(":f" & intI, If(intI = 26, CObj(gstrHINBANFrom), gPara基本(intI).lngFrom))
                    cmd.Parameters.AddWithValue(":t" & intI, If(intI = 26, CObj(gstrHINBANTo), gPara基本(intI).lngTo))
                End If
            Next
            ' Reader columns are the keys, then KUBN, then the five sums, the layout sub行_加算 reads
            ' by position; the hint text is inserted verbatim after SELECT.
            cmd.CommandText = "SELECT" & gParaヒント(intT).strHinto & " " & strG & "KUBN,SUM(KOSU),SUM(DKEI),SUM(UKEI),SUM(URKEI),SUM(UNEBIK) FROM " & strTbl & strW & " GROUP BY " & strG & "KUBN"

            mlbl処理.Text = strTbl & " 読込中"
            ' DoEvents repaints the label before the query blocks.
            Application.DoEvents()
            Dim rdr As OracleDataReader = cmd.ExecuteReader()
            Try
                While rdr.Read()
                    Call sub行_加算(rdr, lstG.Count, dtb, dic)
                    mlng件数 += 1
                    ' The count is of grouped rows and accumulates across the three tables; the
                    ' label updates and the cancel flag is checked at rows 1, 1001, 2001 and so
                    ' on.
                    If mlng件数 Mod 1000 = 1 Then
                        mlbl件数.Text = mlng件数 & " 件"
                        Application.DoEvents()
                        If gblnCancel Then Return False
                    End If
                End While
                mlbl件数.Text = mlng件数 & " 件"
            Finally
                ' Finally closes the reader on a cancel or an error too.
                rdr.Close()
            End Try
            Return True
        End Function

        '*****************************************************************
        '　1行（キー＋種別の合計）を出力行へ加算
        '*****************************************************************
        Private Sub sub行_加算(rdr As OracleDataReader, intGCnt As Integer, dtb As DataTable, dic As Dictionary(Of String, DataRow))
            Dim strKey As String = ""
            Dim row As DataRow = Nothing
            Dim intI As Integer
            For intI = 0 To intGCnt - 1
                ' Key values are joined with tabs, so TENPO 3 and BUMON 12 give "3", a tab, "12"
                ' and a tab.
                strKey &= rdr.Item(intI).ToString & vbTab
            Next
            If Not dic.TryGetValue(strKey, row) Then
                row = dtb.NewRow
                For intI = 0 To intGCnt - 1
                    ' The new row's key columns are filled by position, matching dtb's leading key
                    ' columns.
                    row(intI) = rdr.Item(intI)
                Next
                dtb.Rows.Add(row)
                dic.Add(strKey, row)
            End If

            Dim intK As Integer = CInt(rdr.Item(intGCnt))
            Dim strPre As String = ""
            Dim intSign As Integer = 1
            ' KUBN 17–22 all feed ZAI_R, and KUBN 3 is subtracted into URIALL; other kinds, 27
            ' included, reach only TOT1.
            Select Case intK
                Case 1 : strPre = "SZAI_TA"
                Case 41 : strPre = "SIRALL"
                Case 51 To 56 : strPre = mstr種別(intK - 49)
                Case 17 To 22 : strPre = "ZAI_R"
                Case 3 : strPre = "URIALL" : intSign = -1   '売上は正で出す
                ' KUBN 27 adds its DKEI sum (column key+2) into YOS_B_ZAIKO when gPara明細(5) is
                ' set.
                Case 27 : If gPara明細(5).blnGetFlag Then row("YOS_B_ZAIKO") = CDec(row("YOS_B_ZAIKO")) + CDec(rdr.Item(intGCnt + 2))
            End Select
            ' URIALL reads all five sums; other kinds read only KOSU, DKEI and UKEI.
            For intI = 0 To If(intK = 3, 4, 2)
                If Not gPara明細(mint明細(intI)).blnGetFlag Then Continue For
                Dim decV As Decimal = CDec(rdr.Item(intGCnt + 1 + intI))
                ' For KUBN 3 with a UKEI sum of -500 and intTotal41 1, URIALL_UKEI gains 500 while
                ' TOT1_UKEI gains -500, because TOT1 takes the raw sum times the multiplier; KUBN
                ' is limited to requested numbers 1–60, so gPara取得(intK) stays in range.
                If strPre <> "" Then row(strPre & "_" & mstr金額(intI)) = CDec(row(strPre & "_" & mstr金額(intI))) + intSign * decV
                'TOT1 = SIRALL + Σ intTotal41 × 金額
                If intI < 3 Then row("TOT1_" & mstr金額(intI)) = CDec(row("TOT1_" & mstr金額(intI))) + If(intK = 41, 1, gPara取得(intK).intTotal41) * decV
            Next
        End Sub

    End Class
End Namespace
