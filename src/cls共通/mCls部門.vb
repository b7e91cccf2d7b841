Imports System.Data.OracleClient

Namespace cls共通

    ''' <summary>部門マスタ（本プログラムでは接続と共通オブジェクトのみ使用）</summary>
    Public Class mCls部門
        ''' <summary>
        ''' Both fields are filled from outside; this class has no members that use them.
        ''' </summary>
        Public mcnnMate As OracleConnection
        Public mobjcommDB As mCls共通DB
    End Class

End Namespace
