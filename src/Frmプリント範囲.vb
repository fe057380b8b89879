Imports System.Globalization

''' <summary>
''' プリント範囲入力画面。画面定義（gudt項目Data 等）に従い項目・チェック・ラジオを配置し、
''' ファンクションキーを Frmプリント範囲_Out で起動画面へ通知する。
''' </summary>
Public Class Frmプリント範囲
    Inherits Form

    ''' <summary>
    ''' Raised with the pressed key number 1–24 for every enabled key except 13, after all fields
    ''' have been validated.
    ''' </summary>
    Public Event Frmプリント範囲_Out(ByVal e As Integer)
    Public Event Frmプリント範囲_ShownGo()

    ''' <summary>
    ''' Index 0 is never pressed; Fkey(n) True enables key n, and subFkey drops presses of disabled
    ''' keys.
    ''' </summary>
    Public Fkey(24) As Boolean              'キー有効(1～24)
    ''' <summary>
    ''' While True, sub全項目Chk returns at once, so neither leaving a box nor a function key validates
    ''' or changes messages.
    ''' </summary>
    Public mblnChk_Cancel As Boolean        'True:項目チェックしない
    ''' <summary>
    ''' Set only by sub全項目Chk, which runs before Frmプリント範囲_Out is raised, so the value is current
    ''' inside that event's handler.
    ''' </summary>
    Public mblnERR_On As Boolean            '入力エラーあり
    Public glngIni担当者 As Long
    Public mcnnMate As System.Data.OracleClient.OracleConnection
    Public gobjCommDB As MyNNSvb.CommDB.clsCommDB
    Public mstr画面定義_File As String

    Public gudtCommandData() As udtCommandData
    Public gudtチェックボックス項目Data() As udtボックス項目Data
    Public gudtラジオボックス項目Data() As udtボックス項目Data
    ''' <summary>
    ''' Filled by the caller; inside this class these fields hide the module's same-named arrays,
    ''' and layout and checks read only these.
    ''' </summary>
    Public gudt項目Data() As udt項目Data

    Friend WithEvents CntFP As New cntFkeyPanel86.cntFkeyPanel86
    Friend CntHP As New cntHeadPanel86.cntHeadPanel86

    '範囲入力（添字は gudt項目Data の項目番号）
    Friend txt店舗From, txt店舗To, txt年月From, txt年月To, txt日付From, txt日付To, txt大分類From, txt大分類To,
           txt分類From, txt分類To, txt部門From, txt部門To, txt仕入先From, txt仕入先To, txtメーカーFrom, txtメーカーTo,
           txt商品From, txt商品To, txt得意先From, txt得意先To, txt担当者From, txt担当者To, txtクラスFrom, txtクラスTo,
           txtレポートFrom, txtレポートTo, txtレジFrom, txtレジTo, txt品番From, txt品番to, txtカラーFrom, txtカラーTo,
           txtサイズFrom, txtサイズTo, txt季節From, txt季節To As New NnsTextBox.NnsTextBox
    Friend chk1_1, chk1_2, chk2_1, chk2_2 As New CheckBox
    Friend rbn2_1, rbn2_2, rbn2_3, rbn2_4, rbn2_5, rbn2_6, rbn3_1, rbn3_2, rbn3_3 As New RadioButton
    '選択一覧（フラグ10・11の項目）
    Friend gFrm店舗選択, gFrm部門選択, gFrm仕入選択, gFrmメーカー選択, gFrm季節選択 As New cls選択一覧

    ''' <summary>
    ''' Indexed by item number 1–19 as in gudt項目Data; slots 0 and 13 stay Nothing, and every loop
    ''' skips those numbers.
    ''' </summary>
    Private mtxtFrom(), mtxtTo() As NnsTextBox.NnsTextBox
    Private mlbl(19), mlblKara(19) As Label
    ''' <summary>
    ''' Only items 1, 6, 7, 8 and 19 get a list; the other slots stay Nothing, which fnc一覧 treats as
    ''' "no list".
    ''' </summary>
    Private mlst(19) As cls選択一覧
    Private mgbx(3) As GroupBox
    ''' <summary>
    ''' Jagged array: boxes 0–1 hold check boxes and 2–3 hold radio buttons, and control n-1 shows
    ''' option n of the group's definition.
    ''' </summary>
    Private mctl枠(3)() As ButtonBase

    Public Sub New()
        KeyPreview = True
        FormBorderStyle = FormBorderStyle.FixedSingle
        MaximizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(1030, 720)
        ' The arrays hold the same instances as the named fields, so callers can use the names
        ' while this class works by item number.
        mtxtFrom = {Nothing, txt店舗From, txt年月From, txt日付From, txt大分類From, txt分類From, txt部門From, txt仕入先From,
                    txtメーカーFrom, txt商品From, txt得意先From, txt担当者From, txtクラスFrom, Nothing, txtレポートFrom, txtレジFrom,
                    txt品番From, txtカラーFrom, txtサイズFrom, txt季節From}
        mtxtTo = {Nothing, txt店舗To, txt年月To, txt日付To, txt大分類To, txt分類To, txt部門To, txt仕入先To,
                  txtメーカーTo, txt商品To, txt得意先To, txt担当者To, txtクラスTo, Nothing, txtレポートTo, txtレジTo,
                  txt品番to, txtカラーTo, txtサイズTo, txt季節To}
        mlst(1) = gFrm店舗選択 : mlst(6) = gFrm部門選択 : mlst(7) = gFrm仕入選択 : mlst(8) = gFrmメーカー選択 : mlst(19) = gFrm季節選択
        For intI As Integer = 1 To 19
            If mtxtFrom(intI) Is Nothing Then Continue For
            mlbl(intI) = New Label With {.AutoSize = True, .Visible = False}
            mlblKara(intI) = New Label With {.Text = "～", .AutoSize = True, .Visible = False}
            Controls.AddRange(New Control() {mlbl(intI), mtxtFrom(intI), mlblKara(intI), mtxtTo(intI)})
            For Each txt As NnsTextBox.NnsTextBox In New NnsTextBox.NnsTextBox() {mtxtFrom(intI), mtxtTo(intI)}
                ' The tag carries the item number, so the shared Leave handler can report this
                ' item first.
                txt.Tag = intI
                txt.Visible = False
                AddHandler txt.Leave, Sub(s, e) sub全項目Chk(CInt(CType(s, Control).Tag))
            Next
            If mlst(intI) IsNot Nothing Then
                mlst(intI).Visible = False
                Controls.Add(mlst(intI))
            End If
        Next
        mctl枠(0) = {chk1_1, chk1_2}
        mctl枠(1) = {chk2_1, chk2_2}
        mctl枠(2) = {rbn2_1, rbn2_2, rbn2_3, rbn2_4, rbn2_5, rbn2_6}
        mctl枠(3) = {rbn3_1, rbn3_2, rbn3_3}
        For intI As Integer = 0 To 3
            mgbx(intI) = New GroupBox With {.Visible = False}
            mgbx(intI).Controls.AddRange(mctl枠(intI))
            Controls.Add(mgbx(intI))
        Next
        ' Checking or unchecking rbn2_6 re-runs item 3's display, because fncTo有 shows the 日付 To
        ' box only while rbn2_6 is checked.
        AddHandler rbn2_6.CheckedChanged, Sub(s, e) sub項目表示(3)
        Controls.Add(CntHP)
        Controls.Add(CntFP)
    End Sub

