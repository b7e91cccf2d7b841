' Runs the 買掛管理表 screen. At load it opens or reuses the shared database connection and copies the
' start-up settings into globals. It then turns the comma-separated screen definition into the
' global item, check, radio and header arrays; the definition comes from the XML file, or from
' built-in defaults when the file is absent. Shown configures the range dialog gFrmプリント範囲, shows
' it modally and closes this form when it returns, and all report work happens in gFrmプリント範囲_Out,
' which the dialog raises with a function key number. For each report key, the supplier list
' gSiire_Item is built with a date range per supplier, and three queries per supplier run through
' gFrm買掛売掛明細; their rows are folded into gdtbMain keyed by store and supplier, with store 99999 as
' the all-store total. mdecRec_Cnt is the flag shared by these steps: 0 stops the supplier loop
' and suppresses output.
Imports System.Data.OracleClient

Public Class mFrmTS0807


#Region "メンバー定数宣言"
    ''' <summary>
    ''' Function key slots: each value is both the index into the range dialog's CntFP and Fkey
    ''' arrays set up in Shown and the number gFrmプリント範囲_Out receives in e, so the two must stay in
    ''' step.
    ''' </summary>
    Private Const C_F終了 As Integer = 1
    Private Const C_F中止 As Integer = 3
    Private Const C_F印刷 As Integer = 5
    Private Const C_F即印刷 As Integer = 6
    Private Const C_FＰＤＦ As Integer = 7
    Private Const C_FＣＳＶ As Integer = 8
    Private Const C_F実行 As Integer = 12
    Private Const C_F担当 As Integer = 13
    Private Const C_F設定 As Integer = 17

    ''' <summary>
    ''' Numbered by group and option, so group 2 option 1 is 41; only C_RBN2_1 is used in this form,
    ''' as an index into gPara取得 in sub前残高取得.
    ''' </summary>
    Private Const C_RBN1_1 As Integer = 31
    Private Const C_RBN1_2 As Integer = 32
    Private Const C_RBN1_3 As Integer = 33
    Private Const C_RBN1_4 As Integer = 34
    Private Const C_RBN1_5 As Integer = 35
    Private Const C_RBN1_6 As Integer = 36

    Private Const C_RBN2_1 As Integer = 41
    Private Const C_RBN2_2 As Integer = 42
    Private Const C_RBN2_3 As Integer = 43
    Private Const C_RBN2_4 As Integer = 44
    Private Const C_RBN2_5 As Integer = 45
    Private Const C_RBN2_6 As Integer = 46

    Private Const C_RBN3_1 As Integer = 51
    Private Const C_RBN3_2 As Integer = 52
    Private Const C_RBN3_3 As Integer = 53
    Private Const C_RBN3_4 As Integer = 54
    Private Const C_RBN3_5 As Integer = 55
    Private Const C_RBN3_6 As Integer = 56


    ''' <summary>
    ''' Slots in gudt項目Data for each condition item; subXml_to_項目Data fills each slot from the
    ''' matching XmlData field, and slot 0 takes the title record.
    ''' </summary>
    Private Const C_店舗 As Integer = 1
    Private Const C_年月 As Integer = 2
    Private Const C_日付 As Integer = 3
    Private Const C_大分 As Integer = 4
    Private Const C_分類 As Integer = 5
    Private Const C_部門 As Integer = 6
    Private Const C_仕入先 As Integer = 7
    Private Const C_メーカー As Integer = 8
    Private Const C_商品 As Integer = 9
    Private Const C_得意先 As Integer = 10
    Private Const C_担当者 As Integer = 11
    Private Const C_担当者変更 As Integer = 91
    Private Const C_クラス As Integer = 12
    Private Const C_委託 As Integer = 13
    Private Const C_レポート As Integer = 14
    Private Const C_レジ As Integer = 15
    Private Const C_締日 As Integer = 16


    ''' <summary>
    ''' Paired From and To numbers for the condition items: item n has From 2n-1 and To 2n, so 店舗
    ''' (item 1) is 1 and 2 and レジ (item 15) is 29 and 30.
    ''' </summary>
    Private Const C_店舗F As Integer = 1
    Private Const C_年月F As Integer = 3
    Private Const C_日付F As Integer = 5
    Private Const C_大分F As Integer = 7
    Private Const C_分類F As Integer = 9
    Private Const C_部門F As Integer = 11
    Private Const C_仕入先F As Integer = 13
    Private Const C_メーカーF As Integer = 15
    Private Const C_商品F As Integer = 17
    Private Const C_得意先F As Integer = 19
    Private Const C_担当者F As Integer = 21
    Private Const C_クラスF As Integer = 23
    Private Const C_委託F As Integer = 25
    Private Const C_レポートF As Integer = 27
    Private Const C_レジF As Integer = 29

    Private Const C_店舗T As Integer = 2
    Private Const C_年月T As Integer = 4
    Private Const C_日付T As Integer = 6
    Private Const C_大分T As Integer = 8
    Private Const C_分類T As Integer = 10
    Private Const C_部門T As Integer = 12
    Private Const C_仕入先T As Integer = 14
    Private Const C_メーカーT As Integer = 16
    Private Const C_商品T As Integer = 18
    Private Const C_得意先T As Integer = 20
    Private Const C_担当者T As Integer = 22
    Private Const C_クラスT As Integer = 24
    Private Const C_委託T As Integer = 26
    Private Const C_レポートT As Integer = 28
    Private Const C_レジT As Integer = 30


    ''' <summary>
    ''' Slots 1 and 2 of gudtチェックボックス項目Data, filled from Xmlチェック1 and Xmlチェック2.
    ''' </summary>
    Private Const C_チェック1 As Integer = 1
    Private Const C_チェック2 As Integer = 2

    ''' <summary>
    ''' Slots 1 to 3 of gudtラジオボックス項目Data, filled from Xmlラジオ1 to Xmlラジオ3; sub問合せ実行処理 reads the
    ''' mintFlag of groups 1 and 2.
    ''' </summary>
    Private Const C_ラジオ1 As Integer = 1
    Private Const C_ラジオ2 As Integer = 2
    Private Const C_ラジオ3 As Integer = 3

    ''' <summary>
    ''' Slots 1 to 4 of gudt帳票ヘッダー項目Data, filled from Xml帳票ヘッダーA to Xml帳票ヘッダーD.
    ''' </summary>
    Private Const C_ヘッダー1 As Integer = 1
    Private Const C_ヘッダー2 As Integer = 2
    Private Const C_ヘッダー3 As Integer = 3
    Private Const C_ヘッダー4 As Integer = 4

    ''' <summary>
    ''' Values for gPara取得().intTotal41; the opening-balance query in sub前残高取得 uses C_バラ.
    ''' </summary>
    Private Const C_基本 As Integer = 0
    Private Const C_バラ As Integer = 1

    Private Const C_P部門売上 As Integer = 1
    Private Const C_P商品売上 As Integer = 1
    Private Const C_Pメーカー売上 As Integer = 1
#End Region

