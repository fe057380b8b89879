Imports System.Data.OracleClient

''' <summary>マスタークラス共通：接続と共通クラス、会社の一覧、一件の読込</summary>
Public MustInherit Class mclsMaster
    ''' <summary>
    ''' Assigned by the caller; every query here runs on it.
    ''' </summary>
    Public mcnnMate As OracleConnection
    Public mobjcommDB As MyNNSvb.CommDB.clsCommDB

    ''' <summary>一覧（列 CD, NM をコード順）の表名。一覧を出さないマスターは Nothing。</summary>
    Protected Overridable ReadOnly Property mstr一覧表 As String
        Get
            ' Subclasses that show a code list override this; in these classes mclsTENPO,
            ' mclsBUMON, mclsSIIRE and mclsMAKER do, and mclsSNAME overrides Fnc一覧取得 instead.
            Return Nothing
        End Get
    End Property

    ''' <summary>SQL を実行し、最初の行を返す（無ければ Nothing）。値は :p0, :p1 … で渡す。</summary>
    Protected Function fnc一件_get(ByVal strSQL As String, ByVal ParamArray objValues() As Object) As DataRow
        ' The whole result is filled before the first row is taken, so which row is "first"
        ' depends on the query's own ORDER BY.
        Dim dtb As DataTable = fnc表_get(strSQL, objValues)
        If dtb.Rows.Count = 0 Then Return Nothing
        Return dtb.Rows(0)
    End Function

    Protected Function fnc表_get(ByVal strSQL As String, ByVal ParamArray objValues() As Object) As DataTable
        Dim cmd As New OracleCommand(strSQL, mcnnMate)
        ' Parameters are named by position, so the SQL must use :p0, :p1 … in the same order as
        ' the values passed.
        For i As Integer = 0 To objValues.Length - 1
            cmd.Parameters.AddWithValue(":p" & i, objValues(i))
        Next
        Dim dtb As New DataTable
        ' DataAdapter.Fill opens a closed connection for the call and closes it again, and leaves
        ' an open one open.
        Call New OracleDataAdapter(cmd).Fill(dtb)
        Return dtb
    End Function

    ''' <summary>会社の一覧（選択リスト用）</summary>
    Public Overridable Function Fnc一覧取得(ByVal intKaisya As Integer) As DataTable
        ' The table name is joined into the SQL text because it cannot be a bound parameter; only
        ' the company code is bound.
        Return fnc表_get("SELECT CD, NM FROM " & mstr一覧表 & " WHERE KAISYA = :p0 ORDER BY CD", intKaisya)
    End Function
End Class

Namespace clsTENPO
    Public Structure udtTENPO
        Dim mintKAISYA As Integer
        Dim mintCD As Integer
        Dim mstrNM As String
    End Structure

    Public Class mclsTENPO
        Inherits mclsMaster
        ''' <summary>
        ''' A single record: the caller sets company and code in index 0, and the get method fills
        ''' the other fields there.
        ''' </summary>
        Public mudtTENPO(0) As udtTENPO

        Protected Overrides ReadOnly Property mstr一覧表 As String
            Get
                Return "TENPO"
            End Get
        End Property

        Public Sub sub店舗_Clear_All()
            ' New sets the numbers to 0; NM is set to "" so it is never Nothing after a clear.
            mudtTENPO(0) = New udtTENPO With {.mstrNM = ""}
        End Sub

        Public Function fnc店舗_get() As Boolean
            ' Uses the company and code already in mudtTENPO(0); when nothing matches it returns
            ' False and leaves NM as it was.
            Dim dr As DataRow = fnc一件_get("SELECT NM FROM TENPO WHERE KAISYA = :p0 AND CD = :p1", mudtTENPO(0).mintKAISYA, mudtTENPO(0).mintCD)
            If dr Is Nothing Then Return False
            mudtTENPO(0).mstrNM = dr("NM")
            Return True
        End Function
    End Class
End Namespace

Namespace clsDBNRI
    Public Structure udtDBNRI
        Dim mintKAISYA As Integer
        Dim mintCD As Integer
        Dim mstrNM As String
    End Structure

    Public Class mclsDBNRI
        Inherits mclsMaster
        Public mudtDBNRI(0) As udtDBNRI

        Public Sub sub大分類_Clear_All()
            mudtDBNRI(0) = New udtDBNRI With {.mstrNM = ""}
        End Sub

        Public Function fnc大分類_get() As Boolean
            Dim dr As DataRow = fnc一件_get("SELECT NM FROM DBNRI WHERE KAISYA = :p0 AND CD = :p1", mudtDBNRI(0).mintKAISYA, mudtDBNRI(0).mintCD)
            If dr Is Nothing Then Return False
            mudtDBNRI(0).mstrNM = dr("NM")
            Return True
        End Function
    End Class
End Namespace

Namespace clsBUNRI
    Public Structure udtBUNRI
        Dim mintKAISYA As Integer
        Dim mintCD As Integer
        Dim mintGRUP As Integer             '大分類
        Dim mstrNM As String
    End Structure

    Public Class mclsBUNRI
        Inherits mclsMaster
        Public mudtBUNRI(0) As udtBUNRI

        Public Sub sub分類_Clear_All()
            mudtBUNRI(0) = New udtBUNRI With {.mstrNM = ""}
        End Sub

        Public Function fnc分類_get() As Boolean
            Dim dr As DataRow = fnc一件_get("SELECT NM, GRUP FROM BUNRI WHERE KAISYA = :p0 AND CD = :p1", mudtBUNRI(0).mintKAISYA, mudtBUNRI(0).mintCD)
            If dr Is Nothing Then Return False
            mudtBUNRI(0).mstrNM = dr("NM")
            ' GRUP of a 分類 is its 大分類 code.
            mudtBUNRI(0).mintGRUP = dr("GRUP")
            Return True
        End Function
    End Class
End Namespace

Namespace clsBUMON
    Public Structure udtBUMON
        Dim mintKAISYA As Integer
        Dim mintCD As Integer
        Dim mstrNM As String
        Dim mintGRUP As Integer             '分類
        Dim mdecGENKARITU As Decimal        '原価率（％）
        Dim mintZKUBN As Integer            '在庫区分
    End Structure

    Public Class mclsBUMON
        Inherits mclsMaster
        Public mudtBUMON(0) As udtBUMON
        ''' <summary>
        ''' The company used by FncBUMON_DataTable_Get_A, separate from the company in mudtBUMON(0).
        ''' </summary>
        Public mintKaisya As Integer

        Protected Overrides ReadOnly Property mstr一覧表 As String
            Get
                Return "BUMON"
            End Get
        End Property

        Public Sub sub部門_Clear_All()
            mudtBUMON(0) = New udtBUMON With {.mstrNM = ""}
        End Sub

        Public Function fnc部門_get() As Boolean
            ' Same pattern as the other masters: key in mudtBUMON(0), four fields filled on a
            ' match, False with no change otherwise.
            Dim dr As DataRow = fnc一件_get("SELECT NM, GRUP, GENKARITU, ZKUBN FROM BUMON WHERE KAISYA = :p0 AND CD = :p1", mudtBUMON(0).mintKAISYA, mudtBUMON(0).mintCD)
            If dr Is Nothing Then Return False
            mudtBUMON(0).mstrNM = dr("NM")
            mudtBUMON(0).mintGRUP = dr("GRUP")
            mudtBUMON(0).mdecGENKARITU = dr("GENKARITU")
            mudtBUMON(0).mintZKUBN = dr("ZKUBN")
            Return True
        End Function

        ''' <summary>
        ''' 範囲の部門を一行ずつ表へ加える：個別店舗なら範囲の店舗ごとに、店舗合計なら店舗 99999 に。
        ''' 名称、分類、大分類をセットし、金額は既定値のまま。
        ''' </summary>
        Public Function FncBUMON_DataTable_Get_A(ByVal dtb As DataTable, ByVal blnItemTenpo As Boolean, ByVal blnAllTenpo As Boolean,
                                                 ByVal intTenpoFrom As Integer, ByVal intTenpoTo As Integer,
                                                 ByVal intBumonFrom As Integer, ByVal intBumonTo As Integer) As Boolean
            Dim lstTenpo As New List(Of Integer)
            If blnItemTenpo Then
                ' Stores come back in code order and only when blnItemTenpo is set; with both
                ' flags off the list stays empty and no rows are added.
                For Each drTenpo As DataRow In fnc表_get("SELECT CD FROM TENPO WHERE KAISYA = :p0 AND CD BETWEEN :p1 AND :p2 ORDER BY CD", mintKaisya, intTenpoFrom, intTenpoTo).Rows
                    lstTenpo.Add(drTenpo("CD"))
                Next
            End If
            ' The total row 99999 is added after the stores, so per-store rows are added before
            ' total rows.
            If blnAllTenpo Then lstTenpo.Add(99999)
            ' LEFT JOIN keeps a 部門 whose 分類 is not found, with DBNRI 0 from COALESCE.
            Dim dtbBumon As DataTable = fnc表_get("SELECT B.CD, B.NM, B.GRUP, COALESCE(R.GRUP, 0) AS DBNRI FROM BUMON B " &
                                                  "LEFT JOIN BUNRI R ON R.KAISYA = B.KAISYA AND R.CD = B.GRUP " &
                                                  "WHERE B.KAISYA = :p0 AND B.CD BETWEEN :p1 AND :p2 ORDER BY B.CD", mintKaisya, intBumonFrom, intBumonTo)
            For Each intTenpo As Integer In lstTenpo
                For Each drBumon As DataRow In dtbBumon.Rows
                    ' Rows.Find needs dtb to have a primary key of (TENPO, BUMON) in that order;
                    ' rows already present are kept as they are, so calling again adds only the
                    ' new pairs. Stores 1 and 2 plus the total with 部門 10 and 20 add up to six
                    ' rows.
                    If dtb.Rows.Find(New Object() {intTenpo, drBumon("CD")}) Is Nothing Then
                        Dim dr As DataRow = dtb.NewRow
                        dr("TENPO") = intTenpo
                        dr("BUMON") = drBumon("CD")
                        dr("NAME") = drBumon("NM")
                        dr("BUNRI") = drBumon("GRUP")
                        dr("DBNRI") = drBumon("DBNRI")
                        ' Columns not set here keep their DataColumn default values.
                        dtb.Rows.Add(dr)
                    End If
                Next
            Next
            Return True
        End Function
    End Class
