''' <summary>
''' 画面定義設定（Shift+F5）：ＯＫで画面定義ファイルを書き、主画面の読込処理がその定義を読む。キャンセルは書かない。
''' </summary>
Public Class 設定Tests
    ''' <summary>
    ''' sub設定 deletes the screen definition file, starts the program, opens FrmTS0807_設定 with
    ''' function 17 from the main form, changes the title text, presses the named button and runs
    ''' the check once the form is hidden; Finally closes the program and restores or deletes the
    ''' file. The OK test reads the file back through the main form's own read routine.
    ''' </summary>
    Private mstrFile As String = Path.Combine(Application.StartupPath, "INI", "TS0807_買掛管理表.xml")

    ''' <summary>設定画面を開き、タイトルのレコードを直して ＯＫ またはキャンセルを押す（画面定義ファイルは元に戻す）</summary>
    Private Sub sub設定(ByVal strButton As String, ByVal act As Action)
        Dim bytBack() As Byte = If(File.Exists(mstrFile), File.ReadAllBytes(mstrFile), Nothing)
        Try
            ' Starting without the file lets the cancel test prove that nothing was written.
            File.Delete(mstrFile)
            起動()
            画面送信(Sub() gfrmMain.gFrmプリント範囲_Out(17))
            Dim frm As Form = Nothing
            待つ(Function() 画面(Function() Application.OpenForms.OfType(Of FrmTS0807_設定)().Any()))
            画面(Sub()
                   frm = Application.OpenForms.OfType(Of FrmTS0807_設定)().First()
                   Dim txt As Control = frm.Controls.Find("txtXmlタイトル", True)(0)
                   txt.Text = txt.Text.Replace("買 掛 管 理 表", "買掛管理表テスト")
                   CType(frm.Controls.Find(strButton, True)(0), Button).PerformClick()
               End Sub)
            待つ(Function() 画面(Function() Not frm.Visible))
            act()
        Finally
            終了()
            If bytBack Is Nothing Then File.Delete(mstrFile) Else File.WriteAllBytes(mstrFile, bytBack)
        End Try
    End Sub

    <Fact>
    Public Sub ＯＫで書いた定義を主画面の読込処理が読む()
        sub設定("btnOK", Sub()
                           Assert.True(File.Exists(mstrFile))
                           画面(Sub()
                                  ' The cached definition and the title memo are cleared so the
                                  ' title can only come from the file.
                                  gfrmMain.mXml画面定義 = Nothing
                                  gudt項目Data(0).mstrMemo1 = ""
                                  呼出(gfrmMain, "subXml_画面定義_Read")
                                  gHeaderTitle = gudt項目Data(0).mstrMemo1.TrimEnd
                              End Sub)
                           Assert.Equal("買掛管理表テスト", gHeaderTitle)
                           Assert.Contains("買掛管理表テスト", File.ReadAllText(mstrFile, Text.Encoding.GetEncoding("Shift_JIS")))
                       End Sub)
    End Sub

    <Fact>
    Public Sub キャンセルは何も書かない()
        sub設定("btnCancel", Sub() Assert.False(File.Exists(mstrFile)))
    End Sub
End Class