#Region "メンバー変数"
    ''' <summary>
    ''' Set in Load. It is True only when Load opened the connection itself, so FormClosed closes
    ''' the connection in that case and leaves open one it found already open.
    ''' </summary>
    Private mblnDBOpen As Boolean              'TRUE;開き直した

    '帳票画面項目定義体格納変数(XML)
    Private mstr画面定義_File As String = "\INI\TS0807_買掛管理表.xml"
    ''' <summary>
    ''' Full path of the screen definition file, built in subXml_画面定義_Read as the start-up folder
    ''' followed by mstr画面定義_File.
    ''' </summary>
    Private mstrXml画面定義_File As String                 '帳票画面項目定義体定義ファイル
    ''' <summary>
    ''' The definition file is decoded with this encoding when it is read.
    ''' </summary>
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' XmlData is a Structure, so Nothing gives an instance whose fields are all Nothing. Either
    ''' deserialization replaces it, or subXML_NoFile fills every field, before subXml_to_項目Data
    ''' splits them.
    ''' </summary>
    Public mXml画面定義 As XmlData = Nothing                           '帳票画面項目定義体クラス
    ''' <summary>
    ''' Serializer for XmlData; each public field of the structure is read from the XML element of
    ''' the same name.
    ''' </summary>
    Private serializer As Xml.Serialization.XmlSerializer = New Xml.Serialization.XmlSerializer(GetType(XmlData))            ' XML用シリアライズオブジェクト
    ''' <summary>
    ''' Shared outcome flag of a report run. sub対象仕入先条件取得 sets it to the number of suppliers kept,
    ''' Fnc実行条件チェック sets it to 0 when the range is empty, each successful query sets it to 1, and
    ''' subErr_Syori sets it to 0. gFrmプリント範囲_Out makes output only when it is above 0.
    ''' </summary>
    Private mdecRec_Cnt As Decimal = 0
    Private mdecRec_Cnt_M As Decimal = 0
    Private mdecRec_Cnt_T As Decimal = 0

    Private mTxtBox As NnsTextBox.NnsTextBox    'テキストボックス退避領域

    Private mintTag As Integer          '選択されたテキストボックス番号
    ''' <summary>
    ''' Raw command line, saved in Load before the definition is read, because subXml_to_項目Data
    ''' splits it into gudtCommandData.
    ''' </summary>
    Private mstrCommand As String
    Private mintStepCo As Integer        'ステップカウント

    Private mintZan_S As Integer
    Private mintSiire As Integer           '***支払
    Private mintHenpin As Integer                      '***返品
    Private mintTax As Integer         '消費税
    Private mintSonota As Integer
    Private mintHarai As Integer         '支払
    Private mintZan_E As Integer
#End Region

    ''' <summary>
    ''' Entry point: runs this form as the main form, so the program ends when it closes.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New mFrmTS0807())
    End Sub


    ''' <summary>
    ''' Saves the operator, operator level and last CSV write folder back into the start-up settings
    ''' and runs the common end routine. It closes the connection only when this form opened it,
    ''' then releases the shared objects and sub-forms. Clearing gobjCommDB and gFrmプリント範囲 is what
    ''' Load and Shown test to learn that the form was already closed during Load.
    ''' </summary>
    Private Sub mFrmTS0807_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' The operator number is stored zero-padded to five digits, so 42 becomes "00042". The
        ' value may have been taken from the range dialog when it was closed with F1.
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")

        ' Folder of the last successful CSV write, updated in subＣＳＶ書出処理.
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast

        '課題＠ 終了処理（ログ）
        gobjCommDB.psb共通終了()

        If mblnDBOpen = True Then
            gobjCommDB.mcnnMate.Close()
        End If

        gobjCommDB = Nothing


        gobjTenpo = Nothing
        gobjBumon = Nothing
        gobjSiire = Nothing
        gobjSystm = Nothing
        gobjSname = Nothing

        gFrmMs_Get = Nothing
        gFrm買掛売掛明細 = Nothing
        gFrmプリント範囲 = Nothing
    End Sub

    ''' <summary>
    ''' Order matters here. The common start must succeed before the connection is opened, and the
    ''' connection must reach every helper before the system master read below. mstrCommand must
    ''' also be saved before subXml_画面定義_Read, which parses it.
    ''' </summary>
    Private Sub mFrmTS0807_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        gstrVER = "Ver " & ProductVersion

        gstrAPL_PATH = Application.StartupPath

        ' The common object gets the start-up folder before pfc共通開始 runs.
        gobjCommDB.mstrPATH = gstrAPL_PATH

        '課題＠ 共通初期処理 商品分類はフォルダ" & "\INI\"で管理
        If gobjCommDB.pfc共通開始(Nothing) = False Then
            ' End stops the whole program at once, without FormClosed running.
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If
        ''=======================================DBオープン===

        If mcnnMate.State = System.Data.ConnectionState.Closed Then
            ' A connection is opened only when the global mcnnMate is closed. An open one left by
            ' another part of the program is reused instead, and mblnDBOpen records which case
            ' applied.
            If gobjCommDB.pfcDBOpen() = False Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
            End If


            ' The newly opened connection becomes the global mcnnMate, so later code sees it as
            ' open.
            mcnnMate = gobjCommDB.mcnnMate               'グローバル変数

            mblnDBOpen = True
        Else
            ' Reuse case: the common object takes the existing connection, and FormClosed will
            ' leave it open.
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False
        End If

        ' Every master helper and sub-form gets the same connection and, below, the same common
        ' object, before fncシステム_get runs the first read.
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gobjSiire.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjSname.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate
        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrm買掛売掛明細.gcnnMate = gobjCommDB.mcnnMate
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate

        gobjTenpo.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gobjSiire.mobjcommDB = gobjCommDB
        gobjSystm.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjSname.mobjcommDB = gobjCommDB

        gFrmプリント範囲.gobjCommDB = gobjCommDB

        'サーバー日付取得
        gobjCommDB.pfcGetSysdate()
        ' Server date and time recorded as this run's start.
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        '課題＠   初期設定情報の取得・・ fc共通開始で見てるはず
        gintIni会社 = gobjCommDB.Xml初期設定.Xml会社
        ' Copies each start-up setting that the rest of the program reads through globals;
        ' glngIni担当者, gintIni担当Level and gstrIniCSV_WRITE_PATHLast are written back in FormClosed.
        gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = gobjCommDB.Xml初期設定.Xml端末
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = gobjCommDB.Xml初期設定.Xml担当者
        gintInt複数起動 = gobjCommDB.Xml初期設定.Xml複数起動
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル

        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = gobjCommDB.Xml初期設定.XmlCSV_READ_Last
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH

        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH


        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG

        gintIni端末Level = gobjCommDB.Xml初期設定.Xml端末Level
        gintIni担当Level = gobjCommDB.Xml初期設定.Xml担当Level
        gintIniメンテMode = gobjCommDB.Xml初期設定.XmlメンテMode
        gblnIni実行chk = gobjCommDB.Xml初期設定.Xml実行チェック
        gintIniSuperPassWord = gobjCommDB.Xml初期設定.XmlSuperPassWord
        gintIniPrintNo = gobjCommDB.Xml初期設定.XmlPrintNo

        gintIni検索 = gobjCommDB.Xml初期設定.Xml検索
        gintIni処理店舗 = gobjCommDB.Xml初期設定.Xml処理店舗
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター

        gintIni週開始曜日 = gobjCommDB.Xml初期設定.Xml週開始曜日


        gintIniTotalPage = gobjCommDB.Xml初期設定.XmlTotalPage

        '引き数の退避
        mstrCommand = Microsoft.VisualBasic.Command()

        ' Fills mXml画面定義 from the file or from the built-in defaults. It then splits the
        ' definition into the global item, check, radio, header and command arrays that Shown
        ' passes to the range dialog.
        subXml_画面定義_Read()
        If gobjCommDB Is Nothing Then Exit Sub     '画面定義エラーで閉じた（FormClosed 済み）

        ' The system master is cleared, keyed by company, then read; row 0 holds the result.
        gobjSystm.subシステム_Clear_All()

        gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社
        gobjSystm.fncシステム_get()

        ' 期首 and 締日 feed the date manager in subDate_get and sub伝票年取得.
        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME                                  '期首月
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME                                  '締日

        ' Builds gdtbMain's columns and key once. Later runs only clear its rows, and the sorted
        ' replacement made in sub問合せ実行処理 is a Clone, so the schema survives.
        subMainDataTable_Set()                  '伝票データ検索用

    End Sub
    ''' <summary>
    ''' Prepares the range dialog and hands control to it. It wires the dialog's two events to this
    ''' form, passes the definition arrays, fills the header and function key bar, and sets default
    ''' choices. It then applies the command argument, shows the dialog modally and closes this form
    ''' once it returns.
    ''' </summary>
    Private Sub FrmTS0807_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown

        '画面初期処理
        Dim i As Integer = 0        ' ループ用カウンター
        If gFrmプリント範囲 Is Nothing Then Exit Sub     'Load で閉じた（Mono は閉じたフォームにも Shown を送る）
        With gFrmプリント範囲
            'Public ClassプロパティにForm呼出し時にイベントとしてアドレスを渡す。
            'この時、Classプロパティに届いたアドレスに処理(Button押下されたNO)が書き込まれ
            'AddHandlerされたsubプロシジャーが機動する。
            AddHandler .Frmプリント範囲_Out, AddressOf gFrmプリント範囲_Out
            ' The text event handler has no body, so only function key events have an effect.
            AddHandler .Frmプリント範囲_TxtIn, AddressOf gFrmプリント範囲_TxtIn

            .PblnRbn2_Date_Syori = False

            ' The dialog gets the same relative definition file path as this form.
            .mstr画面定義_File = mstr画面定義_File

            '引き数の退避
            ReDim .gudtCommandData(gudtCommandData.Length)                '転送先引数のMAX設定
            ' After this assignment the dialog's field and the global name the same array. Values
            ' set through the dialog, such as the defaults and subCommand_処理 below, are therefore
            ' the ones the globals hold.
            .gudtCommandData = gudtCommandData

            ReDim .gudtチェックボックス項目Data(gudtチェックボックス項目Data.Length)                '転送先引数のMAX設定
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data

            ReDim .gudtラジオボックス項目Data(gudtラジオボックス項目Data.Length)                '転送先引数のMAX設定
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data


            ReDim .gudt項目Data(gudt項目Data.Length)                '転送先引数のMAX設定
            .gudt項目Data = gudt項目Data

            ' The title comes from Memo1 of item 0, which is field 17 of Xmlタイトル; with the
            ' built-in definition that is 買 掛 管 理 表.
            gHeaderTitle = gudt項目Data(0).mstrMemo1.TrimEnd

            ' Both full-width and half-width spaces are removed, so 買 掛 管 理 表 becomes 買掛管理表 after
            ' the program ID; the CSV and PDF names use the same stripped title.
            .Text = gstrPGMID & Replace(Replace(gHeaderTitle, "　", ""), " ", "")

            'ヘッダー部の初期化を行います。
            .CntHP.mcntHP_Init()
            ' Slots 0 to 8 hold the title, name and version, then labels with the store, terminal
            ' and operator numbers; format ####0 drops leading zeros, so 00007 shows as 7.
            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_NAME(1) = gstrName
            .CntHP.mcntHP_NAME(2) = gstrVER
            .CntHP.mcntHP_NAME(3) = "店舗番号:"
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")
            .CntHP.mcntHP_NAME(5) = "端末番号:"
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
            .CntHP.mcntHP_NAME(7) = "担当者:"
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")

            ' The printer name goes into slot 11 only when the definition names one; the built-in
            ' definition leaves it blank.
            If Len(mXml画面定義.Xmlプリンター.Trim) > 0 Then
                .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター
            End If
            .CntHP.mcntHP_Disp()

            'Ｆｋｅｙ関連
            ' Init

            .CntFP.mcntFP_Init()

            .CntFP.mcntFPintF_FUNC(0) = True

            ' Each key gets an enable flag, a key label, a caption and back and fore colours,
            ' indexed by the C_F constants. 中止, ＣＳＶ, 実行, 担当者 and 設定 start with the flag False.
            .CntFP.mcntFPintF_FUNC(C_F終了) = True
            .CntFP.mcntFPstrL_NAME(C_F終了) = "F1"
            .CntFP.mcntFPstrB_NAME(C_F終了) = "終了"
            .CntFP.mcntFPcolBColor(C_F終了) = Color.LightCoral
            .CntFP.mcntFPcolFColor(C_F終了) = Color.Black

            .CntFP.mcntFPintF_FUNC(C_F中止) = False
            .CntFP.mcntFPstrL_NAME(C_F中止) = "F3"
            .CntFP.mcntFPstrB_NAME(C_F中止) = "中止"
            .CntFP.mcntFPcolBColor(C_F中止) = Color.LightPink
            .CntFP.mcntFPcolFColor(C_F中止) = Color.Red

            .CntFP.mcntFPintF_FUNC(C_F印刷) = True
            .CntFP.mcntFPstrL_NAME(C_F印刷) = "F5"
            .CntFP.mcntFPstrB_NAME(C_F印刷) = "表示"
            .CntFP.mcntFPcolBColor(C_F印刷) = gcolB表示
            .CntFP.mcntFPcolFColor(C_F印刷) = gcolF表示

            .CntFP.mcntFPintF_FUNC(C_F即印刷) = True
            .CntFP.mcntFPstrL_NAME(C_F即印刷) = "F6"
            .CntFP.mcntFPstrB_NAME(C_F即印刷) = "即印字"
            .CntFP.mcntFPcolBColor(C_F即印刷) = gcolB即印字
            .CntFP.mcntFPcolFColor(C_F即印刷) = gcolF即印字

            .CntFP.mcntFPintF_FUNC(C_FＰＤＦ) = True
            .CntFP.mcntFPstrL_NAME(C_FＰＤＦ) = "F7"
            .CntFP.mcntFPstrB_NAME(C_FＰＤＦ) = "ＰＤＦ"
            .CntFP.mcntFPcolBColor(C_FＰＤＦ) = gcolBＰＤＦ
            .CntFP.mcntFPcolFColor(C_FＰＤＦ) = gcolFＰＤＦ


            .CntFP.mcntFPintF_FUNC(C_FＣＳＶ) = False
            .CntFP.mcntFPstrL_NAME(C_FＣＳＶ) = "F8"
            .CntFP.mcntFPstrB_NAME(C_FＣＳＶ) = "ＣＳＶ"
            .CntFP.mcntFPcolBColor(C_FＣＳＶ) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(C_FＣＳＶ) = gcolFＣＳＶ

            .CntFP.mcntFPintF_FUNC(C_F実行) = False
            .CntFP.mcntFPstrL_NAME(C_F実行) = "F12"
            .CntFP.mcntFPstrB_NAME(C_F実行) = "実行"
            .CntFP.mcntFPcolBColor(C_F実行) = System.Drawing.Color.White
            .CntFP.mcntFPcolFColor(C_F実行) = Color.Black

            .CntFP.mcntFPintF_FUNC(C_F担当) = False
            .CntFP.mcntFPstrL_NAME(C_F担当) = "F1 "
            .CntFP.mcntFPstrB_NAME(C_F担当) = "担当者"
            .CntFP.mcntFPcolBColor(C_F担当) = Color.LightGray
            .CntFP.mcntFPcolFColor(C_F担当) = Color.Black

            .CntFP.mcntFPintF_FUNC(C_F設定) = False
            .CntFP.mcntFPstrL_NAME(C_F設定) = "F5 "
            .CntFP.mcntFPstrB_NAME(C_F設定) = "設定"
            .CntFP.mcntFPcolBColor(C_F設定) = Color.LightGray
            .CntFP.mcntFPcolFColor(C_F設定) = Color.Black

            'Variables(配列のボタン制御と、コマンドボタンのファンクションキーの表示を制御します。）
            For i = 1 To 24
                ' Copies all 24 enable flags into the dialog's Fkey array before the bar is drawn.
                .Fkey(i) = .CntFP.mcntFPintF_FUNC(i)
            Next i

            'Button Down
            .CntFP.cntsubFP_Disp(1)

            .mblnChk_Cancel = False

            ' Replaces the operator number set above with a five-digit zero-padded one.
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            .CntHP.mcntHP_Disp()

            ' After the bar is drawn, Fkey is raised for every key except 実行. 中止, ＣＳＶ, 担当 and 設定
            ' therefore end up True in Fkey while their CntFP flags stay False, and 実行 keeps the
            ' False copied above.
            .Fkey(C_F終了) = True
            .Fkey(C_F中止) = True
            .Fkey(C_F印刷) = True
            .Fkey(C_F即印刷) = True
            .Fkey(C_FＰＤＦ) = True
            .Fkey(C_FＣＳＶ) = True
            .Fkey(C_F担当) = True
            .Fkey(C_F設定) = True
            'キー制御関連
            .subFkey_Function()

            ' Option 2 of check group 1, labelled 店舗合計 in the built-in definition, starts checked.
            .gudtチェックボックス項目Data(C_チェック1).mblnchkNm2_Chk = True    '初期値チェック　0

            ' Option 1 of radio group 1, 仕入先ｺｰﾄﾞ in the built-in definition, starts selected;
            ' sub問合せ実行処理 sorts by code when rbn1_1 is checked.
            .gudtラジオボックス項目Data(C_ラジオ1).mblnchkNm1_Chk = True

            ' Option 1 of radio group 2, 取引有のみ in the built-in definition, is the starting choice;
            ' subCommand_処理 may then select another one.
            .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm1_Chk = True    '年

            '画面初期処理
            subCommand_処理()       'コマンド引数（１番目）でプリント条件（ラジオ２）を選ぶ
            ' Blocks until the dialog closes; every report run happens inside it through
            ' gFrmプリント範囲_Out.
            .ShowDialog()
            Me.Enabled = True       'Mono は使用不可のフォームの Close を無視するため
            Me.Close()

        End With

    End Sub
    ''' <summary>
    ''' Applies the first command-line value to radio group 2 (プリント条件) when that group is in
    ''' use. Values 1 to 6 pick that option; anything else or nothing picks option 6 (期間指定).
    ''' </summary>
    Private Sub subCommand_処理()

        With gFrmプリント範囲
            Dim intRBN As Integer = C_ラジオ2

            ' ラジオボックスの見出し項目選択
            If .gudtラジオボックス項目Data(intRBN).mintFlag = 1 Then
                ' In Visual Basic an empty string equals Nothing, so an empty first argument also
                ' lands here. With no arguments at all, Split returns one empty piece, which also
                ' gives option 6.
                If gudtCommandData(1).mstrCommand = Nothing Then
                    .gudtラジオボックス項目Data(intRBN).mblnchkNm6_Chk = True
                ElseIf IsNumeric(gudtCommandData(1).mstrCommand) = False Then
                    .gudtラジオボックス項目Data(intRBN).mblnchkNm6_Chk = True
                ElseIf CInt(gudtCommandData(1).mstrCommand) = 0 Then
                    .gudtラジオボックス項目Data(intRBN).mblnchkNm6_Chk = True
                Else
                    ' For example, an argument of 3 selects option 3, while 7 or -1 fall to Case
                    ' Else and select option 6.
                    Select Case CInt(gudtCommandData(1).mstrCommand)
                        Case 1
                            .gudtラジオボックス項目Data(intRBN).mblnchkNm1_Chk = True
                        Case 2
                            .gudtラジオボックス項目Data(intRBN).mblnchkNm2_Chk = True
                        Case 3
                            .gudtラジオボックス項目Data(intRBN).mblnchkNm3_Chk = True
                        Case 4
                            .gudtラジオボックス項目Data(intRBN).mblnchkNm4_Chk = True
                        Case 5
                            .gudtラジオボックス項目Data(intRBN).mblnchkNm5_Chk = True
                        Case 6
                            .gudtラジオボックス項目Data(intRBN).mblnchkNm6_Chk = True
                        Case Else
                            .gudtラジオボックス項目Data(intRBN).mblnchkNm6_Chk = True
                    End Select
                End If
            End If
        End With

    End Sub
    ''' <summary>
    ''' Loads the screen definition. When the XML file exists it is deserialized; otherwise the
    ''' built-in defaults are used. Either way the result is converted by subXml_to_項目Data. An error
    ''' while deserializing or converting the file shows a message and closes the form.
    ''' </summary>
    Private Sub subXml_画面定義_Read()
        Dim objStrReader As System.IO.StreamReader    'XML入力ストリーム
        Dim e As Exception

        ' For example, the start-up folder followed by \INI\TS0807_買掛管理表.xml.
        mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File

        'Xml画面定義ファイルが存在するかチェックする
        If System.IO.File.Exists(mstrXml画面定義_File) Then
            '帳票画面項目定義体定義ファイルが存在する場合は、XMLファイルから読み込む
            'Xml画面定義ファイルを読込みモードでオープンする
            objStrReader = New System.IO.StreamReader(mstrXml画面定義_File, Shift_JIS)
            ' The Try covers both deserializing and converting. A file in which any record has too
            ' few comma fields, so an index runs past the end, is therefore handled like an
            ' unreadable file.
            Try
                'serializerオブジェクトを使って、XMLデータを逆シリアル化する
                mXml画面定義 = CType(serializer.Deserialize(objStrReader), XmlData)
                'Xml画面定義ファイルをクローズする
                objStrReader.Close()

                'XMLデータを逆シリアル化した後の、中間ファイルから目的のテーブルへ転送
                subXml_to_項目Data()

            Catch e
                '共通メッセージ一覧
                With gobjCommDB
                    ' FncGET_MSG fills mstrMsg_1 and returns True when the message is found; every
                    ' message in this form follows this fetch-then-show pattern.
                    If .FncGET_MSG(90, 90) = True Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With

                'エラーが発生した時は
                'Xml画面定義ファイルをクローズする
                objStrReader.Close()
                Me.Enabled = True       'Mono は使用不可のフォームの Close を無視するため
                ' Closing here fires FormClosed, which releases the shared objects before Load
                ' continues.
                Me.Close()
            End Try
        Else
            '帳票画面項目定義体定義ファイルが存在しない場合

            'デフォルトの帳票画面項目定義体クラスを生成して、値を設定
            subXML_NoFile()
            '中間ファイルから目的のテーブルへ転送
            subXml_to_項目Data()
        End If
    End Sub
    ''' <summary>
    ''' Built-in definition used when the file is missing. Each string is one comma record in the
    ''' same layout a file supplies, so subXml_to_項目Data treats both alike.
    ''' </summary>
    Private Sub subXML_NoFile()
        'Xml画面定義が見つからなかった場合の処理

        mXml画面定義.Xml名称 = "Dummy,Name              ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"
        ' Title record: field 17 (Memo1) supplies the report title shown by Shown, on the header
        ' and in the file names.
        mXml画面定義.Xmlタイトル = "Use   ,             ,0001,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,買 掛 管 理 表                                             ,                  ,"
        ' Condition record fields by index: 1 label, 2 flag, 3 key, 4 and 5 position, 6 index, 7
        ' tab stop, 8 home, 9 order, 10 note flag, 11 note, 12 ToTxt flag, 13 and 14 initial From
        ' and To, 15 max bytes, 16 copy flag, 17 and 18 memos. Here flag 0001 becomes 1, InitTo
        ' 0000000099999 becomes 99999 and the max bytes become 5.
        mXml画面定義.Xml店舗 = "Use   　　,店舗コード*: ,0001,001,0220,0124,0001,0001,0003,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
        mXml画面定義.Xml年月 = "Use       ,基準年月*:   ,0001,002,0220,0176,0002,0001,0900,00000,0002,年月                  ,000000000,0000000000000,0000000999999,0000000007,00000000,年月を設定してください。                                   ,                  ,"
        mXml画面定義.Xml日付 = "Use       ,基準日付*:   ,0001,003,0220,0201,0003,0001,0900,00000,0002,日付                  ,000000001,0000000000000,0000099999999,0000000010,00000000,日付を設定してください。                                   ,                  ,"
        ' Records with flag 0000 get mintFlag 0. The 店舗 record is tested for flag 1 in
        ' sub買掛売掛明細_共通項目作成 before a store condition is applied.
        mXml画面定義.Xml大分類 = "Notuse  ,大分類*:     ,0000,004,0220,0232,0000,0001,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml分類 = "Notuse    ,分類*:       ,0000,005,0220,0232,0000,0001,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml部門 = "Notuse    ,部門*:       ,0000,006,0220,0282,0000,0001,0005,00001,0000,部門                  ,000000000,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"
        ' 仕入先 is in use with a range of 0 to 999999; Fnc実行条件チェック reads its From and To boxes as
        ' the supplier range.
        mXml画面定義.Xml仕入先 = "Use     ,仕入先*:     ,0001,007,0220,0293,0005,0001,0008,00001,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"
        mXml画面定義.Xmlメーカー = "Notuse,メーカー*:   ,0000,008,0220,0382,0000,0001,0009,00001,0000,メーカー              ,000000000,0000000000000,0000999999999,0000000009,00000001,メーカーを設定してください。　０－９９９９９９９９９       ,                  ,"
        mXml画面定義.Xml商品 = "Notuse    ,商品*:       ,0000,009,0220,0332,0000,0001,0101,00001,0000,商品　　              ,000000000,0000000000000,9999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
        mXml画面定義.Xml得意先 = "Notuse  ,得意先*:     ,0000,010,0220,0554,0000,0001,0022,00001,0000,得意先　              ,000000001,0000000000000,9999999999999,0000000013,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xml担当者 = "Notuse  ,担当者*:   　,0000,011,0220,0234,0000,0001,0014,00001,0000,担当者　　            ,000000001,0000000000000,0000000099999,0000000005,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xmlクラス = "Notuse  ,クラス*:   　,0000,012,0220,0432,0000,0001,0023,00001,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml委託 = "Notuse    ,委託   :     ,0000,013,0220,0554,0000,0001,0999,00001,0000,委託　　　            ,000000001,0000000000000,0000000000009,0000000001,00000001,委託を設定してください。　０－９  　　               　　　,                  ,"

        ' The レポート item holds the closing-day target read in sub対象仕入先条件取得. A value of 0 uses the
        ' 日付 range as typed; any other value selects suppliers by their closing days, where 99
        ' stands for month end as in sub範囲日付を取得する.
        mXml画面定義.Xmlレポート = "Use　 ,締日 :    　 ,0001,015,0220,0236,0004,0001,0999,00001,0001,00-基準日付 ??-締日基準 ,000000000,0000000000000,0000000009999,0000000002,00000001,締日を設定してください。０＝基準日付範囲　？？＝締日　９９＝月末,                  ,"
        mXml画面定義.Xmlレジ = "NotUse    ,レジ番号 :   ,0000,015,0220,0480,0000,0001,0999,00001,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"

        ' Check and radio record fields: 1 group flag, 2 caption, 3 to 6 position and size, then
        ' four fields for each of six options (flag, X, Y, caption), ending at index 30. Here
        ' options 1 個別店舗 and 2 店舗合計 are enabled.
        mXml画面定義.Xmlチェック1 = "Use     ,1,プリント店舗  ,220,430,590,062,1,152,024,個別店舗  ,1,388,024,店舗合計  ,0,588,024,NotUse    ,0,788,024,NotUse    ,0,588,024,NotUse    ,0,588,024,box6    ,,,"
        mXml画面定義.Xmlチェック2 = "NotUse  ,0,明細プリント  ,220,500,590,062,1,152,024,明細行プリントする,0,388,024,店舗合計  ,0,588,024,NotUse    ,0,788,024,NotUse    ,0,588,024,NotUse    ,0,588,024,box6    ,,,"

        ' Only options 1 and 2, code order and name order, are enabled; sub問合せ実行処理 treats anything
        ' other than option 1 as name order.
        mXml画面定義.Xmlラジオ1 = "　Use     ,1,出力順    　  ,820,110,180,150,1,030,040,仕入先ｺｰﾄﾞ,1,030,080,仕入先名  ,0,040,120,メーカー別,0,040,150,クラス別  ,0,588,024,NotUse    ,0,588,024,NotUse  ,,,"
        ' Options 1 取引有のみ, 2 全て and 6 期間指定 are enabled; option 6 is what subCommand_処理 picks when
        ' no usable argument is given.
        mXml画面定義.Xmlラジオ2 = "　Use     ,1,プリント条件  ,820,280,180,150,1,030,040,取引有のみ,1,030,080,全  て    ,0,040,120,メーカー  ,0,040,160,４半期    ,0,040,200,年　次    ,1,040,240,期間指定,,,"
        ' Group 3 has flag 0.
        mXml画面定義.Xmlラジオ3 = "　使用禁止,0,月範囲は      ,220,480,590,062,1,152,024,カレンダー,1,338,024,締日単位  ,0,040,110,NotUse    ,0,040,150,NotUse    ,0,040,190,NotUse    ,0,060,240,NotUse  ,,,"

        '帳票ヘッダー項目
        mXml画面定義.Xml帳票ヘッダーA = "Dummy,仕　　入　　先,繰越残高,支払,仕入（税抜）,消費税,仕入（税込）,買掛残高,仕入累計（税抜）,消費税（累計）,仕入累計（税込）,,,,,,,,,,,,,,,,,,,,,,"
        ' Report header records are read from index 1 to 30 by sub帳票ヘッダー項目定義変換処理, so each string
        ' must split into at least 31 pieces.
        mXml画面定義.Xml帳票ヘッダーB = "Dummy,    ,        ,         ,        ,        ,      ,      ,        ,        ,      ,      ,        ,        ,      ,      ,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーC = "Dummy,商品,商品名称,売上数量,売上金額,構成比,前年比,売上数量,売上金額,構成比,前年比,売上数量,売上金額,構成比,前年比,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーD = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        ' An empty printer name leaves slot 11 of the screen header unset and gstrPrinterNm empty.
        mXml画面定義.Xmlプリンター = ""
    End Sub
    ''' <summary>
    ''' Splits each definition string on commas and stores the pieces in the global arrays, using
    ''' the index constants as slots. Item 0 takes the title and C_店舗 to C_レジ take the conditions.
    ''' Check, radio and report header slots follow, and the command line arguments come last.
    ''' </summary>
    Private Sub subXml_to_項目Data()


        gudt項目Data(0).mintHome = 14
        '各項目定義クラスへの転送
        Dim strData() As String

        'ヘッダー部TITLE===================================================
        strData = Split(mXml画面定義.Xmlタイトル, ",")
        sub各項目定義変換処理(strData, 0)
        ' =====================================================================================

        'ヘッダー部条件===================================================
        strData = Split(mXml画面定義.Xml店舗, ",")
        sub各項目定義変換処理(strData, C_店舗)
        ' =====================================================================================

        'ヘッダー部条件===================================================
        strData = Split(mXml画面定義.Xml年月, ",")
        sub各項目定義変換処理(strData, C_年月)


        ' =====================================================================================

        'ヘッダー部条件===================================================
        strData = Split(mXml画面定義.Xml日付, ",")
        sub各項目定義変換処理(strData, C_日付)
        ' =====================================================================================

        'ヘッダー部条件===================================================
        strData = Split(mXml画面定義.Xml大分類, ",")
        sub各項目定義変換処理(strData, C_大分)
        ' =====================================================================================

        'ヘッダー部条件===================================================
        strData = Split(mXml画面定義.Xml分類, ",")
        sub各項目定義変換処理(strData, C_分類)
        ' =====================================================================================

        'ヘッダー部条件===================================================
        strData = Split(mXml画面定義.Xml部門, ",")
        sub各項目定義変換処理(strData, C_部門)
        ' =====================================================================================

        'ヘッダー部条件===================================================
        strData = Split(mXml画面定義.Xml仕入先, ",")
        sub各項目定義変換処理(strData, C_仕入先)
        ' =====================================================================================

        'ヘッダー部条件===================================================
        strData = Split(mXml画面定義.Xmlメーカー, ",")
        sub各項目定義変換処理(strData, C_メーカー)
        ' =====================================================================================

        'ヘッダー部条件===================================================
        strData = Split(mXml画面定義.Xml商品, ",")
        sub各項目定義変換処理(strData, C_商品)
        ' =====================================================================================

        'ヘッダー部条件===================================================
        strData = Split(mXml画面定義.Xml得意先, ",")
        sub各項目定義変換処理(strData, C_得意先)
        ' =====================================================================================

        'ヘッダー部条件===================================================
        strData = Split(mXml画面定義.Xml担当者, ",")
        sub各項目定義変換処理(strData, C_担当者)
        ' =====================================================================================

        'ヘッダー部条件===================================================
        strData = Split(mXml画面定義.Xmlクラス, ",")
        sub各項目定義変換処理(strData, C_クラス)
        ' =====================================================================================

        'ヘッダー部条件===================================================
        strData = Split(mXml画面定義.Xml委託, ",")
        sub各項目定義変換処理(strData, C_委託)
        ' =====================================================================================

        'ヘッダー部条件===================================================
        strData = Split(mXml画面定義.Xmlレポート, ",")
        sub各項目定義変換処理(strData, C_レポート)
        ' =====================================================================================

        'ヘッダー部条件===================================================
        strData = Split(mXml画面定義.Xmlレジ, ",")
        sub各項目定義変換処理(strData, C_レジ)
        ' =====================================================================================


        'チェックボックス===================================================
        strData = Split(mXml画面定義.Xmlチェック1, ",")
        ' Check and radio strings share one layout, so their two converters read the same indexes.
        subチェックボックス定義変換処理(strData, C_チェック1)
        strData = Split(mXml画面定義.Xmlチェック2, ",")
        subチェックボックス定義変換処理(strData, C_チェック2)
        'ラジオボックス===================================================
        strData = Split(mXml画面定義.Xmlラジオ1, ",")
        subラジオボックス定義変換処理(strData, C_ラジオ1)
        strData = Split(mXml画面定義.Xmlラジオ2, ",")
        subラジオボックス定義変換処理(strData, C_ラジオ2)
        strData = Split(mXml画面定義.Xmlラジオ3, ",")
        subラジオボックス定義変換処理(strData, C_ラジオ3)
        ' =====================================================================================


        '帳票ヘッダー項目===================================================
        'ヘッダー１
        strData = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        sub帳票ヘッダー項目定義変換処理(strData, C_ヘッダー1)
        'ヘッダー２
        strData = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        sub帳票ヘッダー項目定義変換処理(strData, C_ヘッダー2)
        'ヘッダー３
        strData = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        sub帳票ヘッダー項目定義変換処理(strData, C_ヘッダー3)
        'ヘッダー４
        strData = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        sub帳票ヘッダー項目定義変換処理(strData, C_ヘッダー4)
        ' The printer name is passed on as a global and may be empty.
        gstrPrinterNm = mXml画面定義.Xmlプリンター
        ' =====================================================================================
        'コマンド引数===================================================
        strData = Split(mstrCommand, ",")
        ' Arguments are separated by commas, not spaces: a command line of 3,X gives slot 1 the
        ' value 3 and slot 2 the value X.
        subＣｏｍｍａｎｄ項目定義変換処理(strData)
    End Sub
    ''' <summary>
    ''' Copies at most the first five pieces into gudtCommandData slots 1 to 5. Slot 0 is never set
    ''' here, and extra pieces are ignored.
    ''' </summary>
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)
        Dim I As Integer = 0

        For I = 0 To strData.GetUpperBound(0)
            Select Case I
                Case 0
                    gudtCommandData(1).mstrCommand = strData(0)
                Case 1
                    gudtCommandData(2).mstrCommand = strData(1)
                Case 2
                    gudtCommandData(3).mstrCommand = strData(2)
                Case 3
                    gudtCommandData(4).mstrCommand = strData(3)
                Case 4
                    gudtCommandData(5).mstrCommand = strData(4)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Copies pieces 1 to 30 into header names 1 to 30 of the given slot. Piece 0 (Dummy) is
    ''' skipped, and a string with fewer than 31 pieces raises an index error.
    ''' </summary>
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        '帳票ヘッダー項目クラスへの転送
        With gudt帳票ヘッダー項目Data(intI)
            .mstrHeaderNm1 = strData(1)
            .mstrHeaderNm2 = strData(2)
            .mstrHeaderNm3 = strData(3)
            .mstrHeaderNm4 = strData(4)
            .mstrHeaderNm5 = strData(5)
            .mstrHeaderNm6 = strData(6)
            .mstrHeaderNm7 = strData(7)
            .mstrHeaderNm8 = strData(8)
            .mstrHeaderNm9 = strData(9)
            .mstrHeaderNm10 = strData(10)
            .mstrHeaderNm11 = strData(11)
            .mstrHeaderNm12 = strData(12)
            .mstrHeaderNm13 = strData(13)
            .mstrHeaderNm14 = strData(14)
            .mstrHeaderNm15 = strData(15)

            .mstrHeaderNm16 = strData(16)
            .mstrHeaderNm17 = strData(17)
            .mstrHeaderNm18 = strData(18)
            .mstrHeaderNm19 = strData(19)
            .mstrHeaderNm20 = strData(20)
            .mstrHeaderNm21 = strData(21)
            .mstrHeaderNm22 = strData(22)
            .mstrHeaderNm23 = strData(23)
            .mstrHeaderNm24 = strData(24)
            .mstrHeaderNm25 = strData(25)
            .mstrHeaderNm26 = strData(26)
            .mstrHeaderNm27 = strData(27)
            .mstrHeaderNm28 = strData(28)
            .mstrHeaderNm29 = strData(29)
            .mstrHeaderNm30 = strData(30)

        End With
    End Sub
    ''' <summary>
    ''' Piece 0 is the use label and is skipped. Numeric pieces convert implicitly, so "062" becomes
    ''' 62, and a flag piece of "1" becomes True and "0" becomes False. A non-numeric piece in a
    ''' numeric field raises a conversion error.
    ''' </summary>
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        'チェックボックス項目クラスへの転送
        With gudtチェックボックス項目Data(intI)
            .mintFlag = strData(1)
            .mstrGbxNm = strData(2)
            .mintLocationX = strData(3)
            .mintLocationY = strData(4)
            .mintSizeWidth = strData(5)
            .mintSizeHeight = strData(6)
            .mblnchkNm1Flag = strData(7)
            .mintchkNm1_X = strData(8)
            .mintchkNm1_Y = strData(9)
            .mstrchkNm1 = strData(10)
            .mblnchkNm2Flag = strData(11)
            .mintchkNm2_X = strData(12)
            .mintchkNm2_Y = strData(13)
            .mstrchkNm2 = strData(14)
            .mblnchkNm3Flag = strData(15)
            .mintchkNm3_X = strData(16)
            .mintchkNm3_Y = strData(17)
            .mstrchkNm3 = strData(18)
            .mblnchkNm4Flag = strData(19)
            .mintchkNm4_X = strData(20)
            .mintchkNm4_Y = strData(21)
            .mstrchkNm4 = strData(22)
            .mblnchkNm5Flag = strData(23)
            .mintchkNm5_X = strData(24)
            .mintchkNm5_Y = strData(25)
            .mstrchkNm5 = strData(26)
            .mblnchkNm6Flag = strData(27)
            .mintchkNm6_X = strData(28)
            .mintchkNm6_Y = strData(29)
            .mstrchkNm6 = strData(30)
        End With
    End Sub

    ''' <summary>
    ''' Same layout and conversions as the check box converter.
    ''' </summary>
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        'ラジオボックス項目クラスへの転送
        With gudtラジオボックス項目Data(intI)
            .mintFlag = strData(1)
            .mstrGbxNm = strData(2)
            .mintLocationX = strData(3)
            .mintLocationY = strData(4)
            .mintSizeWidth = strData(5)
            .mintSizeHeight = strData(6)
            .mblnchkNm1Flag = strData(7)
            .mintchkNm1_X = strData(8)
            .mintchkNm1_Y = strData(9)
            .mstrchkNm1 = strData(10)
            .mblnchkNm2Flag = strData(11)
            .mintchkNm2_X = strData(12)
            .mintchkNm2_Y = strData(13)
            .mstrchkNm2 = strData(14)
            .mblnchkNm3Flag = strData(15)
            .mintchkNm3_X = strData(16)
            .mintchkNm3_Y = strData(17)
            .mstrchkNm3 = strData(18)
            .mblnchkNm4Flag = strData(19)
            .mintchkNm4_X = strData(20)
            .mintchkNm4_Y = strData(21)
            .mstrchkNm4 = strData(22)
            .mblnchkNm5Flag = strData(23)
            .mintchkNm5_X = strData(24)
            .mintchkNm5_Y = strData(25)
            .mstrchkNm5 = strData(26)
            .mblnchkNm6Flag = strData(27)
            .mintchkNm6_X = strData(28)
            .mintchkNm6_Y = strData(29)
            .mstrchkNm6 = strData(30)
        End With
    End Sub

    ''' <summary>
    ''' Maps pieces 1 to 18 of a condition record; piece 0 is the use label. Zero-padded numbers
    ''' convert directly, so "0220" becomes 220 and "0000000099999" becomes 99999.
    ''' </summary>
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        '各項目定義クラスへの転送
        With gudt項目Data(intI)
            .mstrName = strData(1)
            .mintFlag = strData(2)
            .mintKey = strData(3)
            .mintPosX = strData(4)
            .mintPosY = strData(5)
            .mintIndex = strData(6)
            .mintTabStop = strData(7)
            .mintHome = strData(8)
            .mintOrder = strData(9)
            .mintNoteFlag = strData(10)
            .mstrNoteContents = strData(11)
            .mintToTxtFlag = strData(12)
            .mlngInitFrom = strData(13)
            .mlngInitTo = strData(14)
            .mintNnsMaxByte = strData(15)
            .mintCopyFlag = strData(16)
            .mstrMemo1 = strData(17)
            .mstrMemo2 = strData(18)
        End With
    End Sub

