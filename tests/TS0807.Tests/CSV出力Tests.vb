Imports System.Text

''' <summary>
''' F8 CSV 書出し：本来の subＣＳＶ書出処理 から共通部品の保存ダイアログ（pfcCSV_Write_Main）と
''' 書込み（pfcCSV_Write_Item）までを通す。ダイアログへは xdotool で利用者と同じく入力する。
''' </summary>
Public Class CSV出力Tests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own temp folder and a started program whose gdtbMain holds a small table.
    ''' CSV書出 runs the F8 export on the screen thread through 画面送信, waits for the save dialog, types
    ''' a name or presses Escape, and allows 20 seconds for the export to return. Tests read the
    ''' written file as Shift_JIS and compare the message left in the message area. Dispose removes
    ''' the folder with everything in it.
    ''' </summary>
    Private ReadOnly mstrDir As String = Path.Combine(Path.GetTempPath(), "ts0807csv_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(mstrDir)
        起動()
        ' 小さな集計表：本店の外税・総額の仕入先と店舗合計の行。保存先は前回フォルダ
        画面(Sub()
               gdtbMain.Rows.Clear()
               ' Columns follow gdtbMain: store, supplier, name, a flag that is 1 for 1002, then
               ' the amounts; with flag 1 the tax is written as (300) in the file.
               gdtbMain.Rows.Add(1, 1001, "ワタナベ食品", 0, 1000D, 200D, 5000D, 500D, 5500D, 6300D, 12000D, 1200D, 13200D, 0D)
               gdtbMain.Rows.Add(1, 1002, "アオイ物産", 1, 0D, 0D, 3300D, 300D, 3300D, 3300D, 6600D, 600D, 6600D, 0D)
               ' Store 99999 comes out with a blank store code and the name 店舗合計.
               gdtbMain.Rows.Add(99999, 1001, "ワタナベ食品", 0, 1000D, 200D, 5000D, 500D, 5500D, 6300D, 12000D, 1200D, 13200D, 0D)
               gintIniCSV_WRITE_Last = 1
               gstrIniCSV_WRITE_PATHLast = mstrDir
               ' With the last-used flag at 1 the file is expected in mstrDir, while the default
               ' path is one that does not exist.
               gstrIniCSV_WRITE_PATH = "/nonexistent"
           End Sub)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(mstrDir, True)
    End Sub

    Private Shared Function メッセージ(ByVal intNo As Integer) As String
        Return 画面(Function() If(gobjCommDB.FncGET_MSG(intNo, intNo), gobjCommDB.mstrMsg_1, "?"))
    End Function

    Private Shared Function 表示中() As String
        Return 画面(Function() gFrmプリント範囲.CntFP.mcntFPstrMsg)
    End Function

    ''' <summary>F8 の書出しを始め、保存ダイアログにファイル名を打って Return（Nothing なら Escape）</summary>
    Private Shared Sub CSV書出(ByVal strName As String, Optional ByVal strMsg開始 As String = Nothing)
        Dim tsk As Threading.Tasks.Task = 画面送信(Sub() 呼出(gfrmMain, "subＣＳＶ書出処理"))
        ' 画面のスレッドはダイアログの中にいるため、表示中のメッセージはここから読む
        保存ダイアログ待ち("ＣＳＶ書出し")
        If strMsg開始 IsNot Nothing Then Assert.Equal(strMsg開始, gFrmプリント範囲.CntFP.mcntFPstrMsg)
        保存ダイアログ入力(strName)
        Assert.True(tsk.Wait(20000), "保存ダイアログが閉じない")
    End Sub

    <Fact>
    Public Sub F8_前回フォルダに集計表を書き出す()
        CSV書出("kaikake.csv", メッセージ(26))
        Dim strTitle As String = 画面(Function() Replace(Replace(gHeaderTitle, "　", ""), " ", ""))
        ' Split on CRLF gives the title line, a blank line, the header, three rows and a last
        ' empty string, because the file ends with CRLF.
        Dim strLines() As String = File.ReadAllText(Path.Combine(mstrDir, "kaikake.csv"), Encoding.GetEncoding("Shift_JIS")).Split({vbCrLf}, StringSplitOptions.None)
        Assert.Equal({strTitle & "(TS0807)", "",
                      "店舗,店舗名称,仕　　入　　先,,繰越残高,支払,仕入（税抜）,消費税,仕入（税込）,買掛残高,仕入累計（税抜）,消費税（累計）,仕入累計（税込）,",
                      "1,本店,1001,ワタナベ食品,1000,200,5000,500,5500,6300,12000,1200,13200,",
                      "1,本店,1002,アオイ物産,0,0,3300,(300),3300,3300,6600,600,6600,",
                      ",店舗合計,1001,ワタナベ食品,1000,200,5000,500,5500,6300,12000,1200,13200,", ""}, strLines)
        Assert.Equal(メッセージ(27), 表示中())
        Assert.Equal(mstrDir, 画面(Function() gstrIniCSV_WRITE_PATHLast))
    End Sub

    <Theory>
    <InlineData(Nothing, 21)>
    <InlineData("kaikake.txt", 22)>
    <InlineData("/proc/kaikake.csv", 20)>
    Public Sub F8_取消_拡張子違い_書込不可はメッセージのみでファイルなし(ByVal strName As String, ByVal intMsg As Integer)
        ' Nothing presses Escape (message 21), a .txt name gives message 22 and an unwritable path
        ' under /proc gives message 20; none of them may create a file.
        CSV書出(strName)
        Assert.Equal(メッセージ(intMsg), 表示中())
        Assert.Empty(Directory.GetFiles(mstrDir))
        Assert.False(File.Exists("/proc/kaikake.csv"))
    End Sub
End Class
