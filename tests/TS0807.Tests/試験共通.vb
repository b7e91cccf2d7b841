Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' 試験用の共通処理。プログラムは本来の Main（STA スレッド）で起動し、プリント範囲画面が
''' 表示されたところから、画面のスレッド上で操作する。
''' </summary>
Public Module 試験共通
    Private mthdUI As Thread
    Private mqueAct As New Concurrent.ConcurrentQueue(Of Action)
    Public gfrmMain As mFrmTS0807

    ''' <summary>
    ''' プログラムを起動し、プリント範囲画面が表示されるまで待つ（起動済みなら何もしない）。
    ''' strCommand は起動引数として Load の引数解析の後に解析し直す（試験の起動引数の代わり）。
    ''' </summary>
    Public Sub 起動(Optional ByVal blnDialog As Boolean = True, Optional ByVal strCommand As String = Nothing)
        ' When the UI thread is still alive the running program is reused as is, so blnDialog and
        ' strCommand have no effect on a second call until 終了 has ended it.
        If mthdUI IsNot Nothing AndAlso mthdUI.IsAlive Then Exit Sub
        ' Set once gfrmMain and the timer exist, so that 起動 never returns before the test thread
        ' can post work to the form.
        Dim evt As New ManualResetEventSlim
        mthdUI = New Thread(
            Sub()
                ' FormClosed が Nothing にした共通オブジェクトを、再起動のため作り直す
                gobjCommDB = New cls共通.mCls共通DB : gobjTenpo = New cls共通.mCls店舗
                gobjBumon = New cls共通.mCls部門 : gobjSiire = New cls共通.mCls仕入先
                gobjSname = New cls共通.mCls社員 : gobjSystm = New cls共通.mClsシステム
                gFrmMs_Get = New FrmMs_Get : gFrm買掛売掛明細 = New Frm買掛売掛明細
                gFrmプリント範囲 = New Frmプリント範囲
                gdtbMain = New DataTable : mcnnMate = New System.Data.OracleClient.OracleConnection
                gudtCommandData = New CommandData(5) {} : gudt項目Data = New 項目Data(15) {}
                gudtチェックボックス項目Data = New ボックス項目Data(2) {} : gudtラジオボックス項目Data = New ボックス項目Data(3) {}
                gfrmMain = New mFrmTS0807()
                ' The handler is added right after the constructor and before Application.Run, so
                ' it runs during Load; Split on "," gives the argument array, and wrapping it in
                ' Object() passes it as a single parameter to the invoked method.
                If strCommand IsNot Nothing Then AddHandler gfrmMain.Load, Sub() 呼出(gfrmMain, "subＣｏｍｍａｎｄ項目定義変換処理", New Object() {Split(strCommand, ",")})
                ' 試験からの操作は、画面スレッドのタイマーで取り出し、メッセージとして実行する（モーダル画面の間も動く）
                Dim tmr As New System.Windows.Forms.Timer With {.Interval = 50}
                ' Each tick drains the whole queue. BeginInvoke posts each action as a window
                ' message, so actions still run while a modal dialog's message loop owns this
                ' thread.
                AddHandler tmr.Tick, Sub()
                                         Dim act As Action = Nothing
                                         While mqueAct.TryDequeue(act) : gfrmMain.BeginInvoke(act) : End While
                                     End Sub
                tmr.Start()
                evt.Set()
                ' Blocks until the main form closes; the thread then ends, which is what Join in
                ' 終了待ち waits for.
                Application.Run(gfrmMain)
                tmr.Dispose()
            End Sub)
        ' Windows Forms and the common dialogs need a single-threaded apartment.
        mthdUI.SetApartmentState(ApartmentState.STA)
        ' A background thread cannot keep the test process alive if the program hangs.
        mthdUI.IsBackground = True
        mthdUI.Start()
        evt.Wait()
        ' Waits for both the print-range form to be visible and gcntFP to point at its CntFP,
        ' which shows its Load has finished.
        If blnDialog Then 待つ(Function() 画面(Function() gFrmプリント範囲.Visible AndAlso gcntFP Is gFrmプリント範囲.CntFP))     '画面の Load 済み
    End Sub

    ''' <summary>F1（終了）を押し、プログラムの終了を待つ</summary>
    Public Sub 終了()
        ' There is nothing to close if the program was never started or has already ended.
        If mthdUI Is Nothing OrElse Not mthdUI.IsAlive Then Exit Sub
        画面送信(Sub() gfrmMain.gFrmプリント範囲_Out(1))
        Assert.True(終了待ち(), "プログラムが終了しない")
    End Sub

    Public Function 終了待ち() As Boolean
        ' Returns False after 20 seconds if the program is still running; it needs 起動 to have run
        ' at least once.
        Return mthdUI.Join(20000)
    End Function


    ''' <summary>画面のスレッドで処理を実行して結果を返す</summary>
    Public Function 画面(Of T)(ByVal fnc As Func(Of T)) As T
        ' The lambda captures r; it is written on the UI thread and read here only after 画面 has
        ' waited for that write.
        Dim r As T
        画面(Sub() r = fnc())
        Return r
    End Function

    Public Sub 画面(ByVal act As Action)
        Dim tsk As Tasks.Task = 画面送信(act)
        ' An exception thrown by act is rethrown here from Wait, wrapped in an AggregateException.
        If Not tsk.Wait(60000) Then Throw New TimeoutException("画面の処理が終わらない")
    End Sub

    ''' <summary>画面のスレッドへ処理を送り、終わりを待たない（モーダル画面を開く処理など）。終わりは .Wait() で待つ</summary>
    Public Function 画面送信(ByVal act As Action) As Tasks.Task
        ' The queued wrapper completes this task, so the caller sees either completion or the
        ' exception act threw.
        Dim tcs As New Tasks.TaskCompletionSource(Of Boolean)
        mqueAct.Enqueue(Sub()
                            Try
                                act() : tcs.SetResult(True)
                            Catch ex As Exception
                                tcs.SetException(ex)
                            End Try
                        End Sub)
        Return tcs.Task
    End Function

    ''' <summary>非公開メンバーの呼出し（メソッドまたはフィールド）</summary>
    Public Function 呼出(ByVal obj As Object, ByVal strName As String, ParamArray args() As Object) As Object
        Dim flg As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
        ' A method with that name is preferred. If there is neither a method nor a field, GetField
        ' returns Nothing and GetValue throws.
        Dim mi As MethodInfo = obj.GetType().GetMethod(strName, flg)
        If mi IsNot Nothing Then Return mi.Invoke(obj, args)
        Return obj.GetType().GetField(strName, flg).GetValue(obj)
    End Function

    ''' <summary>xdotool で利用者と同じくキーを押す／文字を打つ（例: "shift+F1", "Return"）</summary>
    Public Sub キー(ByVal ParamArray strKeys() As String)
        ' The keys become separate xdotool key arguments, pressed 100 ms apart.
        xdotool("key --delay 100 " & String.Join(" ", strKeys))
    End Sub

    Public Sub 入力(ByVal strText As String)
        xdotool("type --delay 30 '" & strText & "'")
    End Sub

    Private Sub xdotool(ByVal strArgs As String)
        ' Runs through bash -c; double quotes in the arguments are escaped so the whole command
        ' stays one bash argument.
        Using p As Process = Process.Start(New ProcessStartInfo("bash", "-c ""xdotool " & strArgs.Replace("""", "\""") & """") With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
        ' The pause gives the UI time to handle the input before the next step.
        Thread.Sleep(300)
    End Sub

    ''' <summary>開いている画面を試験のスレッドから探す（画面のスレッドがモーダル画面の中にいる間に使う）</summary>
    Public Function 開いた画面(Of T As Form)(ByVal fnc As Func(Of T, Boolean)) As T
        Try
            ' Runs on the test thread, so the list can change while it is being enumerated.
            Return Application.OpenForms.OfType(Of T)().FirstOrDefault(fnc)
        Catch ex As InvalidOperationException      '一覧が変わっている最中
            Return Nothing
        End Try
    End Function

    ''' <summary>開いているメッセージ画面（MsgBox）を画面のスレッドで閉じ（OK を押す代わり）、閉じた数を返す</summary>
    Public Function メッセージ画面を閉じる() As Integer
        Return 画面(Function()
                      ' Message boxes are matched by type name, then closed on the UI thread.
                      Dim frms As List(Of Form) = Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                      frms.ForEach(Sub(f) f.Close())
                      Return frms.Count
                  End Function)
    End Function

    ''' <summary>題名が strTitle で終わる保存ダイアログが開くまで待つ</summary>
    Public Sub 保存ダイアログ待ち(ByVal strTitle As String)
        待つ(Function() 開いた画面(Of Form)(Function(f) f.Text.EndsWith(strTitle)) IsNot Nothing, 60000)
        ' The extra second lets the dialog become ready for typing once its title appears.
        Thread.Sleep(1000)
    End Sub

    ''' <summary>保存ダイアログにファイル名を打って Return（Nothing なら Escape で取消）</summary>
    Public Sub 保存ダイアログ入力(ByVal strName As String)
        If strName Is Nothing Then
            キー("Escape")
        Else
            入力(strName)
            キー("Return")
        End If
    End Sub

    ''' <summary>条件が成り立つまで待つ（20 秒で失敗）</summary>
    Public Sub 待つ(ByVal fnc As Func(Of Boolean), Optional ByVal intMs As Integer = 20000)
        ' The condition is checked at least once and then every 100 ms until the deadline passes.
        Dim dtm As Date = Now.AddMilliseconds(intMs)
        Do Until fnc()
            If Now > dtm Then Throw New TimeoutException("待ち時間切れ")
            Thread.Sleep(100)
        Loop
    End Sub
End Module
