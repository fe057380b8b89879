' Adds totals from source DataRows into in-memory DataTables: a work row, a department-group table
' and a main table, each keyed by store and department. A numeric type code picks which source
' columns are added to which target columns. The Syori methods look up the target row, create and
' fill it on a miss, and then add the totals. They also set the shared gintTenpo and gintBumon
' fields, which subMain_Insert reads, so those fields must be set before any insert. The shared
' gobjBumon and gobjBunri lookup objects are cleared and refilled before each lookup.
Option Strict Off
Option Explicit On

Partial Public Class mFrmBK2401
	Inherits System.Windows.Forms.Form

	'************************************************************************************************
	'処理名 : subWork_UpDate
	'機能 :
	'       ワークテーブルの行に集計値を加算
	'返送値 :なし
	'備考 :
	'************************************************************************************************
	Private Sub subWork_UpDate(ByVal intType As Integer, ByRef RowW As DataRow, ByVal dRow As DataRow)
		' intType picks the columns to add, and any other code leaves RowW unchanged. Every column
		' used must hold a number, because CDec cannot convert DBNull. For example, with
		' SZAI_TA_KOSU at 10 and dRow at 5, the result is 15, and EZAI_TY_KOSU also rises by 5.
		Select Case intType

			Case 1  '月初在庫セット
				RowW("SZAI_TA_KOSU") = CDec(RowW("SZAI_TA_KOSU")) + CDec(dRow("SZAI_TA_KOSU"))
				RowW("SZAI_TA_UKEI") = CDec(RowW("SZAI_TA_UKEI")) + CDec(dRow("SZAI_TA_UKEI"))

				' The same opening stock is also added to the ending stock, so the end balance
				' starts from the opening balance.
				RowW("EZAI_TY_KOSU") = CDec(RowW("EZAI_TY_KOSU")) + CDec(dRow("SZAI_TA_KOSU"))
				RowW("EZAI_TY_UKEI") = CDec(RowW("EZAI_TY_UKEI")) + CDec(dRow("SZAI_TA_UKEI"))

			Case 11 '月初在庫セット
				RowW("SZAI_TA_KOSU") = CDec(RowW("SZAI_TA_KOSU")) + CDec(dRow("TOT1_KOSU"))
				RowW("SZAI_TA_UKEI") = CDec(RowW("SZAI_TA_UKEI")) + CDec(dRow("TOT1_UKEI"))

				RowW("EZAI_TY_KOSU") = CDec(RowW("EZAI_TY_KOSU")) + CDec(dRow("TOT1_KOSU"))
				RowW("EZAI_TY_UKEI") = CDec(RowW("EZAI_TY_UKEI")) + CDec(dRow("TOT1_UKEI"))


			Case 21 '場所移動データセット
				RowW("SIRALL_KOSU") = CDec(RowW("SIRALL_KOSU")) + CDec(dRow("SIRALL_KOSU"))
				RowW("SIRALL_DKEI") = CDec(RowW("SIRALL_DKEI")) + CDec(dRow("SIRALL_DKEI"))
				RowW("SIRALL_UKEI") = CDec(RowW("SIRALL_UKEI")) + CDec(dRow("SIRALL_UKEI"))
				RowW("IDO_O_KOSU") = CDec(RowW("IDO_O_KOSU")) + CDec(dRow("IDO_O_KOSU"))
				RowW("IDO_O_UKEI") = CDec(RowW("IDO_O_UKEI")) + CDec(dRow("IDO_O_UKEI"))
				RowW("IDO_I_KOSU") = CDec(RowW("IDO_I_KOSU")) + CDec(dRow("IDO_I_KOSU"))
				RowW("IDO_I_UKEI") = CDec(RowW("IDO_I_UKEI")) + CDec(dRow("IDO_I_UKEI"))
				' Transfer-out adds two source columns together, so FUR_O_KOSU 3 and BFUR_O_KOSU 2
				' add 5.
				RowW("FUR_O_KOSU") = CDec(RowW("FUR_O_KOSU")) + CDec(dRow("FUR_O_KOSU")) + CDec(dRow("BFUR_O_KOSU"))
				RowW("FUR_O_UKEI") = CDec(RowW("FUR_O_UKEI")) + CDec(dRow("FUR_O_UKEI")) + CDec(dRow("BFUR_O_UKEI"))
				RowW("FUR_I_KOSU") = CDec(RowW("FUR_I_KOSU")) + CDec(dRow("FUR_I_KOSU")) + CDec(dRow("BFUR_I_KOSU"))
				RowW("FUR_I_UKEI") = CDec(RowW("FUR_I_UKEI")) + CDec(dRow("FUR_I_UKEI")) + CDec(dRow("BFUR_I_UKEI"))
				RowW("URIALL_KOSU") = CDec(RowW("URIALL_KOSU")) + CDec(dRow("URIALL_KOSU"))
				RowW("URIALL_URKEI") = CDec(RowW("URIALL_URKEI")) + CDec(dRow("URIALL_URKEI"))
				RowW("URIALL_UKEI") = CDec(RowW("URIALL_UKEI")) + CDec(dRow("URIALL_UKEI"))
				RowW("ZAI_R_KOSU") = CDec(RowW("ZAI_R_KOSU")) + CDec(dRow("ZAI_R_KOSU"))
				RowW("ZAI_R_UKEI") = CDec(RowW("ZAI_R_UKEI")) + CDec(dRow("ZAI_R_UKEI"))

				' The ending balance takes TOT1 and not the movement columns added above.
				RowW("EZAI_TY_KOSU") = CDec(RowW("EZAI_TY_KOSU")) + CDec(dRow("TOT1_KOSU"))
				RowW("EZAI_TY_UKEI") = CDec(RowW("EZAI_TY_UKEI")) + CDec(dRow("TOT1_UKEI"))
		End Select
	End Sub

	'************************************************************************************************
	'処理名：subRowData_BumonG_Syori
	'機能 ：
	'引数 ：
	'返送値：存在するデータRow　あるいは行追加したDataRow
	'備考 ：
	'************************************************************************************************
	Private Sub subRowData_BumonG_Syori(ByVal intType As Integer, ByVal dROW As DataRow)
		' The two key values are store then department, in the order the table's two-column
		' primary key expects for Rows.Find.
		Dim astrKEY(1) As Object
		Dim rowBumonG As DataRow

		' These shared fields are overwritten on every call, and other methods in this class read
		' them.
		gintTenpo = CType(dROW("GTENPO"), Integer)
		gintBumon = CType(dROW("GBUMON"), Integer)

		astrKEY(0) = gintTenpo
		astrKEY(1) = gintBumon

		rowBumonG = gdtbBumonG.Rows.Find(astrKEY)

		' On a miss, the new row gets its names and totals before Rows.Add, so the table only ever
		' holds filled rows.
		If rowBumonG Is Nothing Then
			rowBumonG = gdtbBumonG.NewRow

			'【部門グループ】
			rowBumonG("TENPO") = gintTenpo
			rowBumonG("BUMON") = gintBumon    '部門コード
			' GENKARITU starts at 0 so that it stays 0 when the department lookup fails.
			rowBumonG("GENKARITU") = 0
			Call subBumon_Get(gintBumon, rowBumonG)

			Call subBumonG_UpDate(intType, rowBumonG, dROW)
			gdtbBumonG.Rows.Add(rowBumonG)

		Else
			Call subBumonG_UpDate(intType, rowBumonG, dROW)

		End If

	End Sub
	''' <summary>
	''' Copies the department's rate, group and name into RowB, then looks up the group's
	''' classification to fill DBNRI. If the department lookup fails, RowB is left untouched.
	''' </summary>
	Private Sub subBumon_Get(ByVal intCD As Integer, ByVal RowB As DataRow)
		Dim objBUMON As clsBUMON.mclsBUMON
		With gobjBumon
			objBUMON = gobjBumon
			objBUMON.sub部門_Clear_All()

			'画面比較情報セット
			objBUMON.mudtBUMON(0).mintKAISYA = gintIni会社
			objBUMON.mudtBUMON(0).mintCD = intCD

			If objBUMON.fnc部門_get() = True Then
				' The stored rate is a percentage, so 25 becomes 0.25, and SRITU and ERITU copy
				' that scaled value.
				RowB("GENKARITU") = objBUMON.mudtBUMON(0).mdecGENKARITU / 100
				RowB("ZKUBN") = objBUMON.mudtBUMON(0).mintZKUBN       '在庫区分
				RowB("BUNRI") = objBUMON.mudtBUMON(0).mintGRUP
				RowB("NAME") = objBUMON.mudtBUMON(0).mstrNM
				RowB("SRITU") = RowB("GENKARITU")
				RowB("ERITU") = RowB("GENKARITU")

				gobjBunri.sub分類_Clear_All()
				gobjBunri.mudtBUNRI(0).mintKAISYA = gintIni会社
				gobjBunri.mudtBUNRI(0).mintCD = objBUMON.mudtBUMON(0).mintGRUP
				' If the classification lookup fails, DBNRI keeps whatever the new row held.
				If gobjBunri.fnc分類_get() = True Then
					RowB("DBNRI") = gobjBunri.mudtBUNRI(0).mintGRUP
				End If

			End If
		End With
	End Sub

	'************************************************************************************************
	'処理名：subBumonG_UpDate
	'機能 ：
	'引数 ：
	'返送値：存在するデータRow　あるいは行追加したDataRow
	'備考 ：
	'************************************************************************************************
	Private Sub subBumonG_UpDate(ByVal intType As Integer, ByRef RowB As DataRow, ByVal dRow As DataRow)
		' Case 1 adds opening stock to both start and end sums, case 11 adds purchases to both,
		' and case 21 adds only to the end sums.
		Select Case intType

			Case 1  '月初在庫ワークデータ
				RowB("SDKEI") = CDec(RowB("SDKEI")) + CDec(dRow("SZAI_TA_DKEI"))
				RowB("SUKEI") = CDec(RowB("SUKEI")) + CDec(dRow("SZAI_TA_UKEI"))

				RowB("EDKEI") = CDec(RowB("EDKEI")) + CDec(dRow("SZAI_TA_DKEI"))
				RowB("EUKEI") = CDec(RowB("EUKEI")) + CDec(dRow("SZAI_TA_UKEI"))

			Case 11  '売上明細ワークデータ
				RowB("SDKEI") = CDec(RowB("SDKEI")) + CDec(dRow("SIRALL_DKEI"))
				' The discount is folded into the start sum, so SIRALL_UKEI 1000 and URIALL_UNEBIK
				' 50 add 1050.
				RowB("SUKEI") = CDec(RowB("SUKEI")) + CDec(dRow("SIRALL_UKEI")) + CDec(dRow("URIALL_UNEBIK"))

				RowB("EDKEI") = CDec(RowB("EDKEI")) + CDec(dRow("SIRALL_DKEI"))
				RowB("EUKEI") = CDec(RowB("EUKEI")) + CDec(dRow("SIRALL_UKEI")) + CDec(dRow("URIALL_UNEBIK"))

			' Only the ending sums change here, so the start sums keep what cases 1 and 11 built.
			Case 21  '移動仕入、返品ワークデータ
				RowB("EDKEI") = CDec(RowB("EDKEI")) + CDec(dRow("SIRALL_DKEI"))
				RowB("EUKEI") = CDec(RowB("EUKEI")) + CDec(dRow("SIRALL_UKEI")) + CDec(dRow("URIALL_UNEBIK"))
		End Select
	End Sub

	'************************************************************************************************
	'処理名：subRowData_Main_Syori
	'機能 ：
	'引数 ：
	'返送値：存在するデータRow　あるいは行追加したDataRow
	'備考 ：
	'************************************************************************************************
	Private Sub subRowData_Main_Syori(ByVal intTYpe As Integer, ByVal dROW As DataRow)
		' Up to two main rows are updated: the row's own store when gblnItemTenpo is set, and the
		' all-store total under store 99999 when gblnAllTenpo is set. If both flags are off,
		' nothing is done.
		Dim astrKEY(1) As Object
		Dim rowMain As DataRow

		gintTenpo = CType(dROW("GTENPO"), Integer)
		gintBumon = CType(dROW("GBUMON"), Integer)

		If gblnItemTenpo = True Then
			astrKEY(0) = gintTenpo
			astrKEY(1) = gintBumon
			rowMain = gdtbMain.Rows.Find(astrKEY)
			If rowMain Is Nothing Then
				rowMain = gdtbMain.NewRow
				' subMain_Insert takes the store and department from the shared fields and not
				' from dROW.
				Call subMain_Insert(intTYpe, rowMain, dROW)
				gdtbMain.Rows.Add(rowMain)
			Else
				Call subMain_Update(intTYpe, rowMain, dROW)
			End If
		End If

		If gblnAllTenpo = True Then
			' The shared store field is overwritten before the insert, so a new total row gets
			' TENPO 99999, and the field stays 99999 after return.
			gintTenpo = 99999
			astrKEY(0) = gintTenpo
			astrKEY(1) = gintBumon

			rowMain = gdtbMain.Rows.Find(astrKEY)

			If rowMain Is Nothing Then
				rowMain = gdtbMain.NewRow
				Call subMain_Insert(intTYpe, rowMain, dROW)
				gdtbMain.Rows.Add(rowMain)
			Else
				Call subMain_Update(intTYpe, rowMain, dROW)
			End If
		End If
	End Sub

	'************************************************************************************************
	'処理名：subMain_Insert
	'機能 ：
	'引数 ：
	'返送値：存在するデータRow　あるいは行追加したDataRow
	'備考 ：
	'************************************************************************************************
	Private Sub subMain_Insert(ByVal inttype As Integer, ByRef RowM As DataRow, ByVal drow As DataRow)
		' Fills the key and name columns from the lookups, then hands off to subMain_Update so
		' that new and existing rows add totals the same way.
		Dim objBUMON As clsBUMON.mclsBUMON
		With gobjBumon
			objBUMON = gobjBumon

			objBUMON.sub部門_Clear_All()
			gobjBunri.sub分類_Clear_All()

			objBUMON.mudtBUMON(0).mintKAISYA = gintIni会社
			objBUMON.mudtBUMON(0).mintCD = gintBumon

			If objBUMON.fnc部門_get() = True Then
				gobjBunri.sub分類_Clear_All()
				gobjBunri.mudtBUNRI(0).mintKAISYA = gintIni会社
				gobjBunri.mudtBUNRI(0).mintCD = objBUMON.mudtBUMON(0).mintGRUP

				' The return value is ignored, and DBNRI takes whatever mintGRUP holds afterward.
				gobjBunri.fnc分類_get()
			Else
				' When the department is not found, DBNRI becomes 0, while BUNRI and NAME take
				' whatever the cleared department record holds.
				gobjBunri.mudtBUNRI(0).mintGRUP = 0
			End If

			RowM("TENPO") = gintTenpo
			RowM("BUMON") = gintBumon
			RowM("DBNRI") = gobjBunri.mudtBUNRI(0).mintGRUP
			RowM("BUNRI") = gobjBumon.mudtBUMON(0).mintGRUP
			RowM("NAME") = gobjBumon.mudtBUMON(0).mstrNM
			Call subMain_Update(inttype, RowM, drow)
		End With
	End Sub
	'************************************************************************************************
	'処理名：subMain_Update
	'機能 ：
	'引数 ：
	'返送値：
	'備考 ：
	'************************************************************************************************
	Private Sub subMain_Update(ByVal intType As Integer, ByVal rowFind As DataRow, ByVal dRow As DataRow)
		' Only code 31 adds anything, so for other codes a new main row carries just its key and
		' name columns. For example, YOS_B_ZAIKO 100 plus 40 gives 140.
		Select Case intType

			Case 31 '月初在庫集計処理
				rowFind("YOS_B_ZAIKO") = CDec(rowFind("YOS_B_ZAIKO")) + CDec(dRow("YOS_B_ZAIKO"))

		End Select

	End Sub
End Class
