''' <summary>マスター参照画面（接続の受け渡しのみ。本プログラムからは開かない）</summary>
Public Class FrmMs_Get
    Inherits Form

    ''' <summary>
    ''' Oracle connection stored by the caller; nothing in this class reads it.
    ''' </summary>
    Public mcnnMate As System.Data.OracleClient.OracleConnection
End Class