#Region " Xml用クラス "

    ''' <summary>
    ''' XMLデータを逆シリアル化する、中間ファイルとなるクラス
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure XmlData
        ''' <summary>
        ''' Each field holds one comma record exactly as stored in the XML element of the same name.
        ''' </summary>
        Public Xml名称 As String                 '名称
        Public Xmlタイトル As String                 'ヘッダータイトル
        Public Xml店舗 As String                 '店舗
        Public Xml年月 As String                 '年月
        Public Xml日付 As String                 '日付
        Public Xml大分類 As String                 '大分類
        Public Xml分類 As String                 '分類
        Public Xml部門 As String                 '部門
        Public Xml仕入先 As String                 '仕入先
        Public Xmlメーカー As String                 'メーカー
        Public Xml商品 As String                 '商品
        Public Xml得意先 As String                       '得意先
        Public Xml担当者 As String                 '担当者
        Public Xmlクラス As String          'クラス
        Public Xml委託 As String            '委託
        Public Xmlレポート As String                 'レポート範囲 
        Public Xmlレジ As String                 'レジ番号

        Public Xmlチェック1 As String                 'チェック１
        Public Xmlチェック2 As String                 'チェック２

        Public Xmlラジオ1 As String                 'ラジオ１
        Public Xmlラジオ2 As String                 'ラジオ２
        Public Xmlラジオ3 As String                 'ラジオ３

        Public Xml帳票ヘッダーA As String                 '帳票ヘッダー１
        Public Xml帳票ヘッダーB As String                 '帳票ヘッダー２
        Public Xml帳票ヘッダーC As String                 '帳票ヘッダー３
        Public Xml帳票ヘッダーD As String                 '帳票ヘッダー４
        Public Xmlプリンター As String                 'プリンターID
    End Structure

#End Region

#Region " 数量管理ＣＳＶ書出処理 "

    ''' <summary>
    '''数量管理ＣＳＶ書出処理 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub subＣＳＶ書出処理()     '数量管理
        ' Runs only after sub問合せ実行処理 has filled gdtbMain. The file dialog status picks the branch:
        ' 0 writes the header and body and records the chosen folder, while 1, 2 and any other
        ' value only show their own message.
        Dim intstatus As Integer = 0

        With gobjCommDB
            If .FncGET_MSG(26, 26) = True Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
        End With
        ' Mode 5 redraws the message area after mcntFPstrMsg is set; the form uses mode 6 the same
        ' way after setting progress values.
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        '書き込み用ファイルパス、ファイル名の初期化

        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"      'サンプルのまま

        ' A setting of 1 opens the dialog in the folder of the last successful write; any other
        ' value uses the folder from the common start-up settings.
        If gintIniCSV_WRITE_Last = 1 Then
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast   '前回のパス
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH       '初期設定（共通Menu)のパス
        End If

        ' For example, the stripped title 買掛管理表, an underscore, the program ID and .csv.
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"    '機能により返還してください。

        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"      'CSVファイル
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"      'CSVファイル

        'ファイルダイアログ（OpenFileDialog）で必要なら取得する。 
        gobjCommDB.pfcCSV_Write_Main()

        intstatus = gobjCommDB.mintCSV_Write_Status                             '上記Command_Click()で値は決定している。
        If intstatus = 0 Then
            If fncCSV_Write_Head() = True Then                                  'ヘッダー部の作成（ヘッダー部のタイトル翻訳）
                If fncCSV_Write_Item() = True Then                              'ボデー部の作成（OCI関数にて1レコードごとに代入）
                    With gobjCommDB
                        If .FncGET_MSG(27, 27) = True Then
                            gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                        End If
                    End With
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                    ' Only the folder is remembered, and only when every line was written;
                    ' FormClosed saves it.
                    gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path       'パスのみ値を変える。
                End If
            End If
        ElseIf intstatus = 1 Then
            With gobjCommDB
                If .FncGET_MSG(21, 21) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With
        ElseIf intstatus = 2 Then
            With gobjCommDB
                If .FncGET_MSG(22, 22) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With
        End If
    End Sub

#Region "ＣＳＶ書き込み処理時のみ使用する関数"
    ''' <summary>
    ''' Writes the first line (the title with the program ID in brackets) and then the column
    ''' titles, returning True only when both writes succeed. The first write passes False to
    ''' pfcCSV_Write_Item and each later write passes True.
    ''' </summary>
    Private Function fncCSV_Write_Head() As Boolean
        Dim strWork As String = ""      'ワークカラム

        ' Starts as False, so each failure path returns False.
        fncCSV_Write_Head = False

        strWork = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(" & gstrPGMID & ")" & vbNewLine  'サンプルのまま

        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strWork) = True Then      'プログラムＩＤのセット
            If fncCSV_Write_Title() = True Then      'タイトル行の作成
                Return True
            End If

        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
        End If
    End Function

    ''' <summary>
    ''' The column titles line up with the thirteen values of each body line. Store and store name
    ''' come first, then the supplier code and name under one title followed by an empty column,
    ''' then the nine amounts. Every line ends with a trailing comma.
    ''' </summary>
    Private Function fncCSV_Write_Title() As Boolean        'タイトル行の作成
        Dim strWork As String = ""
        fncCSV_Write_Title = False

        strWork = "店舗,店舗名称,仕　　入　　先,,"     'タイトル

        strWork &= "繰越残高,支払,仕入（税抜）,消費税,仕入（税込）,買掛残高,仕入累計（税抜）,消費税（累計）,仕入累計（税込）,"

        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strWork) = True Then
            Return True

        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
        End If
    End Function

    ''' <summary>
    ''' Writes one line per gdtbMain row, in the order sub問合せ実行処理 left the table, and advances the
    ''' progress bar for each row. It stops and returns False at the first failed write; an empty
    ''' table writes nothing and returns True.
    ''' </summary>
    Private Function fncCSV_Write_Item() As Boolean        'ボデー行の作成
        Dim intRowCnt As Integer = 0

        Dim dROW As DataRow
        Dim strDispData As String = ""

        fncCSV_Write_Item = True

        'ProgessSet 2013.04.10 Ins Start
        gFrmプリント範囲.CntFP.mcntFPintPbar(0) = gdtbMain.Rows.Count
        gFrmプリント範囲.CntFP.mcntFPintPbar(1) = intRowCnt
        ';2013.04.10 Ins End

        For Each dROW In gdtbMain.Rows
            intRowCnt = intRowCnt + 1

            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = intRowCnt


            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)


            strDispData = ""

            ' Store 99999 is the all-store total row: its store column is left empty and its name
            ' column reads 店舗合計.
            If CInt(dROW("TENPO")) = 99999 Then
                strDispData = strDispData & ","
                strDispData = strDispData & "店舗合計,"
            Else
                strDispData = strDispData & dROW("TENPO").ToString() & ","
                strDispData = strDispData & gFnc店舗名称取得(CInt(dROW("TENPO"))) & ","
            End If

            strDispData = strDispData & dROW("SIIRECD").ToString() & ","

            strDispData = strDispData & dROW("SIIRENM").ToString() & ","

            strDispData = strDispData & dROW("ZENZAN").ToString() & ","            '前残累計額

            strDispData = strDispData & dROW("HARAI").ToString() & ","           '支払累計額

            strDispData = strDispData & dROW("SIIRE").ToString() & ","            '金額
            ' For suppliers with SOUGAKU 1 the tax is written in brackets, so 120 becomes (120).
            If CInt(dROW("SOUGAKU")) = 1 Then     '総額表示なら
                strDispData = strDispData & "(" & dROW("TAX").ToString() & "),"
            Else
                strDispData = strDispData & dROW("TAX").ToString() & ","
            End If
            strDispData = strDispData & dROW("SIIRE_S").ToString() & ","            '金額+消費税
            strDispData = strDispData & dROW("ZAN").ToString() & ","            '残高

            strDispData = strDispData & dROW("SIIRE_Y").ToString() & ","            '年累計額
            strDispData = strDispData & dROW("TAX_Y").ToString() & ","            '年消費税
            strDispData = strDispData & dROW("SIIRE_S_Y").ToString() & ","            '年累計額+消費税

            If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strDispData) = False Then         'ボデー部の書き込み
                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                Return False
            End If

        Next dROW
    End Function