End Namespace

Namespace clsSNAME
    Public Structure udtSNAME
        Dim mintKAISYA As Integer
        Dim mintMAIN As Integer
        Dim mlngSUB As Long
        Dim mstrNM As String
        Dim mdecVALUE1 As Decimal
    End Structure

    ''' <summary>その他名称：MAIN 999 は設定値（SUB 96 売上処理区分、97 所属計表示）、MAIN 29 は季節。</summary>
    Public Class mclsSNAME
        Inherits mclsMaster
        ''' <summary>
        ''' The MAIN value that selects seasons in Fnc一覧取得.
        ''' </summary>
        Public Const mint季節 As Integer = 29
        Public mudtSNAME(0) As udtSNAME

        Public Function fncその他名_get() As Boolean
            ' The key is company, MAIN and SUB taken from mudtSNAME(0); SUB is bound as a Long.
            Dim dr As DataRow = fnc一件_get("SELECT NM, VALUE1 FROM SNAME WHERE KAISYA = :p0 AND MAIN = :p1 AND SUB = :p2",
                                           mudtSNAME(0).mintKAISYA, mudtSNAME(0).mintMAIN, mudtSNAME(0).mlngSUB)
            If dr Is Nothing Then Return False
            mudtSNAME(0).mstrNM = dr("NM")
            mudtSNAME(0).mdecVALUE1 = dr("VALUE1")
            Return True
        End Function

        ''' <summary>季節の一覧</summary>
        Public Overrides Function Fnc一覧取得(ByVal intKaisya As Integer) As DataTable
            ' Uses SNAME rows with MAIN 29 and renames SUB to CD, so the result has the same CD,
            ' NM columns as the base list.
            Return fnc表_get("SELECT SUB AS CD, NM FROM SNAME WHERE KAISYA = :p0 AND MAIN = :p1 ORDER BY SUB", intKaisya, mint季節)
        End Function
    End Class
End Namespace

Namespace clsSYSTM
    Public Structure udtSYSTM
        Dim mintKAISYA As Integer
        Dim mintHAJIME As Integer           '期首月
        Dim mintSIME As Integer             '締日
    End Structure

    Public Class mclsSYSTM
        Inherits mclsMaster
        Public mudtSYSTM(0) As udtSYSTM

        Public Sub subシステム_Clear_All()
            ' No string field, so a plain New clears company, 期首月 and 締日 to 0.
            mudtSYSTM(0) = New udtSYSTM
        End Sub

        Public Function fncシステム_get() As Boolean
            ' Keyed by company only, one settings row per company.
            Dim dr As DataRow = fnc一件_get("SELECT HAJIME, SIME FROM SYSTM WHERE KAISYA = :p0", mudtSYSTM(0).mintKAISYA)
            If dr Is Nothing Then Return False
            mudtSYSTM(0).mintHAJIME = dr("HAJIME")
            mudtSYSTM(0).mintSIME = dr("SIME")
            Return True
        End Function
    End Class
End Namespace

Namespace clsTANTO
    Public Structure udtTANTO
        Dim mintKAISYA As Integer
        ''' <summary>
        ''' The code is a Long, unlike the Integer codes of the other masters, and is bound as a
        ''' Long.
        ''' </summary>
        Dim mlngCD As Long
        Dim mstrNM As String
    End Structure

    Public Class mclsTANTO
        Inherits mclsMaster
        Public mudtTANTO(0) As udtTANTO

        Public Sub sub担当者_Clear_All()
            mudtTANTO(0) = New udtTANTO With {.mstrNM = ""}
        End Sub

        Public Function fnc担当者_get() As Boolean
            Dim dr As DataRow = fnc一件_get("SELECT NM FROM TANTO WHERE KAISYA = :p0 AND CD = :p1", mudtTANTO(0).mintKAISYA, mudtTANTO(0).mlngCD)
            If dr Is Nothing Then Return False
            mudtTANTO(0).mstrNM = dr("NM")
            Return True
        End Function
    End Class
End Namespace

Namespace clsSIIRE
    Public Class mclsSIIRE
        Inherits mclsMaster
        ''' <summary>
        ''' Only supplies the table for the inherited code list.
        ''' </summary>
        Protected Overrides ReadOnly Property mstr一覧表 As String
            Get
                Return "SIIRE"
            End Get
        End Property
    End Class
End Namespace

Namespace clsMAKER
    Public Class mclsMAKER
        Inherits mclsMaster
        ''' <summary>
        ''' Only supplies the table for the inherited code list.
        ''' </summary>
        Protected Overrides ReadOnly Property mstr一覧表 As String
            Get
                Return "MAKER"
            End Get
        End Property
    End Class
End Namespace

'商品、会計、クラス、レジ：接続と共通クラスのみ
Namespace clsSYOHN
    Public Class mclsSYOHN
        Inherits mclsMaster
    End Class
End Namespace

Namespace clsKMF
    Public Class mclsKMF
        Inherits mclsMaster
    End Class
End Namespace

Namespace clsCLASS
    Public Class mclsCLASS
        Inherits mclsMaster
    End Class
End Namespace

Namespace clsREGMF
    Public Class mclsREGMF
        Inherits mclsMaster
    End Class
End Namespace
