''' <summary>マスター画面（本プログラムでは接続の受け渡し先としてのみ使う）</summary>
Public Class FrmMs_Get
    Inherits Form

    ''' <summary>
    ''' Public connection field; nothing in this form opens, closes or reads it.
    ''' </summary>
    Public mcnnMate As System.Data.OracleClient.OracleConnection
End Class
