Namespace cls共通

    ''' <summary>
    ''' 日付管理。締日 mint締日（99:月末、それ以外は 1～28）で区切った年月度と、期首 mint期首 から始まる年度を扱う。
    ''' 年月度 yyyyMM は前月の締日の翌日から当月の締日まで（月末締めは暦月）。
    ''' </summary>
    Public Class mCls日付管理

        ''' <summary>
        ''' Start month of the fiscal year, used both as a month number (compared with the MM part
        ''' of a year-month) and as the MM of the year-month handed to fnc月初日.
        ''' </summary>
        Public mint期首 As Integer
        Public mint締日 As Integer
        Public mint週開始 As Integer
        Public mintStart年月度, mintEnd年月度 As Integer     'yyyyMM
        Public mintStartDate, mintEndDate As Integer         'yyyyMMdd
        Public mintStart月日付, mintEnd月日付 As Integer     'yyyyMMdd
        Public mintStart年日付 As Integer                    'yyyyMMdd

        ''' <summary>開始・終了日付を含む年月度を求める</summary>
        Public Function Fnc日付範囲取得() As Boolean
            ' Reads mintStartDate and mintEndDate, so they must be set first; any invalid year or
            ' month in them makes New Date throw inside fnc年月度. The result is always True.
            mintStart年月度 = fnc年月度(mintStartDate)
            mintEnd年月度 = fnc年月度(mintEndDate)
            Return True
        End Function

        ''' <summary>開始・終了年月度から、開始月の初日・終了月の末日・開始月を含む年度の初日を求める</summary>
        Public Function Fnc年月範囲取得() As Boolean
            Dim intY As Integer = mintStart年月度 \ 100

            mintStart月日付 = fnc月初日(mintStart年月度)
            If mint締日 = 99 Then
                ' Month-end closing: the last calendar day of the end month, so 202402 gives
                ' 20240229.
                mintEnd月日付 = mintEnd年月度 * 100 + Date.DaysInMonth(mintEnd年月度 \ 100, mintEnd年月度 Mod 100)
            Else
                ' Otherwise the closing day of the end month itself, so with 締日 20, 202403 gives
                ' 20240320.
                mintEnd月日付 = mintEnd年月度 * 100 + mint締日
            End If

            '期首月より前の月は前年度
            If mintStart年月度 Mod 100 < mint期首 Then intY = intY - 1
            ' Example with 期首 4 and a start of 202402: intY becomes 2023, so the result is
            ' fnc月初日(202304), which is 20230401 for month-end closing and 20230321 for 締日 20.
            mintStart年日付 = fnc月初日(intY * 100 + mint期首)
            Return True
        End Function

        Private Function fnc年月度(ByVal intDate As Integer) As Integer
            ' The day part is dropped here and only used in the comparison below. With 締日 20,
            ' 20241225 becomes 2024-12-01, moves one month to 2025-01, and returns 202501.
            Dim dtm As New Date(intDate \ 10000, intDate \ 100 Mod 100, 1)

            '締日を過ぎた日は翌月度
            If mint締日 <> 99 And intDate Mod 100 > mint締日 Then dtm = dtm.AddMonths(1)
            Return dtm.Year * 100 + dtm.Month
        End Function

        Private Function fnc月初日(ByVal int年月度 As Integer) As Integer
            ' Example with 締日 20 and 202404: 2024-04-01, back one month to 2024-03-01, plus 20
            ' days gives 20240321, the day after the previous period's closing day.
            Dim dtm As New Date(int年月度 \ 100, int年月度 Mod 100, 1)

            '前月の締日の翌日
            If mint締日 <> 99 Then dtm = dtm.AddMonths(-1).AddDays(mint締日)
            Return CInt(dtm.ToString("yyyyMMdd"))
        End Function

    End Class

End Namespace
