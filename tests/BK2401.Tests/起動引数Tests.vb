''' <summary>
''' 別のプロセスとして BK2401.exe を起動し、キーを X に送る（xdotool）：起動引数 3 は月次、データベースに
''' 接続できなければ知らせて終わる。
''' </summary>
Public Class 起動引数Tests

    ''' <summary>
    ''' timeout ends xdotool after 20 seconds if no window appears; a UTF-8 locale lets non-ASCII
    ''' titles and typed text through.
    ''' </summary>
    Private Shared Function fncXdotool(ByVal strArgs As String) As String
        Dim psi As New ProcessStartInfo("timeout", "20 xdotool " & strArgs) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        psi.EnvironmentVariables("LC_ALL") = "C.UTF-8"
        Using prc As Process = Process.Start(psi)
            Dim str As String = prc.StandardOutput.ReadToEnd()
            prc.WaitForExit()
            ' Trim removes the trailing newline, so the window id can be passed to the next
            ' command.
            Return str.Trim()
        End Using
    End Function

    ''' <summary>名前が strName を含む画面を待つ。</summary>
    Private Shared Function fnc画面(ByVal strName As String) As String
        ' --sync waits until a window name matches the pattern and returns the id of the first
        ' match.
        Return fncXdotool("search --sync --limit 1 --name " & strName)
    End Function

    Private Shared Function fnc起動(ByVal 実行 As BK2401実行, ByVal strArgs As String) As Process
        ' The current settings are written into INI beside the test binaries, which is also the
        ' working directory given to the exe.
        Dim strBin As String = AppDomain.CurrentDomain.BaseDirectory
        実行.sub設定書込(Path.Combine(strBin, "INI", "初期設定.xml"))
        Return Process.Start(New ProcessStartInfo("mono", "BK2401.exe " & strArgs) With {.WorkingDirectory = strBin, .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
    End Function

    <Fact>
    Public Sub 起動引数3は月次()
        Using 実行 As New BK2401実行
            ' The stock is dated 1 April of the fiscal year that contains today, since the
            ' launched process gets no period.
            Dim dtm期首 As New Date(If(Today.Month >= 4, Today.Year, Today.Year - 1), 4, 1)
            実行.subマスター登録()
            実行.sub移動("IDOTZ", CInt(dtm期首.ToString("yyyyMMdd")), 1, 1, 100, 1, 10, 0, 10000)
            Dim strFile As String = Path.Combine(実行.mstrDir, "m3.csv")
            Using prc As Process = fnc起動(実行, "3")
                Try
                    Dim strWin As String = fnc画面("BK2401.+")
                    fncXdotool("windowactivate --sync " & strWin)
                    fncXdotool("key F8")
                    ' After F8, the next window whose name has ")" followed by more text receives
                    ' the file path and Enter.
                    fncXdotool("windowactivate --sync " & fnc画面("\).+"))
                    fncXdotool("type --delay 5 " & strFile)
                    fncXdotool("key Return")
                    Dim dtmLimit As Date = Now.AddSeconds(20)
                    ' The test polls for the file for up to 20 seconds; the extra half second
                    ' below lets the write finish before F1 closes the program.
                    Do Until File.Exists(strFile) OrElse Now > dtmLimit
                        Threading.Thread.Sleep(200)
                    Loop
                    Threading.Thread.Sleep(500)
                    fncXdotool("windowactivate --sync " & strWin)
                    fncXdotool("key F1")
                    Assert.True(prc.WaitForExit(20000))
                Finally
                    ' If an assertion or a wait fails, the process is killed so it does not
                    ' outlive the test.
                    If Not prc.HasExited Then prc.Kill()
                End Try
            End Using
            ' The first line of the written file is the title, and it includes the monthly marker.
            Assert.Equal("部門別在庫詳細表(売価還元)(月次)(BK2401)", File.ReadLines(strFile, System.Text.Encoding.GetEncoding("Shift_JIS")).First())
        End Using
    End Sub

    <Fact>
    Public Sub データベースに接続できなければ知らせて終わる()
        Using 実行 As New BK2401実行
            実行.m設定.Xmlオラクル = "Host=localhost;Port=1;Username=bk2401;Password=bk2401;Database=" & 実行.mstrDB
            Using prc As Process = fnc起動(実行, "")
                Try
                    'メッセージボックス（アプリケーション名の画面）に Enter
                    fncXdotool("windowactivate --sync " & fnc画面("^BK2401$"))
                    fncXdotool("key Return")
                    Assert.True(prc.WaitForExit(20000))
                Finally
                    If Not prc.HasExited Then prc.Kill()
                End Try
            End Using
        End Using
    End Sub

End Class
