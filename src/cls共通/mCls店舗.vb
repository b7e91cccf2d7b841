Imports System.Data.OracleClient

Namespace cls共通

    ''' <summary>店舗マスタ（TENPO）</summary>
    Public Class mCls店舗

        Public mcnnMate As OracleConnection
        Public mobjcommDB As mCls共通DB
        ''' <summary>
        ''' Must be set before Fnc店舗をDataTableへ, which filters on it.
        ''' </summary>
        Public mintKAISYA As Integer

        ''' <summary>店舗コード範囲の店舗（TENPO, TENPONM）を dtb へ取り出す</summary>
        Public Function Fnc店舗をDataTableへ(ByVal dtb As DataTable, ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
            ' The code range includes both ends and is ordered by store code.
            Dim cmd As New OracleCommand("SELECT TENPO, TENPONM FROM TENPO WHERE KAISYA = :KAISYA AND TENPO BETWEEN :TFROM AND :TTO ORDER BY TENPO", mcnnMate)
            cmd.Parameters.AddWithValue("KAISYA", mintKAISYA)
            cmd.Parameters.AddWithValue("TFROM", intFrom)
            cmd.Parameters.AddWithValue("TTO", intTo)
            ' Clear keeps the columns; Fill then appends TENPO and TENPONM rows.
            dtb.Clear()
            Call New OracleDataAdapter(cmd).Fill(dtb)
            ' The result is always True; a database error surfaces as an exception.
            Return True
        End Function

    End Class

End Namespace
