Namespace cntFkeyPanel86
    ''' <summary>フッター：メッセージ行、プログレスバー、ファンクションキー（1～12、シフト13～24）</summary>
    Public Class cntFkeyPanel86
        Inherits UserControl

        ''' <summary>
        ''' Index 0 switches the whole panel: cntsubFP_Disp and cntFkey_Down_Chk treat a key as on
        ''' only when slot 0 and the key's own slot are both True.
        ''' </summary>
        Public mcntFPintF_FUNC(24) As Boolean   '0:パネル有効、1～24:キー有効
        Public mcntFPstrL_NAME(24) As String    'キー名
        Public mcntFPstrB_NAME(24) As String    '機能名
        ''' <summary>
        ''' The back and fore colours are applied only while a key is on; an off key is drawn in
        ''' SystemColors.Control with gray text.
        ''' </summary>
        Public mcntFPcolBColor(24) As Color
        Public mcntFPcolFColor(24) As Color
        Public mcntFPstrMsg As String = ""
        ''' <summary>
        ''' cntsubFP_Disp(6) reads these two values, so they take effect only when it is called.
        ''' </summary>
        Public mcntFPintPbar(1) As Integer      '0:最大値、1:現在値

        ''' <summary>
        ''' Raised with the key number, 1 to 24, and only for keys that are on.
        ''' </summary>
        Public Event cntFkey_Down(ByVal e As Integer)

        Private mlblMsg As New Label
        Private mpbr As New ProgressBar
        ''' <summary>
        ''' Slot 0 is never filled; buttons use indexes 1 to 24 so they match the key slots.
        ''' </summary>
        Private mbtn(24) As Button

        Public Sub New()
            Dock = DockStyle.Bottom
            Height = 100
            mlblMsg.SetBounds(4, 2, 600, 20)
            mlblMsg.TextAlign = ContentAlignment.MiddleLeft
            mlblMsg.ForeColor = Color.Blue
            mpbr.Visible = False
            Controls.Add(mlblMsg)
            Controls.Add(mpbr)
            For intI As Integer = 1 To 24
                mbtn(intI) = New Button With {.Tag = intI, .TabStop = False, .Visible = False}
                ' The button's Tag carries its index, so each click goes through the same check as
                ' a call from outside.
                AddHandler mbtn(intI).Click, Sub(s, e) cntFkey_Down_Chk(CInt(CType(s, Button).Tag))
                Controls.Add(mbtn(intI))
            Next
            ' This runs after the buttons exist, because the redraw in mcntFP_Init sets their
            ' properties.
            mcntFP_Init()
        End Sub

        '全スロットクリア
        Public Sub mcntFP_Init()
            For intI As Integer = 0 To 24
                mcntFPintF_FUNC(intI) = False
                mcntFPstrL_NAME(intI) = ""
                mcntFPstrB_NAME(intI) = ""
                mcntFPcolBColor(intI) = SystemColors.Control
                mcntFPcolFColor(intI) = Color.Black
            Next
            mcntFPstrMsg = ""
            mcntFPintPbar(0) = 0
            mcntFPintPbar(1) = 0
            cntsubFP_Disp(1)
            cntsubFP_Disp(5)
            cntsubFP_Disp(6)
        End Sub

        '表示 1:キー、5:メッセージ、6:プログレスバー
        Public Sub cntsubFP_Disp(ByVal intNo As Integer)
            Select Case intNo
                Case 1
                    For intI As Integer = 1 To 24
                        Dim blnOn As Boolean = mcntFPintF_FUNC(0) AndAlso mcntFPintF_FUNC(intI)
                        With mbtn(intI)
                            ' When the panel is on, F1 to F12 always show, and an off key among
                            ' them is grayed. Shifted keys 13 to 24 show only when on. Every
                            ' button hides when slot 0 is False.
                            .Visible = mcntFPintF_FUNC(0) AndAlso (intI <= 12 OrElse blnOn)
                            .Enabled = blnOn
                            ' An off button shows its plain key label, so key 14 reads "F2".
                            .Text = If(blnOn, mcntFPstrL_NAME(intI) & vbCrLf & mcntFPstrB_NAME(intI), "F" & ((intI - 1) Mod 12 + 1))
                            .BackColor = If(blnOn, mcntFPcolBColor(intI), SystemColors.Control)
                            .ForeColor = If(blnOn, mcntFPcolFColor(intI), Color.Gray)
                        End With
                    Next
                    sub配置()
                Case 5
                    mlblMsg.Text = mcntFPstrMsg
                    mlblMsg.Refresh()
                Case 6
                    ' Maximum is at least 1, and Value is kept between 0 and Maximum, so a maximum
                    ' of 12 with a current value of 15 shows 12. The bar hides whenever the
                    ' current value is 0 or below.
                    mpbr.Maximum = Math.Max(1, mcntFPintPbar(0))
                    mpbr.Value = Math.Max(0, Math.Min(mcntFPintPbar(1), mpbr.Maximum))
                    mpbr.Visible = mcntFPintPbar(1) > 0
                    mpbr.Refresh()
            End Select
        End Sub

        'キー押下チェック（有効キーのみ通知）
        Public Sub cntFkey_Down_Chk(ByVal intKey As Integer)
            If intKey >= 1 AndAlso intKey <= 24 AndAlso mcntFPintF_FUNC(0) AndAlso mcntFPintF_FUNC(intKey) Then RaiseEvent cntFkey_Down(intKey)
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            sub配置()
        End Sub

        '幅に合わせてキーを配置（上段F1～F12、下段シフト）
        Private Sub sub配置()
            ' Setting Dock and Height in the constructor can trigger a resize before the buttons
            ' exist, so layout waits until they do.
            If mbtn(1) Is Nothing Then Exit Sub
            ' Each key width is a twelfth of the usable width, with a floor of 40. For example, a
            ' width of 800 gives 792 \ 12 = 66.
            Dim intW As Integer = Math.Max(40, (Width - 8) \ 12)
            mlblMsg.Width = Math.Max(100, Width - 220)
            mpbr.SetBounds(Width - 210, 4, 200, 16)
            For intI As Integer = 1 To 24
                ' Keys 13 to 24 go in a second row 37 pixels lower, directly under F1 to F12.
                mbtn(intI).SetBounds(4 + ((intI - 1) Mod 12) * intW, 24 + ((intI - 1) \ 12) * 37, intW - 3, 35)
            Next
        End Sub
    End Class
End Namespace
