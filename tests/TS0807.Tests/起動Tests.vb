''' <summary>起動（Main → Load → Shown）と F1 終了の試験</summary>
Public Class 起動Tests
    Private ReadOnly mstrIni As String = Path.Combine(Application.StartupPath, "INI", "初期設定.xml")
    Private ReadOnly mstr画面定義 As String = Path.Combine(Application.StartupPath, "INI", "TS0807_買掛管理表.xml")

    ''' <summary>
    ''' 終了 runs first so the program restarts and reads the INI again. Because F1 writes the 担当者
    ''' back to the INI, the original bytes are restored in Finally.
    ''' </summary>
    <Fact>
    Public Sub 起動すると既定の画面定義でプリント範囲画面が開きF1で担当者が設定ファイルへ戻る()
        終了()
        Dim bytIni() As Byte = File.ReadAllBytes(mstrIni)
        Try
            起動()
            Assert.Equal("TS0807買掛管理表", 画面(Function() gFrmプリント範囲.Text))
            Assert.Equal("買 掛 管 理 表", gHeaderTitle)
            Assert.Equal(14, gdtbMain.Columns.Count)
            Assert.True(gintSTART_Date > 20000101)
            ' For example, gintSTART_Date 20240315 \ 100 gives 202403, shown as "2024/03". The
            ' next line gives 202403 * 100 + 1 = 20240301, shown as "2024/03/01".
            Assert.Equal(Format(gintSTART_Date \ 100, "0000/00"), 画面(Function() gFrmプリント範囲.txt年月From.Text))
            Assert.Equal(Format((gintSTART_Date \ 100) * 100 + 1, "0000/00/00"), 画面(Function() gFrmプリント範囲.txt日付From.Text))
            Assert.True(画面(Function() gFrmプリント範囲.chk1_2.Checked AndAlso gFrmプリント範囲.rbn1_1.Checked))
            画面(Sub() gFrmプリント範囲.glngIni担当者 = 2)
            終了()
            ' 担当者 2 is written zero-padded to five digits.
            Assert.Contains("<Xml担当者>00002</Xml担当者>", File.ReadAllText(mstrIni, System.Text.Encoding.GetEncoding("Shift_JIS")))
        Finally
            File.WriteAllBytes(mstrIni, bytIni)
        End Try
    End Sub

    <Fact>
    Public Sub INIに画面定義ファイルがあれば既定値の代わりに読まれる()
        終了()
        ' The form is built only to obtain the default definition from subXML_NoFile; its title is
        ' changed and the result is serialized as the INI definition file.
        Dim frm As New mFrmTS0807
        呼出(frm, "subXML_NoFile")
        Dim udt As mFrmTS0807.XmlData = frm.mXml画面定義
        udt.Xmlタイトル = udt.Xmlタイトル.Replace("買 掛 管 理 表", "買掛管理表別定義")
        Using sw As New StreamWriter(mstr画面定義, False, System.Text.Encoding.GetEncoding("Shift_JIS"))
            Call New Xml.Serialization.XmlSerializer(GetType(mFrmTS0807.XmlData)).Serialize(sw, udt)
        End Using
        Try
            起動()
            Assert.Equal("TS0807買掛管理表別定義", 画面(Function() gFrmプリント範囲.Text))
            終了()
        Finally
            File.Delete(mstr画面定義)
        End Try
    End Sub

    <Fact>
    Public Sub 壊れた画面定義ファイルはメッセージ90を出して終了する()
        終了()
        ' The element is left unclosed, so deserializing fails.
        File.WriteAllText(mstr画面定義, "<XmlData><Xmlタイトル>壊れ</XmlData>")
        Try
            起動(False)
            待つ(Function() メッセージ画面を閉じる() > 0)
            Assert.True(終了待ち())
            Assert.Null(gFrmプリント範囲)     'FormClosed まで済んで終了した
            gfrmMain.Dispose()     'Load で閉じたフォームは Mono の OpenForms に残るため、後の試験のために外す
        Finally
            File.Delete(mstr画面定義)
        End Try
    End Sub
End Class
