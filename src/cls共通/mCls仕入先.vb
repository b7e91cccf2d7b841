Imports System.Data.OracleClient

Namespace cls共通

    ''' <summary>仕入先マスタ（SIIRE）</summary>
    Public Class mCls仕入先

        Public Structure SIIRE_Data
            Public mintKAISYA As Integer
            Public mintCD As Integer
            Public mstrNM As String
            Public mintSOUGAKU As Integer       '0:外税 1:総額（税込）
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As mCls共通DB
        ''' <summary>
        ''' Used only by FncSIIRE範囲_取得; the other lookups take the company from mudtSIIRE(0).
        ''' </summary>
        Public mintKAISYA As Integer
        Public mudtSIIRE(0) As SIIRE_Data
        ''' <summary>
        ''' Slots 1-6 hold SIME1-SIME6; slot 0 stays unused.
        ''' </summary>
        Public mintSime_date(6) As Integer      '締日 1～6（0:未使用 99:月末）

        Public Sub sub_Clear_All()
            mudtSIIRE(0) = New SIIRE_Data
            ' A new structure has Nothing for the name, so it is set to "" so that callers always
            ' get a string.
            mudtSIIRE(0).mstrNM = ""
            Array.Clear(mintSime_date, 0, mintSime_date.Length)
        End Sub

        ''' <summary>会社・仕入先コードで名称と総額区分を取得する</summary>
        Public Function fnc仕入先_get() As Boolean
            ' mudtSIIRE(0) must hold the company and supplier code before the call.
            Dim cmd As New OracleCommand("SELECT SIIRENM, SOUGAKU FROM SIIRE WHERE KAISYA = :KAISYA AND SIIRE = :SIIRE", mcnnMate)
            cmd.Parameters.AddWithValue("KAISYA", mudtSIIRE(0).mintKAISYA)
            cmd.Parameters.AddWithValue("SIIRE", mudtSIIRE(0).mintCD)
            Dim dr As OracleDataReader = cmd.ExecuteReader()
            ' When no row is found, the name and SOUGAKU keep their previous values.
            fnc仕入先_get = dr.Read()
            If fnc仕入先_get Then
                mudtSIIRE(0).mstrNM = CStr(dr("SIIRENM"))
                mudtSIIRE(0).mintSOUGAKU = CInt(dr("SOUGAKU"))
            End If
            dr.Close()
        End Function

        ''' <summary>仕入先コード範囲の仕入先を dtb（列 SIIRE）へ取り出す</summary>
        Public Function FncSIIRE範囲_取得(ByVal dtb As DataTable, ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
            ' The code range includes both ends and is ordered by code.
            Dim cmd As New OracleCommand("SELECT SIIRE FROM SIIRE WHERE KAISYA = :KAISYA AND SIIRE BETWEEN :SFROM AND :STO ORDER BY SIIRE", mcnnMate)
            cmd.Parameters.AddWithValue("KAISYA", mintKAISYA)
            cmd.Parameters.AddWithValue("SFROM", intFrom)
            cmd.Parameters.AddWithValue("STO", intTo)
            ' Clear removes old rows but keeps the columns, and Fill then appends the new rows.
            dtb.Clear()
            Call New OracleDataAdapter(cmd).Fill(dtb)
            ' The result is always True; a database error surfaces as an exception.
            Return True
        End Function

        ''' <summary>締日1～6を mintSime_date へ読み、intTarget と一致する番号を返す（無ければ 0）</summary>
        Public Function Fnc締日のチェック(ByVal intTarget As Integer) As Integer
            Dim intI As Integer
            ' The six closing days are read by column position 0-5 into slots 1-6.
            Dim cmd As New OracleCommand("SELECT SIME1, SIME2, SIME3, SIME4, SIME5, SIME6 FROM SIIRE WHERE KAISYA = :KAISYA AND SIIRE = :SIIRE", mcnnMate)
            cmd.Parameters.AddWithValue("KAISYA", mudtSIIRE(0).mintKAISYA)
            cmd.Parameters.AddWithValue("SIIRE", mudtSIIRE(0).mintCD)
            Dim dr As OracleDataReader = cmd.ExecuteReader()
            ' With no row, the slots keep their earlier values, which are zero after
            ' sub_Clear_All.
            If dr.Read() Then
                For intI = 1 To 6
                    mintSime_date(intI) = CInt(dr(intI - 1))
                Next
            End If
            dr.Close()
            ' The first match wins: SIME1 = 10 and SIME2 = 20 with target 20 return 2. A target of
            ' 0 matches the first unused slot.
            For intI = 1 To 6
                If mintSime_date(intI) = intTarget Then Return intI
            Next
            Return 0
        End Function

    End Class

End Namespace