#Region "画面配置"
    '起動側へ通知（定義変更可）後に配置
    Private Sub Frmプリント範囲_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        ' Layout runs again on every Shown, so a reused form picks up whatever definitions the
        ' handler left.
        RaiseEvent Frmプリント範囲_ShownGo()
        sub画面配置()
    End Sub

    Private Sub sub画面配置()
        ' Client width never drops below 800; the height grows to fit the lowest visible row or
        ' group box.
        Dim intW As Integer = 800
        Dim intH As Integer = 0
        Dim txtFirst As Control = Nothing

        ' Copied from the module at every layout, so an operator set by sub担当者Set during an
        ' earlier show is discarded.
        glngIni担当者 = ModBK2401_Main.glngIni担当者
        mblnERR_On = False
        For intI As Integer = 1 To 19
            If mtxtFrom(intI) Is Nothing Then Continue For
            ' Item 16 (品番) is text and takes its string defaults; items with mintNoteFlag 2 are
            ' dates and start at the system date; all others show their numeric lower and upper
            ' limits.
            With gudt項目Data(intI)
                '初期値
                If intI = 16 Then
                    mtxtFrom(intI).Text = .mstrInitFrom
                    mtxtTo(intI).Text = .mstrInitTo
                ElseIf .mintNoteFlag = 2 Then
                    mtxtFrom(intI).Text = CStr(gobjCommDB.mintSYSDATE)
                    mtxtTo(intI).Text = CStr(gobjCommDB.mintSYSDATE)
                Else
                    mtxtFrom(intI).Text = CStr(.mlngInitFrom)
                    mtxtTo(intI).Text = CStr(.mlngInitTo)
                End If
                ' Appending "" turns a Nothing name into an empty string before Trim.
                mlbl(intI).Text = (.mstrName & "").Trim
                mlbl(intI).Location = New Point(.mintPosX, .mintPosY + 4)
                ' Width is 8 pixels per byte plus 12, and at least 40: mintNnsMaxByte 6 gives 60,
                ' while 3 gives 36 and is raised to 40.
                mtxtFrom(intI).SetBounds(.mintPosX + 110, .mintPosY, Math.Max(40, .mintNnsMaxByte * 8 + 12), 20)
                mlblKara(intI).Location = New Point(mtxtFrom(intI).Right + 4, .mintPosY + 4)
                ' The To box copies the From width and sits 24 pixels to its right, with the "～"
                ' label in the gap.
                mtxtTo(intI).SetBounds(mtxtFrom(intI).Right + 24, .mintPosY, mtxtFrom(intI).Width, 20)
                For Each txt As NnsTextBox.NnsTextBox In New NnsTextBox.NnsTextBox() {mtxtFrom(intI), mtxtTo(intI)}
                    txt.mintMaxByte = .mintNnsMaxByte
                    txt.TabIndex = .mintIndex
                    txt.TabStop = .mintTabStop <> 0
                Next
                ' A list takes the From position in place of both boxes; sub項目表示 keeps the boxes
                ' hidden.
                If fnc一覧(intI) Then
                    mlst(intI).SetBounds(.mintPosX + 110, .mintPosY, 260, 48)
                    ' fnc一覧Master returns Object, so Fnc一覧取得 is resolved at run time; its result
                    ' feeds sub一覧Set, which reads CD and NM columns.
                    mlst(intI).sub一覧Set(fnc一覧Master(intI).Fnc一覧取得(gintIni会社))
                End If
                sub項目表示(intI)
                ' Items with flag 0 are hidden and neither widen the form nor receive first focus.
                If .mintFlag <> 0 Then
                    ' Each counted row reserves 20 pixels right of its list or its To box (counted
                    ' even while hidden), and 60 pixels below its Y.
                    intW = Math.Max(intW, If(fnc一覧(intI), mlst(intI).Right, mtxtTo(intI).Right) + 20)
                    intH = Math.Max(intH, .mintPosY + 60)
                    ' First focus goes to the visible From box with the lowest mintIndex; list
                    ' items are never chosen because their From box is hidden.
                    If mtxtFrom(intI).Visible AndAlso (txtFirst Is Nothing OrElse .mintIndex < txtFirst.TabIndex) Then txtFirst = mtxtFrom(intI)
                End If
            End With
        Next
        '枠（チェック1・2、ラジオ2・3）
        sub枠配置(0, gudtチェックボックス項目Data(1))
        ' Together with the call above, check definitions 1–2 and radio definitions 2–3 feed group
        ' boxes 0–3; the other definition slots are not read here.
        sub枠配置(1, gudtチェックボックス項目Data(2))
        sub枠配置(2, gudtラジオボックス項目Data(2))
        sub枠配置(3, gudtラジオボックス項目Data(3))
        For Each gbx As GroupBox In mgbx
            If gbx.Visible Then
                intW = Math.Max(intW, gbx.Right + 20)
                intH = Math.Max(intH, gbx.Bottom + 20)
            End If
        Next
        ' Height adds the function key panel's height below the lowest item.
        ClientSize = New Size(intW, intH + CntFP.Height)
        CenterToScreen()
        If txtFirst IsNot Nothing Then
            txtFirst.Focus()
            ' SelectAll lets the first keystroke replace the initial value.
            CType(txtFirst, TextBox).SelectAll()
        End If
    End Sub

    '項目の表示切替（一覧か範囲入力か、To の有無）
    Private Sub sub項目表示(ByVal intI As Integer)
        ' The rbn2_6 handler can run before the caller assigns gudt項目Data; without definitions
        ' nothing is changed.
        If gudt項目Data Is Nothing Then Exit Sub
        mlbl(intI).Visible = gudt項目Data(intI).mintFlag <> 0
        mtxtFrom(intI).Visible = fncFrom有(intI)
        mtxtTo(intI).Visible = fncTo有(intI)
        mlblKara(intI).Visible = mtxtTo(intI).Visible
        If mlst(intI) IsNot Nothing Then mlst(intI).Visible = fnc一覧(intI)
    End Sub

    Private Function fnc一覧(ByVal intI As Integer) As Boolean
        ' Flags 10 and 11 choose the list only for items that own one; flag 10 on item 2, for
        ' example, still shows text boxes.
        Return mlst(intI) IsNot Nothing AndAlso (gudt項目Data(intI).mintFlag = 10 OrElse gudt項目Data(intI).mintFlag = 11)
    End Function

    Private Function fncFrom有(ByVal intI As Integer) As Boolean
        Return gudt項目Data(intI).mintFlag <> 0 AndAlso Not fnc一覧(intI)
    End Function

    '期間指定時は日付Toも入力
    Private Function fncTo有(ByVal intI As Integer) As Boolean
        ' Item 3 also gets a To box while rbn2_6 is checked, whatever its mintToTxtFlag says.
        Return fncFrom有(intI) AndAlso (gudt項目Data(intI).mintToTxtFlag = 1 OrElse (intI = 3 AndAlso rbn2_6.Checked))
    End Function

    Private Function fnc一覧Master(ByVal intI As Integer) As Object
        ' Only called when fnc一覧 is True, so Case Else is reached only for item 19.
        Select Case intI
            Case 1 : Return gobjTenpo
            Case 6 : Return gobjBumon
            Case 7 : Return gobjSiire
            Case 8 : Return gobjMaker
            Case Else : Return gobjSname
        End Select
    End Function

    'チェック・ラジオ枠の配置（選択肢 n の位置・名称・状態は定義の Nm n）
    Private Sub sub枠配置(ByVal intNo As Integer, ByVal udt As udtボックス項目Data)
        With mgbx(intNo)
            .SetBounds(udt.mintLocationX, udt.mintLocationY, udt.mintSizeWidth, udt.mintSizeHeight)
            .Text = (udt.mstrGbxNm & "").Trim
            .Visible = udt.mintFlag <> 0
        End With
        ' Groups 0–1 read options 1–2, group 2 reads options 1–6 and group 3 reads options 1–3 of
        ' the definition.
        For intN As Integer = 1 To mctl枠(intNo).Length
            ' Typed as Object so that Checked, which ButtonBase lacks, resolves at run time on the
            ' CheckBox or RadioButton.
            Dim ctl As Object = mctl枠(intNo)(intN - 1)
            ctl.Visible = fnc枠値(udt, "mblnchkNm" & intN & "Flag")
            ctl.Location = New Point(fnc枠値(udt, "mintchkNm" & intN & "_X"), fnc枠値(udt, "mintchkNm" & intN & "_Y"))
            ctl.Text = fnc枠値(udt, "mstrchkNm" & intN)
            ctl.AutoSize = True
            ' Radio buttons in one group box uncheck each other, so if several options are marked
            ' checked the last one wins; checking rbn2_6 here also re-runs item 3's display after
            ' the item loop.
            ctl.Checked = fnc枠値(udt, "mblnchkNm" & intN & "_Chk")
        Next
    End Sub

    Private Function fnc枠値(ByVal udt As udtボックス項目Data, ByVal strNm As String) As Object
        ' Fields are found by name through reflection, so the built names must match the
        ' structure's field names exactly, including case.
        Return GetType(udtボックス項目Data).GetField(strNm).GetValue(udt)
    End Function
