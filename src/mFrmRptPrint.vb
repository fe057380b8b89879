' Produces the RptBK2401_Out report in one of three ways chosen by gintPrintType when the form
' loads. Type 1 previews in Viewer1, type 2 prints at once, and type 3 exports a PDF. Load first
' fetches the system date and the print sequence number, which each branch writes to the log.
' Preview starts a background STA thread that only marshals subCreateRun back to the viewer's
' thread. On Shown the viewer toolbar loses two tools and gains a print button (Id 333) and an
' exit button (Id 444). F1/F9 and these buttons both lead to Me.Close or subPRINT_Go.
Imports System.Data.OracleClient

'レポートが発行できるフォーム
Partial Public Class mFrmRptPrint
    Const mstrPGMID As String = "mFrmRptPrint"

    'レポート処理が別スレッドで行われた場合、
    'メインスレッドに処理が戻ったときのために
    '処理関数のデリゲートを定義する
    Public Delegate Sub CreatereportDelegate()

    Private Sub mFrmRptPrint_get_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The log calls in every branch format gobjCommDB.mintPrintSEQ_999, so the sequence must
        ' be fetched before the Select.
        Call gobjCommDB.pfcGetSysdate()
        Call gobjCommDB.pfcGetPrintSEQ_999()


        Select Case gintPrintType

            Case 1 'プレビュー
                ' The new thread only calls Viewer1.Invoke, so the report itself is built on the
                ' UI thread after Load returns and the message loop handles the queued call.
                Dim tThread1 As New System.Threading.Thread( _
                New System.Threading.ThreadStart(AddressOf Thread1))
                ' As a background thread it does not keep the process alive if the form closes
                ' first.
                tThread1.IsBackground = True
                tThread1.SetApartmentState(System.Threading.ApartmentState.STA)
                tThread1.Start()

                ' Format with "00000000" zero-pads the sequence to eight digits, so 42 is logged
                ' as "00000042". "####0" prints the staff number with at least one digit.
                Call gobjCommDB.psbログ出力("mFrmRptPrint," & _
                                            Replace(Replace(gHeaderTitle, "　", ""), " ", "") & _
                                            "プレビュー ,文書管理連番 :" & _
                                            Format(gobjCommDB.mintPrintSEQ_999, "00000000") & _
                                            ",担当者 : " & Format(glngIni担当者, "####0"))
            Case 2 '即印字
                Dim rptsample As RptBK2401_Out = New RptBK2401_Out
                Dim PrintF As Boolean = False
                Viewer1.Document = rptsample.Document

                ' A non-blank gstrPrinterNm overwrites the global gstrIniプリンター, so the override
                ' also applies to later print jobs.
                If gstrPrinterNm.Trim = "" Then
                Else
                    gstrIniプリンター = gstrPrinterNm
                End If

                ' The value "NON" skips the printer lookup and prints through the print dialog, as
                ' in the fallback branch.
                If gstrIniプリンター = "NON" Then
                    rptsample.Run(False)
                    rptsample.Document.Print(True, True, False)
                Else
                    Dim Pname As String
                    ' Names are compared as exact strings against the installed printers. If
                    ' nothing matches, the block below falls back to printing through the dialog.
                    For Each Pname In _
                      System.Drawing.Printing.PrinterSettings.InstalledPrinters
                        If Pname = gstrIniプリンター Then
                            rptsample.Document.Printer.PrinterName = gstrIniプリンター
                            rptsample.Run(False)
                            rptsample.Document.Print(False, False, False)
                            PrintF = True
                            Exit For
                        End If
                    Next Pname

                    If PrintF = False Then
                        rptsample.Run(False)
                        rptsample.Document.Print(True, True, False)
                    End If
                End If
                ' Closing does not leave this Sub, so the log line below still runs.
                Me.DialogResult = DialogResult.OK   'Mono は表示前のモーダル画面の Close を無視する

                Call gobjCommDB.psbログ出力("mFrmRptPrint," & _
                                            Replace(Replace(gHeaderTitle, "　", ""), " ", "") & _
                                            "即印字 ,文書管理連番 :" & _
                                            Format(gobjCommDB.mintPrintSEQ_999, "00000000") & ",担当者 : " & Format(glngIni担当者, "####0"))

            Case 3 'PDFの書き出し
                Dim rptsample As New RptBK2401_Out
                Viewer1.Document = rptsample.Document
                ' Run must finish before Export so that the document has its pages. The output
                ' path is whatever mstrCSV_Write_File_Name currently holds.
                rptsample.Run()
                PdfExport1.Export(rptsample.Document, gobjCommDB.mstrCSV_Write_File_Name)
                Me.DialogResult = DialogResult.OK   'Mono は表示前のモーダル画面の Close を無視する
                Call gobjCommDB.psbログ出力("mFrmRptPrint," & _
                                            Replace(Replace(gHeaderTitle, "　", ""), " ", "") & _
                                            "ＰＤＦ ,文書管理連番 :" & _
                                            Format(gobjCommDB.mintPrintSEQ_999, "00000000") & ",担当者 : " & Format(glngIni担当者, "####0"))

        End Select

    End Sub


    '別スレッドで実行される処理
    Private Sub Thread1()
        'メインスレッドに対してCreateReport関数を
        'Invoke を使用して呼び出す
        Viewer1.Invoke(New CreatereportDelegate( _
        AddressOf subCreateRun))
    End Sub

    'レポートは必ずCreateReport関数で行う
    Private Sub subCreateRun()
        Dim rptsample As New RptBK2401_Out

        Viewer1.Document = rptsample.Document
        ' When gintIniTotalPage is 1, Run(True) is used; any other value uses Run().
        If gintIniTotalPage = 1 Then
            rptsample.Run(True)
        Else
            rptsample.Run() 'メインスレッドでの実行なのでInvoke経由での実行可
        End If

    End Sub


    'ビューア表示処理
    Private Sub rptmFrmRptPrint_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        With Me
            .StartPosition = FormStartPosition.CenterScreen
            .MaximizeBox = False
            .MinimizeBox = False
            .FormBorderStyle = Windows.Forms.FormBorderStyle.Fixed3D
            .BringToFront()
            .Viewer1.ReportViewer.Zoom = 0.83
            ' Index 4 is removed before index 2 so that the first removal does not shift the tool
            ' the second one targets.
            .Viewer1.Toolbar.Tools.RemoveAt(4) '最後の頁
            .Viewer1.Toolbar.Tools.RemoveAt(2) '最後の頁
        End With

        Dim btnPrint As New DataDynamics.ActiveReports.Toolbar.Button()
        With btnPrint
            .Caption = "F9 印刷"                  'ボタンの標題
            .ToolTip = "印刷"             'ボタンのToolTip
            .ImageIndex = 1             'ボタンのイメージ（ビューアの印刷のイメージを使用）
            .ButtonStyle = DataDynamics.ActiveReports.Toolbar.ButtonStyle.ToggleButton
            ' ToolClick matches on this Id (333) to start printing.
            .Id = 333
        End With

        ' Index 20 must not exceed the tool count left after the two removals. The insert at index 2
        ' below comes before it and pushes this button to index 21.
        Viewer1.Toolbar.Tools.Insert(20, btnPrint)
        '戻る
        Dim btnModoru As New DataDynamics.ActiveReports.Toolbar.Button()
        With btnModoru
            .Caption = "F1 終了"                  'ボタンの標題
            .ToolTip = "終了"             'ボタンのToolTip
            .ButtonStyle = DataDynamics.ActiveReports.Toolbar.ButtonStyle.PushButton
            ' ToolClick matches on Id 444 to close the form.
            .Id = 444
        End With

        Viewer1.Toolbar.Tools.Insert(2, btnModoru)
    End Sub

    'キー入力(PF1:終了、PF9:印刷)
    Private Sub Viewer1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Viewer1.KeyDown

        ' F1 and F9 do the same as the 444 and 333 toolbar buttons.
        If e.KeyCode = Windows.Forms.Keys.F1 Then
            Me.Close()
        ElseIf e.KeyCode = Windows.Forms.Keys.F9 Then
            subPRINT_Go()
        End If

    End Sub

    Private Sub virPrtViewer_ToolClick(ByVal sender As Object, ByVal e As DataDynamics.ActiveReports.Toolbar.ToolClickEventArgs) Handles Viewer1.ToolClick
        If e.Tool.Id = 333 Then
            subPRINT_Go()
        ElseIf e.Tool.Id = 444 Then
            Me.Close()
        End If
    End Sub

    Private Sub subPRINT_Go()

        Me.Refresh()
        Dim dlgPrint As New PrintDialog()
        ' The dialog edits the same Printer object the document prints with, so the choices made
        ' in the dialog take effect when it prints below.
        dlgPrint.Document = Viewer1.Document.Printer

        dlgPrint.AllowPrintToFile = False
        'Routine to setup from-page to-page printing
        If (1 < Viewer1.Document.Pages.Count) Then
            dlgPrint.AllowSomePages = True
            dlgPrint.PrinterSettings.PrintRange = System.Drawing.Printing.PrintRange.SomePages
            dlgPrint.PrinterSettings.FromPage = 1
            dlgPrint.PrinterSettings.ToPage = Viewer1.Document.Pages.Count
        End If

        ' Only OK prints and closes the form. Cancel leaves the viewer open.
        If dlgPrint.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor
            Me.Refresh()
            Viewer1.Document.Print(False, False, False)
            Me.Cursor = Cursors.Default
            dlgPrint = Nothing
            Me.Close()
        End If
        dlgPrint = Nothing

    End Sub

    Private Sub onEndPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs)
        Me.Close()
    End Sub


End Class
