' Loads definition records from pre-split text fields, builds the column layouts of three shared
' DataTables, and feeds rows from the detail form's output table into them. The parsing routines
' take a string array that has already been split and write its fields into gudt項目Data,
' gudtCommandData or gudt帳票ヘッダー項目Data at the slot the caller chooses. The table routines add
' keyed, defaulted columns to gdtbMain, gdtbWork and gdtbBumonG. gdtbMainS is cloned from
' gdtbMain, so it has the same layout but no rows. subdtbData_To_dtbWork walks
' gFrm集計明細.gudtOutTable_1 and sends each row on by slip type, so the table routines must run first
' because Rows.Find needs the primary keys they set. Option Strict Off lets the Object values read
' from DataRow items be assigned to typed fields without explicit casts.
Option Strict Off
Option Explicit On

Imports BK2401.Frm集計明細

Partial Public Class mFrmBK2401
    Inherits System.Windows.Forms.Form
#Region "項目定義変換処理"
    '--------------------------------------------------------------------------------
    '   機能：共集計取込処理
    ' 　関数名：sub各項目定義変換処理
    ' 　　引数：String()    : strData
    '       ：Integer      : intI
    ' 　戻Ｐ：なし
    '   備考：
    '--------------------------------------------------------------------------------
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        Dim intFormIndex As Integer

        ' The slot comes straight from intI with no range check, and strData(0) is never read, so
        ' the fields start at index 1. The array must have at least 19 elements (upper bound 18)
        ' or an IndexOutOfRangeException is raised. Any numeric field that holds non-numeric text
        ' makes CInt or CLng throw.
        intFormIndex = intI
        gudt項目Data(intFormIndex).mstrName = strData(1)
        gudt項目Data(intFormIndex).mintFlag = CInt(strData(2))
        gudt項目Data(intFormIndex).mintKey = CInt(strData(3))
        gudt項目Data(intFormIndex).mintPosX = CInt(strData(4))
        gudt項目Data(intFormIndex).mintPosY = CInt(strData(5))
        gudt項目Data(intFormIndex).mintIndex = CInt(strData(6))
        gudt項目Data(intFormIndex).mintTabStop = CInt(strData(7))
        gudt項目Data(intFormIndex).mintHome = CInt(strData(8))
        gudt項目Data(intFormIndex).mintOrder = CInt(strData(9))
        gudt項目Data(intFormIndex).mintNoteFlag = CInt(strData(10))
        gudt項目Data(intFormIndex).mstrNoteContents = strData(11)
        ' Field 12 is read only when the flag parsed from field 2 is exactly 1. For any other flag
        ' value, such as 0 or 2, the text in field 12 is ignored and the value is forced to 0, so
        ' that column may hold anything in those records.
        If gudt項目Data(intFormIndex).mintFlag = 1 Then
            gudt項目Data(intFormIndex).mintToTxtFlag = CInt(strData(12))
        Else
            gudt項目Data(intFormIndex).mintToTxtFlag = 0
        End If

        ' Slot 16 is the only slot whose initial range is kept as strings. In that case "To" is
        ' trimmed but "From" is not, and the Long fields keep whatever they held before. Every
        ' other slot parses fields 13 and 14 with CLng, so blank or alphabetic text there throws,
        ' and the string pair is left untouched.
        If intI = 16 Then
            gudt項目Data(intFormIndex).mstrInitFrom = strData(13)
            gudt項目Data(intFormIndex).mstrInitTo = strData(14).Trim
        Else
            gudt項目Data(intFormIndex).mlngInitFrom = CLng(strData(13))
            gudt項目Data(intFormIndex).mlngInitTo = CLng(strData(14))
        End If

        ' The numeric fields 15 and 16 are converted as Integers, and the two memo fields are
        ' copied as raw text without trimming.
        gudt項目Data(intFormIndex).mintNnsMaxByte = CInt(strData(15))
        gudt項目Data(intFormIndex).mintCopyFlag = CInt(strData(16))
        gudt項目Data(intFormIndex).mstrMemo1 = strData(17)
        gudt項目Data(intFormIndex).mstrMemo2 = strData(18)

    End Sub

    '--------------------------------------------------------------------------------
    '   機能：コマンド定義ファイル取込処理
    ' 　関数名：subＣｏｍｍａｎｄ項目定義変換処理
    ' 　　引数：String()    : strData
    ' 　戻Ｐ：なし
    '--------------------------------------------------------------------------------
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)

        ' Each of the first five elements goes to the command slot one higher than its index, so
        ' strData(0) goes to slot 1 and strData(4) goes to slot 5. Slot 0 is never written. If the
        ' array is shorter, only the leading slots are overwritten and the later ones keep their
        ' earlier values.
        Dim intTrn As Integer

        For intTrn = 0 To strData.GetUpperBound(0)
            Select Case intTrn

                Case 0
                    gudtCommandData(1).mstrCommand = strData(0)
                Case 1
                    gudtCommandData(2).mstrCommand = strData(1)
                Case 2
                    gudtCommandData(3).mstrCommand = strData(2)
                Case 3
                    gudtCommandData(4).mstrCommand = strData(3)
                Case 4
                    gudtCommandData(5).mstrCommand = strData(4)

                ' Elements past index 4 fall through here and are dropped without error.
                Case Else
            End Select

        Next

    End Sub

    ''' <summary>
    ''' Copies strData(1) through strData(30) into header names 1 through 30 of the record at slot
    ''' intI, skipping strData(0) as the other parsing routine does. The array must have at least 31
    ''' elements, and the strings are stored as-is, with no trimming or checks for empty values.
    ''' </summary>
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        Dim intFormIndex As Integer

        intFormIndex = intI
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm1 = strData(1)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm2 = strData(2)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm3 = strData(3)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm4 = strData(4)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm5 = strData(5)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm6 = strData(6)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm7 = strData(7)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm8 = strData(8)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm9 = strData(9)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm10 = strData(10)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm11 = strData(11)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm12 = strData(12)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm13 = strData(13)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm14 = strData(14)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm15 = strData(15)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm16 = strData(16)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm17 = strData(17)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm18 = strData(18)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm19 = strData(19)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm20 = strData(20)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm21 = strData(21)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm22 = strData(22)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm23 = strData(23)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm24 = strData(24)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm25 = strData(25)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm26 = strData(26)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm27 = strData(27)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm28 = strData(28)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm29 = strData(29)
        gudt帳票ヘッダー項目Data(intFormIndex).mstrHeaderNm30 = strData(30)

    End Sub

    ''' <summary>
    ''' Builds the store/department layout of gdtbMain. Clear removes rows but not columns, and
    ''' Columns.Add raises a DuplicateNameException for a name that already exists, so this routine
    ''' expects a table that has no columns yet.
    ''' </summary>
    Private Sub subMainDataTable_Set()

        Dim objCrTable As DataTable
        Dim objCrField() As DataColumn
        objCrTable = gdtbMain

        objCrTable.Clear()

        ReDim objCrField(1)

        ' TENPO plus BUMON form the composite key, so each store and department pair can appear in
        ' at most one row.
        objCrField(0) = objCrTable.Columns.Add("TENPO", GetType(Integer))
        objCrField(1) = objCrTable.Columns.Add("BUMON", GetType(Integer))

        objCrTable.Columns("TENPO").DefaultValue = 0
        objCrTable.Columns("BUMON").DefaultValue = 0

        ' With the key set, Rows.Find takes a two-element array in the order TENPO, BUMON. Adding
        ' a second row with the same pair raises a ConstraintException.
        objCrTable.PrimaryKey = objCrField

        objCrTable.Columns.Add("NAME", GetType(String))

        objCrTable.Columns("NAME").DefaultValue = ""

        objCrTable.Columns.Add("DBNRI", GetType(Integer))
        objCrTable.Columns("DBNRI").DefaultValue = 0

        objCrTable.Columns.Add("BUNRI", GetType(Integer))
        objCrTable.Columns("BUNRI").DefaultValue = 0

        ' The amount columns default to 0, so a row added with only its key set reads 0 in them
        ' rather than DBNull. Totals can then be added to without null checks.
        objCrTable.Columns.Add("SZAI_TA_KOSU", GetType(Decimal))
        objCrTable.Columns("SZAI_TA_KOSU").DefaultValue = 0

        objCrTable.Columns.Add("SZAI_TA_DKEI", GetType(Decimal))
        objCrTable.Columns("SZAI_TA_DKEI").DefaultValue = 0

        objCrTable.Columns.Add("SZAI_TA_UKEI", GetType(Decimal))
        objCrTable.Columns("SZAI_TA_UKEI").DefaultValue = 0

        objCrTable.Columns.Add("ZAI_R_KOSU", GetType(Decimal))
        objCrTable.Columns("ZAI_R_KOSU").DefaultValue = 0

        objCrTable.Columns.Add("ZAI_R_DKEI", GetType(Decimal))
        objCrTable.Columns("ZAI_R_DKEI").DefaultValue = 0

        objCrTable.Columns.Add("ZAI_R_UKEI", GetType(Decimal))
        objCrTable.Columns("ZAI_R_UKEI").DefaultValue = 0

        objCrTable.Columns.Add("URI_R_DKEI", GetType(Decimal))
        objCrTable.Columns("URI_R_DKEI").DefaultValue = 0

        objCrTable.Columns.Add("EZAI_TY_KOSU", GetType(Decimal))
        objCrTable.Columns("EZAI_TY_KOSU").DefaultValue = 0

        objCrTable.Columns.Add("EZAI_TY_DKEI", GetType(Decimal))
        objCrTable.Columns("EZAI_TY_DKEI").DefaultValue = 0

        objCrTable.Columns.Add("EZAI_TY_UKEI", GetType(Decimal))
        objCrTable.Columns("EZAI_TY_UKEI").DefaultValue = 0

        objCrTable.Columns.Add("IDO_O_KOSU", GetType(Decimal))
        objCrTable.Columns("IDO_O_KOSU").DefaultValue = 0

        objCrTable.Columns.Add("IDO_O_DKEI", GetType(Decimal))
        objCrTable.Columns("IDO_O_DKEI").DefaultValue = 0

        objCrTable.Columns.Add("IDO_O_UKEI", GetType(Decimal))
        objCrTable.Columns("IDO_O_UKEI").DefaultValue = 0

        objCrTable.Columns.Add("IDO_I_KOSU", GetType(Decimal))
        objCrTable.Columns("IDO_I_KOSU").DefaultValue = 0

        objCrTable.Columns.Add("IDO_I_DKEI", GetType(Decimal))
        objCrTable.Columns("IDO_I_DKEI").DefaultValue = 0

        objCrTable.Columns.Add("IDO_I_UKEI", GetType(Decimal))
        objCrTable.Columns("IDO_I_UKEI").DefaultValue = 0

        objCrTable.Columns.Add("URIALL_KOSU", GetType(Decimal))
        objCrTable.Columns("URIALL_KOSU").DefaultValue = 0

        objCrTable.Columns.Add("URIALL_DKEI", GetType(Decimal))
        objCrTable.Columns("URIALL_DKEI").DefaultValue = 0

        objCrTable.Columns.Add("URIALL_UKEI", GetType(Decimal))
        objCrTable.Columns("URIALL_UKEI").DefaultValue = 0

        objCrTable.Columns.Add("URIALL_URKEI", GetType(Decimal))
        objCrTable.Columns("URIALL_URKEI").DefaultValue = 0

        objCrTable.Columns.Add("SIRALL_KOSU", GetType(Decimal))
        objCrTable.Columns("SIRALL_KOSU").DefaultValue = 0

        objCrTable.Columns.Add("SIRALL_DKEI", GetType(Decimal))
        objCrTable.Columns("SIRALL_DKEI").DefaultValue = 0

        objCrTable.Columns.Add("SIRALL_UKEI", GetType(Decimal))
        objCrTable.Columns("SIRALL_UKEI").DefaultValue = 0

        objCrTable.Columns.Add("YOS_B_ZAIKO", GetType(Decimal))
        objCrTable.Columns("YOS_B_ZAIKO").DefaultValue = 0

        objCrTable.Columns.Add("FUR_O_KOSU", GetType(Decimal))
        objCrTable.Columns("FUR_O_KOSU").DefaultValue = 0

        objCrTable.Columns.Add("FUR_O_DKEI", GetType(Decimal))
        objCrTable.Columns("FUR_O_DKEI").DefaultValue = 0

        objCrTable.Columns.Add("FUR_O_UKEI", GetType(Decimal))
        objCrTable.Columns("FUR_O_UKEI").DefaultValue = 0

        objCrTable.Columns.Add("FUR_I_KOSU", GetType(Decimal))
        objCrTable.Columns("FUR_I_KOSU").DefaultValue = 0

        objCrTable.Columns.Add("FUR_I_DKEI", GetType(Decimal))
        objCrTable.Columns("FUR_I_DKEI").DefaultValue = 0

        objCrTable.Columns.Add("FUR_I_UKEI", GetType(Decimal))
        objCrTable.Columns("FUR_I_UKEI").DefaultValue = 0

        objCrTable.Columns.Add("ROSS", GetType(Decimal))
        objCrTable.Columns("ROSS").DefaultValue = 0

        ' ZKUBN defaults to 1 here, while the same column in gdtbBumonG defaults to 0, so rows
        ' created in the two tables differ until the value is set explicitly.
        objCrTable.Columns.Add("ZKUBN", GetType(Integer))
        objCrTable.Columns("ZKUBN").DefaultValue = 1

        objCrTable.Columns.Add("GENKARITU", GetType(Decimal))
        objCrTable.Columns("GENKARITU").DefaultValue = 0

        ' These four columns are Integer here but Decimal in gdtbBumonG, so values moved between
        ' the two tables go through a type conversion.
        objCrTable.Columns.Add("SDKEI", GetType(Integer))
        objCrTable.Columns("SDKEI").DefaultValue = 0

        objCrTable.Columns.Add("SUKEI", GetType(Integer))
        objCrTable.Columns("SUKEI").DefaultValue = 0

        objCrTable.Columns.Add("EDKEI", GetType(Integer))
        objCrTable.Columns("EDKEI").DefaultValue = 0

        objCrTable.Columns.Add("EUKEI", GetType(Integer))
        objCrTable.Columns("EUKEI").DefaultValue = 0

        ' Clone copies the columns, defaults and primary key but no rows. It must come after every
        ' column is added, or gdtbMainS would lack the later columns.
        gdtbMainS = gdtbMain.Clone

        ' This releases only the local alias, and gdtbMain still holds the finished table.
        objCrTable = Nothing

    End Sub

    ''' <summary>
    ''' Builds gdtbWork with one row per store, department and item. Like the main table routine, it
    ''' expects a table with no columns yet.
    ''' </summary>
    Private Sub subWorkDataTable_Set()

        Dim objCrTable As DataTable
        Dim objCrField() As DataColumn
        objCrTable = gdtbWork

        objCrTable.Clear()

        ReDim objCrField(2)

        objCrField(0) = objCrTable.Columns.Add("TENPO", GetType(Integer))
        objCrField(1) = objCrTable.Columns.Add("BUMON", GetType(Integer))
        ' SYOHN is Long to match glngSyohn, which subRowData_Work_Syori places third in its lookup
        ' key.
        objCrField(2) = objCrTable.Columns.Add("SYOHN", GetType(Long))

        objCrTable.Columns("TENPO").DefaultValue = 0
        objCrTable.Columns("BUMON").DefaultValue = 0
        objCrTable.Columns("SYOHN").DefaultValue = 0

        objCrTable.PrimaryKey = objCrField

        ' These are the same amount columns as in gdtbMain, without NAME, DBNRI, BUNRI,
        ' YOS_B_ZAIKO, ROSS or the closing classification and ratio columns. Each defaults to 0
        ' for the same reason.
        objCrTable.Columns.Add("SZAI_TA_KOSU", GetType(Decimal))
        objCrTable.Columns("SZAI_TA_KOSU").DefaultValue = 0

        objCrTable.Columns.Add("SZAI_TA_DKEI", GetType(Decimal))
        objCrTable.Columns("SZAI_TA_DKEI").DefaultValue = 0

        objCrTable.Columns.Add("SZAI_TA_UKEI", GetType(Decimal))
        objCrTable.Columns("SZAI_TA_UKEI").DefaultValue = 0

        objCrTable.Columns.Add("ZAI_R_KOSU", GetType(Decimal))
        objCrTable.Columns("ZAI_R_KOSU").DefaultValue = 0

        objCrTable.Columns.Add("ZAI_R_DKEI", GetType(Decimal))
        objCrTable.Columns("ZAI_R_DKEI").DefaultValue = 0

        objCrTable.Columns.Add("ZAI_R_UKEI", GetType(Decimal))
        objCrTable.Columns("ZAI_R_UKEI").DefaultValue = 0

        objCrTable.Columns.Add("URI_R_DKEI", GetType(Decimal))
        objCrTable.Columns("URI_R_DKEI").DefaultValue = 0

        objCrTable.Columns.Add("EZAI_TY_KOSU", GetType(Decimal))
        objCrTable.Columns("EZAI_TY_KOSU").DefaultValue = 0

        objCrTable.Columns.Add("EZAI_TY_DKEI", GetType(Decimal))
        objCrTable.Columns("EZAI_TY_DKEI").DefaultValue = 0

        objCrTable.Columns.Add("EZAI_TY_UKEI", GetType(Decimal))
        objCrTable.Columns("EZAI_TY_UKEI").DefaultValue = 0

        objCrTable.Columns.Add("IDO_O_KOSU", GetType(Decimal))
        objCrTable.Columns("IDO_O_KOSU").DefaultValue = 0

        objCrTable.Columns.Add("IDO_O_DKEI", GetType(Decimal))
        objCrTable.Columns("IDO_O_DKEI").DefaultValue = 0

        objCrTable.Columns.Add("IDO_O_UKEI", GetType(Decimal))
        objCrTable.Columns("IDO_O_UKEI").DefaultValue = 0

        objCrTable.Columns.Add("IDO_I_KOSU", GetType(Decimal))
        objCrTable.Columns("IDO_I_KOSU").DefaultValue = 0

        objCrTable.Columns.Add("IDO_I_DKEI", GetType(Decimal))
        objCrTable.Columns("IDO_I_DKEI").DefaultValue = 0

        objCrTable.Columns.Add("IDO_I_UKEI", GetType(Decimal))
        objCrTable.Columns("IDO_I_UKEI").DefaultValue = 0

        objCrTable.Columns.Add("URIALL_KOSU", GetType(Decimal))
        objCrTable.Columns("URIALL_KOSU").DefaultValue = 0

        objCrTable.Columns.Add("URIALL_DKEI", GetType(Decimal))
        objCrTable.Columns("URIALL_DKEI").DefaultValue = 0

        objCrTable.Columns.Add("URIALL_UKEI", GetType(Decimal))
        objCrTable.Columns("URIALL_UKEI").DefaultValue = 0

        objCrTable.Columns.Add("URIALL_URKEI", GetType(Decimal))
        objCrTable.Columns("URIALL_URKEI").DefaultValue = 0

        objCrTable.Columns.Add("SIRALL_KOSU", GetType(Decimal))
        objCrTable.Columns("SIRALL_KOSU").DefaultValue = 0

        objCrTable.Columns.Add("SIRALL_DKEI", GetType(Decimal))
        objCrTable.Columns("SIRALL_DKEI").DefaultValue = 0

        objCrTable.Columns.Add("SIRALL_UKEI", GetType(Decimal))
        objCrTable.Columns("SIRALL_UKEI").DefaultValue = 0

        objCrTable.Columns.Add("FUR_O_KOSU", GetType(Decimal))
        objCrTable.Columns("FUR_O_KOSU").DefaultValue = 0

        objCrTable.Columns.Add("FUR_O_DKEI", GetType(Decimal))
        objCrTable.Columns("FUR_O_DKEI").DefaultValue = 0

        objCrTable.Columns.Add("FUR_O_UKEI", GetType(Decimal))
        objCrTable.Columns("FUR_O_UKEI").DefaultValue = 0

        objCrTable.Columns.Add("FUR_I_KOSU", GetType(Decimal))
        objCrTable.Columns("FUR_I_KOSU").DefaultValue = 0

        objCrTable.Columns.Add("FUR_I_DKEI", GetType(Decimal))
        objCrTable.Columns("FUR_I_DKEI").DefaultValue = 0

        objCrTable.Columns.Add("FUR_I_UKEI", GetType(Decimal))
        objCrTable.Columns("FUR_I_UKEI").DefaultValue = 0

        objCrTable = Nothing

    End Sub

    Private Sub subBumonGDataTable_Set()

        Dim objCrTable As DataTable
        ' The key array has a fixed size of two here instead of being resized with ReDim. Both
        ' elements are filled before PrimaryKey is assigned.
        Dim objCrField(1) As DataColumn
        objCrTable = gdtbBumonG

        objCrTable.Clear()

        objCrField(0) = objCrTable.Columns.Add("TENPO", GetType(Integer))
        objCrTable.Columns("TENPO").DefaultValue = 0
        objCrField(1) = objCrTable.Columns.Add("BUMON", GetType(Integer))
        objCrTable.Columns("BUMON").DefaultValue = 0
        objCrTable.PrimaryKey = objCrField

        ' BUNRI and DBNRI are Decimal here but Integer in gdtbMain. SRITU and ERITU exist only in
        ' this table.
        objCrTable.Columns.Add("BUNRI", GetType(Decimal))
        objCrTable.Columns("BUNRI").DefaultValue = 0
        objCrTable.Columns.Add("DBNRI", GetType(Decimal))
        objCrTable.Columns("DBNRI").DefaultValue = 0
        objCrTable.Columns.Add("NAME", GetType(String))
        objCrTable.Columns("NAME").DefaultValue = ""
        objCrTable.Columns.Add("GENKARITU", GetType(Decimal))
        objCrTable.Columns("GENKARITU").DefaultValue = 0
        objCrTable.Columns.Add("ZKUBN", GetType(Decimal))
        objCrTable.Columns("ZKUBN").DefaultValue = 0
        objCrTable.Columns.Add("SDKEI", GetType(Decimal))
        objCrTable.Columns("SDKEI").DefaultValue = 0
        objCrTable.Columns.Add("SUKEI", GetType(Decimal))
        objCrTable.Columns("SUKEI").DefaultValue = 0
        objCrTable.Columns.Add("SRITU", GetType(Decimal))
        objCrTable.Columns("SRITU").DefaultValue = 0
        objCrTable.Columns.Add("EDKEI", GetType(Decimal))
        objCrTable.Columns("EDKEI").DefaultValue = 0
        objCrTable.Columns.Add("EUKEI", GetType(Decimal))
        objCrTable.Columns("EUKEI").DefaultValue = 0
        objCrTable.Columns.Add("ERITU", GetType(Decimal))
        objCrTable.Columns("ERITU").DefaultValue = 0

        objCrTable = Nothing

    End Sub
    '--------------------------------------------------------------------------------
    '   機能：データテーブルへの格納処理
    ' 　関数名：subdtbData_To_dtbWork
    ' 　　引数：Integer     : 伝票種別
    ' 　戻Ｐ：なし
    '   備考：
    '--------------------------------------------------------------------------------
    Private Sub subdtbData_To_dtbWork(ByVal intType As Integer)

        Dim intI As Integer
        Dim intMaxTrn As Integer

        With gFrm集計明細

            ' The row count is read once before the loops, so rows appended to gudtOutTable_1
            ' while they run are not visited.
            intMaxTrn = .gudtOutTable_1.Rows.Count

            ' Types 1, 11 and 21 update both the department table and the work table. Type 31
            ' updates only the main table. Any other value matches no case and does nothing.
            Select Case intType
                Case 1

                    ' For each source row the department table is updated before the work table,
                    ' and every type follows this same order.
                    For intI = 0 To intMaxTrn - 1
                        subRowData_BumonG_Syori(intType, .gudtOutTable_1.Rows(intI))
                        subRowData_Work_Syori(intType, .gudtOutTable_1.Rows(intI))
                    Next

                Case 11

                    For intI = 0 To intMaxTrn - 1
                        subRowData_BumonG_Syori(intType, .gudtOutTable_1.Rows(intI))
                        subRowData_Work_Syori(intType, .gudtOutTable_1.Rows(intI))
                    Next

                Case 21

                    For intI = 0 To intMaxTrn - 1
                        subRowData_BumonG_Syori(intType, .gudtOutTable_1.Rows(intI))
                        subRowData_Work_Syori(intType, .gudtOutTable_1.Rows(intI))
                    Next

                Case 31

                    For intI = 0 To intMaxTrn - 1
                        ' Type 31 rows bypass gdtbWork and gdtbBumonG entirely and go to the main
                        ' table routine.
                        subRowData_Main_Syori(intType, .gudtOutTable_1.Rows(intI))
                    Next

            End Select

        End With

    End Sub

    '--------------------------------------------------------------------------------
    '   機能：データテーブルへの格納処理
    ' 　関数名：subRowData_Work_Syori
    ' 　　引数：Integer     : 伝票種別
    '       ：DataRow      : dROW
    ' 　戻Ｐ：なし
    '   備考：
    '--------------------------------------------------------------------------------
    Private Sub subRowData_Work_Syori(ByVal intType As Integer, ByVal dROW As DataRow)

        ' The key elements must follow the PrimaryKey column order of gdtbWork, which is TENPO,
        ' BUMON, SYOHN. Otherwise Find compares values against the wrong columns.
        Dim TableKey(2) As Object
        Dim dtb_ROW As DataRow

        ' The key is stored in form-level fields, which still hold the last processed row's key
        ' after the call returns. Under Option Strict Off the Object values are converted
        ' implicitly, so a DBNull in any of the three source columns raises an
        ' InvalidCastException.
        gintTenpo = dROW.Item("GTENPO")
        gintBumon = dROW.Item("GBUMON")
        glngSyohn = dROW.Item("GSYOHN")

        TableKey(0) = gintTenpo
        TableKey(1) = gintBumon
        TableKey(2) = glngSyohn


        ' Find returns Nothing when no row has this key, and that result chooses between inserting
        ' a row and updating one.
        dtb_ROW = gdtbWork.Rows.Find(TableKey)

        ' For a new key, the row gets its three key values and then is filled by subWork_UpDate,
        ' starting from the column defaults of 0. Only after that is it added, so the table never
        ' holds a half-filled row. For example, the first row for store 1, department 2, item 300
        ' is created here, and later rows with the same key update it.
        If dtb_ROW Is Nothing Then

            dtb_ROW = gdtbWork.NewRow()

            dtb_ROW.Item("TENPO") = gintTenpo
            dtb_ROW.Item("BUMON") = gintBumon
            dtb_ROW.Item("SYOHN") = glngSyohn

            subWork_UpDate(intType, dtb_ROW, dROW)

            gdtbWork.Rows.Add(dtb_ROW)

        Else

            ' An existing row is updated in place, and because it is already in gdtbWork, nothing
            ' is added.
            subWork_UpDate(intType, dtb_ROW, dROW)

        End If

    End Sub
#End Region


End Class
