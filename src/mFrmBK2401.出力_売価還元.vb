' Builds the output side of the retail-price-method inventory screen. gFrmプリント範囲_Out receives a
' command code from the print-range form and copies its radio and check settings into shared
' ModBK2401_Main fields. For codes 5 to 8 it validates with fnc実行条件チェック, loads data, and then
' shows the print form or writes CSV. Fnc売価還元処理 converts each work row's UKEI amounts into DKEI
' amounts using per-store, per-department ratios kept in gdtbBumonG. FncGenkaritu_Get derives
' those ratios. The CSV path goes through subＣＳＶ書出処理, which then calls fncCSV_Write_Head.
Option Strict Off
Option Explicit On

Partial Public Class mFrmBK2401
    Inherits System.Windows.Forms.Form

    '****************************************************************
    'プリント範囲設定画面へ
    '****************************************************************
    Private Sub gFrmプリント範囲_Out(ByVal e As Integer)

        ' frmPrint is created up front, but at most one Select branch shows it per call.
        Dim frmPrint As New mFrmRptPrint
        Dim intPDF_Status As Integer
        ' Clears the progress value and the message line on the print-range form's CntFP control
        ' before any command runs, so old output does not carry over.
        ModBK2401_Main.gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 0
        ModBK2401_Main.gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
        ModBK2401_Main.gFrmプリント範囲.CntFP.mcntFPstrMsg = ""
        ModBK2401_Main.gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        '切分問合せ条件初期化
        ModBK2401_Main.gintRbnFlag2 = 0
        ' Maps the first checked rbn2 button to 1 to 6. If none is checked, the flag keeps the 0
        ' set just above. fnc実行条件チェック and fncCSV_Write_Head read this flag afterwards.
        If ModBK2401_Main.gFrmプリント範囲.rbn2_1.Checked Then
            gintRbnFlag2 = 1
        ElseIf ModBK2401_Main.gFrmプリント範囲.rbn2_2.Checked Then
            gintRbnFlag2 = 2
        ElseIf ModBK2401_Main.gFrmプリント範囲.rbn2_3.Checked Then
            gintRbnFlag2 = 3
        ElseIf ModBK2401_Main.gFrmプリント範囲.rbn2_4.Checked Then
            gintRbnFlag2 = 4
        ElseIf ModBK2401_Main.gFrmプリント範囲.rbn2_5.Checked Then
            gintRbnFlag2 = 5
        ElseIf ModBK2401_Main.gFrmプリント範囲.rbn2_6.Checked Then
            gintRbnFlag2 = 6
        End If
        gintRbn2_Type = gintRbnFlag2

        ' gintRbn3_Type is not reset first, so it keeps its previous value when no rbn3 button is
        ' checked.
        If ModBK2401_Main.gFrmプリント範囲.rbn3_1.Checked Then
            ModBK2401_Main.gintRbn3_Type = 1
        ElseIf ModBK2401_Main.gFrmプリント範囲.rbn3_2.Checked Then
            ModBK2401_Main.gintRbn3_Type = 2
        ElseIf ModBK2401_Main.gFrmプリント範囲.rbn3_3.Checked Then
            ModBK2401_Main.gintRbn3_Type = 3
        End If
        ModBK2401_Main.gblnZAIKO = ModBK2401_Main.gFrmプリント範囲.chk2_1.Checked
        ModBK2401_Main.gbln変動商品_Only = ModBK2401_Main.gFrmプリント範囲.chk2_2.Checked

        ' e is the command code from the print-range form. 17 opens the settings dialog, 1 closes
        ' both forms, and 5 to 8 all validate and then fetch data. After that, 5, 6 and 7 show
        ' frmPrint with gintPrintType 1, 2 and 3, and 8 writes CSV.
        Select Case e
            Case 17
                With (New FrmBK2401_設定)
                    .ShowDialog()
                End With
                ModBK2401_Main.gFrmプリント範囲.CntFP.cntsubFP_Disp(1)

            Case 1
                ' Copies the form's staff value back to the module before the form closes, so it
                ' is not lost.
                ModBK2401_Main.glngIni担当者 = ModBK2401_Main.gFrmプリント範囲.glngIni担当者
                ModBK2401_Main.gFrmプリント範囲.Close()
                Me.Close()

            Case 5
                If fnc実行条件チェック() = True Then
                    Call subデータ取得実行処理()
                    ' subデータ取得実行処理 sets mdecRec_Cnt. Output runs only when it found at least one
                    ' record.
                    If mdecRec_Cnt > 0 Then
                        gintPrintType = 1
                        frmPrint.ShowDialog()
                        frmPrint.Dispose()
                        frmPrint = Nothing
                    End If
                End If
            Case 6
                If fnc実行条件チェック() = True Then
                    Call subデータ取得実行処理()
                    If mdecRec_Cnt > 0 Then
                        gintPrintType = 2
                        frmPrint.ShowDialog()
                        frmPrint.Dispose()
                        frmPrint = Nothing
                    End If
                End If
            Case 7
                If fnc実行条件チェック() = True Then
                    Call subデータ取得実行処理()
                    If mdecRec_Cnt > 0 Then

                        If gobjCommDB.FncGET_MSG(28, 28) Then
                            gFrmプリント範囲.CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
                        End If
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                        ' The print form is shown with type 3 only when subPDFFile_Out returns 0.
                        ' Any other status skips it.
                        intPDF_Status = subPDFFile_Out()
                        If intPDF_Status = 0 Then
                            gintPrintType = 3
                            frmPrint.ShowDialog()
                            frmPrint.Dispose()
                            frmPrint = Nothing
                        End If
                    Else
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = ""
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                    End If
                End If
            Case 8
                If fnc実行条件チェック() = True Then
                    Call subデータ取得実行処理()
                    If mdecRec_Cnt > 0 Then
                        Call subＣＳＶ書出処理()
                    Else
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = ""
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                    End If
                End If
        End Select

        e = 0

    End Sub

    '****************************************************************
    'プリント範囲　印刷開始ボタンクリック後処理
    '****************************************************************
    Private Function fnc実行条件チェック() As Boolean

        ' Returns False as soon as one check fails, after putting a message on the form. Otherwise
        ' it returns True.
        Dim blnRtn As Boolean
        Dim intDate As Integer
        Dim intEndDate As Integer
        blnRtn = True
        intDate = 0
        intEndDate = 0
        With ModBK2401_Main.gFrmプリント範囲

            If .mblnERR_On Then
                If gobjCommDB.FncGET_MSG(17, 17) = True Then
                    ModBK2401_Main.gFrmプリント範囲.CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
                End If
                .CntFP.cntsubFP_Disp(5)
                blnRtn = False
                Return blnRtn
            End If
            ' At least one of chk1_1 and chk1_2 must be checked. Otherwise the run stops with the
            ' same message 17 used for the error flag.
            If Not (.chk1_1.Checked) And Not (.chk1_2.Checked) Then
                If gobjCommDB.FncGET_MSG(17, 17) = True Then
                    ModBK2401_Main.gFrmプリント範囲.CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
                End If
                .CntFP.cntsubFP_Disp(5)
                blnRtn = False
                Return blnRtn
            End If

            ' Runs only for range mode 6. Text in the form yyyy/mm/dd becomes the integer yyyymmdd
            ' once the slashes are removed. Under Option Strict Off, text that is not numeric
            ' throws an InvalidCastException during that conversion.
            If gintRbnFlag2 = 6 Then
                intDate = Replace(.txt日付From.Text, "/", "")
                intEndDate = Replace(.txt日付To.Text, "/", "")
                gobj日付管理.mintStartDate = intEndDate
                gobj日付管理.mintEndDate = intEndDate
                '年度
                gobj日付管理.Fnc日付範囲取得()
                gobj日付管理.Fnc年月範囲取得()
                ' Rejects a From date earlier than the start-of-year date that gobj日付管理 derives
                ' from the entered dates. The message is shown on the form and in a MsgBox, and
                ' the form's message line is then cleared.
                If intDate < gobj日付管理.mintStart年日付 Then
                    .CntFP.mcntFPstrMsg = "同一年度内でお願いします。"
                    .CntFP.cntsubFP_Disp(5)
                    MsgBox("同一年度内でお願いします。")
                    .CntFP.mcntFPstrMsg = ""
                    .CntFP.cntsubFP_Disp(5)
                    blnRtn = False
                    Return blnRtn
                End If
            End If

        End With

        Return blnRtn
    End Function
    ''' <summary>
    ''' Refreshes every gdtbBumonG row. SRITU is computed from the SDKEI and SUKEI pair, and ERITU
    ''' from the EDKEI and EUKEI pair. GENKARITU is the fallback for both, and the function always
    ''' returns True.
    ''' </summary>
    Private Function Fnc部門原価率() As Boolean
        Dim rtnBln As Boolean
        Dim i As Integer
        Dim drbumon As DataRow

        rtnBln = True
        For i = 0 To gdtbBumonG.Rows.Count - 1
            drbumon = gdtbBumonG.Rows(i)
            drbumon("SRITU") = FncGenkaritu_Get(drbumon("SDKEI"), drbumon("SUKEI"), drbumon("GENKARITU"))
            drbumon("ERITU") = FncGenkaritu_Get(drbumon("EDKEI"), drbumon("EUKEI"), drbumon("GENKARITU"))

        Next


        Return rtnBln
    End Function

    ''' <summary>
    ''' The ratio is Dkei divided by Ukei only when both are nonzero and have the same sign. For
    ''' example, 700 and 1000 give 0.7, and so do -700 and -1000. A zero or mixed-sign pair, such as
    ''' 700 and -1000, returns decBRitu instead. The result then passes through gobj4Out5in with
    ''' type 1 and digit count 5.
    ''' </summary>
    Private Function FncGenkaritu_Get(ByVal decDkei As Decimal, ByVal decUkei As Decimal, ByVal decBRitu As Decimal) As Decimal
        Dim decIRitu As Decimal
        decIRitu = 0


        If decDkei = 0 Or decUkei = 0 Then
            decIRitu = decBRitu
        ElseIf decDkei > 0 And decUkei < 0 Then
            decIRitu = decBRitu
        ElseIf decDkei < 0 And decUkei > 0 Then
            decIRitu = decBRitu
        ElseIf decDkei < 0 And decUkei < 0 Then
            decIRitu = (decDkei * -1) / (decUkei * -1)
        Else
            decIRitu = (decDkei) / (decUkei)
        End If
        With gobj4Out5in
            .mdecInData = decIRitu
            .mintInType = 1
            .mintInKETA = 5
            .sub4Out5In()
            decIRitu = .mdecOutData
        End With
        Return decIRitu
    End Function


    ''' <summary>
    ''' For each gdtbWork row, finds the ratio row by TENPO and BUMON. If there is none, it adds one
    ''' to gdtbBumonG, so later rows for the same key reuse it. Each DKEI amount is its UKEI amount
    ''' times the ratio. For example, an SZAI_TA_UKEI of 10000 with an SRITU of 0.7 gives 7000.
    ''' </summary>
    Private Function Fnc売価還元処理() As Boolean
        Dim rtnBln As Boolean
        Dim i As Integer
        Dim decSRITU As Decimal
        Dim decERITU As Decimal
        Dim intBumon As Integer
        Dim intTenpo As Integer
        Dim intZkubn As Integer

        Dim drbumon As DataRow
        Dim keys(1) As Object
        Dim dr As DataRow
        rtnBln = True
        For i = 0 To gdtbWork.Rows.Count - 1
            dr = gdtbWork.Rows(i)
            intTenpo = dr("TENPO")
            intBumon = dr("BUMON")
            keys(0) = intTenpo
            keys(1) = intBumon
            ' Rows.Find with a two-value key needs gdtbBumonG to have a two-column primary key in
            ' TENPO, BUMON order.
            drbumon = gdtbBumonG.Rows.Find(keys)
            If drbumon Is Nothing Then
                drbumon = gdtbBumonG.NewRow
                drbumon("TENPO") = intTenpo
                drbumon("BUMON") = intBumon
                ' subBumon_Get fills the rest of the new row, and the row is added before its
                ' ratios are read below.
                drbumon("GENKARITU") = 0
                subBumon_Get(intBumon, drbumon)
                gdtbBumonG.Rows.Add(drbumon)

            End If

            decSRITU = drbumon("SRITU")
            decERITU = drbumon("ERITU")
            intZkubn = drbumon("ZKUBN")
            ' Opening stock uses the start ratio SRITU. Every later column uses the end ratio
            ' ERITU.
            dr("SZAI_TA_DKEI") = Fnc4Out5In(CDec(dr("SZAI_TA_UKEI")) * decSRITU)
            dr("IDO_O_DKEI") = Fnc4Out5In(CDec(dr("IDO_O_UKEI")) * decERITU)
            dr("IDO_I_DKEI") = Fnc4Out5In(CDec(dr("IDO_I_UKEI")) * decERITU)

            dr("FUR_O_DKEI") = Fnc4Out5In(CDec(dr("FUR_O_UKEI")) * decERITU)
            dr("FUR_I_DKEI") = Fnc4Out5In(CDec(dr("FUR_I_UKEI")) * decERITU)
            dr("FUR_O_DKEI") = Fnc4Out5In(CDec(dr("FUR_O_UKEI")) * decERITU)

            dr("ZAI_R_DKEI") = Fnc4Out5In(CDec(dr("ZAI_R_UKEI")) * decERITU)
            dr("EZAI_TY_DKEI") = Fnc4Out5In(CDec(dr("EZAI_TY_UKEI")) * decERITU)
            '「棚卸除く」列にチェックを入れるの処理追加
            If gblnBumonZkubnNot2 = True Then
                If intZkubn = 2 Then
                    dr("ZAI_R_KOSU") = CDec(dr("ZAI_R_KOSU")) - CDec(dr("EZAI_TY_KOSU"))
                    dr("ZAI_R_DKEI") = CDec(dr("ZAI_R_DKEI")) - CDec(dr("EZAI_TY_DKEI"))
                    dr("ZAI_R_UKEI") = CDec(dr("ZAI_R_UKEI")) - CDec(dr("EZAI_TY_UKEI"))
                    dr("EZAI_TY_KOSU") = 0
                    dr("EZAI_TY_DKEI") = 0
                    dr("EZAI_TY_UKEI") = 0
                End If
            End If
            '期末在庫
            dr("URI_R_DKEI") = CDec(dr("SZAI_TA_DKEI")) + CDec(dr("SIRALL_DKEI")) + CDec(dr("IDO_O_DKEI")) + CDec(dr("IDO_I_DKEI")) + CDec(dr("FUR_O_DKEI")) + CDec(dr("FUR_I_DKEI")) + CDec(dr("ZAI_R_DKEI")) - CDec(dr("EZAI_TY_DKEI"))
        Next

        Return rtnBln
    End Function
    ''' <summary>
    ''' Passes the value to gobj4Out5in with type 1 and digit count 0, and returns its output as an
    ''' Integer. Every DKEI cell set in Fnc売価還元処理 goes through here.
    ''' </summary>
    Private Function Fnc4Out5In(ByVal decInData As Decimal) As Integer
        Dim intRetuData As Integer
        intRetuData = 0
        With gobj4Out5in
            .mdecInData = decInData
            .mintInType = 1
            .mintInKETA = 0
            .sub4Out5In()
            intRetuData = .mdecOutData
        End With
        Return intRetuData
    End Function

    Private Sub subＣＳＶ書出処理()

        Dim intCSV_Status As Integer

        If gobjCommDB.FncGET_MSG(26, 26) Then
            gFrmプリント範囲.CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
        End If
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        ' The title and file name use gHeaderTitle with all full-width and half-width spaces
        ' removed, with the program ID added to the name.
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") + "ＣＳＶ書出し"
        ' When the ini flag is 1, the dialog starts in the folder used last time. Otherwise it
        ' starts in the configured folder.
        If gintIniCSV_WRITE_Last = 1 Then
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
        End If
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") + "_" + gstrPGMID + ".csv"
        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"
        gobjCommDB.pfcCSV_Write_Main()
        intCSV_Status = gobjCommDB.mintCSV_Write_Status

        ' The header and then the item rows are written only when the save step returns status 0.
        ' The folder is stored as the last path only after both succeed. Statuses 1 and 2 and any
        ' other value each show their own message.
        If intCSV_Status = 0 Then
            If fncCSV_Write_Head() = True Then
                If fncCSV_Write_Item() = True Then

                    If gobjCommDB.FncGET_MSG(27, 27) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                    gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path
                End If
            End If
        Else
            If intCSV_Status = 1 Then
                If gobjCommDB.FncGET_MSG(21, 21) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            ElseIf intCSV_Status = 2 Then
                If gobjCommDB.FncGET_MSG(22, 22) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            Else
                If gobjCommDB.FncGET_MSG(20, 20) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End If
        End If

    End Sub
    Private Function fncCSV_Write_Head() As Boolean

        Dim strWork As String
        strWork = ""

        ' The first CSV line labels the period for range modes 3, 5 and 6. For any other mode,
        ' strWork stays empty.
        Select Case gintRbnFlag2
            Case 3
                strWork = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(月次)(" & gstrPGMID & ")" & vbNewLine
            Case 5
                strWork = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(年次)(" & gstrPGMID & ")" & vbNewLine
            Case 6
                strWork = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(期間指定)(" & gstrPGMID & ")" & vbNewLine
        End Select

        ' The title row is written only after the label line is written. A failure at either step
        ' returns False, and subＣＳＶ書出処理 then skips the item rows.
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strWork) Then
            If fncCSV_Write_Title() Then
                fncCSV_Write_Head = True
            Else
                fncCSV_Write_Head = False
            End If
        Else
            If gobjCommDB.FncGET_MSG(20, 20) Then
                MsgBox(gobjCommDB.mstrMsg_1)
            End If
            fncCSV_Write_Head = False
        End If


    End Function

End Class
