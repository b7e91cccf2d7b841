Imports System.Data.OracleClient

Namespace cls共通

    ''' <summary>担当者マスタ（TANTO）</summary>
    Public Class mCls社員
        Public mcnnMate As OracleConnection
        Public mobjcommDB As mCls共通DB

        Public Structure 社員Data
            Public mintKAISYA As Integer
            Public mlngCD As Long
            Public mstrNM As String
        End Structure
        ''' <summary>
        ''' One-element array; these methods only read and write index 0, which acts as both the key
        ''' input and the name output.
        ''' </summary>
        Public mudtTANTO(0) As 社員Data

        Public Sub sub_Clear_All()
            ' Zeroes the company and staff codes and sets the name to an empty string instead of
            ' Nothing.
            mudtTANTO(0) = New 社員Data With {.mstrNM = ""}
        End Sub

        ''' <summary>会社・担当者コードで担当者名を読む。無ければ False</summary>
        Public Function fnc社員_get() As Boolean
            ' mcnnMate must already be open, and mudtTANTO(0) must hold the company and staff
            ' codes. When no row is found or the name is NULL, mstrNM keeps its previous value.
            Dim cmd As New OracleCommand("SELECT TANTONM FROM TANTO WHERE KAISYA = :KAISYA AND TANTO = :TANTO", mcnnMate)
            cmd.Parameters.AddWithValue("KAISYA", mudtTANTO(0).mintKAISYA)
            cmd.Parameters.AddWithValue("TANTO", mudtTANTO(0).mlngCD)
            Dim objNM As Object = cmd.ExecuteScalar()
            If objNM Is Nothing OrElse IsDBNull(objNM) Then Return False
            mudtTANTO(0).mstrNM = CStr(objNM)
            Return True
        End Function
    End Class

End Namespace