#End Region

#End Region

#Region " 前残データテーブル作成用ルーチン "
    ''' <summary>
    ''' Defines gdtbMain's columns. The primary key is the pair of store and supplier code, which
    ''' the _Set routines search with Rows.Find. Next come the supplier name, the SOUGAKU kind and
    ''' decimal amounts that default to 0. Columns.Add fails on a name that already exists, so this
    ''' runs once, from Load.
    ''' </summary>
    Private Sub subMainDataTable_Set()
        Dim prmKey(1) As DataColumn

        ' Clear removes rows only and leaves the columns in place.
        gdtbMain.Clear()

        '店舗 
        prmKey(0) = gdtbMain.Columns.Add("TENPO", GetType(System.Int32))
        gdtbMain.Columns("TENPO").DefaultValue = 0

        '仕入先
        prmKey(1) = gdtbMain.Columns.Add("SIIRECD", GetType(System.Int32))
        gdtbMain.Columns("SIIRECD").DefaultValue = 0

        'プライマリキーの指定
        gdtbMain.PrimaryKey = prmKey

        '仕入先名 
        gdtbMain.Columns.Add("SIIRENM", GetType(System.String))
        gdtbMain.Columns("SIIRENM").DefaultValue = ""

        '仕入先の区分（１＝総額で表現する） 
        gdtbMain.Columns.Add("SOUGAKU", GetType(System.Int32))
        ' SOUGAKU selects the formula in the two update routines: 0 and 1 have their own branches,
        ' and any other value adds no purchase or tax.
        gdtbMain.Columns("SOUGAKU").DefaultValue = 0

        '前期残高 
        gdtbMain.Columns.Add("ZENZAN", GetType(System.Decimal))
        gdtbMain.Columns("ZENZAN").DefaultValue = 0

        '支払 
        gdtbMain.Columns.Add("HARAI", GetType(System.Decimal))
        gdtbMain.Columns("HARAI").DefaultValue = 0

        '仕入 
        gdtbMain.Columns.Add("SIIRE", GetType(System.Decimal))
        gdtbMain.Columns("SIIRE").DefaultValue = 0

        '消費税 
        gdtbMain.Columns.Add("TAX", GetType(System.Decimal))
        gdtbMain.Columns("TAX").DefaultValue = 0

        '仕入合計 
        gdtbMain.Columns.Add("SIIRE_S", GetType(System.Decimal))
        gdtbMain.Columns("SIIRE_S").DefaultValue = 0

        '買掛残高 
        gdtbMain.Columns.Add("ZAN", GetType(System.Decimal))
        gdtbMain.Columns("ZAN").DefaultValue = 0

        '年 
        gdtbMain.Columns.Add("SIIRE_Y", GetType(System.Decimal))
        gdtbMain.Columns("SIIRE_Y").DefaultValue = 0

        '消費税 
        gdtbMain.Columns.Add("TAX_Y", GetType(System.Decimal))
        gdtbMain.Columns("TAX_Y").DefaultValue = 0

        '仕入(税込) 
        gdtbMain.Columns.Add("SIIRE_S_Y", GetType(System.Decimal))
        gdtbMain.Columns("SIIRE_S_Y").DefaultValue = 0

        '返品 
        gdtbMain.Columns.Add("HENPIN", GetType(System.Decimal))
        gdtbMain.Columns("HENPIN").DefaultValue = 0



    End Sub

    ''' <summary>
    ''' Folds one opening-balance result row into gdtbMain. It goes into the row for its own store
    ''' when per-store output is on, and into the store 99999 row when the all-store total is on;
    ''' either row is created the first time it is needed. For example, supplier 10 with 500 at
    ''' store 1 and 300 at store 2 gives rows (1,10) 500, (2,10) 300 and (99999,10) 800.
    ''' </summary>
    Private Sub Sub前残データ_Set(ByVal dROW As DataRow)

        Dim intTenpo As Integer
        ' Key holds the store and then the supplier, matching the order of the primary key
        ' columns.
        Dim Key(1) As Object
        Dim rowFind As DataRow

        intTenpo = CInt(dROW("GTENPO"))

        If gblnTenpo_Item = True Then     '明細ありの場合
            Key(0) = intTenpo
            Key(1) = CInt(dROW("GSIIRE"))
            '前残の集め方は、逐次データを追加修正していく
            rowFind = gdtbMain.Rows.Find(Key)
            If rowFind Is Nothing Then
                subMain_Insert_前残(dROW, intTenpo)            '追加処理
            Else
                subMain_Update_前残(rowFind, dROW)      '修正処理
            End If
        End If

        '店舗合計

        If gblnTenpo_All = True Then
            Key(0) = 99999
            Key(1) = CInt(dROW("GSIIRE"))
            '前残の集め方は、逐次データを追加修正していく
            rowFind = gdtbMain.Rows.Find(Key)
            If rowFind Is Nothing Then
                subMain_Insert_前残(dROW, 99999)            '追加処理
            Else
                subMain_Update_前残(rowFind, dROW)      '修正処理
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates a gdtbMain row for the store and supplier and looks up the supplier name and
    ''' SOUGAKU, using blank and 0 when the lookup fails. It zeroes every amount, applies the first
    ''' result row through the update routine, then adds the row.
    ''' </summary>
    Private Sub subMain_Insert_前残(ByVal Row As DataRow, ByVal intTenpo As Integer)
        Dim NewRow As DataRow = Nothing

        NewRow = gdtbMain.NewRow()
        NewRow("TENPO") = intTenpo
        NewRow("SIIRECD") = CInt(Row("GSIIRE"))
        '仕入先名の取得 
        With gobjSiire
            .sub_Clear_All() : .mudtSIIRE(0).mintKAISYA = gintIni会社
            .mudtSIIRE(0).mintCD = CInt(Row("GSIIRE"))
            If .fnc仕入先_get() = True Then
                NewRow("SIIRENM") = .mudtSIIRE(0).mstrNM
                NewRow("SOUGAKU") = .mudtSIIRE(0).mintSOUGAKU
            Else
                NewRow("SIIRENM") = ""
                NewRow("SOUGAKU") = 0
            End If
        End With

        NewRow("ZENZAN") = 0 '前期残高 
        NewRow("HARAI") = 0 '支払 
        NewRow("SIIRE") = 0 '仕入合計 
        NewRow("TAX") = 0 '消費税 
        NewRow("SIIRE_S") = 0 '仕入合計 
        NewRow("ZAN") = 0   '残高     
        NewRow("SIIRE_Y") = 0   '年仕入 
        NewRow("TAX_Y") = 0 '年消費税 
        NewRow("SIIRE_S_Y") = 0 '年仕入(税込) 
        NewRow("HENPIN") = 0  '返品

        ' The update runs on the detached row before Rows.Add, so the row enters the table already
        ' holding its first amounts.
        subMain_Update_前残(NewRow, Row)
        gdtbMain.Rows.Add(NewRow)
    End Sub

    ''' <summary>
    ''' Adds the carried-forward amount TOT1_KURI to ZENZAN and sets ZAN to it; the period pass runs
    ''' later for the same supplier and rebuilds ZAN starting from ZENZAN.
    ''' </summary>
    Private Sub subMain_Update_前残(ByVal rowFind As DataRow, ByVal ROW As DataRow)
        rowFind("ZENZAN") = CDec(rowFind("ZENZAN")) + CDec(ROW("TOT1_KURI"))
        '残高の設定 
        rowFind("ZAN") = CDec(rowFind("ZENZAN"))
    End Sub
#End Region

#Region " 伝票合計取得用ルーチン "
    ''' <summary>
    ''' Same fold as Sub前残データ_Set, applied to the period totals result.
    ''' </summary>
    Private Sub Sub伝票合計データ_Set(ByVal dROW As DataRow)

        Dim intTenpo As Integer
        Dim Key(1) As Object
        Dim rowFind As DataRow

        intTenpo = CInt(dROW("GTENPO"))

        If gblnTenpo_Item = True Then     '明細ありの場合
            Key(0) = intTenpo
            Key(1) = CInt(dROW("GSIIRE"))
            '逐次データを追加修正していく
            rowFind = gdtbMain.Rows.Find(Key)
            If rowFind Is Nothing Then
                subMain_Insert_伝票合計(dROW, intTenpo)            '追加処理
            Else
                subMain_Update_伝票合計(rowFind, dROW)      '修正処理
            End If
        End If

        '店舗合計

        If gblnTenpo_All = True Then
            Key(0) = 99999
            Key(1) = CInt(dROW("GSIIRE"))
            '逐次データを追加修正していく
            rowFind = gdtbMain.Rows.Find(Key)
            If rowFind Is Nothing Then
                subMain_Insert_伝票合計(dROW, 99999)            '追加処理
            Else
                subMain_Update_伝票合計(rowFind, dROW)      '修正処理
            End If
        End If
    End Sub
    Private Sub subMain_Insert_伝票合計(ByVal Row As DataRow, ByVal intTenpo As Integer)
        Dim NewRow As DataRow = Nothing

        NewRow = gdtbMain.NewRow()

        NewRow("TENPO") = intTenpo

        NewRow("SIIRECD") = CInt(Row("GSIIRE"))

        '仕入先名の取得

        With gobjSiire
            .sub_Clear_All() : .mudtSIIRE(0).mintKAISYA = gintIni会社
            .mudtSIIRE(0).mintCD = CInt(Row("GSIIRE"))
            If .fnc仕入先_get() = True Then
                NewRow("SIIRENM") = .mudtSIIRE(0).mstrNM
                NewRow("SOUGAKU") = .mudtSIIRE(0).mintSOUGAKU
            Else
                NewRow("SIIRENM") = ""
                NewRow("SOUGAKU") = 0
            End If
        End With

        NewRow("ZENZAN") = 0        '前期残高 
        NewRow("HARAI") = 0         '支払 
        NewRow("SIIRE") = 0          '仕入合計 
        NewRow("TAX") = 0          '消費税 
        NewRow("SIIRE_S") = 0       '仕入合計 
        NewRow("ZAN") = 0          '残高     
        NewRow("SIIRE_Y") = 0       '年仕入 
        NewRow("TAX_Y") = 0       '年消費税 
        NewRow("SIIRE_S_Y") = 0     '年仕入(税込) 
        NewRow("HENPIN") = 0  '返品

        ' SOUGAKU is already set at this point, which the update needs because it chooses its
        ' formula from that column.
        subMain_Update_伝票合計(NewRow, Row)
        gdtbMain.Rows.Add(NewRow)
    End Sub
    ''' <summary>
    ''' Adds one result row's period amounts using the supplier's SOUGAKU and adds payments. It then
    ''' recomputes ZAN from the accumulated columns rather than adding to it.
    ''' </summary>
    Private Sub subMain_Update_伝票合計(ByVal rowFind As DataRow, ByVal ROW As DataRow)
        If CInt(rowFind("SOUGAKU")) = 0 Then    '内税の時
            ' SOUGAKU 0: SIIRE gains purchases plus returns, TAX gains the tax, and SIIRE_S gains
            ' both. For example, K_MEISAI_SIIRE 10000, K_MEISAI_HENPIN 0 and K_MEISAI_TAX 1000 add
            ' 10000, 1000 and 11000.
            rowFind("SIIRE") = CDec(rowFind("SIIRE")) + CDec(ROW("K_MEISAI_SIIRE")) + CDec(ROW("K_MEISAI_HENPIN"))                         '仕入 
            rowFind("TAX") = CDec(rowFind("TAX")) + CDec(ROW("K_MEISAI_TAX"))                         '消費税 
            rowFind("SIIRE_S") = CDec(rowFind("SIIRE_S")) + CDec(ROW("K_MEISAI_SIIRE")) + CDec(ROW("K_MEISAI_HENPIN")) + CDec(ROW("K_MEISAI_TAX"))    '仕入合計 
            rowFind("HENPIN") = CDec(rowFind("HENPIN")) + CDec(ROW("K_MEISAI_HENPIN"))
        ElseIf CInt(rowFind("SOUGAKU")) = 1 Then   '総額表示の時
            ' SOUGAKU 1: SIIRE gains K_MEISAI_TKKEI, SIIRE_S gains purchases plus returns, and TAX
            ' gains the difference between them. For example, TKKEI 10000 with SIIRE 11000 and
            ' HENPIN 0 adds 10000, 11000 and 1000.
            rowFind("SIIRE") = CDec(rowFind("SIIRE")) + CDec(ROW("K_MEISAI_TKKEI"))                     '仕入合計(本体+消費税) 
            rowFind("SIIRE_S") = CDec(rowFind("SIIRE_S")) + CDec(ROW("K_MEISAI_SIIRE")) + CDec(ROW("K_MEISAI_HENPIN"))                '仕入合計 
            rowFind("TAX") = CDec(rowFind("TAX")) + ((CDec(ROW("K_MEISAI_SIIRE")) + CDec(ROW("K_MEISAI_HENPIN"))) - CDec(ROW("K_MEISAI_TKKEI")))    '消費税 
            rowFind("HENPIN") = CDec(rowFind("HENPIN")) + CDec(ROW("K_MEISAI_HENPIN"))
        End If

        rowFind("HARAI") = CDec(rowFind("HARAI")) + CDec(ROW("K_MEISAI_HARAI"))                           '支払 
        ' ZAN = ZENZAN + SIIRE + TAX - HARAI over the totals so far, for example 5000 + 10000 +
        ' 1000 - 3000 = 13000. Recomputing keeps it consistent however many result rows are
        ' folded.
        rowFind("ZAN") = CDec(rowFind("ZENZAN")) + CDec(rowFind("SIIRE")) + CDec(rowFind("TAX")) - CDec(rowFind("HARAI"))   '残高 

    End Sub

