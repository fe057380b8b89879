Imports DataDynamics.ActiveReports

'部門別在庫詳細表(売価還元)　A4横、1明細3行（数量・原価・売価）
Public Class RptBK2401_Out
    Inherits ActiveReport

    ''' <summary>
    ''' Each detail holds three of these rows, one for each unit.
    ''' </summary>
    Const msng行 As Single = 9.5F                   '1行の高さ
    ''' <summary>
    ''' Group g starts at 222 + g × 50, so the ten groups end at 722, where subSingleText places its
    ''' first column.
    ''' </summary>
    Const msng群X As Single = 222                   '金額群の左端
    Const msng群W As Single = 50

    '金額群の列名（入庫計は仕入～振替－の合計）
    Private Shared ReadOnly mstr群() As String = {"SZAI_TA", "SIRALL", "IDO_I", "IDO_O", "FUR_I", "FUR_O", "", "URIALL", "ZAI_R", "EZAI_TY"}
    ''' <summary>
    ''' Index u is the unit; a column name is group plus suffix, so group 1 with unit 1 reads
    ''' "SIRALL_DKEI".
    ''' </summary>
    Private Shared ReadOnly mstr単位() As String = {"_KOSU", "_DKEI", "_UKEI"}

    Private ReadOnly mtxtKey(4) As TextBox          '店舗、大分類、分類、部門、部門名称
    ''' <summary>
    ''' Indexed (group 0–9, unit 0–2), filled once in the constructor and rewritten for each row by
    ''' FetchData.
    ''' </summary>
    Private ReadOnly mtxt値(9, 2) As TextBox
    Private ReadOnly mtxt単(4) As TextBox           '予算、達成率、粗利益、粗利率、回転数

    Public Sub New()
        ' A4 landscape in points.
        PageWidth = 841.9F
        PageHeight = 595.3F
        Dim sngW As Single = PageWidth - Margin * 2

        'ページヘッダー
        Dim strPeriod As String = ""
        ' Any other value of gintRbnFlag2 leaves the period label empty.
        Select Case gintRbnFlag2
            Case 3 : strPeriod = "月次"
            Case 5 : strPeriod = "年次"
            Case 6 : strPeriod = "期間指定"
        End Select
        PageHeader.Height = 60
        fncTxt(PageHeader, 0, 0, sngW, 20, gHeaderTitle, StringAlignment.Center, 14).Bold = True
        fncTxt(PageHeader, 0, 6, 300, 12, strPeriod & "　" & Format(gintDateS, "0000/00/00") & " ～ " & Format(gintDateE, "0000/00/00"), StringAlignment.Near, 9)
        fncTxt(PageHeader, sngW - 200, 0, 200, 10, "作成日 " & Now.ToString("yyyy/MM/dd HH:mm"), StringAlignment.Far, 8)
        ' gintIniTotalPage 1 prints "page / total"; any other value prints only the page number
        ' with 頁.
        fncTxt(PageHeader, sngW - 200, 10, 200, 10, If(gintIniTotalPage = 1, PageNumberToken & " / " & TotalPagesToken, PageNumberToken & "頁"), StringAlignment.Far, 8)

        '見出し
        Dim strTtl As String = Trim(gudt帳票ヘッダー項目Data(1).mstrHeaderNm19)
        If strTtl = "" Then strTtl = "回転数"
        ' Choose picks by 1–3 in the same order FetchData uses for the turnover unit; other values
        ' return Nothing and add nothing to the title.
        strTtl &= Choose(gintRbn3_Type, "(売価)", "(原価)", "(数量)")
        With gudt帳票ヘッダー項目Data(2)
            ' subKeyText and subSingleText store the boxes they create in mtxtKey and mtxt単, so
            ' these header calls are overwritten later by the Detail calls, and FetchData writes
            ' only to the Detail boxes.
            subKeyText(PageHeader, 28, {.mstrHeaderNm1, .mstrHeaderNm3, .mstrHeaderNm5, .mstrHeaderNm7, .mstrHeaderNm8})
        End With
        With gudt帳票ヘッダー項目Data(1)
            Dim strGrp() As String = {.mstrHeaderNm6, .mstrHeaderNm7, .mstrHeaderNm10, .mstrHeaderNm11,
                If(.mstrHeaderNm29 = "", "振替＋", .mstrHeaderNm29), If(.mstrHeaderNm30 = "", "振替－", .mstrHeaderNm30),
                .mstrHeaderNm18, .mstrHeaderNm8, .mstrHeaderNm12, .mstrHeaderNm13}
            For i As Integer = 0 To 2
                fncTxt(PageHeader, 200, 28 + i * msng行, 22, msng行, Trim(Choose(i + 1, .mstrHeaderNm3, .mstrHeaderNm4, .mstrHeaderNm5)), StringAlignment.Center)
            Next
            For g As Integer = 0 To 9
                ' Each group heading is three rows tall so it lines up with the three unit rows
                ' below.
                fncTxt(PageHeader, msng群X + g * msng群W, 28, msng群W, msng行 * 3, Trim(strGrp(g)), StringAlignment.Center, 8)
            Next
            subSingleText(PageHeader, 28, {.mstrHeaderNm14, .mstrHeaderNm15, .mstrHeaderNm16, .mstrHeaderNm17, strTtl}, StringAlignment.Center, 6)
        End With
        PageHeader.Controls.Add(New Line With {.Top = 27, .Width = sngW})
        PageHeader.Controls.Add(New Line With {.Top = 58, .Width = sngW})

        '明細
        Detail.Height = msng行 * 3 + 1
        ' Called after the header so the arrays end up holding the Detail boxes.
        subKeyText(Detail, 0, {"", "", "", "", ""})
        For g As Integer = 0 To 9
            For u As Integer = 0 To 2
                ' Width minus 3 leaves a gap so right-aligned numbers of neighbouring groups do
                ' not touch.
                mtxt値(g, u) = fncTxt(Detail, msng群X + g * msng群W, u * msng行, msng群W - 3, msng行, "", StringAlignment.Far)
            Next
        Next
        subSingleText(Detail, 0, {"", "", "", "", ""}, StringAlignment.Far, 7)
        Detail.Controls.Add(New Line With {.Top = Detail.Height - 0.5F, .Width = sngW, .LineWeight = 0.3F})
    End Sub

    '店舗・大分類・分類を左列に、部門コード・名称を次の列に縦に並べる
    Private Sub subKeyText(ByVal sec As Section, ByVal y As Single, ByVal strText() As String)
        For i As Integer = 0 To 4
            ' Items 0–2 stack in the left column at x 0; items 3 and 4 go to x 112, rows 0 and 1
            ' through i Mod 3.
            mtxtKey(i) = fncTxt(sec, If(i < 3, 0, 112), y + (i Mod 3) * msng行, If(i < 3, 110, 86), msng行, Trim(strText(i)), StringAlignment.Near)
        Next
    End Sub

    '予算・達成率を1列目、粗利益・粗利率・回転数を2列目に縦に並べる
    Private Sub subSingleText(ByVal sec As Section, ByVal y As Single, ByVal strText() As String, ByVal align As StringAlignment, ByVal sngSize As Single)
        For i As Integer = 0 To 4
            ' Items 0–1 stack at x 722; items 2–4 stack at x 762 in rows 0–2.
            mtxt単(i) = fncTxt(sec, If(i < 2, 722, 762), y + If(i < 2, i, i - 2) * msng行, 39, msng行, Trim(strText(i)), align, sngSize)
        Next
    End Sub

    Private Function fncTxt(ByVal sec As Section, ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single,
                            ByVal strText As String, ByVal align As StringAlignment, Optional ByVal sngSize As Single = 7) As TextBox
        ' Appending "" turns a Nothing text into an empty string.
        Dim t As New TextBox With {.Left = x, .Top = y, .Width = w, .Height = h, .Text = strText & "", .Alignment = align, .FontSize = sngSize}
        sec.Controls.Add(t)
        Return t
    End Function

    '金額群 g の単位 u（0 数量、1 原価、2 売価。売上の売価は売上金額）
    Private Function fnc値(ByVal r As DataRow, ByVal g As Integer, ByVal u As Integer) As Decimal
        ' Group 6 adds groups 1–5 for the same unit by calling itself; none of those indexes is 6,
        ' so the recursion stops after one level.
        If g = 6 Then
            Dim dec As Decimal = 0
            For k As Integer = 1 To 5
                dec += fnc値(r, k, u)
            Next
            Return dec
        End If
        ' Sales at retail uses URIALL_URKEI rather than the URIALL_UKEI column the suffix would
        ' give.
        If g = 7 And u = 2 Then Return CDec(r("URIALL_URKEI"))
        ' Builds the column name from both tables, e.g. group 9, unit 1 gives "EZAI_TY_DKEI"; a
        ' DBNull value makes CDec throw.
        Return CDec(r(mstr群(g) & mstr単位(u)))
    End Function

    '1明細（gdtbMain の intIndex 行）
    Protected Overrides Function FetchData(ByVal intIndex As Integer) As Boolean
        ' Returning False ends the report; each call fills the Detail boxes from one row of
        ' gdtbMain.
        If intIndex >= gdtbMain.Rows.Count Then Return False
        Dim r As DataRow = gdtbMain.Rows(intIndex)

        ' Store 99999 is the total row that FncBUMON_DataTable_Get_A adds for all stores.
        If CInt(r("TENPO")) = 99999 Then
            mtxtKey(0).Text = "店舗合計"
        Else
            mtxtKey(0).Text = r("TENPO").ToString & " " & gFnc店舗名称取得(CInt(r("TENPO")))
        End If
        mtxtKey(1).Text = r("DBNRI").ToString & " " & gFnc大分類名称取得(CInt(r("DBNRI")))
        mtxtKey(2).Text = r("BUNRI").ToString & " " & gFnc分類名称取得(CInt(r("BUNRI")))
        mtxtKey(3).Text = r("BUMON").ToString
        mtxtKey(4).Text = gFnc部門名称取得(CInt(r("BUMON")))

        For g As Integer = 0 To 9
            For u As Integer = 0 To 2
                ' "0.##" drops trailing zeros, so 12.50 shows "12.5" and 3 shows "3".
                mtxt値(g, u).Text = Format(fnc値(r, g, u), "0.##")
            Next
        Next

        '予算・達成率（帳簿在庫原価 / 予算）
        Dim dec予算 As Decimal = CDec(r("YOS_B_ZAIKO"))
        Dim dec帳簿 As Decimal = CDec(r("EZAI_TY_DKEI"))
        mtxt単(0).Text = Format(dec予算, "0.##")
        ' The ratio is computed only when both values are nonzero; budget 2000 with book stock
        ' 1500 gives "75.00".
        mtxt単(1).Text = Format(If(dec予算 = 0 Or dec帳簿 = 0, 0D, dec帳簿 / dec予算 * 100), "0.00")

        '粗利益・粗利率（売上金額 - 売上原価、原価はロス控除の設定による）
        Dim dec売上 As Decimal = CDec(r("URIALL_URKEI"))
        ' When gintSORI_Type is not 0, ROSS is added back: sales 1000, cost 700, ROSS 20 gives
        ' 320, and 300 when it is 0.
        Dim dec粗利 As Decimal = dec売上 - CDec(r("URIALL_DKEI")) + If(gintSORI_Type = 0, 0D, CDec(r("ROSS")))
        mtxt単(2).Text = Format(dec粗利, "#0")
        ' Either value below 1 shows "0"; a gross profit of 300 on sales of 1000 shows "30.00".
        mtxt単(3).Text = If(dec粗利 < 1 Or dec売上 < 1, "0", Format(dec粗利 / dec売上 * 100, "##0.00"))

        '回転数（売上 / 期首と帳簿在庫の平均、単位は売価・原価・数量の指定による）
        mtxt単(4).Text = "0"
        If gintRbn3_Type >= 1 And gintRbn3_Type <= 3 Then
            ' 3 − type maps type 1 (売価) to _UKEI, 2 (原価) to _DKEI and 3 (数量) to _KOSU, matching
            ' the title suffix.
            Dim s As String = mstr単位(3 - gintRbn3_Type)
            Dim dec平均 As Decimal = (CDec(r("SZAI_TA" & s)) + CDec(r("EZAI_TY" & s))) / 2
            ' For type 1 this returns URIALL_URKEI, through the special case in fnc値.
            Dim dec売 As Decimal = fnc値(r, 7, 3 - gintRbn3_Type)
            ' Opening stock 400 and book stock 600 average 500; sales of 1500 give "3.00"; an
            ' average or sales below 1 leaves "0".
            If dec平均 >= 1 And dec売 >= 1 Then mtxt単(4).Text = Format(dec売 / dec平均, "#0.00")
        End If
        Return True
    End Function

End Class
