Option Strict Off
Option Explicit On

Imports MyNNSvb.CommDB
Imports MyNNSvb.cls共通処理
Imports System.Data.OleDb
Imports System.Text
Imports System.IO
Imports System.Xml.Serialization


Partial Public Class mFrmBK2401
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Xml情報がない場合の初期値設定処理
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub subXML_NoFile()

        ' This row is only the column legend. Every row below follows it, with element 0 as the
        ' "Dummy" placeholder, so real values start at index 1. The trailing comma adds one empty
        ' element after Split.
        mXml画面定義.Xml名称 = "Dummy,Name           ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"
        ' The title row has Flag 0000, Key 000 and position 0000,0000, and its Memo1 column
        ' carries the report heading text. subXml_to_項目Data converts this row into slot 0 of
        ' gudt項目Data.
        mXml画面定義.Xmlタイトル = "Dummy,           ,0000,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,部門別在庫詳細表(売価還元)                                    ,                  ,"
        ' In most rows NnsMaxByte equals the digit count of InitTo. Here 0000000099999 is 99999,
        ' five digits, so the limit is 5 bytes. The date rows allow 8 bytes instead.
        mXml画面定義.Xml店舗 = "Dummy,店舗コード*:   ,0001,001,0220,0124,0001,0001,0003,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
        ' Year-month allows 8 bytes even though InitTo 0000000999999 has only six digits, so here
        ' the byte limit is not the digit count. CopyFlag is 00000000 here, as in the date rows,
        ' while most code rows use 00000001.
        mXml画面定義.Xml年月 = "Dummy,基準年月*:     ,0001,002,0220,0176,0002,0001,0900,00000,0002,年月                  ,000000001,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"
        ' InitTo 0000099999999 is eight digits, which matches NnsMaxByte 8. This row alone has
        ' ToTxtFlag 000000000; its neighbours have 000000001.
        mXml画面定義.Xml日付 = "Dummy,基準日付*:     ,0001,003,0220,0202,0003,0001,0900,00000,0002,日付                  ,000000000,0000000000000,0000099999999,0000000008,00000000,日付を設定してください。                                   ,                  ,"
        ' InitTo 9999 has four digits, so NnsMaxByte is 4. The Inde column counts 0001 to 0006
        ' across the rows from 店舗 to 部門, which all have Flag 0001 and Tabs 0001.
        mXml画面定義.Xml大分類 = "Dummy,大分類*:     ,0001,004,0220,0234,0004,0001,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml分類 = "Dummy,分類*:         ,0001,005,0220,0286,0005,0001,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml部門 = "Dummy,部門*:         ,0001,006,0220,0336,0006,0001,0005,00001,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"
        ' From this row on, Flag, Inde and Tabs are 0000. InitTo 999999 has six digits, so
        ' NnsMaxByte is 6.
        mXml画面定義.Xml仕入先 = "Dummy,仕入先*:     ,0000,007,0220,0386,0000,0000,0008,00001,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"
        ' InitTo 0000999999999 is 999999999, nine digits, so NnsMaxByte is 9.
        mXml画面定義.Xmlメーカー = "Dummy,メーカー*: ,0000,008,0220,0442,0000,0000,0009,00001,0000,メーカー              ,000000001,0000000000000,0000999999999,0000000009,00000001,メーカーを設定してください。　０－９９９９９９９９９       ,                  ,"
        ' InitTo 0999999999999 has only twelve nines, yet NnsMaxByte is 13. That matches the full
        ' width of the field, not the digit count.
        mXml画面定義.Xml商品 = "Dummy,商品*:         ,0000,009,0220,0498,0000,0000,0101,00001,0000,商品　　              ,000000001,0000000000000,0999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
        ' This row has the same range and 13-byte limit as 商品, and only its name, position, Key
        ' and Home differ.
        mXml画面定義.Xml得意先 = "Dummy,得意先*:     ,0000,010,0220,0554,0000,0000,0022,00001,0000,得意先　              ,000000001,0000000000000,0999999999999,0000000013,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
        ' PosY 0234 repeats the 大分類 row's value. InitTo 99999 has five digits, so NnsMaxByte is 5.
        mXml画面定義.Xml担当者 = "Dummy,担当者*:   　,0000,011,0220,0234,0000,0000,0014,00001,0000,担当者　　            ,000000001,0000000000000,0000000099999,0000000005,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
        ' PosY 0498 repeats the 商品 row's value. InitTo 9999 gives NnsMaxByte 4.
        mXml画面定義.Xmlクラス = "Dummy,クラス*:   　,0000,012,0220,0498,0000,0000,0023,00001,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"
        ' InitTo 0000000000009 is a single digit, so NnsMaxByte is 1.
        mXml画面定義.Xml委託 = "Dummy,委託   :     　,0000,013,0220,0554,0000,0000,0999,00001,0000,委託　　　            ,000000001,0000000000000,0000000000009,0000000001,00000001,委託を設定してください。　０－９  　　               　　　,                  ,"
        ' InitTo 9999 has four digits, so NnsMaxByte is 4.
        mXml画面定義.Xmlレポート = "Dummy,レポート : ,0000,014,0220,0582,0000,0000,0999,00001,0000,レポート　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レポート番号を設定してください。　０－９９９９  　　       ,                  ,"
        ' InitTo 9999 has four digits, so NnsMaxByte is 4. Home 0999 also appears in the title, 委託
        ' and レポート rows.
        mXml画面定義.Xmlレジ = "Dummy,レジ番号 :     ,0000,015,0220,0480,0000,0000,0999,00001,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"
        ' This range is text, unlike the numeric rows: it runs from blanks to fifteen "z"
        ' characters, which matches NnsMaxByte 15.
        mXml画面定義.Xml品番 = "Dummy,品番*: 　　　　,0000,021,0220,0400,0000,0000,0030,00001,0000,品番番号　            ,000000001,           ,zzzzzzzzzzzzzzz,0000000015,00000001,品番を設定してください。　　　　　　　　　　　　     　　  ,                  ,"
        ' Key 021 repeats in the 品番, カラー, サイズ and シーズン rows. InitTo 999 has three digits, so
        ' NnsMaxByte is 3.
        mXml画面定義.Xmlカラー = "Dummy,カラー*: 　　,0000,021,0220,0450,0000,0000,1308,00001,0000,カラー　　            ,000000001,0000000000000,0000000000999,0000000003,00000001,カラー番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        ' InitTo 99 has two digits, yet NnsMaxByte is 3 as in the カラー row.
        mXml画面定義.Xmlサイズ = "Dummy,サイズ*: 　　,0000,021,0220,0500,0000,0000,1306,00001,0000,サイズ                ,000000001,0000000000000,0000000000099,0000000003,00000001,サイズ番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        ' InitTo 9 is one digit, so NnsMaxByte is 1.
        mXml画面定義.Xml季節 = "Dummy,シーズン*: 　　,0000,021,0220,0550,0000,0000,1303,00001,0000,シーズン              ,000000001,0000000000000,0000000000009,0000000001,00000001,シーズン番号を設定してください。　　　　　　　　　　　　   ,                  ,"
        ' This date-range row uses Key 001 as 店舗 does, and Note 0002 as the date rows do. InitTo
        ' 0000099999999 has eight digits, which matches NnsMaxByte 8.
        mXml画面定義.Xml年月日 = "Dummy,  仕入期間*: ,0000,001,0220,0215,0000,0000,0900,00001,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,仕入対象期間を設定してください。                                 ,                  ,"
        ' This row matches 年月日 except for its name, PosY 0265, Order 00000 and message.
        mXml画面定義.Xml年月日２ = "Dummy,売上期間*: ,0000,001,0220,0265,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,売上対象期間を設定してください。                                 ,                  ,"
        ' This row matches 年月日２ except for its name, PosY 0486 and message.
        mXml画面定義.Xml年月日３ = "Dummy,年月日３*: ,0000,001,0220,0486,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        ' This row matches 年月日３ except for its name and PosY 0536.
        mXml画面定義.Xml年月日４ = "Dummy,年月日４*: ,0000,001,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"


        ' Check and radio rows use their own layout. All eight option blocks must be present even
        ' when unused, with flag 0, because the converter reads every element up to 38.
        mXml画面定義.Xmlチェック1 = "Use     ,1,プリント店舗,220,520,590,062,1,152,024,個別店舗,1,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6  ,0,588,014,box7,0,588,014,box8   ,"
        ' The group sits at 020,320 and is 190 by 180. Blocks 1 and 2 (在庫あり and 変動のみ) have flag 1,
        ' and blocks 3 to 8 have flag 0.
        mXml画面定義.Xmlチェック2 = "Dummy   ,1,プリント条件,020,320,190,180,1,040,030,在庫あり,1,040,070,変動のみ,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,0,588,014,box7,0,588,014,box8,"

        ' The leading full-width space lands in element 0, which the converter never reads.
        mXml画面定義.Xmlラジオ1 = "　Dummy,0,表示順　　　,220,420,590,050,1,100,018,売上額  ,1,300,018,売上数  ,0,588,024,仕入数  ,0,040,105,仕入額  ,0,040,130,在庫数　,0,040,155,在庫額　        ,0,040,180,粗利益率,0,040,205,粗利益額,"
        mXml画面定義.Xmlラジオ2 = "　Use     ,1,期間指定  ,020,114,190,200,0,060,040,NotUse  ,0,060,080,NotUse  ,1,040,040,月　次  ,0,040,160,NotUse  ,1,040,080,年　次  ,1,040,120,期間指定        ,0,588,014,box7,0,588,014,box8,"
        ' The group sits at 820,320. Blocks 1 to 3 (売価, 原価, 数量) have flag 1 at Y 030, 070 and 110,
        ' and blocks 4 to 8 have flag 0.
        mXml画面定義.Xmlラジオ3 = "　Dummy   ,1,回転数対象,820,320,190,180,1,040,030,売価    ,1,040,070,原価    ,1,040,110,数量      ,0,040,105,仕入額    ,0,040,130,在庫数　  ,0,040,155,在庫額　        ,0,040,180,粗利益率,0,040,205,粗利益額,"

        ' Element 0 is Dummy, and the column headings follow from element 1. The run of trailing
        ' commas becomes empty elements after Split.
        mXml画面定義.Xml帳票ヘッダーA = "Dummy,部門,部門名称,数量,原価,売価,繰越在庫,仕入,売上,(売上値引),移動入,移動出,棚卸ロス,帳簿在庫,予算,達成率,粗利益,粗利率,入庫計,回転数,振替＋,振替－,,,,,,,,,,,,"
        ' Element 0 is Dummy. Headings for the code and name pairs run from element 1, and the
        ' later elements are empty or blank padding.
        mXml画面定義.Xml帳票ヘッダーB = "Dummy,店舗,店舗名称,大分類,大分類名称,分類,分類名称,部門,部門名称,,,,,,　　　　　,　　　　　,　　　　  ,,,,,,,,,,,,,,,,,,,,"
        ' Some headings here are only full-width spaces, which Split keeps as they stand.
        mXml画面定義.Xml帳票ヘッダーC = "Dummy,商品名称　,        ,金額　　　,　　　　　,　　　　　,          ,          ,　　　　  ,　　　　　,　　　　　,達成率　　,　　      ,,,,,,,,,,,,,,,,,,,,"
        ' Every element after Dummy is an empty string.
        mXml画面定義.Xml帳票ヘッダーD = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"

        ' subXml_to_項目Data copies this value into gstrPrinterNm, so with these defaults the
        ' printer name is empty.
        mXml画面定義.Xmlプリンター = ""

        ' The file is overwritten, not appended, and written in Shift_JIS. Shift_JIS must already
        ' be set here, because a Nothing encoding makes the StreamWriter constructor throw.
        Dim objstreamWriter As New StreamWriter(mstrXml画面定義_File, False, Shift_JIS)
        ' The whole mXml画面定義 object is written as XML, so every field assigned above reaches the
        ' file in one document.
        serializer.Serialize(objstreamWriter, mXml画面定義)
        ' Close flushes the buffered text and releases the file, so a later read of
        ' mstrXml画面定義_File sees the complete XML.
        objstreamWriter.Close()

    End Sub

    ''' <summary>
    ''' XMLデータ定義保持処理
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub subXml_to_項目Data()

        ' This reloads every shared table from mXml画面定義 and mstrCommand. Each string is split on
        ' commas and passed to its converter with a fixed index.
        Dim strItems() As String

        ' This runs before slot 0 is filled from the title row, so any mintHome value the
        ' converter stores for slot 0 replaces 14.
        gudt項目Data(0).mintHome = 14

        ' The targets 0 to 23 follow this order. Changing an index moves that row into another
        ' slot of gudt項目Data.
        strItems = Split(mXml画面定義.Xmlタイトル, ",")
        ' For example, splitting Xmlタイトル gives "Dummy" at 0, the blank name at 1 and "0000" at 2.
        Call sub各項目定義変換処理(strItems, 0)

        ' Split does not trim, so padding such as the trailing blanks in "店舗コード*:   " stays inside
        ' each element.
        strItems = Split(mXml画面定義.Xml店舗, ",")
        Call sub各項目定義変換処理(strItems, 1)

        strItems = Split(mXml画面定義.Xml年月, ",")
        Call sub各項目定義変換処理(strItems, 2)

        strItems = Split(mXml画面定義.Xml日付, ",")
        Call sub各項目定義変換処理(strItems, 3)

        strItems = Split(mXml画面定義.Xml大分類, ",")
        Call sub各項目定義変換処理(strItems, 4)

        strItems = Split(mXml画面定義.Xml分類, ",")
        Call sub各項目定義変換処理(strItems, 5)

        strItems = Split(mXml画面定義.Xml部門, ",")
        Call sub各項目定義変換処理(strItems, 6)

        strItems = Split(mXml画面定義.Xml仕入先, ",")
        Call sub各項目定義変換処理(strItems, 7)

        strItems = Split(mXml画面定義.Xmlメーカー, ",")
        Call sub各項目定義変換処理(strItems, 8)

        strItems = Split(mXml画面定義.Xml商品, ",")
        Call sub各項目定義変換処理(strItems, 9)

        strItems = Split(mXml画面定義.Xml得意先, ",")
        Call sub各項目定義変換処理(strItems, 10)

        strItems = Split(mXml画面定義.Xml担当者, ",")
        Call sub各項目定義変換処理(strItems, 11)

        strItems = Split(mXml画面定義.Xmlクラス, ",")
        Call sub各項目定義変換処理(strItems, 12)

        strItems = Split(mXml画面定義.Xml委託, ",")
        Call sub各項目定義変換処理(strItems, 13)

        strItems = Split(mXml画面定義.Xmlレポート, ",")
        Call sub各項目定義変換処理(strItems, 14)

        strItems = Split(mXml画面定義.Xmlレジ, ",")
        Call sub各項目定義変換処理(strItems, 15)

        strItems = Split(mXml画面定義.Xml品番, ",")
        ' The 品番 row carries text bounds, a blank InitFrom and a "zzz…" InitTo, in slot 16 between
        ' the numeric rows.
        Call sub各項目定義変換処理(strItems, 16)

        strItems = Split(mXml画面定義.Xmlカラー, ",")
        Call sub各項目定義変換処理(strItems, 17)

        strItems = Split(mXml画面定義.Xmlサイズ, ",")
        Call sub各項目定義変換処理(strItems, 18)

        strItems = Split(mXml画面定義.Xml季節, ",")
        Call sub各項目定義変換処理(strItems, 19)

        strItems = Split(mXml画面定義.Xml年月日, ",")
        ' The four date-range rows fill slots 20 to 23 in the order 年月日, ２, ３, ４.
        Call sub各項目定義変換処理(strItems, 20)

        strItems = Split(mXml画面定義.Xml年月日２, ",")
        Call sub各項目定義変換処理(strItems, 21)

        strItems = Split(mXml画面定義.Xml年月日３, ",")
        Call sub各項目定義変換処理(strItems, 22)

        strItems = Split(mXml画面定義.Xml年月日４, ",")
        Call sub各項目定義変換処理(strItems, 23)

        ' The check, radio and heading tables are filled from index 1, and this routine never
        ' writes their element 0.
        strItems = Split(mXml画面定義.Xmlチェック1, ",")
        ' Splitting Xmlチェック1 gives 40 elements: 0 to 38 hold data and 39 is the empty element from
        ' the trailing comma.
        Call subチェックボックス定義変換処理(strItems, 1)

        strItems = Split(mXml画面定義.Xmlチェック2, ",")
        Call subチェックボックス定義変換処理(strItems, 2)

        strItems = Split(mXml画面定義.Xmlラジオ1, ",")
        Call subラジオボックス定義変換処理(strItems, 1)

        strItems = Split(mXml画面定義.Xmlラジオ2, ",")
        Call subラジオボックス定義変換処理(strItems, 2)

        strItems = Split(mXml画面定義.Xmlラジオ3, ",")
        Call subラジオボックス定義変換処理(strItems, 3)

        strItems = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        ' The four heading rows fill indices 1 to 4 in the order A, B, C, D.
        Call sub帳票ヘッダー項目定義変換処理(strItems, 1)

        strItems = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        Call sub帳票ヘッダー項目定義変換処理(strItems, 2)

        strItems = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        Call sub帳票ヘッダー項目定義変換処理(strItems, 3)

        strItems = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        Call sub帳票ヘッダー項目定義変換処理(strItems, 4)

        ' The printer name is taken as stored, without trimming.
        gstrPrinterNm = mXml画面定義.Xmlプリンター

        ' The command uses the same comma format. An empty or Nothing command still splits into
        ' one empty element, so the routine below always receives a non-empty array.
        strItems = Split(mstrCommand, ",")
        ' This runs last, after all screen tables are loaded from mXml画面定義.
        Call subＣｏｍｍａｎｄ項目定義変換処理(strItems)

    End Sub

    ''' <summary>
    ''' チェックボックス項目定義データ変換処理
    ''' </summary>
    ''' <param name="strData"></param>
    ''' <param name="intI"></param>
    ''' <remarks></remarks>
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        Dim dtlIndex As Integer

        ' intI is used unchanged as the slot number, and the callers pass 1 and 2.
        dtlIndex = intI
        ' Row layout: element 1 is the flag, 2 the group title, 3 to 6 are X, Y, width and height,
        ' and 7 to 38 are eight blocks of flag, X, Y and caption. A row with fewer than 39
        ' elements throws IndexOutOfRangeException.
        gudtチェックボックス項目Data(dtlIndex).mintFlag = strData(1)
        ' The group title is not trimmed, unlike the captions, so any padding in element 2 stays
        ' in mstrGbxNm.
        gudtチェックボックス項目Data(dtlIndex).mstrGbxNm = strData(2)
        ' For Xmlチェック1, elements 3 to 6 are "220", "520", "590" and "062", which become 220, 520,
        ' 590 and 62.
        gudtチェックボックス項目Data(dtlIndex).mintLocationX = strData(3)
        gudtチェックボックス項目Data(dtlIndex).mintLocationY = strData(4)
        gudtチェックボックス項目Data(dtlIndex).mintSizeWidth = strData(5)
        gudtチェックボックス項目Data(dtlIndex).mintSizeHeight = strData(6)
        ' With Option Strict Off the strings convert implicitly, so "1" becomes True, "0" becomes
        ' False and "062" becomes 62. Non-numeric text throws InvalidCastException.
        gudtチェックボックス項目Data(dtlIndex).mblnchkNm1Flag = strData(7)
        gudtチェックボックス項目Data(dtlIndex).mintchkNm1_X = strData(8)
        gudtチェックボックス項目Data(dtlIndex).mintchkNm1_Y = strData(9)
        gudtチェックボックス項目Data(dtlIndex).mstrchkNm1 = strData(10).Trim
        ' For Xmlチェック1, elements 11 to 14 are 1, 388, 024 and 店舗合計, so box 2 is enabled at 388,24.
        gudtチェックボックス項目Data(dtlIndex).mblnchkNm2Flag = strData(11)
        gudtチェックボックス項目Data(dtlIndex).mintchkNm2_X = strData(12)
        gudtチェックボックス項目Data(dtlIndex).mintchkNm2_Y = strData(13)
        gudtチェックボックス項目Data(dtlIndex).mstrchkNm2 = strData(14).Trim
        ' Blocks with flag 0 still have their positions and captions stored. For example, box3 in
        ' Xmlチェック1 keeps 588,24.
        gudtチェックボックス項目Data(dtlIndex).mblnchkNm3Flag = strData(15)
        gudtチェックボックス項目Data(dtlIndex).mintchkNm3_X = strData(16)
        gudtチェックボックス項目Data(dtlIndex).mintchkNm3_Y = strData(17)
        gudtチェックボックス項目Data(dtlIndex).mstrchkNm3 = strData(18).Trim
        gudtチェックボックス項目Data(dtlIndex).mblnchkNm4Flag = strData(19)
        gudtチェックボックス項目Data(dtlIndex).mintchkNm4_X = strData(20)
        gudtチェックボックス項目Data(dtlIndex).mintchkNm4_Y = strData(21)
        gudtチェックボックス項目Data(dtlIndex).mstrchkNm4 = strData(22).Trim
        gudtチェックボックス項目Data(dtlIndex).mblnchkNm5Flag = strData(23)
        gudtチェックボックス項目Data(dtlIndex).mintchkNm5_X = strData(24)
        gudtチェックボックス項目Data(dtlIndex).mintchkNm5_Y = strData(25)
        gudtチェックボックス項目Data(dtlIndex).mstrchkNm5 = strData(26).Trim
        gudtチェックボックス項目Data(dtlIndex).mblnchkNm6Flag = strData(27)
        gudtチェックボックス項目Data(dtlIndex).mintchkNm6_X = strData(28)
        gudtチェックボックス項目Data(dtlIndex).mintchkNm6_Y = strData(29)
        gudtチェックボックス項目Data(dtlIndex).mstrchkNm6 = strData(30).Trim
        gudtチェックボックス項目Data(dtlIndex).mblnchkNm7Flag = strData(31)
        gudtチェックボックス項目Data(dtlIndex).mintchkNm7_X = strData(32)
        gudtチェックボックス項目Data(dtlIndex).mintchkNm7_Y = strData(33)
        gudtチェックボックス項目Data(dtlIndex).mstrchkNm7 = strData(34).Trim
        ' The last block ends at element 38, and the trailing empty element 39 is never read.
        gudtチェックボックス項目Data(dtlIndex).mblnchkNm8Flag = strData(35)
        gudtチェックボックス項目Data(dtlIndex).mintchkNm8_X = strData(36)
        gudtチェックボックス項目Data(dtlIndex).mintchkNm8_Y = strData(37)
        gudtチェックボックス項目Data(dtlIndex).mstrchkNm8 = strData(38).Trim

    End Sub

    ''' <summary>
    ''' ラジオボックス項目定義データ変換処理
    ''' </summary>
    ''' <param name="strData"></param>
    ''' <param name="intI"></param>
    ''' <remarks></remarks>
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        ' The layout and conversions match the check-box converter, and only the target table
        ' differs.
        Dim dtlIndex As Integer

        ' The callers pass 1, 2 and 3, one slot for each radio row.
        dtlIndex = intI
        gudtラジオボックス項目Data(dtlIndex).mintFlag = strData(1)
        ' For Xmlラジオ2 the title "期間指定  " keeps its trailing spaces because this field is not
        ' trimmed.
        gudtラジオボックス項目Data(dtlIndex).mstrGbxNm = strData(2)
        gudtラジオボックス項目Data(dtlIndex).mintLocationX = strData(3)
        gudtラジオボックス項目Data(dtlIndex).mintLocationY = strData(4)
        gudtラジオボックス項目Data(dtlIndex).mintSizeWidth = strData(5)
        gudtラジオボックス項目Data(dtlIndex).mintSizeHeight = strData(6)
        ' For Xmlラジオ2, block 1 has flag "0", so mblnchkNm1Flag becomes False while its NotUse
        ' caption is still stored.
        gudtラジオボックス項目Data(dtlIndex).mblnchkNm1Flag = strData(7)
        gudtラジオボックス項目Data(dtlIndex).mintchkNm1_X = strData(8)
        gudtラジオボックス項目Data(dtlIndex).mintchkNm1_Y = strData(9)
        gudtラジオボックス項目Data(dtlIndex).mstrchkNm1 = strData(10).Trim
        gudtラジオボックス項目Data(dtlIndex).mblnchkNm2Flag = strData(11)
        gudtラジオボックス項目Data(dtlIndex).mintchkNm2_X = strData(12)
        gudtラジオボックス項目Data(dtlIndex).mintchkNm2_Y = strData(13)
        gudtラジオボックス項目Data(dtlIndex).mstrchkNm2 = strData(14).Trim
        gudtラジオボックス項目Data(dtlIndex).mblnchkNm3Flag = strData(15)
        gudtラジオボックス項目Data(dtlIndex).mintchkNm3_X = strData(16)
        gudtラジオボックス項目Data(dtlIndex).mintchkNm3_Y = strData(17)
        gudtラジオボックス項目Data(dtlIndex).mstrchkNm3 = strData(18).Trim
        gudtラジオボックス項目Data(dtlIndex).mblnchkNm4Flag = strData(19)
        gudtラジオボックス項目Data(dtlIndex).mintchkNm4_X = strData(20)
        gudtラジオボックス項目Data(dtlIndex).mintchkNm4_Y = strData(21)
        gudtラジオボックス項目Data(dtlIndex).mstrchkNm4 = strData(22).Trim
        gudtラジオボックス項目Data(dtlIndex).mblnchkNm5Flag = strData(23)
        gudtラジオボックス項目Data(dtlIndex).mintchkNm5_X = strData(24)
        gudtラジオボックス項目Data(dtlIndex).mintchkNm5_Y = strData(25)
        gudtラジオボックス項目Data(dtlIndex).mstrchkNm5 = strData(26).Trim
        gudtラジオボックス項目Data(dtlIndex).mblnchkNm6Flag = strData(27)
        gudtラジオボックス項目Data(dtlIndex).mintchkNm6_X = strData(28)
        gudtラジオボックス項目Data(dtlIndex).mintchkNm6_Y = strData(29)
        gudtラジオボックス項目Data(dtlIndex).mstrchkNm6 = strData(30).Trim
        gudtラジオボックス項目Data(dtlIndex).mblnchkNm7Flag = strData(31)
        gudtラジオボックス項目Data(dtlIndex).mintchkNm7_X = strData(32)
        gudtラジオボックス項目Data(dtlIndex).mintchkNm7_Y = strData(33)
        gudtラジオボックス項目Data(dtlIndex).mstrchkNm7 = strData(34).Trim
        ' For Xmlラジオ1, block 8 reads "0,040,205,粗利益額" from elements 35 to 38.
        gudtラジオボックス項目Data(dtlIndex).mblnchkNm8Flag = strData(35)
        gudtラジオボックス項目Data(dtlIndex).mintchkNm8_X = strData(36)
        gudtラジオボックス項目Data(dtlIndex).mintchkNm8_Y = strData(37)
        gudtラジオボックス項目Data(dtlIndex).mstrchkNm8 = strData(38).Trim

    End Sub


End Class