#End Region

#Region " 伝票年取得用ルーチン "
    ''' <summary>
    ''' Same fold as the other _Set routines, applied to the year totals result.
    ''' </summary>
    Private Sub Sub伝票年データ_Set(ByVal dROW As DataRow)
        Dim intTenpo As Integer
        Dim Key(1) As Object
        Dim rowFind As DataRow

        intTenpo = CInt(dROW("GTENPO"))

        If gblnTenpo_Item = True Then     '明細ありの場合
            Key(0) = intTenpo
            Key(1) = CInt(dROW("GSIIRE"))
            '逐次データを追加修正していく
            rowFind = gdtbMain.Rows.Find(Key)
            If rowFind Is Nothing Then
                subMain_Insert_伝票年(dROW, intTenpo)            '追加処理
            Else
                subMain_Update_伝票年(rowFind, dROW)      '修正処理
            End If
        End If

        '店舗合計

        If gblnTenpo_All = True Then
            Key(0) = 99999
            Key(1) = CInt(dROW("GSIIRE"))
            '逐次データを追加修正していく
            rowFind = gdtbMain.Rows.Find(Key)
            If rowFind Is Nothing Then
                subMain_Insert_伝票年(dROW, 99999)            '追加処理
            Else
                subMain_Update_伝票年(rowFind, dROW)      '修正処理
            End If
        End If
    End Sub
    Private Sub subMain_Insert_伝票年(ByVal Row As DataRow, ByVal intTenpo As Integer)
        Dim NewRow As DataRow = Nothing

        NewRow = gdtbMain.NewRow()
        NewRow("TENPO") = intTenpo
        NewRow("SIIRECD") = CInt(Row("GSIIRE"))

        '仕入先名の取得 
        With gobjSiire
            .sub_Clear_All() : .mudtSIIRE(0).mintKAISYA = gintIni会社
            .mudtSIIRE(0).mintCD = CInt(Row("GSIIRE"))
            If .fnc仕入先_get() = True Then
                NewRow("SIIRENM") = .mudtSIIRE(0).mstrNM
                NewRow("SOUGAKU") = .mudtSIIRE(0).mintSOUGAKU
            Else
                NewRow("SIIRENM") = ""
                NewRow("SOUGAKU") = 0
            End If
        End With

        NewRow("ZENZAN") = 0        '前期残高 
        NewRow("HARAI") = 0         '支払 
        NewRow("SIIRE") = 0          '仕入合計 
        NewRow("TAX") = 0          '消費税 
        NewRow("SIIRE_S") = 0       '仕入合計 
        NewRow("ZAN") = 0          '残高     
        NewRow("SIIRE_Y") = 0       '年仕入 
        NewRow("TAX_Y") = 0       '年消費税 
        NewRow("SIIRE_S_Y") = 0     '年仕入(税込) 
        NewRow("HENPIN") = 0  '返品

        subMain_Update_伝票年(NewRow, Row)
        gdtbMain.Rows.Add(NewRow)
    End Sub

    ''' <summary>
    ''' Accumulates year totals with the same two formulas as subMain_Update_伝票合計, but into SIIRE_Y,
    ''' TAX_Y and SIIRE_S_Y; HARAI and ZAN are left unchanged.
    ''' </summary>
    Private Sub subMain_Update_伝票年(ByVal rowFind As DataRow, ByVal ROW As DataRow)
        If CInt(rowFind("SOUGAKU")) = 0 Then    '本体価格表示の時
            rowFind("SIIRE_Y") = CDec(rowFind("SIIRE_Y")) + CDec(ROW("K_MEISAI_SIIRE")) + CDec(ROW("K_MEISAI_HENPIN")) '年仕入 
            rowFind("TAX_Y") = CDec(rowFind("TAX_Y")) + CDec(ROW("K_MEISAI_TAX"))             '年消費税 
            rowFind("SIIRE_S_Y") = CDec(rowFind("SIIRE_S_Y")) + CDec(ROW("K_MEISAI_SIIRE")) + CDec(ROW("K_MEISAI_HENPIN")) + CDec(ROW("K_MEISAI_TAX"))   '年仕入(税込)
        ElseIf CInt(rowFind("SOUGAKU")) = 1 Then   '総額表示の時

            rowFind("SIIRE_Y") = CDec(rowFind("SIIRE_Y")) + CDec(ROW("K_MEISAI_TKKEI"))          '年仕入(本体+消費税)
            rowFind("SIIRE_S_Y") = CDec(rowFind("SIIRE_S_Y")) + CDec(ROW("K_MEISAI_SIIRE")) + CDec(ROW("K_MEISAI_HENPIN"))      '年仕入(税込)
            rowFind("TAX_Y") = CDec(rowFind("TAX_Y")) + (CDec(ROW("K_MEISAI_SIIRE")) + CDec(ROW("K_MEISAI_HENPIN")) - CDec(ROW("K_MEISAI_TKKEI")))    '年消費税

        End If
    End Sub

#End Region

#Region " 前残及び伝票合計及び年計 共通ルーチン "
    ''' <summary>
    ''' Handles each function key the range dialog reports. Each report key runs the same chain:
    ''' Fnc実行条件チェック builds the supplier list and sub問合せ実行処理 fills gdtbMain. Output follows only when
    ''' mdecRec_Cnt is above 0, and gintPrintType tells the report form which kind to make: 1 for
    ''' 表示, 2 for 即印字, 3 for PDF.
    ''' </summary>
    Public Sub gFrmプリント範囲_Out(ByVal e As Integer)
        Dim intZ As Integer = 0
        ' A new report form object is created for every event.
        Dim frm As New mFrmRptPrint
        Dim Frm設定 As FrmTS0807_設定
        With gFrmプリント範囲
            ' The progress bar and message are cleared before any key is handled.
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)

            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)

            ' e is the function key number from the range dialog.
            Select Case e
                Case C_F設定 '設定
                    Frm設定 = New FrmTS0807_設定
                    Frm設定.ShowDialog()
                    Frm設定.Dispose()
                    Frm設定 = Nothing

                    ' Mode 1 redraws the key bar, the same call Shown makes after setting the bar
                    ' up.
                    .CntFP.cntsubFP_Disp(1)

                Case C_F終了 'End
                    ' The operator number from the dialog is kept so FormClosed stores it; closing
                    ' this form then ends the program.
                    glngIni担当者 = .glngIni担当者
                    .Close()
                    Me.Close()

                Case C_F印刷 '印刷
                    If Fnc実行条件チェック() = True Then
                        Call sub問合せ実行処理()
                        ' mdecRec_Cnt reflects the queries, not how many rows remain after rows
                        ' without activity are removed.
                        If mdecRec_Cnt > 0 Then

                            gintPrintType = 1
                            frm.ShowDialog()
                            frm.Dispose()
                            frm = Nothing

                        Else
                            With gobjCommDB
                                If .FncGET_MSG(15, 15) = True Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                        End If
                    End If
                Case C_F即印刷 '即印刷
                    If Fnc実行条件チェック() = True Then
                        Call sub問合せ実行処理()
                        If mdecRec_Cnt > 0 Then

                            With gobjCommDB
                                If .FncGET_MSG(24, 24) = True Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With

                            ' Refresh forces the message to paint before the modal report form
                            ' takes over.
                            .CntFP.cntsubFP_Disp(5)
                            .CntFP.Refresh()

                            gintPrintType = 2
                            frm.ShowDialog()
                            frm.Dispose()
                            frm = Nothing

                            With gobjCommDB
                                If .FncGET_MSG(25, 25) = True Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With

                            .CntFP.cntsubFP_Disp(5)
                            .CntFP.Refresh()

                        End If

                    End If

                Case C_FＰＤＦ 'PDF
                    '******************************************************************
                    'PDFファイル出力
                    '******************************************************************
                    If Fnc実行条件チェック() = True Then

                        Call sub問合せ実行処理()        'データの取り出し
                        If mdecRec_Cnt > 0 Then
                            'ProgessBar 2013.04.10 Ins Start
                            With gobjCommDB
                                If .FncGET_MSG(28, 28) = True Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                            ';2013.04.10 Ins End

                            intZ = fncPDFFile_Out()         'ＰＤＦファイル作成
                            ' The report form opens for PDF only when the file dialog returned
                            ' status 0. Any other status has already shown its message in
                            ' fncPDFFile_Out.
                            If intZ = 0 Then      'ＰＤＦファイル作成が成功していれば
                                gintPrintType = 3
                                frm.ShowDialog()
                                frm.Dispose()
                                frm = Nothing
                            End If
                            With gobjCommDB
                                If .FncGET_MSG(29, 29) = True Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If

                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                        Else
                            '★スーパーの情報は全て「C_レポートT」で登録してください
                            With gobjCommDB
                                ' No data: the message is only cleared, because sub問合せ実行処理 has
                                ' already shown its own message box.
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = ""
                            End With
                            .CntFP.cntsubFP_Disp(5)

                        End If
                    End If
                Case C_FＣＳＶ 'ＣＳＶ
                    '******************************************************************
                    'ＣＳＶファイル書込処理 Start -
                    '******************************************************************                
                    If Fnc実行条件チェック() = True Then
                        Call sub問合せ実行処理()
                        If mdecRec_Cnt > 0 Then

                            Call subＣＳＶ書出処理()

                        Else
                            .CntFP.mcntFPstrMsg = ""
                            .CntFP.cntsubFP_Disp(5)
                        End If
                    End If
            End Select

            ' The cancel flag is reset after every key, whether or not a case handled it.
            .mblnChk_Cancel = False

        End With
    End Sub

    ''' <summary>
    ''' Handler for the dialog's text event; it has no body, so text events change nothing here.
    ''' </summary>
    Public Sub gFrmプリント範囲_TxtIn(ByVal e As Integer)
        '############################################ 
        '#    if Textはnumberではない場合               #
        '############################################ 

    End Sub
    ''' <summary>
    ''' Validates the screen conditions and builds the supplier work list. It returns False, with a
    ''' message, when neither per-store nor all-store output is checked. It also returns False when
    ''' the supplier range lookup fails, or when the lookup finds no supplier, in which case
    ''' mdecRec_Cnt is set to 0 and no message is shown. Otherwise sub対象仕入先条件取得 fills gSiire_Item
    ''' and it returns True.
    ''' </summary>
    Private Function Fnc実行条件チェック() As Boolean
        Dim intLOOP As Integer
        Dim intSiireFrom As Integer
        Dim intSiireTo As Integer

        ' The supplier From and To boxes are converted with CInt, so both must hold numbers.
        intSiireFrom = CInt(gFrmプリント範囲.txt仕入先From.Text)
        intSiireTo = CInt(gFrmプリント範囲.txt仕入先To.Text)


        ' These two globals decide which gdtbMain rows the _Set routines fill: per store, the
        ' store 99999 total, or both.
        gblnTenpo_Item = gFrmプリント範囲.chk1_1.Checked
        gblnTenpo_All = gFrmプリント範囲.chk1_2.Checked
        gblnItem = gFrmプリント範囲.chk2_1.Checked

        If gblnTenpo_Item = False And gblnTenpo_All = False Then
            With gobjCommDB
                If .FncGET_MSG(17, 17) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            Return False
        End If

        '対象仕入先数の取得
        'Return False とデータ件数が０の条件を纏めて処理
        With gobjSiire
            .mintKAISYA = gintIni会社

            ' dtbSiire receives one row per supplier in the range; its SIIRE column supplies the
            ' codes used below.
            If .FncSIIRE範囲_取得(dtbSiire, intSiireFrom, intSiireTo) = True Then
                intLOOP = dtbSiire.Rows.Count
                If intLOOP = 0 Then
                    mdecRec_Cnt = 0
                    Return False
                Else
                    Call sub対象仕入先条件取得(intLOOP)
                End If
            Else
                Return False
            End If
        End With

        Return True
    End Function
    ''' <summary>
    ''' Turns the supplier rows into gSiire_Item entries, each holding a supplier code and from and
    ''' to dates as yyyyMMdd integers, and sets gSiire_Max and mdecRec_Cnt to the number kept. With
    ''' a レポート target of 0 every supplier is kept with the typed 日付 range. Otherwise a supplier is
    ''' kept only when Fnc締日のチェック returns a non-zero position, and its dates are worked out from
    ''' that position.
    ''' </summary>
    Private Sub sub対象仕入先条件取得(ByVal intMax As Integer)

        Dim intI As Integer
        Dim intJ As Integer
        Dim intS_Date As Integer
        Dim intE_Date As Integer
        Dim intTarget As Integer
        Dim dROW As DataRow
        Dim intWork As Integer

        '条件が指定されている場合の処理
        'レポート範囲取得
        intTarget = CInt(gFrmプリント範囲.txtレポートFrom.Text)
        ' Slashes are removed, so date text in yyyy/MM/dd form becomes the integer yyyyMMdd.
        intS_Date = CInt(Replace(gFrmプリント範囲.txt日付From.Text, "/", ""))
        intE_Date = CInt(Replace(gFrmプリント範囲.txt日付To.Text, "/", ""))

        '#################################
        '#    条件に合致する仕入先を取得         #
        '#################################

        intJ = -1

        ' intJ is the last filled index and starts at -1, so after the loop it equals the number
        ' of kept suppliers minus one.
        For intI = 0 To intMax - 1
            dROW = dtbSiire.Rows(intI)
            If intTarget = 0 Then
                intJ = intJ + 1
                ' In this branch every supplier is kept, so intJ equals intI and the array grows
                ' by one entry each pass.
                ReDim Preserve gSiire_Item(intI)

                gSiire_Item(intJ).intSiire = CInt(dROW("SIIRE"))

                gSiire_Item(intJ).intSime_DateS = intS_Date         '基準日付        
                gSiire_Item(intJ).intSime_DateE = intE_Date         '基準日付

            Else

                With gobjSiire
                    .sub_Clear_All()    '初期化
                    .mudtSIIRE(0).mintKAISYA = gintIni会社

                    .mudtSIIRE(0).mintCD = CInt(dROW("SIIRE"))   '仕入先を決定する。
                    ' A non-zero result is a position in gobjSiire.mintSime_date and is passed on
                    ' to sub範囲日付を取得する; 0 drops the supplier.
                    intWork = .Fnc締日のチェック(intTarget)

                    If intWork <> 0 Then
                        intJ = intJ + 1
                        ReDim Preserve gSiire_Item(intJ)
                        gSiire_Item(intJ).intSiire = CInt(dROW("SIIRE"))
                        Call sub範囲日付を取得する(intWork, intJ)
                    End If
                End With
            End If
        Next intI

        ' For example, three kept suppliers leave intJ at 2, giving 3; none kept gives 0, which
        ' makes sub問合せ実行処理 report no data.
        gSiire_Max = intJ + 1  '実際に探すべき仕入先数
        mdecRec_Cnt = gSiire_Max

    End Sub

    ''' <summary>
    ''' Works out one supplier's period in the 年月 month from its closing-day table. The end is the
    ''' closing day at position intNo, where 99 means the month's last day. The start is the day
    ''' after the previous closing day, taken from the previous month when intNo is the first
    ''' position.
    ''' </summary>
    Private Sub sub範囲日付を取得する(ByVal intNo As Integer, ByVal intJ As Integer)
        Dim intTaisyouTuki As Integer
        Dim intI As Integer
        Dim intRet As Integer
        Dim dtmKihonBi As DateTime

        ' yyyyMM times 100 gives yyyyMM00, so adding a day number gives yyyyMMdd.
        intTaisyouTuki = CInt(Replace(gFrmプリント範囲.txt年月From.Text, "/", "")) * 100
        ' First day of the target month, used to find month lengths.
        dtmKihonBi = CDate(Format((CInt(Replace(gFrmプリント範囲.txt年月From.Text, "/", "")) * 100 + 1), "0000/00/00"))

        '終了日付の取得
        If gobjSiire.mintSime_date(intNo) = 99 Then    '月末
            ' Closing day 99: the end is the last day of the month, for example yyyyMM30 in a
            ' 30-day month.
            intRet = DateTime.DaysInMonth(dtmKihonBi.Year, dtmKihonBi.Month)
            gSiire_Item(intJ).intSime_DateE = intTaisyouTuki + intRet
        Else
            gSiire_Item(intJ).intSime_DateE = intTaisyouTuki + gobjSiire.mintSime_date(intNo)       '締日
        End If

        '開始日付の取得

        If intNo > 1 Then                   '２ケ所以上の場合
            ' Two or more closing days: with the table 10, 20, 99 and intNo 2, the end is yyyyMM20
            ' and the start yyyyMM11.
            intNo = intNo - 1
            If gobjSiire.mintSime_date(intNo) = 99 Then    '月末指定の場合
                intRet = DateTime.DaysInMonth(dtmKihonBi.Year, dtmKihonBi.Month)
                gSiire_Item(intJ).intSime_DateS = intTaisyouTuki + intRet
            Else
                gSiire_Item(intJ).intSime_DateS = intTaisyouTuki + gobjSiire.mintSime_date(intNo) + 1   '前回締日の翌日
            End If

        Else
            '前月の最後の締日を探す
            For intI = 6 To 1 Step -1
                ' First position: scanning down from position 6, the last non-zero entry is taken
                ' as the previous month's final closing day. If every entry is 0 the start keeps
                ' its earlier value, which is 0 for an entry just added by ReDim Preserve.
                If gobjSiire.mintSime_date(intI) <> 0 Then
                    intNo = intI
                    ' Moves to the first day of the previous month; adding N days to the 1st lands
                    ' on the day after day N.
                    dtmKihonBi = dtmKihonBi.AddMonths(-1) 'kihon - 1month      
                    If gobjSiire.mintSime_date(intNo) = 99 Then    '月末指定の場合
                        intRet = DateTime.DaysInMonth(dtmKihonBi.Year, dtmKihonBi.Month)
                        ' Closing day 99: the first of the previous month plus that month's length
                        ' is the first of the target month. So the table 10, 20, 99 with intNo 1
                        ' runs from the 1st to the 10th.
                        gSiire_Item(intJ).intSime_DateS = CInt(Format(dtmKihonBi.AddDays(intRet), "yyyyMMdd"))
                    Else
                        ' For example, a last closing day of 20 gives the 21st of the previous
                        ' month.
                        gSiire_Item(intJ).intSime_DateS = CInt(Format(dtmKihonBi.AddDays(gobjSiire.mintSime_date(intNo)), "yyyyMMdd"))
                    End If
                    Exit For
                End If
            Next
        End If

    End Sub