#End Region

#Region "入力チェック"
    '全項目チェック（エラー時は離れた項目を優先してガイダンス表示）
    Private Sub sub全項目Chk(ByVal intLeave As Integer)
        ' Item number to report; 0 means every visible item passed.
        Dim intErr As Integer = 0
        ' Kept to know whether a cleared error must also clear the message line.
        Dim blnOld As Boolean = mblnERR_On

        If mblnChk_Cancel OrElse gudt項目Data Is Nothing Then Exit Sub
        For intI As Integer = 1 To 19
            If mtxtFrom(intI) IsNot Nothing AndAlso Not fnc項目Chk(intI) Then
                ' The lowest failing item wins unless the item just left also fails: with items 2
                ' and 5 failing, leaving 5 reports 5 and leaving 7 reports 2; a function key
                ' passes 0 and gets 2.
                If intErr = 0 OrElse intI = intLeave Then intErr = intI
            End If
        Next
        mblnERR_On = intErr <> 0
        If mblnERR_On Then
            CntFP.mcntFPstrMsg = (gudt項目Data(intErr).mstrMemo1 & "").Trim
            CntFP.cntsubFP_Disp(5)
        ElseIf blnOld Then
            CntFP.mcntFPstrMsg = ""
            CntFP.cntsubFP_Disp(5)
        End If
    End Sub

    Private Function fnc項目Chk(ByVal intI As Integer) As Boolean
        Dim lngFrom, lngTo As Long

        ' Hidden items and list items always pass.
        If Not fncFrom有(intI) Then Return True
        ' 品番 is compared as text by character code, so "A10" sorts before "A9"; its contents are
        ' not checked otherwise.
        If intI = 16 Then Return Not fncTo有(intI) OrElse String.CompareOrdinal(txt品番From.Text, txt品番to.Text) <= 0
        If Not fnc値Chk(intI, mtxtFrom(intI).Text, lngFrom) Then Return False
        If Not fncTo有(intI) Then Return True
        ' Both values must pass and From may not exceed To, so From 5 with To 3 fails.
        Return fnc値Chk(intI, mtxtTo(intI).Text, lngTo) AndAlso lngFrom <= lngTo
    End Function

    '数値で範囲内か（日付項目は yyyyMMdd の日付か）
    Private Function fnc値Chk(ByVal intI As Integer, ByVal strText As String, ByRef lngVal As Long) As Boolean
        With gudt項目Data(intI)
            ' Date items: slashes are removed, then the digits must form a real day in yyyyMMdd;
            ' the definition's limits are not applied.
            If .mintNoteFlag = 2 Then
                strText = Replace(strText, "/", "")
                Return Long.TryParse(strText, lngVal) AndAlso
                       DateTime.TryParseExact(strText.Trim, "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, Nothing)
            End If
            ' Other items must lie within mlngInitFrom–mlngInitTo, the same values used as
            ' defaults: limits 1 and 999 reject both 0 and 1000.
            Return Long.TryParse(strText, lngVal) AndAlso lngVal >= .mlngInitFrom AndAlso lngVal <= .mlngInitTo
        End With
    End Function
#End Region

#Region "キー処理"
    'F1～F12、Shift+F1～F12(13～24)
    Private Sub Frmプリント範囲_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F12 Then
            e.Handled = True
            ' Keys.F1 to F12 are consecutive, so F5 gives 5 and Shift+F5 gives 17.
            subFkey(e.KeyCode - Keys.F1 + 1 + If(e.Shift, 12, 0))
        End If
    End Sub

    ''' <summary>
    ''' Clicks on the on-screen key panel take the same path as keyboard presses.
    ''' </summary>
    Private Sub CntFP_cntFkey_Down(ByVal e As Integer) Handles CntFP.cntFkey_Down
        subFkey(e)
    End Sub

    Private Sub subFkey(ByVal intKey As Integer)
        If Not Fkey(intKey) Then Exit Sub
        ' Key 13 (Shift+F1) is handled here without validation and is not passed to the caller.
        If intKey = 13 Then
            sub担当者入力()
            Exit Sub
        End If
        ' Validation runs first so that mblnERR_On and the message are current in the caller's
        ' handler; the event is raised even when an error is found.
        sub全項目Chk(0)
        RaiseEvent Frmプリント範囲_Out(intKey)
    End Sub

    'Fキー表示の更新
    Public Sub subFkey_Function()
        CntFP.cntsubFP_Disp(1)
    End Sub

    '担当者入力（Shift+F1）
    Private Sub sub担当者入力()
        Dim strCd As String = InputBox("担当者番号を入力してください。", "担当者")
        ' Cancel returns an empty string, which IsNumeric rejects; CLng rounds a fractional entry.
        If IsNumeric(strCd) Then sub担当者Set(CLng(strCd))
    End Sub

    '担当者マスターにあればヘッダーに表示
    Friend Sub sub担当者Set(ByVal lngCd As Long)
        ' gobjTanto is the module's shared object; clearing it and filling slot 0 forms the lookup
        ' request.
        With gobjTanto
            .sub担当者_Clear_All()
            .mudtTANTO(0).mintKAISYA = gintIni会社
            .mudtTANTO(0).mlngCD = lngCd
            If .fnc担当者_get() Then
                glngIni担当者 = lngCd
                ' Header slot 8 gets the code padded to five digits, so 42 becomes "00042", and
                ' slot 9 gets the name.
                CntHP.mcntHP_NAME(8) = Format(lngCd, "00000")
                CntHP.mcntHP_NAME(9) = .mudtTANTO(0).mstrNM
                CntHP.mcntHP_Disp()
                CntFP.mcntFPstrMsg = ""
            Else
                ' On failure glngIni担当者 and the header keep their previous values.
                CntFP.mcntFPstrMsg = "担当者が登録されていません。"
            End If
            CntFP.cntsubFP_Disp(5)
        End With
    End Sub
#End Region

End Class

''' <summary>
''' 選択一覧（店舗・部門・仕入先・メーカー・季節で共用）。チェック状態は mudt*_SET(i).bln*SEL に反映。
''' 呼出側ごとの名称は同じ件数・配列の別名。
''' </summary>
Public Class cls選択一覧
    Inherits CheckedListBox

    ''' <summary>
    ''' intCd comes from the CD column; OnItemCheck writes the three flags together.
    ''' </summary>
    Public Structure udt選択
        Dim intCd As Integer
        Dim blnSEL As Boolean
        Dim blnTSEL As Boolean      '店舗用
        Dim blnBSEL As Boolean      '部門用
    End Structure

    Public mintTenpo_Max, mintBumon_Max, mintSiire_Max, mintmaker_Max, mintKisetu_Max As Integer
    Public mudtTENPO_SET(), mudtBUMON_SET(), mudtSiire_SET(), mudtmaker_SET(), mudtKISETU_SET() As udt選択

    Public Sub New()
        CheckOnClick = True
        ' Starting from an empty table keeps every array non-Nothing before real data arrives.
        sub一覧Set(Nothing)
    End Sub

    'マスター一覧（列 CD・NM）を未選択で表示
    Public Sub sub一覧Set(ByVal dtb As DataTable)
        ' A Nothing table counts as 0 rows, and udt(-1) is then an empty array.
        Dim intMax As Integer = If(dtb Is Nothing, 0, dtb.Rows.Count)
        Dim udt(intMax - 1) As udt選択

        Items.Clear()
        For intI As Integer = 0 To intMax - 1
            udt(intI).intCd = CInt(dtb.Rows(intI)("CD"))
            Items.Add(dtb.Rows(intI)("CD") & " " & dtb.Rows(intI)("NM"))
        Next
        ' All five names refer to one array, so a check stored through mudtTENPO_SET is visible
        ' through every name; each call starts a fresh unchecked array.
        mudtTENPO_SET = udt : mudtBUMON_SET = udt : mudtSiire_SET = udt : mudtmaker_SET = udt : mudtKISETU_SET = udt
        mintTenpo_Max = intMax : mintBumon_Max = intMax : mintSiire_Max = intMax : mintmaker_Max = intMax : mintKisetu_Max = intMax
    End Sub

    ''' <summary>
    ''' ItemCheck comes before the state changes, so NewValue gives the new state; the item index
    ''' equals the row index because rows were added in order.
    ''' </summary>
    Protected Overrides Sub OnItemCheck(ByVal ice As ItemCheckEventArgs)
        Dim bln As Boolean = ice.NewValue = CheckState.Checked
        mudtTENPO_SET(ice.Index).blnSEL = bln
        mudtTENPO_SET(ice.Index).blnTSEL = bln
        mudtTENPO_SET(ice.Index).blnBSEL = bln
        MyBase.OnItemCheck(ice)
    End Sub
End Class
