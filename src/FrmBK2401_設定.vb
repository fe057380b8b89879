''' <summary>
''' Sets up and opens the settings screen for the department stock detail report, and closes it
''' unless the operator enters the configured super password. On Shown it fills the header and
''' footer controls, turns on F1, F3 and F12 with their labels and colours, and copies the footer's
''' enabled flags into Fkey. It then calls sub処理開始. Key presses F1 to F12 are passed to the footer
''' control, which raises cntFkey_Down with the function number; only F1 (close) has an action.
''' </summary>
Public Class FrmBK2401_設定
    '**********************************************************************
    '処 理 名：DOWN処理
    '関 数 名：FrmBK2401_設定_Shown 
    '戻 り 値：なし
    '処理説明：初期表示処理
    '**********************************************************************
    Private Sub FrmBK2401_設定_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        'ヘッダー情報設定
        CntHP.mcntHP_Init()

        'フッター情報設定
        CntFP.mcntFP_Init()

        'ヘッダー情報設定
        CntHP.mcntHP_NAME(0) = "部門別在庫詳細表　設定"
        CntHP.mcntHP_Disp()

        '画面遷移キー設定
        CntFP.mcntFPintF_FUNC(0) = True
        ' F終了, F中止 and F実行 are 1, 3 and 12, so each key's slot in the footer arrays matches its
        ' function-key number.
        CntFP.mcntFPintF_FUNC(F終了) = True
        CntFP.mcntFPstrL_NAME(F終了) = "F1"
        CntFP.mcntFPstrB_NAME(F終了) = "終了"
        CntFP.mcntFPcolBColor(F終了) = System.Drawing.Color.LightCoral
        CntFP.mcntFPcolFColor(F終了) = System.Drawing.Color.Black

        CntFP.mcntFPintF_FUNC(F中止) = True
        CntFP.mcntFPstrL_NAME(F中止) = "F3"
        CntFP.mcntFPstrB_NAME(F中止) = "中止"
        CntFP.mcntFPcolBColor(F中止) = System.Drawing.Color.LightPink
        CntFP.mcntFPcolFColor(F中止) = System.Drawing.Color.Red

        CntFP.mcntFPintF_FUNC(F実行) = True
        CntFP.mcntFPstrL_NAME(F実行) = "F12"
        CntFP.mcntFPstrB_NAME(F実行) = "実行"
        CntFP.mcntFPcolBColor(F実行) = System.Drawing.Color.WhiteSmoke
        CntFP.mcntFPcolFColor(F実行) = System.Drawing.Color.DarkGreen

        Dim i As Integer
        ' Fkey is declared with upper bound 24 (indices 0 to 24), so slots 1 to 24 receive the
        ' footer's enabled flags and index 0 is left unset.
        For i = 1 To 24
            Fkey(i) = CntFP.mcntFPintF_FUNC(i)
        Next

        CntFP.cntsubFP_Disp(1)

        '画面の戻り表示処理
        sub処理開始()

    End Sub

#Region "キー定義"
    '//キー定義が必要な場合は、ここに定義しいてください。
    Private Const F終了 As Integer = 1
    Private Const F中止 As Integer = 3
    Private Const F実行 As Integer = 12

    '表示フォームのキー解析用
    Private Fkey(24) As Boolean
#End Region

#Region "キークリックイベント処理（キーポートにてF1～F12）"
    '**********************************************************************
    '処 理 名：キークリックイベント処理
    '関 数 名：FrmBK2401_設定_KeyDown()
    '戻 り 値：なし
    '処理説明：F1～F12のキーを押した時の処理
    '　　注意：キーイベント（Ctrl,Alt,Ctrl+Alt+Del除く）
    '**********************************************************************
    Private Sub FrmBK2401_設定_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        'F1〜F12実行
        If e.KeyCode >= Keys.F1 And e.KeyCode <= Keys.F12 Then CntFP.cntFkey_Down_Chk(e.KeyCode - Keys.F1 + 1)
    End Sub
#End Region


#Region " フッタークリックイベント処理（処理の種類に関係なく） "
    '**********************************************************************
    '処 理 名：
    '関 数 名：CntFP_cntFkey_Down()
    '戻 り 値：なし
    '処理説明：ファンクションキークリック時処理
    '          押されたキーはce.F_No_Down（1～24）で認識
    '**********************************************************************
    Private Sub CntFP_cntFkey_Down(ByVal e As Integer) Handles CntFP.cntFkey_Down
        ' The footer event passes the function number (1 to 24), so F1 arrives as 1 and is
        ' compared with F終了.
        If e = F終了 Then
            '          Subなら前画面に
            Me.Close()
        ElseIf e = F中止 Then
            '部品マスタ選択中止時処理
        ElseIf e = F実行 Then
            '部品マスタ選択決定時処理
        End If

    End Sub
#End Region

#Region "画面の戻り表示処理"
    '**********************************************************************
    '処 理 名：画面の戻り表示処理
    '関 数 名：sub処理開始
    '戻 り 値：
    '処理説明：パスワードを入力させ、一致しない場合は画面を閉じる
    '**********************************************************************
    Private Sub sub処理開始()

        ' ShowDialog blocks until the password form closes, so mintPassWord is read only after the
        ' operator has finished typing.
        gobjPassWord.ShowDialog()

        ' Any value other than gintIniSuperPassWord, including a cancelled dialog that leaves its
        ' old value, shows the message and closes the form.
        If gobjPassWord.mintPassWord <> gintIniSuperPassWord Then
            MsgBox("パスワードが違います。処理を終了します。")
            Me.Close()
        End If


    End Sub
#End Region

End Class