#End Region

#Region "明細共通項目の作成"
    ''' <summary>
    ''' Sets the store condition shared by the three query routines; nothing is set when the 店舗
    ''' item's flag is not 1. In all-store mode (processing store 99999), a range of 0 to 99999 or
    ''' more means no store condition, and anything narrower becomes the condition. Otherwise the
    ''' condition is fixed to the terminal's own store, so store 3 gives From 3 and To 3.
    ''' </summary>
    Private Sub sub買掛売掛明細_共通項目作成()
        With gFrm買掛売掛明細
            .gParaヒント(4).strHinto = " /*+ INDEX(urtzm urtzm_idx_1) */ " '課題 ヒント句の設定
            '  条件が指定されていない時マスターから引っ張ってくる。
            If gudt項目Data(C_店舗).mintFlag = 1 Then
                If gintIni処理店舗 = 99999 Then         '全店モード
                    If (CLng(gFrmプリント範囲.txt店舗From.Text) = 0 And CLng(gFrmプリント範囲.txt店舗To.Text) >= 99999) Then
                        .gPara基本(2).blnWhereFlag = False
                    Else
                        .gPara基本(2).blnWhereFlag = True
                        .gPara基本(2).lngFrom = CLng(gFrmプリント範囲.txt店舗From.Text)
                        .gPara基本(2).lngTo = CLng(gFrmプリント範囲.txt店舗To.Text)
                    End If
                Else
                    .gPara基本(2).blnWhereFlag = True
                    .gPara基本(2).lngFrom = gintIni処理店舗
                    .gPara基本(2).lngTo = gintIni処理店舗
                End If
            End If
        End With

    End Sub
