Imports System.Data.OracleClient
Imports System.Reflection
Imports System.Xml.Serialization
Imports MyNNSvb.CommDB

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' 試験の足場：出荷したスキーマから作る試験用データベースと設定ファイルを用意し、プログラム自身の
''' 開始（mFrmBK2401.Main）を動かして、途中に開くモーダル画面（メッセージ、保存先）に答える。
''' </summary>
Public Class BK2401実行
    Implements IDisposable

    ''' <summary>
    ''' Sets up a throwaway PostgreSQL database and settings file for one test, starts the program
    ''' through mFrmBK2401.Main on the test thread and answers the modal windows it opens. The
    ''' constructor creates the database from schema.sql and data.sql, Run resets the program's
    ''' shared globals and rewrites the settings file, and Dispose drops the database and deletes
    ''' the temporary folder. While Main runs, a 50 ms timer polls the open forms: message boxes are
    ''' recorded and closed, save and print dialogs take the next queued answer, and other forms go
    ''' to mfncForm. Because the program keeps its state in shared globals, the assembly turns off
    ''' parallel test runs.
    ''' </summary>
    Private Shared mintDB As Integer
    Public Shared ReadOnly mstrBin As String = Application.StartupPath   'プログラムが INI\ を探す所（試験ではテストホストの場所）
    ''' <summary>
    ''' The shared counter is incremented atomically, so each instance in one process gets its own
    ''' name; for process 1234 the second instance uses bk2401_t1234_2. The same name is used for
    ''' the folder under the temp path.
    ''' </summary>
    Public ReadOnly mstrDB As String = "bk2401_t" & Process.GetCurrentProcess().Id & "_" & Threading.Interlocked.Increment(mintDB)
    Public ReadOnly mstrDir As String = Path.Combine(Path.GetTempPath(), mstrDB)
    ''' <summary>
    ''' The log goes into the temporary folder, so Dispose removes it together with the folder;
    ''' Xmlオラクル is filled in by the constructor.
    ''' </summary>
    Public m設定 As New XmlIni With {.Xml会社 = 1, .Xml店舗 = 1, .Xml名称 = "試験商事", .Xml端末 = 2, .Xml担当者 = "00007",
                                      .Xml処理店舗 = 99999, .XmlSuperPassWord = 4321, .XmlCSV_WRITE_Last = 1,
                                      .XmlLOG_PATH = mstrDir, .XmlLOG = "BK2401.log", .Xmlプリンター = "NON"}
    Public mlstMsg As New List(Of String)           '表示されたメッセージボックスの文
    Public mqueSave As New Queue(Of String)         '保存先の答え（Nothing はキャンセル）
    Public mquePrint As New Queue(Of Boolean)       '印刷画面の答え（True は OK、False はキャンセル）
    Public mfncForm As Func(Of Form, Boolean)       'その他の画面への応答（True で応答済み）
    ''' <summary>
    ''' Holds dialogs already answered, so the timer does not answer a dialog twice while it is
    ''' still visible; an entry is dropped once its form is hidden.
    ''' </summary>
    Private ReadOnly mhsh応答済 As New HashSet(Of Form)
    ''' <summary>
    ''' The failure that Run rethrows: an exception from the operation replaces any earlier one,
    ''' while UI-thread exceptions and the timeout only fill it when it is empty.
    ''' </summary>
    Private mexc As Exception
    ''' <summary>
    ''' Stops subTick from running inside itself, for instance when a click it performs opens a
    ''' modal window whose message loop lets the timer tick again.
    ''' </summary>
    Private mblnTick As Boolean
    Private mdtmLimit As Date

    Public Sub New()
        Directory.CreateDirectory(mstrDir)
        ' Connects to the server's postgres database because the test database does not exist yet.
        Using cnn As New OracleConnection(fnc接続("postgres"))
            cnn.Open()
            Call New OracleCommand("CREATE DATABASE " & mstrDB, cnn).ExecuteNonQuery()
        End Using
        ' Must be set before the scripts run, since SQL connects with this string.
        m設定.Xmlオラクル = fnc接続(mstrDB)
        For Each strFile As String In {"schema.sql", "data.sql"}
            ' Each script file is sent as one command text, schema first so that the data finds
            ' its tables.
            SQL(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DB", strFile)))
        Next
    End Sub

    Private Shared Function fnc接続(ByVal strDB As String) As String
        ' Pooling is off, so closing a connection ends its server session and no idle pooled
        ' session stays on the test database.
        Return "Host=localhost;Port=5432;Username=bk2401;Password=bk2401;Pooling=false;Database=" & strDB
    End Function

    ''' <summary>試験用データベースで SQL を実行する（値は :p0, :p1 … で渡す）。</summary>
    Public Function SQL(ByVal strSQL As String, ByVal ParamArray objValues() As Object) As Object
        ' Opens a fresh connection for each call; ExecuteScalar returns the first column of the
        ' first row, or Nothing when there is none, and Nothing values are sent as NULL.
        Using cnn As New OracleConnection(m設定.Xmlオラクル)
            cnn.Open()
            Dim cmd As New OracleCommand(strSQL, cnn)
            For i As Integer = 0 To objValues.Length - 1
                cmd.Parameters.AddWithValue(":p" & i, objValues(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>表に一行加える：列名と値を交互に。</summary>
    Public Sub Insert(ByVal strTable As String, ByVal ParamArray objItems() As Object)
        Dim lstCol As New List(Of String), lstPrm As New List(Of String), lstVal As New List(Of Object)
        ' Items are read two at a time, so an odd count fails at objItems(i + 1). Example:
        ' Insert("T", "A", 1, "B", 2) builds INSERT INTO T (A,B) VALUES (:p0,:p1) with the values
        ' 1 and 2.
        For i As Integer = 0 To objItems.Length - 1 Step 2
            lstCol.Add(objItems(i))
            lstPrm.Add(":p" & lstVal.Count)
            lstVal.Add(objItems(i + 1))
        Next
        SQL("INSERT INTO " & strTable & " (" & String.Join(",", lstCol) & ") VALUES (" & String.Join(",", lstPrm) & ")", lstVal.ToArray())
    End Sub

    ''' <summary>
    ''' 試験の基本マスター：店舗 1 本店・2 駅前店、大分類 1 衣料、分類 10 婦人、部門 100 ブラウス（原価率 65）・
    ''' 200 スカート（原価率 70）、担当者 7 山田。年度は 4 月から、締日は月末。
    ''' </summary>
    Public Sub subマスター登録()
        Insert("TENPO", "KAISYA", 1, "CD", 1, "NM", "本店")
        Insert("TENPO", "KAISYA", 1, "CD", 2, "NM", "駅前店")
        Insert("DBNRI", "KAISYA", 1, "CD", 1, "NM", "衣料")
        Insert("BUNRI", "KAISYA", 1, "CD", 10, "NM", "婦人", "GRUP", 1)
        Insert("BUMON", "KAISYA", 1, "CD", 100, "NM", "ブラウス", "GRUP", 10, "GENKARITU", 65)
        Insert("BUMON", "KAISYA", 1, "CD", 200, "NM", "スカート", "GRUP", 10, "GENKARITU", 70)
        Insert("TANTO", "KAISYA", 1, "CD", 7, "NM", "山田")
    End Sub

    ''' <summary>移動を一行：表、日付、区分、店舗、部門、商品、数量、原価、売価（在庫への効果：入 +、出 -）。</summary>
    Public Sub sub移動(ByVal strTable As String, ByVal intYMD As Integer, ByVal intKUBN As Integer, ByVal intTenpo As Integer,
                       ByVal intBumon As Integer, ByVal lngSyohn As Long, ByVal decKosu As Decimal, ByVal decDkei As Decimal, ByVal decUkei As Decimal,
                       Optional ByVal decUrkei As Decimal = 0)
        ' Classification 10 and major class 1 are fixed, matching those registered by subマスター登録.
        Insert(strTable, "YMD", intYMD, "KUBN", intKUBN, "TENPO", intTenpo, "BUMON", intBumon, "BUNRI", 10, "DBNRI", 1, "SYOHN", lngSyohn,
               "KOSU", decKosu, "DKEI", decDkei, "UKEI", decUkei, "URKEI", decUrkei)
    End Sub

    ''' <summary>期間指定の日付を入れる。</summary>
    Public Shared Sub sub期間(ByVal f As Frmプリント範囲, ByVal strFrom As String, ByVal strTo As String)
        f.rbn2_6.Checked = True
        f.txt日付From.Text = strFrom
        f.txt日付To.Text = strTo
    End Sub

    Public Shared ReadOnly Property mstr設定File As String
        Get
            Return Path.Combine(mstrBin, "INI", "初期設定.xml")
        End Get
    End Property

    Public Sub sub設定書込(Optional ByVal strFile As String = Nothing)
        If strFile Is Nothing Then strFile = mstr設定File
        ' Creates the INI folder on first use. The file is overwritten, not appended to, and
        ' written in Shift_JIS, the encoding fnc設定読込 reads it back with.
        Directory.CreateDirectory(Path.GetDirectoryName(strFile))
        Using writer As New StreamWriter(strFile, False, System.Text.Encoding.GetEncoding("Shift_JIS"))
            Call New XmlSerializer(GetType(XmlIni)).Serialize(writer, m設定)
        End Using
    End Sub

    Public Shared Function fnc設定読込() As XmlIni
        Using reader As New StreamReader(mstr設定File, System.Text.Encoding.GetEncoding("Shift_JIS"))
            Return New XmlSerializer(GetType(XmlIni)).Deserialize(reader)
        End Using
    End Function

    ''' <summary>
    ''' プログラムを開始し、プリント範囲画面が出たら sub操作 を実行する。操作の後（失敗しても）F1 で終了する。
    ''' </summary>
    Public Sub Run(ByVal sub操作 As Action(Of Frmプリント範囲), Optional ByVal strCommand As String = "")
        ' Globals come first because the next line takes the form made there; the settings file is
        ' written before Main so it is in place when the program starts.
        subGlobals_New()
        sub設定書込()
        Dim frm範囲 As Frmプリント範囲 = gFrmプリント範囲
        ' BeginInvoke defers the operation until the Shown handler has returned, so the operation
        ' runs from the message loop after the form has finished showing.
        AddHandler frm範囲.Shown, Sub() frm範囲.BeginInvoke(New Action(Sub() sub実行(frm範囲, sub操作)))
        ' Once past this deadline, subTick records a TimeoutException and closes every open form.
        mdtmLimit = Now.AddSeconds(40)
        ' The timer ticks on the UI thread, also inside the modal loops of dialogs, which is how
        ' dialogs opened by the program get answered.
        Using tmr As New Timer With {.Interval = 50}
            AddHandler tmr.Tick, AddressOf subTick
            tmr.Start()
            ' Collects UI-thread exceptions instead of the default error dialog, and only while
            ' Main runs.
            AddHandler Application.ThreadException, AddressOf subThreadException
            mFrmBK2401.Main()
            RemoveHandler Application.ThreadException, AddressOf subThreadException
        End Using
        ' Rethrowing through ExceptionDispatchInfo keeps the original stack trace in the test
        ' failure.
        If mexc IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(mexc).Throw()
    End Sub

    Private Sub subThreadException(ByVal sender As Object, ByVal e As Threading.ThreadExceptionEventArgs)
        If mexc Is Nothing Then mexc = e.Exception
    End Sub

    Private Sub sub実行(ByVal frm範囲 As Frmプリント範囲, ByVal sub操作 As Action(Of Frmプリント範囲))
        Try
            sub操作(frm範囲)
        Catch ex As Exception
            mexc = ex
        Finally
            ' Only when the operation left the form open, so F1 is not sent to a form that is
            ' already closed.
            If frm範囲.Visible Then subKey(frm範囲, Keys.F1)
        End Try
    End Sub

    ''' <summary>画面のキー操作（KeyDown）として key を押す。</summary>
    Public Shared Sub subKey(ByVal ctl As Control, ByVal key As Keys)
        ' OnKeyDown is protected, so it is called by reflection. Invoke dispatches virtually, so a
        ' form's override and its KeyDown handlers run as for a real key press, without the
        ' control needing focus.
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ctl, {New KeyEventArgs(key)})
    End Sub

    ''' <summary>画面とその子の表示文字をすべて集める。</summary>
    Public Shared Function fnc表示文字(ByVal ctl As Control) As String
        ' Depth first: each control's Text comes before its children's, each followed by a line
        ' feed.
        Dim str As String = ctl.Text & vbLf
        For Each ctlChild As Control In ctl.Controls
            str &= fnc表示文字(ctlChild)
        Next
        Return str
    End Function

    Private Sub subTick(ByVal sender As Object, ByVal e As EventArgs)
        If mblnTick Then Return
        mblnTick = True
        Try
            ' A copy is taken because closing forms below changes Application.OpenForms while it
            ' is being walked.
            Dim lstForm As List(Of Form) = Application.OpenForms.Cast(Of Form).ToList()
            ' A hidden form is forgotten, so a dialog that is shown again can be answered again.
            mhsh応答済.RemoveWhere(Function(f) Not f.Visible)
            If Now > mdtmLimit Then
                If mexc Is Nothing Then mexc = New TimeoutException("画面が閉じない: " & String.Join(",", lstForm.Select(Function(f) f.Text)))
                ' Newest first, so a modal window closes before the form that opened it.
                For Each frm As Form In Enumerable.Reverse(lstForm)
                    frm.Close()
                Next
            End If
            For Each frm As Form In lstForm
                If Not frm.Visible OrElse mhsh応答済.Contains(frm) Then Continue For
                Select Case frm.GetType().Name
                    Case "MessageBoxForm"
                        ' The message box window is found by its class name and its text is read
                        ' from its private field msgbox_text. It is then closed without pressing a
                        ' button and is not marked answered.
                        mlstMsg.Add(frm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm))
                        frm.Close()
                    Case "DialogForm"
                        Dim ctls = frm.Controls.Cast(Of Control)()
                        ' A dialog with a Save control is a save dialog. It is answered only while
                        ' answers are queued; otherwise it stays open until a later tick or the
                        ' deadline.
                        If ctls.Any(Function(c) c.Text = "Save") AndAlso mqueSave.Count > 0 Then
                            Dim strFile As String = mqueSave.Dequeue()
                            If strFile Is Nothing Then
                                ctls.OfType(Of Button).First(Function(b) b.Text = "Cancel").PerformClick()
                            Else
                                ' The last control whose type is exactly ComboBox, not a subclass,
                                ' takes the file name.
                                ctls.OfType(Of ComboBox).Last(Function(c) c.GetType() Is GetType(ComboBox)).Text = strFile
                                ctls.OfType(Of Button).First(Function(b) b.Text = "Save").PerformClick()
                            End If
                            mhsh応答済.Add(frm)
                        ElseIf ctls.Any(Function(c) c.Text = "OK") AndAlso mquePrint.Count > 0 Then
                            Dim strButton As String = If(mquePrint.Dequeue(), "OK", "Cancel")
                            ctls.OfType(Of Button).First(Function(b) b.Text = strButton).PerformClick()
                            mhsh応答済.Add(frm)
                        End If
                    Case Else
                        ' Forms for which mfncForm returns False are offered to it again on the
                        ' next tick.
                        If mfncForm IsNot Nothing AndAlso mfncForm(frm) Then mhsh応答済.Add(frm)
                End Select
            Next
        Finally
            mblnTick = False
        End Try
    End Sub

    ''' <summary>前の試験が閉じた共通オブジェクトと表を作り直す（プログラムの開始時と同じ状態）。</summary>
    Private Shared Sub subGlobals_New()
        mcnnMate = New OracleConnection
        gobjCommDB = New MyNNSvb.CommDB.clsCommDB
        gobjTenpo = New clsTENPO.mclsTENPO
        gobjDbnri = New clsDBNRI.mclsDBNRI
        gobjBunri = New clsBUNRI.mclsBUNRI
        gobjBumon = New clsBUMON.mclsBUMON
        gobjTanto = New clsTANTO.mclsTANTO
        gobjSiire = New clsSIIRE.mclsSIIRE
        gobjMaker = New clsMAKER.mclsMAKER
        gobjRegmf = New clsREGMF.mclsREGMF
        gobjSystm = New clsSYSTM.mclsSYSTM
        gobjClass = New clsCLASS.mclsCLASS
        gFrmMs_Get = New FrmMs_Get
        gFrm集計明細 = New Frm集計明細.mFrm集計明細
        gFrmプリント範囲 = New Frmプリント範囲
        gdtbMain = New DataTable
        gdtbMainS = New DataTable
        gdtbWork = New DataTable
        gdtbBumonG = New DataTable
        ' Visual Basic array bounds are upper bounds, so these arrays hold 24, 3, 4 and 6
        ' elements.
        gudt項目Data = New udt項目Data(23) {}
        gudtチェックボックス項目Data = New udtボックス項目Data(2) {}
        gudtラジオボックス項目Data = New udtボックス項目Data(3) {}
        gudtCommandData = New udtCommandData(5) {}
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Using cnn As New OracleConnection(fnc接続("postgres"))
            cnn.Open()
            ' WITH (FORCE) ends any sessions still connected to the test database, so the drop
            ' does not fail on them.
            Call New OracleCommand("DROP DATABASE IF EXISTS " & mstrDB & " WITH (FORCE)", cnn).ExecuteNonQuery()
        End Using
        ' Deletes the folder recursively, together with the log written there.
        Directory.Delete(mstrDir, True)
    End Sub
End Class
