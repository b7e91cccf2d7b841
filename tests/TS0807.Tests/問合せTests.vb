''' <summary>
''' 問合せ（Fnc実行条件チェック → sub問合せ実行処理）を主画面の処理で動かし、gdtbMain を見本データ（stubs/db/sample.sql）
''' から手計算した値と比べる。会社は期首 10 月・締日 20 日なので、2026/12 の年度初めは 2026/09/21。
''' 行は "店舗/仕入先:前残,支払,仕入,消費税,仕入税込,残高,年仕入,年消費税,年仕入税込"。
''' </summary>
Public Class 問合せTests
    ''' <summary>
    ''' Fills the print-range fields on the screen thread, runs the main form's condition check and
    ''' query through 呼出, and compares gdtbMain with totals worked out by hand from sample data.
    ''' fncチェック returns the check result and leaves the chosen suppliers with their date ranges in
    ''' gSiire_Item and gSiire_Max; fnc問合せ turns each row into store/supplier followed by nine
    ''' whole-number amounts. 年度初めTests checks the fiscal-year start and month range that mCls日付管理
    ''' computes for one date.
    ''' </summary>
    Public Sub New()
        起動()
    End Sub

    ''' <summary>プリント範囲画面に条件を入れて実行条件チェックを行う（False なら問合せない）</summary>
    Private Function fncチェック(ByVal strTarget As String, ByVal bln個別 As Boolean, ByVal bln合計 As Boolean,
                              Optional ByVal strSiire As String = "0-999999", Optional ByVal str年月 As String = "2026/12") As Boolean
        Return 画面(Function()
                      With gFrmプリント範囲
                          .txt店舗From.Text = "0" : .txt店舗To.Text = "99999"
                          .txt日付From.Text = "2026/12/01" : .txt日付To.Text = "2026/12/15"
                          .txt年月From.Text = str年月 : .txtレポートFrom.Text = strTarget
                          ' The supplier range is one "From-To" string, so "0-999999" sets From 0
                          ' and To 999999.
                          .txt仕入先From.Text = strSiire.Split("-"c)(0) : .txt仕入先To.Text = strSiire.Split("-"c)(1)
                          ' chk1_1 asks for individual store rows and chk1_2 for store total rows;
                          ' with neither the check fails.
                          .chk1_1.Checked = bln個別 : .chk1_2.Checked = bln合計
                      End With
                      Return CBool(呼出(gfrmMain, "Fnc実行条件チェック"))
                  End Function)
    End Function

    ''' <summary>チェックの後、出力順・プリント条件を選んで問合せ、gdtbMain の行を返す</summary>
    Private Function fnc問合せ(ByVal strTarget As String, ByVal bln個別 As Boolean, ByVal bln合計 As Boolean,
                            Optional ByVal bln取引有のみ As Boolean = False, Optional ByVal blnコード順 As Boolean = True) As String()
        Assert.True(fncチェック(strTarget, bln個別, bln合計))
        画面(Sub()
               ' Each radio pair is set on both sides so exactly one is checked: code or
               ' supplier-name order, and 取引有のみ or 全て.
               gFrmプリント範囲.rbn1_1.Checked = blnコード順 : gFrmプリント範囲.rbn1_2.Checked = Not blnコード順
               gFrmプリント範囲.rbn2_1.Checked = bln取引有のみ : gFrmプリント範囲.rbn2_2.Checked = Not bln取引有のみ
               呼出(gfrmMain, "sub問合せ実行処理")
           End Sub)
        ' Amounts are formatted with "0", so a row reads like 1/1001:55000,55000,35000,... in the
        ' order of the column list.
        Return gdtbMain.Rows.Cast(Of DataRow).Select(
            Function(r) CStr(r("TENPO")) & "/" & CStr(r("SIIRECD")) & ":" & String.Join(",",
                {"ZENZAN", "HARAI", "SIIRE", "TAX", "SIIRE_S", "ZAN", "SIIRE_Y", "TAX_Y", "SIIRE_S_Y"}.Select(Function(c) CDec(r(c)).ToString("0")))).ToArray()
    End Function

    ' 締日 0（2026/12/01～12/15）の個別店舗。1001 外税：本店は前残 110000+55000-110000、期間 40000 と返品 -5000（税 4000-500）、
    ' 支払 55000、年計は 09/15 の 100000 を除く。1002 総額：仕入は税抜 TKKEI、消費税は税込との差。
    <Fact>
    Public Sub 締日0_個別店舗_外税と総額の三集計()
        ' Worked through 1/1001: opening 55000 minus payment 55000 plus purchases with tax 38500
        ' gives the balance 38500, and the tax 3500 is 10% of 35000.
        Assert.Equal({"1/1001:55000,55000,35000,3500,38500,38500,85000,8500,93500",
                      "1/1002:77000,0,40000,4000,44000,121000,110000,11000,121000",
                      "1/1004:0,0,0,0,0,0,0,0,0",
                      "2/1001:33000,0,20000,2000,22000,55000,50000,5000,55000",
                      "2/1003:35200,0,8000,800,8800,44000,100000,10000,110000",
                      "3/1002:11000,0,-2000,-200,-2200,8800,8000,800,8800",
                      "3/1003:0,0,15000,1500,16500,16500,15000,1500,16500"},
                     fnc問合せ("0", True, False))
        Assert.Equal(1, CInt(gdtbMain.Select("SIIRECD = 1002")(0)("SOUGAKU")))
        ' Store 1's return of -5000 is kept in HENPIN as well as inside the net purchase 35000.
        Assert.Equal(-5000D, CDec(gdtbMain.Select("TENPO = 1 AND SIIRECD = 1001")(0)("HENPIN")))
    End Sub

    ' 店舗合計だけなら 99999 行だけ（全店舗の和）。取引有のみなら全項目 0 の 1004 は消える
    <Fact>
    Public Sub 店舗合計行と取引有のみ()
        ' Each 99999 amount is the sum over stores, e.g. 1001 opening 55000 + 33000 = 88000; 1004,
        ' all zeros, is left out.
        Assert.Equal({"99999/1001:88000,55000,55000,5500,60500,93500,135000,13500,148500",
                      "99999/1002:88000,0,38000,3800,41800,129800,118000,11800,129800",
                      "99999/1003:35200,0,23000,2300,25300,60500,115000,11500,126500"},
                     fnc問合せ("0", False, True, bln取引有のみ:=True))
    End Sub

    ' 両方なら店舗別と合計の両方。仕入先名順（ｱｵｲ 1002、ｶﾄｳ 1004、ﾜﾀﾅﾍﾞ 1001）は店舗の中で並ぶ
    <Fact>
    Public Sub 出力順_仕入先名と両方の店舗行()
        Dim str() As String = fnc問合せ("0", True, True, blnコード順:=False)
        ' Store 2 lists 1003 before 1001 because its name sorts first, and the 99999 rows keep
        ' 1004 since 取引有のみ is off.
        Assert.Equal({"1/1002", "1/1004", "1/1001", "2/1003", "2/1001", "3/1002", "3/1003",
                      "99999/1002", "99999/1004", "99999/1003", "99999/1001"}, str.Select(Function(s) s.Split(":"c)(0)))
    End Sub

    ' 締日 N は N で締める仕入先だけ、その締日の範囲で。1 番目の締日は前月の最後の締日の翌日から、99 は月末
    <Fact>
    Public Sub 締日ごとの対象仕入先と範囲()
        ' Lists each target supplier as code:start-end, with dates as yyyymmdd integers.
        Dim fnc範囲 As Func(Of String) = Function() String.Join(" ", Enumerable.Range(0, gSiire_Max).Select(
            Function(i) gSiire_Item(i).intSiire & ":" & gSiire_Item(i).intSime_DateS & "-" & gSiire_Item(i).intSime_DateE))
        ' For 2026/12, day 10 starts on 11/26, the day after 1003's other closing day 25 in
        ' November.
        Assert.True(fncチェック("10", True, False)) : Assert.Equal("1003:20261126-20261210", fnc範囲())
        Assert.True(fncチェック("25", True, False)) : Assert.Equal("1003:20261211-20261225", fnc範囲())
        Assert.True(fncチェック("20", True, False)) : Assert.Equal("1002:20261121-20261220", fnc範囲())
        Assert.True(fncチェック("99", True, False)) : Assert.Equal("1001:20261201-20261231 1004:20261201-20261231", fnc範囲())
        ' Day 0 takes all four suppliers, each with the entered dates 12/01-12/15 as its range.
        Assert.True(fncチェック("0", True, False)) : Assert.Equal(4, gSiire_Max)
        Assert.Equal(20261201, gSiire_Item(3).intSime_DateS) : Assert.Equal(20261215, gSiire_Item(3).intSime_DateE)
        ' For 2027/01 the day-10 range crosses the year: 2026/12/26 to 2027/01/10.
        Assert.True(fncチェック("10", True, False, str年月:="2027/01")) : Assert.Equal("1003:20261226-20270110", fnc範囲())
        ' 15 日締めの仕入先は無い → 0 件（問合せると メッセージ 15）
        Assert.True(fncチェック("15", True, False)) : Assert.Equal(0, gSiire_Max)
        Assert.Equal(0D, CDec(画面(Function() 呼出(gfrmMain, "mdecRec_Cnt"))))
    End Sub

    ' 締日 10（2026/11/26～12/10）の 1003：前残は 11/25 の 7700 だけ、年計は 09/21～12/10
    <Fact>
    Public Sub 締日10_前月へ遡る範囲の集計()
        ' For 2/1003 the balance 35200 is the opening 7700 plus 27500 with tax.
        Assert.Equal({"2/1003:7700,0,25000,2500,27500,35200,92000,9200,101200",
                      "3/1003:0,0,15000,1500,16500,16500,15000,1500,16500"},
                     fnc問合せ("10", True, False))
    End Sub

    ' 個別店舗も店舗合計も無し → メッセージ 17。仕入先が 1 件も無い範囲 → 何もしない
    <Fact>
    Public Sub 条件誤り()
        Assert.False(fncチェック("0", False, False))
        Assert.Equal("個別店舗か店舗合計のどちらかを選択してください。", 画面(Function() gFrmプリント範囲.CntFP.mcntFPstrMsg))
        ' A supplier range with no suppliers fails the check and leaves the count at 0.
        Assert.False(fncチェック("0", True, False, strSiire:="2000-2999"))
        Assert.Equal(0D, CDec(画面(Function() 呼出(gfrmMain, "mdecRec_Cnt"))))
    End Sub

    ' 最初の仕入先の前残の問合せが取り消される（別の接続が SITZT を止めている間に管理者が取消）→ 問合せ失敗・エラー・
    ' メッセージ 15 の 3 つを表示して中止し、件数 0（その仕入先の抜けた出力は作らない）
    <Fact>
    Public Sub 問合せ失敗で中止()
        Assert.True(fncチェック("0", True, False))
        Dim intBox As Integer = 0
        ' A second connection through the OracleClient classes, using the program's own connection
        ' string.
        Dim cnn As New System.Data.OracleClient.OracleConnection(画面(Function() gobjCommDB.Xml初期設定.Xmlオラクル))
        Try
            cnn.Open()
            Dim fnc As Func(Of String, Object) = Function(strSql) New System.Data.OracleClient.OracleCommand(strSql, cnn).ExecuteScalar()
            ' Inside a transaction, the exclusive lock on SITZT makes the query's read of that
            ' table wait.
            fnc("BEGIN") : fnc("LOCK TABLE SITZT IN ACCESS EXCLUSIVE MODE")
            Dim tsk As Threading.Tasks.Task = 画面送信(Sub() 呼出(gfrmMain, "sub問合せ実行処理"))
            待つ(Function() CLng(fnc("SELECT COUNT(*) FROM pg_locks WHERE NOT granted")) > 0)
            ' Cancelling each backend that waits for a lock aborts the waiting query; COMMIT then
            ' frees SITZT.
            fnc("SELECT pg_cancel_backend(pid) FROM pg_locks WHERE NOT granted") : fnc("COMMIT")
            ' Message boxes block the screen thread, so they are closed every 500 ms until the
            ' query returns; exactly three are expected.
            Do Until tsk.Wait(500)
                intBox += メッセージ画面を閉じる()
            Loop
        Finally
            ' Closing in Finally ends the session, so the lock does not outlive a failed test.
            cnn.Close()
        End Try
        Assert.Equal(3, intBox)
        Assert.Equal(0D, CDec(画面(Function() 呼出(gfrmMain, "mdecRec_Cnt"))))
        終了()     '閉じたメッセージ画面は、プログラムの終了と共に片付ける
    End Sub
End Class

Public Class 年度初めTests
    ' 年度初め：期首 10・締日 20 では年月度 202612 の年度は 2026/09/21 から。09/15 は前年度（2025/09/21 から）。月末締めは暦月
    <Theory>
    <InlineData(10, 20, 20261201, 20260921, 20261121, 20261220)>
    <InlineData(10, 20, 20261126, 20260921, 20261121, 20261220)>
    <InlineData(10, 20, 20260915, 20250921, 20260821, 20260920)>
    <InlineData(4, 99, 20270315, 20260401, 20270301, 20270331)>
    Public Sub 年度初め(ByVal int期首 As Integer, ByVal int締日 As Integer, ByVal intDate As Integer,
                     ByVal int年日付 As Integer, ByVal int月初 As Integer, ByVal int月末 As Integer)
        ' Start and end are the same day; e.g. 20261126 lies in the closing month 11/21-12/20,
        ' whose year starts 2026/09/21.
        Dim cls As New cls共通.mCls日付管理 With {.mint期首 = int期首, .mint締日 = int締日, .mintStartDate = intDate, .mintEndDate = intDate}
        cls.Fnc日付範囲取得()
        cls.Fnc年月範囲取得()
        Assert.Equal({int年日付, int月初, int月末}, {cls.mintStart年日付, cls.mintStart月日付, cls.mintEnd月日付})
    End Sub
End Class
