Imports System.Data.OracleClient
Imports System.IO
Imports System.Xml.Serialization

Namespace Global.MyNNSvb.CommDB

    ''' <summary>初期設定ファイル（INI\初期設定.xml）の内容</summary>
    Public Class XmlIni
        ''' <summary>
        ''' Each public field is read and written by XmlSerializer as an element of the same name;
        ''' elements absent from the file leave the initial values set here, so Xml担当者 stays "00000"
        ''' and the strings stay empty rather than Nothing.
        ''' </summary>
        Public Xml会社 As Integer
        Public Xml店舗 As Integer
        Public Xml名称 As String = ""
        Public Xml端末 As Integer
        Public Xml端末名称 As String = ""
        Public Xml担当者 As String = "00000"
        Public Xml複数起動 As Integer
        ''' <summary>
        ''' pfcDBOpen copies this unchanged into mcnnMate.ConnectionString.
        ''' </summary>
        Public Xmlオラクル As String = ""           '接続文字列
        Public XmlCSV_READ_PATH As String = ""
        Public XmlCSV_READ_PATHLast As String = ""
        Public XmlCSV_READ_Last As Integer
        Public XmlCSV_WRITE_PATH As String = ""
        Public XmlCSV_WRITE_PATHLast As String = ""
        Public XmlCSV_WRITE_Last As Integer
        Public XmlEXCEL_PATH As String = ""
        Public XmlPDF_PATH As String = ""
        Public XmlLOG_PATH As String = ""
        Public XmlLOG As String = ""                '記録ファイル名
        Public Xml端末Level As Integer
        Public Xml担当Level As String = "0"
        Public XmlメンテMode As Integer
        Public Xml実行チェック As Boolean
        Public XmlSuperPassWord As Integer
        Public XmlPrintNo As Integer
        Public Xml検索 As Integer
        Public Xml処理店舗 As Integer
        Public Xmlプリンター As String = ""
        Public Xml週開始曜日 As Integer
        Public XmlTotalPage As Integer
    End Class

    ''' <summary>
    ''' 共通処理：初期設定、データベース接続、メッセージ、システム日付、文書管理連番、記録、ＣＳＶ書出し
    ''' </summary>
    Public Class clsCommDB

        ''' <summary>
        ''' Appended to mstrPATH by both pfc共通開始 (when no file is given) and psb共通終了, so mstrPATH
        ''' must be set before either call; the leading backslash expects mstrPATH without a
        ''' trailing one.
        ''' </summary>
        Public Const mstrIni_File As String = "\INI\初期設定.xml"
        ''' <summary>
        ''' One encoding shared by the settings file, the log file and the CSV output, so all three
        ''' are read and written as Shift_JIS.
        ''' </summary>
        Private ReadOnly mShift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        ''' <summary>
        ''' One serializer for XmlIni, reused for both reading in pfc共通開始 and writing back in
        ''' psb共通終了.
        ''' </summary>
        Private ReadOnly mserializer As New XmlSerializer(GetType(XmlIni))

        Public mstrPATH As String = ""              'アプリケーションPATH
        ''' <summary>
        ''' Replaced as a whole by pfc共通開始 when reading succeeds; after a failed read it keeps the
        ''' defaults of a new XmlIni.
        ''' </summary>
        Public Xml初期設定 As New XmlIni
        ''' <summary>
        ''' Created closed; pfcDBOpen opens it, and FncGET_MSG, pfcGetSysdate and pfcGetPrintSEQ_999
        ''' run their commands on it, so they need it open first.
        ''' </summary>
        Public mcnnMate As New OracleConnection
        Public mstrMsg_1 As String = ""
        Public mintSYSDATE As Integer               'yyyymmdd
        Public mintSYSDATE_Time As Integer          '0時からのms
        Public mintPrintSEQ_999 As Integer          '文書管理連番

        'ＣＳＶ書出し（ファイル選択）
        Public mstrCSV_Write_Title As String = ""
        Public mstrCSV_Write_Path As String = ""
        Public mstrCSV_Write_Name As String = ""
        Public mstrCSV_Write_Filter As String = ""
        Public mstrCSV_Write_Filter_Chk As String = ""
        Public mstrCSV_Write_File_Name As String = ""
        ''' <summary>
        ''' Set by pfcCSV_Write_Main, which uses 9 as its cancel code.
        ''' </summary>
        Public mintCSV_Write_Status As Integer      '0:OK 1:File無 2:Path無 その他:Cancel

        ''' <summary>初期設定ファイルを読む（strFile が Nothing なら既定のファイル）。読めなければ False。</summary>
        Public Function pfc共通開始(ByVal strFile As String) As Boolean
            ' Only Nothing selects the default file; an empty string is used as given and fails to
            ' open, returning False.
            If strFile Is Nothing Then strFile = mstrPATH & mstrIni_File
            Try
                Using reader As New StreamReader(strFile, mShift_JIS)
                    ' A missing file, unreadable text or XML that does not match XmlIni throws
                    ' inside the Try, so the method returns False and Xml初期設定 keeps its previous
                    ' contents.
                    Xml初期設定 = DirectCast(mserializer.Deserialize(reader), XmlIni)
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>初期設定を書き戻す（担当者、担当Level、最後のＣＳＶ書出し先が次の開始に残る）。</summary>
        Public Sub psb共通終了()
            ' Overwrites the whole file with the current Xml初期設定; there is no Try, so a missing
            ' INI folder or a write error reaches the caller.
            Using writer As New StreamWriter(mstrPATH & mstrIni_File, False, mShift_JIS)
                mserializer.Serialize(writer, Xml初期設定)
            End Using
        End Sub

        Public Function pfcDBOpen() As Boolean
            Try
                ' A bad connection string or a failed open both land in the Catch and give False,
                ' so callers check the result instead of catching.
                mcnnMate.ConnectionString = Xml初期設定.Xmlオラクル
                mcnnMate.Open()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>メッセージ intFrom～intTo の最初の一件を mstrMsg_1 へ。無ければ False。</summary>
        Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
            ' ExecuteScalar returns the first column of the first row, and ORDER BY makes that the
            ' lowest message number in range; with rows 105 and 120 in a range 100–199, the text
            ' of 105 is taken.
            Dim cmd As New OracleCommand("SELECT MSG FROM MSGMF WHERE MSGNO BETWEEN :f AND :t ORDER BY MSGNO", mcnnMate)
            cmd.Parameters.AddWithValue(":f", intFrom)
            cmd.Parameters.AddWithValue(":t", intTo)
            Dim objMsg As Object = cmd.ExecuteScalar()
            ' Nothing only when no row matches; a NULL MSG comes back as DBNull, whose ToString
            ' gives "", and the method still returns True.
            If objMsg Is Nothing Then Return False
            mstrMsg_1 = objMsg.ToString
            Return True
        End Function

        Public Sub pfcGetSysdate()
            ' The first column is the date as a yyyymmdd integer; the second is milliseconds since
            ' midnight, at most 86,399,999, which fits an Integer.
            Dim cmd As New OracleCommand("SELECT CAST(TO_CHAR(LOCALTIMESTAMP, 'YYYYMMDD') AS INTEGER), " &
                                         "CAST(EXTRACT(EPOCH FROM LOCALTIME) * 1000 AS INTEGER)", mcnnMate)
            Using rdr As OracleDataReader = cmd.ExecuteReader()
                ' The result of Read is not checked, so the query is expected to return exactly
                ' one row.
                rdr.Read()
                mintSYSDATE = rdr(0)
                mintSYSDATE_Time = rdr(1)
            End Using
        End Sub

        Public Sub pfcGetPrintSEQ_999()
            ' Each call takes a new value from the sequence, so calling twice skips a number.
            mintPrintSEQ_999 = New OracleCommand("SELECT NEXTVAL('SEQ_PRINT_999')", mcnnMate).ExecuteScalar()
        End Sub

        ''' <summary>記録ファイル（LOG_PATH\LOG）へ日時付きの一行を追記する。</summary>
        Public Sub psbログ出力(ByVal strLog As String)
            ' Append mode creates the file if absent; the folder LOG_PATH must exist and is joined
            ' to LOG with one backslash.
            Using writer As New StreamWriter(Xml初期設定.XmlLOG_PATH & "\" & Xml初期設定.XmlLOG, True, mShift_JIS)
                ' Each line is "yyyy/MM/dd HH:mm:ss," followed by the text, so the text after the
                ' first comma is the message.
                writer.WriteLine(Format(Now, "yyyy/MM/dd HH:mm:ss") & "," & strLog)
            End Using
        End Sub

        ''' <summary>保存先をファイル選択画面で選ばせ、mstrCSV_Write_File_Name / Path / Status をセットする。</summary>
        Public Sub pfcCSV_Write_Main()
            Using dlg As New SaveFileDialog
                dlg.Title = mstrCSV_Write_Title
                dlg.InitialDirectory = mstrCSV_Write_Path
                dlg.FileName = mstrCSV_Write_Name
                dlg.Filter = mstrCSV_Write_Filter
                ' Cleared before showing the dialog so a cancel never leaves the previous file
                ' name for pfcCSV_Write_Item.
                mstrCSV_Write_File_Name = ""
                If dlg.ShowDialog() <> DialogResult.OK Then
                    mintCSV_Write_Status = 9
                    Return
                End If
                mstrCSV_Write_File_Name = dlg.FileName
            End Using
            Dim strFolder As String = Path.GetDirectoryName(mstrCSV_Write_File_Name)
            ' A name that is only an extension, such as ".csv", has an empty base name and gives
            ' status 1.
            If Path.GetFileNameWithoutExtension(mstrCSV_Write_File_Name) = "" Then
                mintCSV_Write_Status = 1
            ElseIf strFolder = "" OrElse String.Compare(Path.GetExtension(mstrCSV_Write_File_Name), mstrCSV_Write_Filter_Chk, True) <> 0 Then
                mintCSV_Write_Status = 2
            Else
                ' The folder is remembered only on success and becomes the dialog's
                ' InitialDirectory on the next call.
                mstrCSV_Write_Path = strFolder
                mintCSV_Write_Status = 0
            End If
        End Sub

        ''' <summary>選ばれたファイルへ一行書く（blnAppend False は上書き）。書けなければ False。</summary>
        Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strData As String) As Boolean
            Try
                ' Each call opens and closes the file chosen by pfcCSV_Write_Main; the first line
                ' is written with blnAppend False to replace the file and the rest with True.
                Using writer As New StreamWriter(mstrCSV_Write_File_Name, blnAppend, mShift_JIS)
                    writer.WriteLine(strData)
                End Using
                Return True
            Catch ex As IOException
                Return False
            End Try
        End Function

    End Class

End Namespace
