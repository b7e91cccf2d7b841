Imports System.Threading

''' <summary>
''' プリント範囲画面の自前の処理：Shift+F1 担当者変更、起動引数によるプリント条件、入力のバイト制限。
''' キーと入力は xdotool で利用者と同じく送る。
''' </summary>
Public Class プリント範囲Tests

    ''' <summary>xdotool でプリント範囲画面の (X, Y) をクリックする（キー入力先をその項目にする）</summary>
    Private Shared Sub クリック(ByVal intX As Integer, ByVal intY As Integer)
        ' Drives the print-range screen through xdotool as a user would: クリック finds the visible
        ' window titled TS0807, clicks at a point inside it and pauses 300 ms, and 担当者入力 opens the
        ' staff dialog with Shift+F1, types a number and waits until that dialog has closed. Tests
        ' cover the staff change saved to 初期設定.xml, print conditions set by the start argument,
        ' and the byte limit on the store code.
        Using p As Process = Process.Start(New ProcessStartInfo("xdotool", "search --onlyvisible --name ^TS0807 mousemove --window %1 " & intX & " " & intY & " click 1") With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
        Thread.Sleep(300)
    End Sub

    Private Shared Function 担当者画面あり() As Boolean
        Return 画面(Function() Application.OpenForms.Cast(Of Form).Any(Function(f) f.Text = "担当者変更"))
    End Function

    ''' <summary>Shift+F1 を押し、担当者番号を打って Return</summary>
    Private Shared Sub 担当者入力(ByVal strCD As String)
        クリック(240, 135)          '店舗コード（From）
        キー("shift+F1")
        待つ(AddressOf 担当者画面あり)
        ' Fixed pause after the dialog appears and before the number is typed into it.
        Thread.Sleep(500)
        入力(strCD)
        キー("Return")
        待つ(Function() Not 担当者画面あり())
    End Sub

    <Fact>
    Public Sub 担当者変更_登録ありは変わりF1で保存_なしはメッセージ91で変わらない()
        Dim strIni As String = Path.Combine(Application.StartupPath, "INI", "初期設定.xml")
        ' The saved bytes are written back in Finally, after the program is closed, since ending
        ' with F1 stores the staff number in this file.
        Dim bytBack() As Byte = File.ReadAllBytes(strIni)
        Try
            起動()
            Dim strMsg91 As String = 画面(Function() If(gobjCommDB.FncGET_MSG(91, 91), gobjCommDB.mstrMsg_1, "?"))

            担当者入力("2")
            Assert.Equal(2L, 画面(Function() gFrmプリント範囲.glngIni担当者))
            ' Staff 2 shows as 00002 in header item 8.
            Assert.Equal("00002", 画面(Function() gFrmプリント範囲.CntHP.mcntHP_NAME(8)))

            担当者入力("77")
            Assert.Equal(strMsg91, 画面(Function() gFrmプリント範囲.CntFP.mcntFPstrMsg))
            ' Unknown staff 77 only shows message 91; the staff number stays 2.
            Assert.Equal(2L, 画面(Function() gFrmプリント範囲.glngIni担当者))
            Assert.Equal("00002", 画面(Function() gFrmプリント範囲.CntHP.mcntHP_NAME(8)))

            終了()
            Assert.Contains("<Xml担当者>00002</Xml担当者>", File.ReadAllText(strIni, Text.Encoding.GetEncoding("Shift_JIS")))
        Finally
            終了()
            File.WriteAllBytes(strIni, bytBack)
        End Try
    End Sub

    ''' <summary>起動引数 strCommand で起動し、プリント条件の選択（取引有のみ, 全て, 期間指定）を読んで F1 で終える</summary>
    Private Shared Function プリント条件(ByVal strCommand As String) As Boolean()
        終了()
        起動(strCommand:=strCommand)
        Dim blnChk() As Boolean = 画面(Function() New Boolean() {gFrmプリント範囲.rbn2_1.Checked, gFrmプリント範囲.rbn2_2.Checked, gFrmプリント範囲.rbn2_6.Checked})
        終了()
        Return blnChk
    End Function

    <Fact>
    Public Sub 起動引数_1は取引有のみ_2は全て_なしは期間指定()
        Assert.Equal({True, False, False}, プリント条件("1"))
        Assert.Equal({False, True, False}, プリント条件("2"))
        Assert.Equal({False, False, True}, プリント条件(""))
    End Sub

    <Fact>
    Public Sub 店舗コードは5バイトを超えて入力できない()
        起動()
        クリック(240, 135)          '店舗コード（From）
        キー("ctrl+a", "BackSpace")
        入力("1234567")
        ' Seven digits typed, five kept: each half-width digit counts as one byte.
        Assert.Equal("12345", 画面(Function() gFrmプリント範囲.txt店舗From.Text))
    End Sub
End Class
