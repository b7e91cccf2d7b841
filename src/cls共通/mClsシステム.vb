Imports System.Data.OracleClient

Namespace cls共通

    ''' <summary>システムマスタ（SYSTM：期首月・締日）</summary>
    Public Class mClsシステム
        Public mcnnMate As OracleConnection
        Public mobjcommDB As mCls共通DB

        Public Structure システムData
            Public mintKAISYA As Integer
            Public mintHAJIME As Integer
            Public mintSIME As Integer
        End Structure
        ''' <summary>
        ''' One-element array; only slot 0 is used.
        ''' </summary>
        Public mudtSYSTM(0) As システムData

        Public Sub subシステム_Clear_All()
            mudtSYSTM(0) = New システムData
        End Sub

        ''' <summary>会社のシステムレコードを読む。無ければ False</summary>
        Public Function fncシステム_get() As Boolean
            ' mudtSYSTM(0).mintKAISYA must be set and mcnnMate open before the call.
            Dim cmd As New OracleCommand("SELECT HAJIME, SIME FROM SYSTM WHERE KAISYA = :KAISYA", mcnnMate)
            cmd.Parameters.AddWithValue("KAISYA", mudtSYSTM(0).mintKAISYA)
            Dim dr As OracleDataReader = cmd.ExecuteReader()
            ' The result is whether a row exists; only the first row is read, and without one
            ' HAJIME and SIME keep their earlier values.
            fncシステム_get = dr.Read()
            If fncシステム_get Then
                mudtSYSTM(0).mintHAJIME = CInt(dr("HAJIME"))
                mudtSYSTM(0).mintSIME = CInt(dr("SIME"))
            End If
            dr.Close()
        End Function
    End Class

End Namespace