#End Region

#Region "PDFファイル出力"
    ''' <summary>
    ''' Same file dialog flow as the CSV export, set up with a PDF name and filter, and always
    ''' starting in the start-up PDF folder. It shows the message for the dialog status and returns
    ''' the status; gFrmプリント範囲_Out opens the report form only on 0.
    ''' </summary>
    Private Function fncPDFFile_Out() As Integer     '数量管理
        '******************************************************************
        'PDFファイル出力
        '******************************************************************
        Dim intstatus As Integer = 0

        '書き込み用ファイルパス、ファイル名の初期化
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ書出し"       'サンプルのまま
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".PDF"
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"      'PDFファイル
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"


        gobjCommDB.pfcCSV_Write_Main()             'ファイルを開いてフルパスの取得及びチェック

        intstatus = gobjCommDB.mintCSV_Write_Status
        If intstatus = 0 Then            'ステータス

            With gobjCommDB
                If .FncGET_MSG(29, 29) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        ElseIf intstatus = 1 Then

            With gobjCommDB
                If .FncGET_MSG(21, 21) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With

        ElseIf intstatus = 2 Then

            With gobjCommDB
                If .FncGET_MSG(23, 23) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With
        Else
            With gobjCommDB

                If .FncGET_MSG(20, 20) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With
        End If
        Return intstatus
    End Function
#End Region

#Region "マスターデータの取出し"
    ''' <summary>
    ''' Fills gdtbMain for the current supplier list. It reads the order and filter choices, runs
    ''' the three queries per supplier and optionally removes rows without activity. It then
    ''' replaces gdtbMain with a copy sorted by store and by code or name. When nothing was found it
    ''' shows a message and moves focus to the first usable box.
    ''' </summary>
    Private Sub sub問合せ実行処理()

        Dim strSORTKEY As String = "TENPO , SIIRECD  "

        mintStepCo = 1
        ' Defaults apply when a radio group's flag is not 1: code order, and only suppliers with
        ' activity.
        gblnOrderByCD = True
        If gudtラジオボックス項目Data(C_ラジオ1).mintFlag = 1 Then
            gblnOrderByCD = gFrmプリント範囲.rbn1_1.Checked
        End If
        gblnZanariOnly = True
        If gudtラジオボックス項目Data(C_ラジオ2).mintFlag = 1 Then
            gblnZanariOnly = gFrmプリント範囲.rbn2_1.Checked
        End If
        '取引のないものは、削除してしまう。
        Dim dROW As DataRow

        Dim intI As Integer
        Dim intCnt As Integer = 0

        Dim dtbTemp As DataTable   'ＤＡＴＡＴＡＢＬＥ
        Dim dtvTemp As DataView

        Dim drvROW As DataRowView

        With gFrmプリント範囲
            'ProgessBar 2013.04.10 Ins Start
            With gobjCommDB
                If .FncGET_MSG(37, 37) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            ';2013.04.10 Ins End

            .CntFP.mcntFPintPbar(0) = gSiire_Max
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)

            ' Rows from the previous run are cleared; the columns and key remain.
            gdtbMain.Clear()

            ' Order matters. The opening-balance pass sets ZAN to ZENZAN, and the period pass then
            ' rebuilds ZAN from ZENZAN, purchases, tax and payments. The year pass leaves ZAN
            ' alone.
            For intI = 0 To gSiire_Max - 1

                .CntFP.mcntFPintPbar(1) = intI
                .CntFP.cntsubFP_Disp(6)

                ' Each later query runs only if the one before left mdecRec_Cnt above 0.
                sub前残高取得(intI)
                If mdecRec_Cnt > 0 Then sub伝票合計取得(intI)
                If mdecRec_Cnt > 0 Then sub伝票年取得(intI)
                ' A failed query clears mdecRec_Cnt in subErr_Syori. The run stops there, so no
                ' output is made with that supplier's totals missing.
                If mdecRec_Cnt = 0 Then Exit For

            Next intI

            '消す処理 

            If gblnZanariOnly = True Then

                ' Walks backwards so removing a row does not shift the rows still to be visited.
                For intCnt = gdtbMain.Rows.Count - 1 To 0 Step -1

                    dROW = gdtbMain.Rows(intCnt)
                    ' A row is kept when any of SIIRE, HENPIN, TAX, HARAI, ZENZAN, SIIRE_Y or
                    ' TAX_Y is non-zero; a supplier with only an opening balance of 500 stays.
                    If CDec(dROW("SIIRE")) = 0 And CDec(dROW("HENPIN")) = 0 And CDec(dROW("TAX")) = 0 And CDec(dROW("HARAI")) = 0 And CDec(dROW("ZENZAN")) = 0 AndAlso (CDec(dROW("SIIRE_Y")) = 0 And CDec(dROW("TAX_Y")) = 0) Then
                        gdtbMain.Rows.Remove(dROW)
                    End If
                Next
            End If


            ' Store comes first in both orders, so the 99999 total rows follow every real store.
            If gblnOrderByCD = True Then
                strSORTKEY = "TENPO , SIIRECD  "
            Else
                strSORTKEY = "TENPO , SIIRENM  "
            End If

            dtvTemp = gdtbMain.DefaultView

            ' Clone copies the columns and primary key but no rows.
            dtbTemp = gdtbMain.Clone
            dtvTemp.Sort = strSORTKEY

            ' 並べ替えたデータを書き込む.
            For Each drvROW In dtvTemp
                ' Importing rows in view order stores them physically sorted, which the CSV loop
                ' relies on because it walks gdtbMain.Rows directly.
                dtbTemp.ImportRow(drvROW.Row)
            Next

            gdtbMain.Clear()

            ' gdtbMain now refers to the sorted copy.
            gdtbMain = dtbTemp
            '******************************************************************
            '                        データ取得 Start
            '******************************************************************        
            'ProgressBar    Ins
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)
            ' Reached when no supplier was selected, or when a query failed or was cancelled.
            If mdecRec_Cnt = 0 Then

                With gobjCommDB
                    If .FncGET_MSG(15, 15) = True Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With

                ' Focus goes to the store From box when it is enabled, otherwise to the date From
                ' box.
                If .txt店舗From.Enabled = True Then
                    .txt店舗From.Focus()
                Else
                    .txt日付From.Focus()
                End If
                'ProgressBar 2013.04.10 Ins Start
                .CntFP.mcntFPintPbar(1) = 0
                .CntFP.cntsubFP_Disp(6)
                ';2013.04.10 Ins End
            End If
            '******************************************************************
            '                        データ取得 End
            '******************************************************************

        End With

    End Sub

    ''' <summary>
    ''' Turns a yyyyMM value into gdtmS_Date and gdtmE_Date through the shared date manager, using
    ''' 期首 and 締日 from the system master.
    ''' </summary>
    Private Sub subDate_get(ByVal intSouYyyyMm As Integer)
        '指定月を基に基本日付範囲を作成する
        Dim clsDt As cls共通.mCls日付管理


        clsDt = gobj日付管理


        clsDt.mint期首 = gint期首
        clsDt.mint締日 = gint締日

        clsDt.mintStart年月度 = intSouYyyyMm
        clsDt.mintEnd年月度 = intSouYyyyMm

        clsDt.Fnc年月範囲取得()

        ' Format 0000/00/00 turns the yyyyMMdd integer into yyyy/MM/dd text for CDate.
        gdtmS_Date = CDate(Format(clsDt.mintStart月日付, "0000/00/00"))
        gdtmE_Date = CDate(Format(clsDt.mintEnd月日付, "0000/00/00"))

        clsDt = Nothing

    End Sub

    ''' <summary>
    ''' Fills gdtbMain with the stores in the screen's store range through the store helper.
    ''' </summary>
    Private Sub subMain_Table_Date_set()

        'メインデータテーブル用店舗条件取得 
        gobjTenpo.mintKAISYA = gintIni会社

        gobjTenpo.Fnc店舗をDataTableへ(gdtbMain, CInt(gFrmプリント範囲.txt店舗From.Text), CInt(gFrmプリント範囲.txt店舗To.Text))

    End Sub

    ''' <summary>
    ''' Runs the opening-balance query for one supplier entry through gFrm買掛売掛明細, then folds its
    ''' gudtOutTable_1 rows into gdtbMain. The query form is shown minimized with gblnFrmDisp False,
    ''' and the date range and supplier come from gSiire_Item(intI).
    ''' </summary>
    Private Sub sub前残高取得(ByVal intI As Integer)

        'Shell実行時の作成の変更
        With gFrm買掛売掛明細
            ' Each query routine resets the form's parameters first and then sets only the slots
            ' it needs.
            .subPara_new()                          '変数の初期化 
            .gintDataTableNo = 1                    ' データテーブルの変数ナンバー設定
            .gintBaraType = 0                       '２分割の集計ならば集計区分を変える
            .gblnFrmDisp = False                    'ＦＯＲＭを表示する・しない
            .WindowState = FormWindowState.Minimized

            .gParaヒント(7).strHinto = " /* +INDEX(sitzt_idx_1) */ "  '課題 ヒント句の設定

            ' Store condition, shared with the other two queries.
            Call sub買掛売掛明細_共通項目作成()

            .gPara基本(1).blnWhereFlag = True    '日付
            .gPara基本(1).lngFrom = gSiire_Item(intI).intSime_DateS
            .gPara基本(1).lngTo = gSiire_Item(intI).intSime_DateE

            .gPara基本(3).blnWhereFlag = True                       '仕入先コードの決定
            .gPara基本(3).lngFrom = gSiire_Item(intI).intSiire
            .gPara基本(3).lngTo = gSiire_Item(intI).intSiire

            ' Store is grouped first and supplier second; the _Set routines read GTENPO and GSIIRE
            ' from the result rows.
            .gPara基本(2).intGroup = 0   '店舗をまずグループとする  '店舗のフォーカスは先頭
            .gPara基本(3).intGroup = 1

            ' Both 取得 slots of this query take C_バラ as intTotal41, and slot C_RBN2_1 (41) is also
            ' switched on.
            .gPara取得(1).blnGetFlag = True                              '前残
            .gPara取得(1).intTotal41 = C_バラ
            .gPara取得(2).blnGetFlag = True                              '前残
            .gPara取得(2).intTotal41 = C_バラ
            .gPara取得(C_RBN2_1).blnGetFlag = True                              '前残

            .gPara明細(1).blnGetFlag = True                              '前残

            ' Modal: returns only when the query form closes, with gblnCancel telling whether the
            ' run was cancelled.
            .ShowDialog()

            ' On cancel the fold is skipped and the count is cleared, which stops the supplier loop.
            If .gblnCancel = True Then
                subErr_Syori()
                Exit Sub
            End If

            '１：明細あり
            '２：明細なし
            '３：全出力

            mdecRec_Cnt = 1    '0以上なら終わり

            '共通ルーチンに無いので、一般ルーチンにて処理
            sub前残取得処理_1()

        End With
    End Sub

    ''' <summary>
    ''' Hands every row of the query result to Sub前残データ_Set; an empty result adds nothing.
    ''' </summary>
    Private Sub sub前残取得処理_1()
        Dim intI As Integer
        Dim intMAX As Integer
        Dim dROW As DataRow

        intI = 0
        intMAX = gFrm買掛売掛明細.gudtOutTable_1.Rows.Count
        With gFrm買掛売掛明細
            If intMAX <> 0 Then
                For intI = 0 To intMAX - 1
                    dROW = .gudtOutTable_1.Rows(intI)

                    Call Sub前残データ_Set(dROW)

                Next intI
            End If

        End With
    End Sub

    ''' <summary>
    ''' Period totals for one supplier entry, using the same dates and supplier as the
    ''' opening-balance query. Amount slots are switched on and the form is displayed rather than
    ''' minimized. Its rows carry the K_MEISAI amounts read by subMain_Update_伝票合計.
    ''' </summary>
    Private Sub sub伝票合計取得(ByVal intI As Integer)

        'Shell実行時の作成
        With gFrm買掛売掛明細
            .subPara_new()                          '変数の初期化 
            .gintDataTableNo = 1                    ' データテーブルの変数ナンバー設定
            .gintBaraType = 0                       '２分割の集計ならば集計区分を変える
            .gblnFrmDisp = True                    'ＦＯＲＭを表示する・しない

            .gParaヒント(7).strHinto = " /* +INDEX(sitzt_idx_1) */ "  '課題 ヒント句の設定

            Call sub買掛売掛明細_共通項目作成()

            .gPara基本(1).blnWhereFlag = True
            .gPara基本(1).lngFrom = gSiire_Item(intI).intSime_DateS
            .gPara基本(1).lngTo = gSiire_Item(intI).intSime_DateE

            .gPara基本(3).blnWhereFlag = True                       '仕入先コードの決定
            .gPara基本(3).lngFrom = gSiire_Item(intI).intSiire
            .gPara基本(3).lngTo = gSiire_Item(intI).intSiire

            .gPara基本(2).intGroup = 0   '店舗をまずグループとする  '店舗のフォーカスは先頭
            .gPara基本(3).intGroup = 1

            .gPara取得(3).blnGetFlag = True                              '金額のみ取得

            .gPara明細(2).blnGetFlag = True                              '金額のみ取得
            .gPara明細(3).blnGetFlag = True                              '金額のみ取得
            .gPara明細(4).blnGetFlag = True                              '金額のみ取得
            .gPara明細(6).blnGetFlag = True                              '金額のみ取得
            .gPara明細(13).blnGetFlag = True                              '金額のみ取得
            .gPara明細(14).blnGetFlag = True                              '金額のみ取得
            .gPara明細(28).blnGetFlag = True                              '金額のみ取得
            .gPara明細(22).blnGetFlag = True                              '金額のみ取得


            .ShowDialog()

            If .gblnCancel = True Then
                subErr_Syori()
                Exit Sub
            End If

            '１：明細あり
            '２：明細なし
            '３：全出力

            mdecRec_Cnt = 1    '0以上なら終わり

            '共通ルーチンに無いので、一般ルーチンにて処理
            sub伝票合計取得処理_1()

        End With

    End Sub

    ''' <summary>
    ''' Hands every row of the query result to Sub伝票合計データ_Set; an empty result adds nothing.
    ''' </summary>
    Private Sub sub伝票合計取得処理_1()
        Dim intI As Integer
        Dim intMAX As Integer
        Dim dROW As DataRow

        intI = 0
        intMAX = gFrm買掛売掛明細.gudtOutTable_1.Rows.Count
        With gFrm買掛売掛明細
            If intMAX <> 0 Then
                For intI = 0 To intMAX - 1
                    dROW = .gudtOutTable_1.Rows(intI)

                    Call Sub伝票合計データ_Set(dROW)

                Next intI
            End If
        End With
    End Sub

    ''' <summary>
    ''' Year totals for one supplier entry. The date range runs from the date manager's year-start
    ''' date for the period's start date to the period's end, and the result is folded in by
    ''' Sub伝票年データ_Set.
    ''' </summary>
    Private Sub sub伝票年取得(ByVal intI As Integer)

        'Shell実行時の作成
        With gFrm買掛売掛明細
            .subPara_new()
            .gintDataTableNo = 1                    ' データテーブルの変数ナンバー設定
            .gintBaraType = 0                       '２分割の集計ならば集計区分を変える
            .gblnFrmDisp = True                    'ＦＯＲＭを表示する・しない

            Call sub買掛売掛明細_共通項目作成()

            .gPara基本(1).blnWhereFlag = True                       '日付

            Dim clsDt As cls共通.mCls日付管理

            clsDt = gobj日付管理

            clsDt.mint期首 = gint期首
            clsDt.mint締日 = gint締日
            clsDt.mint週開始 = gintIni週開始曜日

            ' Both bounds are the period's start date; only the derived mintStart年日付 is used
            ' below.
            clsDt.mintStartDate = gSiire_Item(intI).intSime_DateS
            clsDt.mintEndDate = gSiire_Item(intI).intSime_DateS

            clsDt.Fnc日付範囲取得()
            clsDt.Fnc年月範囲取得()

            ' gFrm買掛売掛明細 here is the same form the With block names.
            gFrm買掛売掛明細.gPara基本(1).lngFrom = clsDt.mintStart年日付

            clsDt = Nothing
            ' The end is the period's own end date, so the year totals include the current period.
            .gPara基本(1).lngTo = gSiire_Item(intI).intSime_DateE '日付の終了日は仕入先指定日付の最終日
            .gPara基本(3).blnWhereFlag = True             '仕入先コードの決定
            .gPara基本(3).lngFrom = gSiire_Item(intI).intSiire
            .gPara基本(3).lngTo = gSiire_Item(intI).intSiire
            .gPara基本(2).intGroup = 0     '店舗をまずグループとする
            .gPara基本(3).intGroup = 1
            .gPara取得(3).blnGetFlag = True
            .gPara明細(2).blnGetFlag = True
            .gPara明細(3).blnGetFlag = True
            .gPara明細(4).blnGetFlag = True
            .gPara明細(28).blnGetFlag = True
            .gPara明細(22).blnGetFlag = True           '課題（年累を取得するため）
            .gPara明細(23).blnGetFlag = True           '課題（年累を取得するため）


            .ShowDialog()

            If .gblnCancel = True Then
                subErr_Syori()
                Exit Sub
            End If

            '１：明細あり
            '２：明細なし
            '３：全出力
            mdecRec_Cnt = 1

            sub伝票年取得処理_1()

        End With

    End Sub

    ''' <summary>
    ''' Hands every row of the query result to Sub伝票年データ_Set; an empty result adds nothing.
    ''' </summary>
    Private Sub sub伝票年取得処理_1()
        Dim intI As Integer
        Dim intMAX As Integer
        Dim dROW As DataRow

        intI = 0
        intMAX = gFrm買掛売掛明細.gudtOutTable_1.Rows.Count
        With gFrm買掛売掛明細
            If intMAX <> 0 Then
                For intI = 0 To intMAX - 1
                    dROW = .gudtOutTable_1.Rows(intI)
                    Call Sub伝票年データ_Set(dROW)
                Next intI
            End If
        End With
    End Sub

#End Region

    '** エラー処理**
    Private Sub subErr_Syori()
        ' プログレスバーを表示している場合は、表示を消去する必要あり 

        MsgBox("エラーが発生しましたので、処理を中止してください。")
        ' 0 stops the supplier loop in sub問合せ実行処理 and makes gFrmプリント範囲_Out skip output.
        mdecRec_Cnt = 0

        With gFrmプリント範囲
            ' The progress bar and message area are reset.
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)

            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)

        End With

    End Sub

End Class
