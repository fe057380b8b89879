Imports AR = DataDynamics.ActiveReports

''' <summary>帳票：F5 プレビュー（F1・終了ツールで閉じる、F9・印刷ツールで印刷）、F6 即印字、F7 ＰＤＦ。</summary>
Public Class 帳票Tests

    ''' <summary>基本データで期間 4 月と回転数の売価を指定して key を押し、足元の表示を返す。印刷は mstrDir\spool へ（環境変数は元に戻す）。</summary>
    Private Shared Function fnc実行(ByVal 実行 As BK2401実行, ByVal key As Keys) As String
        ＣＳＶTests.sub基本データ(実行)
        ' The footer text is written inside the lambda, so it is captured in a local before Run
        ' returns.
        Dim str表示 As String = ""
        ' The old value is saved so that the Finally block can restore it for later tests in the
        ' same process.
        Dim strOld As String = Environment.GetEnvironmentVariable("BK2401_SPOOL")
        ' Printing is sent to a spool folder under this run's directory, which is the folder where
        ' fnc印刷 looks for PDFs.
        Environment.SetEnvironmentVariable("BK2401_SPOOL", Path.Combine(実行.mstrDir, "spool"))
        Try
            実行.Run(Sub(f)
                       BK2401実行.sub期間(f, "20240401", "20240430")
                       f.rbn3_1.Checked = True
                       BK2401実行.subKey(f, key)
                       ' The footer is read after the key has been handled, so it shows the
                       ' message left by that key.
                       str表示 = BK2401実行.fnc表示文字(f.CntFP)
                   End Sub)
        Finally
            Environment.SetEnvironmentVariable("BK2401_SPOOL", strOld)
        End Try
        Return str表示
    End Function

    Private Shared Function fnc印刷(ByVal 実行 As BK2401実行) As String()
        Dim strDir As String = Path.Combine(実行.mstrDir, "spool")
        ' A spool folder that was never created counts as no prints, not as an error.
        Return If(Directory.Exists(strDir), Directory.GetFiles(strDir, "*.pdf"), New String() {})
    End Function

    Private Shared Function fncログ(ByVal 実行 As BK2401実行) As String
        ' The log path comes from the settings, and the log is read as Shift_JIS.
        Return File.ReadAllText(Path.Combine(実行.m設定.XmlLOG_PATH, 実行.m設定.XmlLOG), System.Text.Encoding.GetEncoding("Shift_JIS"))
    End Function

    Private Shared Function fncViewer(ByVal frm As Form) As AR.Viewer.Viewer
        ' First throws if the form holds no viewer, so callers check the form type before calling
        ' this.
        Return frm.Controls.OfType(Of AR.Viewer.Viewer)().First()
    End Function

    Private Shared Function fncツール(ByVal frm As Form, ByVal strCaption As String) As ToolStripItem
        ' FirstOrDefault returns Nothing when no tool has that caption, and fncプレビュー treats that
        ' as "not ready yet".
        Return fncViewer(frm).Controls.OfType(Of ToolStrip)().First().Items.Cast(Of ToolStripItem)().FirstOrDefault(Function(t) t.Text = strCaption)
    End Function

    ''' <summary>プレビューが出来上がったら（頁と F1 終了ツールがある）sub操作 を実行する mfncForm。</summary>
    Private Shared Function fncプレビュー(ByVal sub操作 As Action(Of Form)) As Func(Of Form, Boolean)
        ' The returned function returns False until the form is an mFrmRptPrint whose viewer has a
        ' document with at least one page and an "F1 終了" tool; OrElse stops at the first failed
        ' check, so fncViewer is only called on a print form.
        Return Function(frm)
                   If Not TypeOf frm Is mFrmRptPrint OrElse fncViewer(frm).Document Is Nothing OrElse
                      fncViewer(frm).Document.Pages.Count = 0 OrElse fncツール(frm, "F1 終了") Is Nothing Then Return False
                   ' BeginInvoke queues sub操作 on the form's message loop, so it runs after this
                   ' check returns and not inside it.
                   frm.BeginInvoke(New Action(Sub() sub操作(frm)))
                   Return True
               End Function
    End Function

    <Fact>
    Public Sub F5で計算した行をプレビューしログを残してF1で閉じる()
        Using 実行 As New BK2401実行
            Dim str頁() As String = {}
            実行.mfncForm = fncプレビュー(Sub(frm)
                                         ' The text of every TextBox item on every page is
                                         ' gathered before F1 closes the preview.
                                         str頁 = fncViewer(frm).Document.Pages.SelectMany(Function(p) p.Items).OfType(Of AR.TextBox)().Select(Function(t) t.Text).ToArray()
                                         BK2401実行.subKey(fncViewer(frm), Keys.F1)
                                     End Sub)
            fnc実行(実行, Keys.F5)
            ' Assert.Contains on an array checks for a whole element, so each value must be the
            ' full text of some TextBox, not part of one.
            For Each str As String In {"ブラウス", "6500", "1300", "5200", "10400", "50.00", "0.20", "店舗合計"}
                Assert.Contains(str, str頁)
            Next
            Assert.Contains("プレビュー", fncログ(実行))
        End Using
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub プレビューのF9と印刷ツールは印刷画面の後スプールへ印刷して閉じる(ByVal blnF9 As Boolean)
        ' Each case queues one OK answer for the print dialog; it does not matter whether F9 or
        ' the tool click triggers the print.
        Using 実行 As New BK2401実行
            実行.mquePrint.Enqueue(True)
            実行.mfncForm = fncプレビュー(Sub(frm)
                                         If blnF9 Then BK2401実行.subKey(fncViewer(frm), Keys.F9) Else fncツール(frm, "F9 印刷").PerformClick()
                                     End Sub)
            fnc実行(実行, Keys.F5)
            ' An empty queue means the print dialog was shown and its answer was used.
            Assert.Empty(実行.mquePrint)
            Assert.Single(fnc印刷(実行))
        End Using
    End Sub

    <Fact>
    Public Sub 印刷画面をキャンセルするとプレビューに残り終了ツールで閉じる()
        Using 実行 As New BK2401実行
            Dim bln残 As Boolean
            実行.mquePrint.Enqueue(False)
            実行.mfncForm = fncプレビュー(Sub(frm)
                                         BK2401実行.subKey(fncViewer(frm), Keys.F9)
                                         ' Visible is read right after F9 with a cancelled print
                                         ' dialog, so it shows whether the preview is still open.
                                         bln残 = frm.Visible
                                         fncツール(frm, "F1 終了").PerformClick()
                                     End Sub)
            fnc実行(実行, Keys.F5)
            Assert.Empty(実行.mquePrint)
            Assert.True(bln残)
            ' The cancel leaves no PDF in the spool folder.
            Assert.Empty(fnc印刷(実行))
        End Using
    End Sub

    ''' <summary>
    ''' One case uses "NON" and one uses a printer name that is not installed; both are expected to
    ''' go through the print dialog to the spool.
    ''' </summary>
    <Theory>
    <InlineData("NON")>
    <InlineData("未登録プリンター")>
    Public Sub F6即印字は印刷画面の後スプールへ印刷する(ByVal strPrinter As String)
        Using 実行 As New BK2401実行
            実行.m設定.Xmlプリンター = strPrinter
            実行.mquePrint.Enqueue(True)
            fnc実行(実行, Keys.F6)
            Assert.Empty(実行.mquePrint)
            Assert.Single(fnc印刷(実行))
            Assert.Contains("即印字", fncログ(実行))
        End Using
    End Sub

    <Fact>
    Public Sub F7で計算した行をＰＤＦに書きメッセージ29を出す()
        Using 実行 As New BK2401実行
            ' This path is queued as the answer to the PDF save prompt.
            Dim strFile As String = Path.Combine(実行.mstrDir, "在庫.PDF")
            実行.mqueSave.Enqueue(strFile)
            Assert.Contains("ＰＤＦファイルの書出しが終了しました。", fnc実行(実行, Keys.F7))
            ' pdftotext with "-" writes the extracted text to standard output; the path is quoted
            ' so spaces in it are kept.
            Dim psi As New ProcessStartInfo("pdftotext", """" & strFile & """ -") With {
                .UseShellExecute = False, .RedirectStandardOutput = True, .StandardOutputEncoding = System.Text.Encoding.UTF8}
            Dim strPDF As String = Process.Start(psi).StandardOutput.ReadToEnd()
            ' Here the check is a substring search over the whole PDF text, unlike the per-TextBox
            ' check in the preview test.
            For Each str As String In {"ブラウス", "6500", "1300", "5200", "10400", "50.00", "店舗合計"}
                Assert.Contains(str, strPDF)
            Next
            Assert.Contains("ＰＤＦ", fncログ(実行))
        End Using
    End Sub

    <Fact>
    Public Sub ＰＤＦの保存先をキャンセルするとメッセージ20で何も書かない()
        Using 実行 As New BK2401実行
            実行.mqueSave.Enqueue(Nothing)
            Assert.Contains("ファイル作成に失敗しました。終了しますか？", fnc実行(実行, Keys.F7))
            ' All of mstrDir is searched, subfolders included, for any file ending in .pdf in any
            ' letter case.
            Assert.DoesNotContain(Directory.GetFiles(実行.mstrDir, "*", SearchOption.AllDirectories), Function(s) s.EndsWith(".pdf", StringComparison.OrdinalIgnoreCase))
        End Using
    End Sub

End Class
