Imports DataDynamics.ActiveReports

''' <summary>
''' 帳票出力：F5 表示・F6 即印字・F7 ＰＤＦ を主画面の処理から mFrmRptPrint まで通し、見本データ
''' （締日 0、2026/12/01～12/15、個別店舗と店舗合計）の帳票を見る。帳票の行はページ上の文字を上から、左から並べた文字列。
''' </summary>
Public Class 帳票出力Tests
    Implements IDisposable

    ''' <summary>
    ''' Runs F5 preview, F6 printing and F7 PDF through the main form's gFrmプリント範囲_Out, started on
    ''' the screen thread by 画面送信, after the constructor sets the print range: all stores, suppliers
    ''' 0-999999, 2026/12/01-12/15, closing day 0, store and total rows, code order and all
    ''' suppliers, with the PDF path in a temp folder. 行 turns pages into text lines, ページ数 counts
    ''' PDF pages with pdfinfo, and 帳票 builds a report straight from given rows; Dispose closes the
    ''' program and removes the folder.
    ''' </summary>
    Private ReadOnly mstrDir As String = Path.Combine(Path.GetTempPath(), "ts0807pdf_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' F6 output is looked for here as a file that was not present before printing.
    ''' </summary>
    Private ReadOnly mstrCupsDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")

    ' 店舗合計のページ：総額の仕入先（1002、1004）は消費税を括弧で、合計の消費税は括弧の分も足す
    Private ReadOnly mstr店舗合計() As String = {
        "1001 ワタナベ食品 88,000 55,000 55,000 5,500 60,500 93,500 135,000 13,500 148,500",
        "1002 アオイ物産 88,000 0 38,000 (3,800) 41,800 129,800 118,000 11,800 129,800",
        "1003 サクラ水産 35,200 0 23,000 2,300 25,300 60,500 115,000 11,500 126,500",
        "1004 カトウ商事 0 0 0 (0) 0 0 0 0 0",
        "合　　計 211,200 55,000 116,000 11,600 127,600 283,800 368,000 36,800 404,800"}

    Public Sub New()
        Directory.CreateDirectory(mstrDir)
        起動()
        画面(Sub()
               With gFrmプリント範囲
                   .txt店舗From.Text = "0" : .txt店舗To.Text = "99999"
                   .txt日付From.Text = "2026/12/01" : .txt日付To.Text = "2026/12/15"
                   .txt年月From.Text = "2026/12" : .txtレポートFrom.Text = "0"
                   .txt仕入先From.Text = "0" : .txt仕入先To.Text = "999999"
                   .chk1_1.Checked = True : .chk1_2.Checked = True
                   .rbn1_1.Checked = True : .rbn2_2.Checked = True
               End With
               gstrIniPDF_PATH = mstrDir
           End Sub)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        終了()
        Directory.Delete(mstrDir, True)
    End Sub

    ''' <summary>ページの文字を行（同じ高さ）ごとに左から空白 1 つでつなぐ</summary>
    Private Shared Function 行(ByVal pg As Page) As String()
        ' Only Kind 0 items with text are kept; items whose tops agree to three decimals form one
        ' line, lines run top to bottom, and each line's trimmed texts are joined left to right
        ' with one space.
        Return pg.Items.Where(Function(x) x.Kind = 0 AndAlso x.Text <> "").GroupBy(Function(x) Math.Round(x.Rect.Top, 3)).OrderBy(Function(g) g.Key).
            Select(Function(g) String.Join(" ", g.OrderBy(Function(x) x.Rect.Left).Select(Function(x) x.Text.Trim()))).ToArray()
    End Function

    Private Shared Function メッセージ(ByVal intNo As Integer) As String
        Return 画面(Function() If(gobjCommDB.FncGET_MSG(intNo, intNo), gobjCommDB.mstrMsg_1, "?"))
    End Function

    Private Shared Function ページ数(ByVal strFile As String) As Integer
        Using p As Process = Process.Start(New ProcessStartInfo("pdfinfo", strFile) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            ' pdfinfo prints a "Pages:" line; the number after those six characters is read, and
            ' no such line gives 0.
            Dim str As String = p.StandardOutput.ReadToEnd().Split({vbLf}, StringSplitOptions.None).FirstOrDefault(Function(s) s.StartsWith("Pages:"))
            Return If(str Is Nothing, 0, CInt(str.Substring(6)))      '書込み中は 0
        End Using
    End Function

    <Fact>
    Public Sub F5_プレビューに店舗ごとのページと店舗合計()
        ' Showing the report raises the print SEQ by one, which the header and the saved
        ' XmlPrintNo must carry.
        Dim intSEQ As Integer = 画面(Function() gobjCommDB.mintPrintSEQ_999)
        Dim tsk As Threading.Tasks.Task = 画面送信(Sub() gfrmMain.gFrmプリント範囲_Out(5))
        ' The viewer is the first control of the preview form and holds one picture per page, so
        ' equal counts mean every page is in.
        Dim frm As mFrmRptPrint = Nothing
        待つ(Function()
               'ビューアーに全ページが並ぶまで
               frm = 開いた画面(Of mFrmRptPrint)(Function(f) f.mRpt IsNot Nothing AndAlso f.Controls(0).Controls.Count > 0 AndAlso
                                                          f.Controls(0).Controls.Count = f.mRpt.Document.Pages.Count)
               Return frm IsNot Nothing
           End Function, 60000)
        Dim doc As Document = frm.mRpt.Document
        ' Four pages: stores 1, 2 and 3, then the store-total page.
        Assert.Equal(4, doc.Pages.Count)
        Assert.Equal((intSEQ + 1).ToString(), gobjCommDB.Xml初期設定.XmlPrintNo)
        Dim str1() As String = 行(doc.Pages(0)), str4() As String = 行(doc.Pages(3))
        Assert.StartsWith("ＰＧＭ－ＩＤ： TS0807 " & gHeaderTitle & " 印字日時 : ", str1(0))
        Assert.Equal("バージョン： " & gstrVER & " ページ： 1 ／ 4", str1(1))
        Assert.Equal("ＳＥＱ： " & (intSEQ + 1), str1(2))
        Assert.StartsWith("店舗コード: 0 ～ 99999 出力順", str1(3))
        Assert.StartsWith("基準日付 2026/12/01 ～ 2026/12/15 プリント条件", str1(4))
        Assert.Equal("仕入先: 0 ～ 999999", str1(5))
        Assert.Equal("店舗： 1 本店", str1(6))
        Assert.Equal("仕　　入　　先 繰越残高 支払 仕入（税抜） 消費税 仕入（税込） 買掛残高 仕入累計（税抜） 消費税（累計） 仕入累計（税込）", str1(7))
        Assert.Equal("1001 ワタナベ食品 55,000 55,000 35,000 3,500 38,500 38,500 85,000 8,500 93,500", str1(8))
        Assert.Equal("店舗： 2 駅前店", 行(doc.Pages(1))(6))
        Assert.Equal("店舗： 店舗合計", str4(6))
        ' The total tax 11,600 adds the bracketed 3,800: 5,500 + 3,800 + 2,300 + 0.
        Assert.Equal(mstr店舗合計, str4.Skip(8))
        ' One bookmark per printed row: seven store rows and four total rows.
        Assert.Equal(11, doc.Bookmarks.Count)
        Assert.Equal("(店舗：)店舗合計\(仕入先：1004)カトウ商事", doc.Bookmarks.Last)
        ' Closing the preview on its own thread lets the F5 call return.
        frm.Invoke(New Action(AddressOf frm.Close))
        Assert.True(tsk.Wait(20000))
    End Sub

    <Fact>
    Public Sub F6_即印字で既定のプリンターへ4ページ()
        ' Files already in the folder are remembered so only the new print is picked up.
        Dim strOld() As String = If(Directory.Exists(mstrCupsDir), Directory.GetFiles(mstrCupsDir), {})
        Assert.True(画面送信(Sub() gfrmMain.gFrmプリント範囲_Out(6)).Wait(60000))
        ' Message 25 is left once the print job has been sent.
        Assert.Equal(メッセージ(25), 画面(Function() gFrmプリント範囲.CntFP.mcntFPstrMsg))
        Dim strNew As String = Nothing
        待つ(Function()
               strNew = If(Directory.Exists(mstrCupsDir), Directory.GetFiles(mstrCupsDir).Except(strOld).FirstOrDefault(), Nothing)
               ' A file with 0 pages is still being written, so the wait goes on.
               Return strNew IsNot Nothing AndAlso ページ数(strNew) > 0
           End Function, 60000)
        Assert.Equal(4, ページ数(strNew))
    End Sub

    ''' <summary>F7 の保存ダイアログにファイル名を打って Return（Nothing なら Escape）</summary>
    Private Sub F7(ByVal strName As String)
        Dim tsk As Threading.Tasks.Task = 画面送信(Sub() gfrmMain.gFrmプリント範囲_Out(7))
        保存ダイアログ待ち("ＰＤＦ書出し")
        保存ダイアログ入力(strName)
        Assert.True(tsk.Wait(60000), "PDF 出力が終わらない")
    End Sub

    <Fact>
    Public Sub F7_選んだファイルへPDF()
        F7("kaikake.pdf")
        Dim strFile As String = Path.Combine(mstrDir, "kaikake.pdf")
        Assert.True(File.Exists(strFile))
        Assert.Equal(4, ページ数(strFile))
        Assert.Equal(メッセージ(29), 画面(Function() gFrmプリント範囲.CntFP.mcntFPstrMsg))
    End Sub

    ' 取消と .pdf でない名前は書かず、帳票も作らない（SEQ そのまま）。最後に出るのはメッセージ 29
    <Theory>
    <InlineData(Nothing)>
    <InlineData("kaikake.txt")>
    Public Sub F7_取消と拡張子違いは書かない(ByVal strName As String)
        Dim intSEQ As Integer = 画面(Function() gobjCommDB.mintPrintSEQ_999)
        F7(strName)
        Assert.Empty(Directory.GetFiles(mstrDir))
        Assert.Equal(intSEQ, 画面(Function() gobjCommDB.mintPrintSEQ_999))
        Assert.Equal(メッセージ(29), 画面(Function() gFrmプリント範囲.CntFP.mcntFPstrMsg))
    End Sub

    ''' <summary>gdtbMain の行から帳票を直接作る</summary>
    Private Shared Function 帳票(ByVal ParamArray objRows As Object()()) As Document
        Return 画面(Function()
                      ' gdtbMain is cleared and refilled, then RptTS0807_Out runs on the screen
                      ' thread and its document is returned.
                      gdtbMain.Rows.Clear()
                      For Each obj In objRows
                          gdtbMain.Rows.Add(obj)
                      Next
                      Dim rpt As New RptTS0807_Out
                      rpt.Run()
                      Return rpt.Document
                  End Function)
    End Function

    ' 99999 の行は店舗コード無しの「店舗合計」、総額（SOUGAKU 1）の消費税は括弧付き、店舗の合計は括弧の分も足す
    <Fact>
    Public Sub 店舗合計の見出しと総額の消費税()
        Dim doc As Document = 帳票(
            New Object() {1, 1001, "ワタナベ食品", 0, 1000D, 200D, 5000D, 500D, 5500D, 6300D, 12000D, 1200D, 13200D, 0D},
            New Object() {1, 1002, "アオイ物産", 1, 0D, 0D, -3000D, -300D, -3300D, -3300D, 6600D, 600D, 6600D, 0D},
            New Object() {99999, 1001, "ワタナベ食品", 0, 1234567D, 0D, 0D, 0D, 0D, 1234567D, 0D, 0D, 0D, 0D})
        Assert.Equal(2, doc.Pages.Count)
        ' Store 1 totals add the bracketed tax: purchases 5,000 - 3,000 = 2,000 and tax 500 - 300
        ' = 200.
        Assert.Equal({"店舗： 1 本店", "仕　　入　　先 繰越残高 支払 仕入（税抜） 消費税 仕入（税込） 買掛残高 仕入累計（税抜） 消費税（累計） 仕入累計（税込）",
                      "1001 ワタナベ食品 1,000 200 5,000 500 5,500 6,300 12,000 1,200 13,200",
                      "1002 アオイ物産 0 0 -3,000 (-300) -3,300 -3,300 6,600 600 6,600",
                      "合　　計 1,000 200 2,000 200 2,200 3,000 18,600 1,800 19,800"}, 行(doc.Pages(0)).Skip(6))
        ' The column header line is dropped before the total page is compared.
        Assert.Equal({"店舗： 店舗合計", "1001 ワタナベ食品 1,234,567 0 0 0 0 1,234,567 0 0 0", "合　　計 1,234,567 0 0 0 0 1,234,567 0 0 0"},
                     行(doc.Pages(1)).Skip(6).Where(Function(s) Not s.StartsWith("仕　")))
        ' Bookmarks read (店舗：code)name\(仕入先：code)name; the 99999 row has no store code.
        Assert.Equal({"(店舗：1)本店\(仕入先：1001)ワタナベ食品", "(店舗：1)本店\(仕入先：1002)アオイ物産", "(店舗：)店舗合計\(仕入先：1001)ワタナベ食品"}, doc.Bookmarks)
    End Sub

    ' 締日 0 は基準日付の範囲、N は基準年月の N 日、99 は月末（2026/02 なら 28 日）の 1 日だけ
    <Theory>
    <InlineData("0", "基準日付 2026/02/01 ～ 2026/02/10 プリント条件")>
    <InlineData("20", "締日 2026/02/20 プリント条件")>
    <InlineData("99", "締日 2026/02/28 プリント条件")>
    Public Sub 締日による条件行(ByVal str締日 As String, ByVal str行 As String)
        画面(Sub()
               gFrmプリント範囲.txtレポートFrom.Text = str締日 : gFrmプリント範囲.txt年月From.Text = "2026/02"
               gFrmプリント範囲.txt日付From.Text = "2026/02/01" : gFrmプリント範囲.txt日付To.Text = "2026/02/10"
           End Sub)
        Dim doc As Document = 帳票(New Object() {1, 1001, "ワタナベ食品", 0, 0D, 0D, 0D, 0D, 0D, 0D, 0D, 0D, 0D, 0D})
        ' Item 4 of the page lines holds the date condition.
        Assert.StartsWith(str行, 行(doc.Pages(0))(4))
    End Sub
End Class
