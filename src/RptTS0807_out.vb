' Builds a printable ActiveReports listing with one detail line per row of the shared table
' gdtbMain, where each row carries a store code, a supplier and amount columns, laid out under
' store group headers and footers. The layout is loaded from an embedded .rpx resource and its
' controls are picked up by position. When data initialization starts, the report fills the
' print-range and heading labels from shared form and array data, registers its fields and sets
' the fixed page-header values. FetchData then walks gdtbMain one row per call with the counter
' mintI, formats each column into a field and reports progress through gcntFP, until the row count
' captured at construction is reached. As each detail line is formatted it adds a store/supplier
' bookmark and flips the detail and store-footer background colours.
Option Strict Off
Option Explicit On

''' <summary>
''' All data comes from module-level shared state (gdtbMain, gFrmプリント範囲, the gudt arrays and the
''' gbln flags) rather than from parameters, so that state must be set before the report is created
''' and run.
''' </summary>
Public Class RptTS0807_Out
    Inherits DataDynamics.ActiveReports.ActiveReport

    ''' <summary>
    ''' Index of the next gdtbMain row FetchData will read; after each fetch it also equals the
    ''' number of rows delivered, which is the value sent to the progress counter.
    ''' </summary>
    Private mintI As Integer = 0                        '加算変数値
    ''' <summary>
    ''' Set to 0 in DataInitialize and again each time the store footer is formatted.
    ''' </summary>
    Private i As Integer = 1                    'ループ用カウンタ
    ''' <summary>
    ''' Captured once when the instance is created, because field initializers run in the
    ''' constructor. gdtbMain must already be filled at that point, and rows added afterwards are
    ''' never fetched; with 0 rows the first FetchData call ends the report.
    ''' </summary>
    Private mintDetailMax As Integer = gdtbMain.Rows.Count '取得する最大レコード
    ''' <summary>
    ''' Row being turned into field values by the current FetchData call.
    ''' </summary>
    Private mRow_Main As DataRow

#Region "ActiveReport デザイナで生成されたコード"
    ''' <summary>
    ''' The section fields are declared WithEvents, but only Detail and GrpFTENPO have Format
    ''' handlers in this class.
    ''' </summary>
    Public WithEvents PageHeader As DataDynamics.ActiveReports.PageHeader
    Private WithEvents GrpHead As DataDynamics.ActiveReports.GroupHeader
    Private WithEvents GrpHTENPO As DataDynamics.ActiveReports.GroupHeader
    Private WithEvents Detail As DataDynamics.ActiveReports.Detail
    Private WithEvents GrpFTENPO As DataDynamics.ActiveReports.GroupFooter
    Private WithEvents GroupFooter1 As DataDynamics.ActiveReports.GroupFooter
    Private WithEvents PageFooter As DataDynamics.ActiveReports.PageFooter
    Private txtHead As DataDynamics.ActiveReports.TextBox
    Private Label1 As DataDynamics.ActiveReports.Label
    Private Label3 As DataDynamics.ActiveReports.Label
    Private Label4 As DataDynamics.ActiveReports.Label
    Private txtPGMID As DataDynamics.ActiveReports.TextBox
    Private txtVer As DataDynamics.ActiveReports.TextBox
    Private txtSEQ As DataDynamics.ActiveReports.TextBox
    Private lblDATE As DataDynamics.ActiveReports.Label
    Private txtPage As DataDynamics.ActiveReports.TextBox
    Private txtTotalPage As DataDynamics.ActiveReports.TextBox
    Private Label5 As DataDynamics.ActiveReports.Label
    Private Label6 As DataDynamics.ActiveReports.Label
    Private lblH19 As DataDynamics.ActiveReports.Label
    Private lblH20 As DataDynamics.ActiveReports.Label
    Private lblH18 As DataDynamics.ActiveReports.Label
    Private lblH17 As DataDynamics.ActiveReports.Label
    Private lblH16 As DataDynamics.ActiveReports.Label
    Private lblH15 As DataDynamics.ActiveReports.Label
    Private lblH4 As DataDynamics.ActiveReports.Label
    Private lblH5 As DataDynamics.ActiveReports.Label
    Private lblH6 As DataDynamics.ActiveReports.Label
    Private lblH7 As DataDynamics.ActiveReports.Label
    Private lblH8 As DataDynamics.ActiveReports.Label
    Private lblH9 As DataDynamics.ActiveReports.Label
    Private lblH10 As DataDynamics.ActiveReports.Label
    Private lblH11 As DataDynamics.ActiveReports.Label
    Private lblH12 As DataDynamics.ActiveReports.Label
    Private lblH13 As DataDynamics.ActiveReports.Label
    Private lblH14 As DataDynamics.ActiveReports.Label
    Private lblH3 As DataDynamics.ActiveReports.Label
    Private lblH2 As DataDynamics.ActiveReports.Label
    Private lblH1 As DataDynamics.ActiveReports.Label
    Private Line1 As DataDynamics.ActiveReports.Line
    Private lblH21 As DataDynamics.ActiveReports.Label
    Private lblH22 As DataDynamics.ActiveReports.Label
    Private lblH23 As DataDynamics.ActiveReports.Label
    Private lblH24 As DataDynamics.ActiveReports.Label
    Private lblH25 As DataDynamics.ActiveReports.Label
    Private lblH26 As DataDynamics.ActiveReports.Label
    Private lblH27 As DataDynamics.ActiveReports.Label
    Private lblH28 As DataDynamics.ActiveReports.Label
    Private lblH29 As DataDynamics.ActiveReports.Label
    Private lblH30 As DataDynamics.ActiveReports.Label
    Private lbl1 As DataDynamics.ActiveReports.Label
    Private lbl2 As DataDynamics.ActiveReports.Label
    Private lbl3 As DataDynamics.ActiveReports.Label
    Private lbl4 As DataDynamics.ActiveReports.Label
    Private lbl5 As DataDynamics.ActiveReports.Label
    Private lbl6 As DataDynamics.ActiveReports.Label
    Private lbl1Kara As DataDynamics.ActiveReports.Label
    Private lbl2Kara As DataDynamics.ActiveReports.Label
    Private lbl4Kara As DataDynamics.ActiveReports.Label
    Private lbl3Kara As DataDynamics.ActiveReports.Label
    Private lbl1From As DataDynamics.ActiveReports.Label
    Private lbl1To As DataDynamics.ActiveReports.Label
    Private lbl2From As DataDynamics.ActiveReports.Label
    Private lbl2To As DataDynamics.ActiveReports.Label
    Private lbl3From As DataDynamics.ActiveReports.Label
    Private lbl4From As DataDynamics.ActiveReports.Label
    Private lbl3To As DataDynamics.ActiveReports.Label
    Private lbl4To As DataDynamics.ActiveReports.Label
    Private lbl5Kara As DataDynamics.ActiveReports.Label
    Private lbl6Kara As DataDynamics.ActiveReports.Label
    Private lbl5From As DataDynamics.ActiveReports.Label
    Private lbl6From As DataDynamics.ActiveReports.Label
    Private lbl5To As DataDynamics.ActiveReports.Label
    Private lbl6To As DataDynamics.ActiveReports.Label
    Private lbl7 As DataDynamics.ActiveReports.Label
    Private lbl8 As DataDynamics.ActiveReports.Label
    Private lbl7Kara As DataDynamics.ActiveReports.Label
    Private lbl8Kara As DataDynamics.ActiveReports.Label
    Private lbl7From As DataDynamics.ActiveReports.Label
    Private lbl8From As DataDynamics.ActiveReports.Label
    Private lbl7To As DataDynamics.ActiveReports.Label
    Private lbl8To As DataDynamics.ActiveReports.Label
    Private lbl9 As DataDynamics.ActiveReports.Label
    Private lbl10 As DataDynamics.ActiveReports.Label
    Private lbl9Kara As DataDynamics.ActiveReports.Label
    Private lbl9From As DataDynamics.ActiveReports.Label
    Private lbl10From As DataDynamics.ActiveReports.Label
    Private lbl9To As DataDynamics.ActiveReports.Label
    Private lbl10To As DataDynamics.ActiveReports.Label
    Private lbl10Kara As DataDynamics.ActiveReports.Label
    Private LineHead As DataDynamics.ActiveReports.Line
    Private lbl12 As DataDynamics.ActiveReports.Label
    Private lbl11 As DataDynamics.ActiveReports.Label
    Private Label19 As DataDynamics.ActiveReports.Label
    Private lblH_TENPO_CD As DataDynamics.ActiveReports.Label
    Private lblH_TENPO_NM As DataDynamics.ActiveReports.Label
    Private txtTENPO_KEY As DataDynamics.ActiveReports.TextBox
    Private txtZENZAN As DataDynamics.ActiveReports.TextBox
    Private txtSIIRECD As DataDynamics.ActiveReports.TextBox
    Private txtSIIRENM As DataDynamics.ActiveReports.TextBox
    Private txtHARAI As DataDynamics.ActiveReports.TextBox
    Private txtTAX As DataDynamics.ActiveReports.TextBox
    Private txtSIIRE As DataDynamics.ActiveReports.TextBox
    Private txtZAN As DataDynamics.ActiveReports.TextBox
    Private txtSIIRE_S As DataDynamics.ActiveReports.TextBox
    Private txtSIIRE_Y As DataDynamics.ActiveReports.TextBox
    Private txtTAX_Y As DataDynamics.ActiveReports.TextBox
    Private txtSIIRE_S_Y As DataDynamics.ActiveReports.TextBox
    Private TextBox As DataDynamics.ActiveReports.TextBox
    Private txtTENPO_SIIRE_Y As DataDynamics.ActiveReports.TextBox
    Private txtTENPO_SIIRE As DataDynamics.ActiveReports.TextBox
    Private txtTENPO_HARAI As DataDynamics.ActiveReports.TextBox
    Private txtTENPO_TAX As DataDynamics.ActiveReports.TextBox
    Private txtTENPO_SIIRE_S As DataDynamics.ActiveReports.TextBox
    Private TextBox1 As DataDynamics.ActiveReports.TextBox
    Private Line2 As DataDynamics.ActiveReports.Line
    Private txtTENPO_ZENZAN As DataDynamics.ActiveReports.TextBox
    Private txtTENPO_ZAN As DataDynamics.ActiveReports.TextBox
    Private txtTENPO_TAX_Y As DataDynamics.ActiveReports.TextBox
    Private txtTENPO_SIIRE_S_Y As DataDynamics.ActiveReports.TextBox

    'メモ: 以下の手順に従って、ActiveReports デザイナでこの機能を変更します。
    'このコードをコピーしてから、[InitializeReport] 内を変更します。
    'Visual Studio でコード変更を実行した後に、ActiveReports デザイナを頻繁に使用した場合、
    'デザイナが生成するコードへのコード変更は失われます。多くの場合、
    'デザイナが生成するコードを Visual Studio のエディタに書き込み用コードを配置する方が簡単です。
    Public Sub New()
        MyBase.New()
        ' The layout must load in the constructor so that every control field exists before
        ' DataInitialize writes to the labels.
        Me.InitializeReport()
    End Sub

    Public Sub InitializeReport()
        ' The resource name must match the namespace-qualified name of the embedded .rpx.
        ' LoadLayout has to run before the section lookups below, because the sections are looked
        ' up by the names given in that layout.
        Me.LoadLayout(Me.GetType, "TS0807.RptTS0807_Out.rpx")
        Me.PageHeader = CType(Me.Sections("PageHeader"), DataDynamics.ActiveReports.PageHeader)
        Me.GrpHead = CType(Me.Sections("GrpHead"), DataDynamics.ActiveReports.GroupHeader)
        Me.GrpHTENPO = CType(Me.Sections("GrpHTENPO"), DataDynamics.ActiveReports.GroupHeader)
        Me.Detail = CType(Me.Sections("Detail"), DataDynamics.ActiveReports.Detail)
        Me.GrpFTENPO = CType(Me.Sections("GrpFTENPO"), DataDynamics.ActiveReports.GroupFooter)
        Me.GroupFooter1 = CType(Me.Sections("GroupFooter1"), DataDynamics.ActiveReports.GroupFooter)
        Me.PageFooter = CType(Me.Sections("PageFooter"), DataDynamics.ActiveReports.PageFooter)
        ' Controls are taken by their position in each section's Controls collection, so the order
        ' must match the layout exactly. Inserting, deleting or reordering a control in the
        ' designer shifts the indexes: a CType then fails with an invalid-cast error or, if the
        ' types happen to agree, the field silently points at the wrong control.
        Me.txtHead = CType(Me.PageHeader.Controls(0), DataDynamics.ActiveReports.TextBox)
        Me.Label1 = CType(Me.PageHeader.Controls(1), DataDynamics.ActiveReports.Label)
        Me.Label3 = CType(Me.PageHeader.Controls(2), DataDynamics.ActiveReports.Label)
        Me.Label4 = CType(Me.PageHeader.Controls(3), DataDynamics.ActiveReports.Label)
        Me.txtPGMID = CType(Me.PageHeader.Controls(4), DataDynamics.ActiveReports.TextBox)
        Me.txtVer = CType(Me.PageHeader.Controls(5), DataDynamics.ActiveReports.TextBox)
        Me.txtSEQ = CType(Me.PageHeader.Controls(6), DataDynamics.ActiveReports.TextBox)
        Me.lblDATE = CType(Me.PageHeader.Controls(7), DataDynamics.ActiveReports.Label)
        Me.txtPage = CType(Me.PageHeader.Controls(8), DataDynamics.ActiveReports.TextBox)
        Me.txtTotalPage = CType(Me.PageHeader.Controls(9), DataDynamics.ActiveReports.TextBox)
        Me.Label5 = CType(Me.PageHeader.Controls(10), DataDynamics.ActiveReports.Label)
        Me.Label6 = CType(Me.PageHeader.Controls(11), DataDynamics.ActiveReports.Label)
        ' GrpHead holds the thirty column headings, the print-range labels (lbl1 to lbl10 with
        ' their From, To and Kara parts) and the two option labels that DataInitialize fills.
        Me.lblH19 = CType(Me.GrpHead.Controls(0), DataDynamics.ActiveReports.Label)
        Me.lblH20 = CType(Me.GrpHead.Controls(1), DataDynamics.ActiveReports.Label)
        Me.lblH18 = CType(Me.GrpHead.Controls(2), DataDynamics.ActiveReports.Label)
        Me.lblH17 = CType(Me.GrpHead.Controls(3), DataDynamics.ActiveReports.Label)
        Me.lblH16 = CType(Me.GrpHead.Controls(4), DataDynamics.ActiveReports.Label)
        Me.lblH15 = CType(Me.GrpHead.Controls(5), DataDynamics.ActiveReports.Label)
        Me.lblH4 = CType(Me.GrpHead.Controls(6), DataDynamics.ActiveReports.Label)
        Me.lblH5 = CType(Me.GrpHead.Controls(7), DataDynamics.ActiveReports.Label)
        Me.lblH6 = CType(Me.GrpHead.Controls(8), DataDynamics.ActiveReports.Label)
        Me.lblH7 = CType(Me.GrpHead.Controls(9), DataDynamics.ActiveReports.Label)
        Me.lblH8 = CType(Me.GrpHead.Controls(10), DataDynamics.ActiveReports.Label)
        Me.lblH9 = CType(Me.GrpHead.Controls(11), DataDynamics.ActiveReports.Label)
        Me.lblH10 = CType(Me.GrpHead.Controls(12), DataDynamics.ActiveReports.Label)
        Me.lblH11 = CType(Me.GrpHead.Controls(13), DataDynamics.ActiveReports.Label)
        Me.lblH12 = CType(Me.GrpHead.Controls(14), DataDynamics.ActiveReports.Label)
        Me.lblH13 = CType(Me.GrpHead.Controls(15), DataDynamics.ActiveReports.Label)
        Me.lblH14 = CType(Me.GrpHead.Controls(16), DataDynamics.ActiveReports.Label)
        Me.lblH3 = CType(Me.GrpHead.Controls(17), DataDynamics.ActiveReports.Label)
        Me.lblH2 = CType(Me.GrpHead.Controls(18), DataDynamics.ActiveReports.Label)
        Me.lblH1 = CType(Me.GrpHead.Controls(19), DataDynamics.ActiveReports.Label)
        Me.Line1 = CType(Me.GrpHead.Controls(20), DataDynamics.ActiveReports.Line)
        Me.lblH21 = CType(Me.GrpHead.Controls(21), DataDynamics.ActiveReports.Label)
        Me.lblH22 = CType(Me.GrpHead.Controls(22), DataDynamics.ActiveReports.Label)
        Me.lblH23 = CType(Me.GrpHead.Controls(23), DataDynamics.ActiveReports.Label)
        Me.lblH24 = CType(Me.GrpHead.Controls(24), DataDynamics.ActiveReports.Label)
        Me.lblH25 = CType(Me.GrpHead.Controls(25), DataDynamics.ActiveReports.Label)
        Me.lblH26 = CType(Me.GrpHead.Controls(26), DataDynamics.ActiveReports.Label)
        Me.lblH27 = CType(Me.GrpHead.Controls(27), DataDynamics.ActiveReports.Label)
        Me.lblH28 = CType(Me.GrpHead.Controls(28), DataDynamics.ActiveReports.Label)
        Me.lblH29 = CType(Me.GrpHead.Controls(29), DataDynamics.ActiveReports.Label)
        Me.lblH30 = CType(Me.GrpHead.Controls(30), DataDynamics.ActiveReports.Label)
        Me.lbl1 = CType(Me.GrpHead.Controls(31), DataDynamics.ActiveReports.Label)
        Me.lbl2 = CType(Me.GrpHead.Controls(32), DataDynamics.ActiveReports.Label)
        Me.lbl3 = CType(Me.GrpHead.Controls(33), DataDynamics.ActiveReports.Label)
        Me.lbl4 = CType(Me.GrpHead.Controls(34), DataDynamics.ActiveReports.Label)
        Me.lbl5 = CType(Me.GrpHead.Controls(35), DataDynamics.ActiveReports.Label)
        Me.lbl6 = CType(Me.GrpHead.Controls(36), DataDynamics.ActiveReports.Label)
        Me.lbl1Kara = CType(Me.GrpHead.Controls(37), DataDynamics.ActiveReports.Label)
        Me.lbl2Kara = CType(Me.GrpHead.Controls(38), DataDynamics.ActiveReports.Label)
        Me.lbl4Kara = CType(Me.GrpHead.Controls(39), DataDynamics.ActiveReports.Label)
        Me.lbl3Kara = CType(Me.GrpHead.Controls(40), DataDynamics.ActiveReports.Label)
        Me.lbl1From = CType(Me.GrpHead.Controls(41), DataDynamics.ActiveReports.Label)
        Me.lbl1To = CType(Me.GrpHead.Controls(42), DataDynamics.ActiveReports.Label)
        Me.lbl2From = CType(Me.GrpHead.Controls(43), DataDynamics.ActiveReports.Label)
        Me.lbl2To = CType(Me.GrpHead.Controls(44), DataDynamics.ActiveReports.Label)
        Me.lbl3From = CType(Me.GrpHead.Controls(45), DataDynamics.ActiveReports.Label)
        Me.lbl4From = CType(Me.GrpHead.Controls(46), DataDynamics.ActiveReports.Label)
        Me.lbl3To = CType(Me.GrpHead.Controls(47), DataDynamics.ActiveReports.Label)
        Me.lbl4To = CType(Me.GrpHead.Controls(48), DataDynamics.ActiveReports.Label)
        Me.lbl5Kara = CType(Me.GrpHead.Controls(49), DataDynamics.ActiveReports.Label)
        Me.lbl6Kara = CType(Me.GrpHead.Controls(50), DataDynamics.ActiveReports.Label)
        Me.lbl5From = CType(Me.GrpHead.Controls(51), DataDynamics.ActiveReports.Label)
        Me.lbl6From = CType(Me.GrpHead.Controls(52), DataDynamics.ActiveReports.Label)
        Me.lbl5To = CType(Me.GrpHead.Controls(53), DataDynamics.ActiveReports.Label)
        Me.lbl6To = CType(Me.GrpHead.Controls(54), DataDynamics.ActiveReports.Label)
        Me.lbl7 = CType(Me.GrpHead.Controls(55), DataDynamics.ActiveReports.Label)
        Me.lbl8 = CType(Me.GrpHead.Controls(56), DataDynamics.ActiveReports.Label)
        Me.lbl7Kara = CType(Me.GrpHead.Controls(57), DataDynamics.ActiveReports.Label)
        Me.lbl8Kara = CType(Me.GrpHead.Controls(58), DataDynamics.ActiveReports.Label)
        Me.lbl7From = CType(Me.GrpHead.Controls(59), DataDynamics.ActiveReports.Label)
        Me.lbl8From = CType(Me.GrpHead.Controls(60), DataDynamics.ActiveReports.Label)
        Me.lbl7To = CType(Me.GrpHead.Controls(61), DataDynamics.ActiveReports.Label)
        Me.lbl8To = CType(Me.GrpHead.Controls(62), DataDynamics.ActiveReports.Label)
        Me.lbl9 = CType(Me.GrpHead.Controls(63), DataDynamics.ActiveReports.Label)
        Me.lbl10 = CType(Me.GrpHead.Controls(64), DataDynamics.ActiveReports.Label)
        Me.lbl9Kara = CType(Me.GrpHead.Controls(65), DataDynamics.ActiveReports.Label)
        Me.lbl9From = CType(Me.GrpHead.Controls(66), DataDynamics.ActiveReports.Label)
        Me.lbl10From = CType(Me.GrpHead.Controls(67), DataDynamics.ActiveReports.Label)
        Me.lbl9To = CType(Me.GrpHead.Controls(68), DataDynamics.ActiveReports.Label)
        Me.lbl10To = CType(Me.GrpHead.Controls(69), DataDynamics.ActiveReports.Label)
        Me.lbl10Kara = CType(Me.GrpHead.Controls(70), DataDynamics.ActiveReports.Label)
        Me.LineHead = CType(Me.GrpHead.Controls(71), DataDynamics.ActiveReports.Line)
        Me.lbl12 = CType(Me.GrpHead.Controls(72), DataDynamics.ActiveReports.Label)
        Me.lbl11 = CType(Me.GrpHead.Controls(73), DataDynamics.ActiveReports.Label)
        Me.Label19 = CType(Me.GrpHead.Controls(74), DataDynamics.ActiveReports.Label)
        Me.lblH_TENPO_CD = CType(Me.GrpHead.Controls(75), DataDynamics.ActiveReports.Label)
        Me.lblH_TENPO_NM = CType(Me.GrpHead.Controls(76), DataDynamics.ActiveReports.Label)
        ' Detail text boxes in layout order. FetchData only fills Fields, while Detail_Format
        ' reads txtSIIRECD and txtSIIRENM to build the bookmark.
        Me.txtTENPO_KEY = CType(Me.Detail.Controls(0), DataDynamics.ActiveReports.TextBox)
        Me.txtZENZAN = CType(Me.Detail.Controls(1), DataDynamics.ActiveReports.TextBox)
        Me.txtSIIRECD = CType(Me.Detail.Controls(2), DataDynamics.ActiveReports.TextBox)
        Me.txtSIIRENM = CType(Me.Detail.Controls(3), DataDynamics.ActiveReports.TextBox)
        Me.txtHARAI = CType(Me.Detail.Controls(4), DataDynamics.ActiveReports.TextBox)
        Me.txtTAX = CType(Me.Detail.Controls(5), DataDynamics.ActiveReports.TextBox)
        Me.txtSIIRE = CType(Me.Detail.Controls(6), DataDynamics.ActiveReports.TextBox)
        Me.txtZAN = CType(Me.Detail.Controls(7), DataDynamics.ActiveReports.TextBox)
        Me.txtSIIRE_S = CType(Me.Detail.Controls(8), DataDynamics.ActiveReports.TextBox)
        Me.txtSIIRE_Y = CType(Me.Detail.Controls(9), DataDynamics.ActiveReports.TextBox)
        Me.txtTAX_Y = CType(Me.Detail.Controls(10), DataDynamics.ActiveReports.TextBox)
        Me.txtSIIRE_S_Y = CType(Me.Detail.Controls(11), DataDynamics.ActiveReports.TextBox)
        Me.TextBox = CType(Me.Detail.Controls(12), DataDynamics.ActiveReports.TextBox)
        ' Store footer controls, which subChangeColor colours through the section's BackColor.
        Me.txtTENPO_SIIRE_Y = CType(Me.GrpFTENPO.Controls(0), DataDynamics.ActiveReports.TextBox)
        Me.txtTENPO_SIIRE = CType(Me.GrpFTENPO.Controls(1), DataDynamics.ActiveReports.TextBox)
        Me.txtTENPO_HARAI = CType(Me.GrpFTENPO.Controls(2), DataDynamics.ActiveReports.TextBox)
        Me.txtTENPO_TAX = CType(Me.GrpFTENPO.Controls(3), DataDynamics.ActiveReports.TextBox)
        Me.txtTENPO_SIIRE_S = CType(Me.GrpFTENPO.Controls(4), DataDynamics.ActiveReports.TextBox)
        Me.TextBox1 = CType(Me.GrpFTENPO.Controls(5), DataDynamics.ActiveReports.TextBox)
        Me.Line2 = CType(Me.GrpFTENPO.Controls(6), DataDynamics.ActiveReports.Line)
        Me.txtTENPO_ZENZAN = CType(Me.GrpFTENPO.Controls(7), DataDynamics.ActiveReports.TextBox)
        Me.txtTENPO_ZAN = CType(Me.GrpFTENPO.Controls(8), DataDynamics.ActiveReports.TextBox)
        Me.txtTENPO_TAX_Y = CType(Me.GrpFTENPO.Controls(9), DataDynamics.ActiveReports.TextBox)
        Me.txtTENPO_SIIRE_S_Y = CType(Me.GrpFTENPO.Controls(10), DataDynamics.ActiveReports.TextBox)
    End Sub

#End Region

    '------------------------------------------------------------------------------
    'メソッド  　: RptTS0807_Out_DataInitialize
    '機能      　: レポート開始処理
    '------------------------------------------------------------------------------
    Private Sub RptTS0807_Out_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DataInitialize

        ' With the setting at 1, the page-number box and Label5 are hidden, txtTotalPage gets a
        ' running summary across the whole report (SummaryRunning.All), and Label6 is moved to a
        ' left position of 9.66 in the layout's units.
        If gintIniTotalPage = 1 Then
            Me.Label6.Left = 9.66
            Me.txtTotalPage.SummaryRunning = DataDynamics.ActiveReports.SummaryRunning.All
            Me.txtPage.Visible = False
            Me.Label5.Visible = False
        End If

        ' A store setting other than 99999 clears the To flag of print-range item 1, so the range
        ' section shows only the store From value and leaves lbl1Kara and lbl1To as the layout has
        ' them. This must happen before sub検索条件設定処理 reads the flag. 99999 is also the code
        ' FetchData prints as the store total.
        If gintIni処理店舗 <> 99999 Then
            gFrmプリント範囲.gudt項目Data(1).mintToTxtFlag = 0
        End If

        'プリント範囲格納処理
        Call sub検索条件設定処理()

        'ヘッダー項目格納処理
        Call subヘッダー項目設定処理()

        ' Forced visible on every run, whatever the layout stores for the store footer.
        Me.GrpFTENPO.Visible = True

        ' Fields are added before any value is assigned, and every name that FetchData and the
        ' lines below write to is registered here. TAX_KEY holds a second copy of the tax amount
        ' that never gets parentheses.
        Fields.Add("PGMID")
        Fields.Add("VER")
        Fields.Add("SEQ")
        Fields.Add("DATE")
        Fields.Add("TITLE")
        Fields.Add("H_TENPO_CD")
        Fields.Add("H_TENPO_NM")
        Fields.Add("TENPO_KEY")
        Fields.Add("SIIRECD")
        Fields.Add("SIIRENM")
        Fields.Add("ZENZAN")
        Fields.Add("HARAI")
        Fields.Add("SIIRE")
        Fields.Add("TAX")
        Fields.Add("SIIRE_S")
        Fields.Add("ZAN")
        Fields.Add("SIIRE_Y")
        Fields.Add("TAX_Y")
        Fields.Add("SIIRE_S_Y")
        Fields.Add("TAX_KEY")

        ' Reset of the same counter that GrpFTENPO_Format zeroes. mintI is not reset here, so one
        ' instance delivers its rows only once.
        i = 0

        'ヘッダー項目設定処理
        Fields("PGMID").Value = gstrPGMID
        ' The page-header values are set once here and are not written again in FetchData, so they
        ' are the same for every record.
        Fields("VER").Value = gstrVER
        ' Print sequence formatted with no separators or padding, e.g. 7 gives "7" and 1234567
        ' gives "1234567".
        Fields("SEQ").Value = Format(gobjCommDB.mintPrintSEQ_999, "#######0")
        ' The time is taken once, when data initialization starts, so every page shows the same
        ' time. The characters before the first y are a literal prefix, and the rest are standard
        ' date and time codes.
        Fields("DATE").Value = Format(Now, "印字日時 : yyyy年MM月dd日 HH:mm:ss")

        ' Element 0 receives the total row count and FetchData puts the running count into element
        ' 1, so both refer to the same mintDetailMax rows.
        gcntFP.mcntFPintPbar(0) = mintDetailMax

    End Sub

    ''' <summary>
    ''' ActiveReports calls this once per record until EOF is set. Each call turns row mintI of
    ''' gdtbMain into field values and then advances mintI. For 3 rows, the calls with mintI at 0, 1
    ''' and 2 fill fields, and the fourth call, where 3 &gt; 2, ends the report; with 0 rows the
    ''' first call ends it with no detail lines.
    ''' </summary>
    Private Sub RptTS0807_Out_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles MyBase.FetchData

        If mintI > mintDetailMax - 1 Then
            eArgs.EOF = True
            Exit Sub
        End If

        ' Rows are read in table order and the report does no sorting of its own, so the order of
        ' gdtbMain is the printed order.
        mRow_Main = gdtbMain.Rows(mintI)

        'ヘッダータイトル
        Fields("TITLE").Value = gHeaderTitle
        Fields("TENPO_KEY").Value = mRow_Main.Item("TENPO")

        ' CInt needs TENPO to be numeric; a DBNull or non-numeric value raises an exception. Code
        ' 99999 marks a store-total row: its code is printed blank and its name is the fixed text
        ' 店舗合計 rather than the result of a lookup.
        If CInt(mRow_Main!TENPO) = 99999 Then
            Fields("H_TENPO_CD").Value = ""
            Fields("H_TENPO_NM").Value = "店舗合計"
        Else
            ' "####0" shows the code without separators or leading zeros, e.g. 120 gives "120".
            ' The name is looked up by gFnc店舗名称取得 with the same code converted by CInt.
            Fields("H_TENPO_CD").Value = Format(mRow_Main.Item("TENPO"), "####0")
            Fields("H_TENPO_NM").Value = gFnc店舗名称取得(CInt(mRow_Main!TENPO))
        End If

        ' Supplier code is formatted the same way, e.g. 45 gives "45".
        Fields("SIIRECD").Value = Format(mRow_Main.Item("SIIRECD"), "#####0")                    '仕入先コード
        Fields("SIIRENM").Value = mRow_Main.Item("SIIRENM")                                    '仕入先名
        ' Amounts use "###,###,##0", which groups by thousands and always shows at least one
        ' digit. For example, 1234567 gives "1,234,567" and 0 gives "0"; a negative amount keeps
        ' its minus sign, e.g. "-1,234".
        Fields("ZENZAN").Value = Format(mRow_Main.Item("ZENZAN"), "###,###,##0")    '前月残高
        Fields("HARAI").Value = Format(mRow_Main.Item("HARAI"), "###,###,##0")          '払出高
        Fields("SIIRE").Value = Format(mRow_Main.Item("SIIRE"), "###,###,##0")  '仕入高（本体）

        '課税区分による消費税（総額）の表示
        If CInt(mRow_Main.Item("SOUGAKU")) = 1 Then   '課税区分が総額のとき、消費税を（）にて出力する
            ' When SOUGAKU is 1 the tax is wrapped in parentheses, e.g. 8000 prints as "(8,000)";
            ' any other value prints it plain. SOUGAKU must be convertible by CInt or the row
            ' raises an exception.
            Fields("TAX").Value = "(" & Format(mRow_Main.Item("TAX"), "###,###,##0") & ")"            '消費税
        Else
            Fields("TAX").Value = Format(mRow_Main.Item("TAX"), "###,###,##0")            '消費税
        End If

        ' Always the plain formatted tax, whatever SOUGAKU holds.
        Fields("TAX_KEY").Value = Format(mRow_Main.Item("TAX"), "###,###,##0")
        Fields("SIIRE_S").Value = Format(mRow_Main.Item("SIIRE_S"), "###,###,##0")                          '仕入計

        ' The closing balance and the three _Y columns use the same thousands format as the other
        ' amounts.
        Fields("ZAN").Value = Format(mRow_Main.Item("ZAN"), "###,###,##0")
        Fields("SIIRE_Y").Value = Format(mRow_Main.Item("SIIRE_Y"), "###,###,##0")  '仕入高（本体）
        Fields("TAX_Y").Value = Format(mRow_Main.Item("TAX_Y"), "###,###,##0")                  '消費税
        Fields("SIIRE_S_Y").Value = Format(mRow_Main.Item("SIIRE_S_Y"), "###,###,##0")

        ' Advanced only after every field of the row is filled, so if a row fails mintI still
        ' points at that row.
        mintI += 1
        ' Element 1 gets the count of rows fetched so far, e.g. 1 after the first row and
        ' mintDetailMax after the last one.
        gcntFP.mcntFPintPbar(1) = mintI
        ' Called once per fetched row, so the display is refreshed as many times as there are
        ' rows.
        Call gcntFP.cntsubFP_Disp(6)

        ' Tells ActiveReports that this call produced a record and that it should call again.
        eArgs.EOF = False

    End Sub

    ''' <summary>
    ''' Runs as each detail line is laid out, once per record. It adds the bookmark and advances the
    ''' alternating colour, so the colour pattern follows the order in which detail lines are
    ''' formatted.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format

        ' In ActiveReports the backslash separates bookmark levels, which gives a store entry with
        ' a supplier entry under it, e.g. "(店舗：120)name\(仕入先：45)name". The store part reads the
        ' current text of the two GrpHead labels, and the supplier part reads the detail text
        ' boxes.
        Detail.AddBookmark("(店舗：" & lblH_TENPO_CD.Text & ")" & lblH_TENPO_NM.Text & "\" & "(仕入先：" & txtSIIRECD.Text & ")" & txtSIIRENM.Text)
        Call subChangeColor()               '背景色変更処理

    End Sub

    '------------------------------------------------------------------------------
    'メソッド  　: subChangeColor() 
    '機能      　: セクションの色を変更する
    '------------------------------------------------------------------------------
    Private Sub subChangeColor()

        ' New Color is the empty colour (Color.Empty), so the other state of the toggle has no
        ' colour of its own rather than a specific one.
        Dim RnColor As New Color
        ' The state is kept in Detail.BackColor itself, so each call flips it and consecutive
        ' detail lines alternate across the whole report without resetting per store. The store
        ' footer always gets the opposite of the colour just given to the detail, e.g. a Gainsboro
        ' detail gets an empty-coloured footer and an empty-coloured detail gets a Gainsboro
        ' footer, so the footer contrasts with the last line above it.
        If (Me.Detail.BackColor = System.Drawing.Color.Gainsboro) Then
            Me.Detail.BackColor = RnColor
            Me.GrpFTENPO.BackColor = System.Drawing.Color.Gainsboro
        Else
            Me.Detail.BackColor = System.Drawing.Color.Gainsboro
            Me.GrpFTENPO.BackColor = RnColor
        End If

    End Sub

    '------------------------------------------------------------------------------
    'メソッド  　: subヘッダー項目設定処理 
    '機能      　: ヘッダー項目をセットする
    '------------------------------------------------------------------------------
    Private Sub subヘッダー項目設定処理()

        ' All 30 heading captions come from entry 1 of gudt帳票ヘッダー項目Data. The index is fixed, so
        ' entry 1 must be filled in before the report runs; entry 0 and any later entries are not
        ' read.
        Dim mintIndex As Integer = 1

        lblH1.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm1
        lblH2.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm2
        lblH3.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm3
        lblH4.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm4
        lblH5.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm5
        lblH6.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm6
        lblH7.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm7
        lblH8.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm8
        lblH9.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm9
        lblH10.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm10
        lblH11.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm11
        lblH12.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm12
        lblH13.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm13
        lblH14.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm14
        lblH15.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm15
        lblH16.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm16
        lblH17.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm17
        lblH18.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm18
        lblH19.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm19
        lblH20.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm20
        lblH21.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm21
        lblH22.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm22
        lblH23.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm23
        lblH24.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm24
        lblH25.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm25
        lblH26.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm26
        lblH27.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm27
        lblH28.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm28
        lblH29.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm29
        lblH30.Text = gudt帳票ヘッダー項目Data(mintIndex).mstrHeaderNm30

    End Sub

    '------------------------------------------------------------------------------
    'メソッド  　: sub検索条件設定処理 
    '機能      　: プリント範囲を検索条件行にセット
    '------------------------------------------------------------------------------
    Private Sub sub検索条件設定処理()

        ' Fills the GrpHead range labels from the shared print-range form in two passes. The first
        ' pass packs the From and To texts of flagged items into gFromToData, and the second
        ' copies selected entries onto labels; the two option labels are set at the end.
        Dim mintIndex As Integer = 0        'Frmプリント範囲の配列に合わせる

        ' Count of flagged items so far, which is also the upper bound of gFromToData.
        Dim mintDataNum As Integer = 0      '有効なプリント範囲の配列用

        ' Element 0 is never filled; the n-th flagged item lands at index n. For example, with
        ' items 1, 2 and 4 flagged, item 1 is at index 1, item 2 at index 2 and item 4 at index 3,
        ' so an item's index depends on how many items before it are flagged.
        Dim gFromToData() As FromToData

        '配列を確保
        ReDim gFromToData(0 To 0)   'From-To

        '*-------------------------（Start）stuFromToにデータを設定-------------------------*

        For mintIndex = 1 To 15
            ' For each item whose flag is 1, ReDim Preserve grows the array by one while keeping
            ' earlier entries, and the matching From and To text boxes of gFrmプリント範囲 are copied
            ' in. Unflagged items add nothing.
            With gFrmプリント範囲
                ' In this pass the cases follow the loop counter, so item k of gudt項目Data always
                ' maps to the same pair of text boxes.
                Select Case mintIndex
                    Case 1  '店舗コード
                        If .gudt項目Data(mintIndex).mintFlag = 1 Then
                            mintDataNum += 1
                            ReDim Preserve gFromToData(0 To mintDataNum)
                            '配列にFrom-Toの値を格納する
                            gFromToData(mintDataNum).strFrom = gFrmプリント範囲.txt店舗From.Text
                            gFromToData(mintDataNum).strTo = gFrmプリント範囲.txt店舗To.Text
                        End If

                    Case 2  '年月
                        If .gudt項目Data(mintIndex).mintFlag = 1 Then
                            mintDataNum += 1
                            ReDim Preserve gFromToData(0 To mintDataNum)
                            '配列にFrom-Toの値を格納する
                            gFromToData(mintDataNum).strFrom = gFrmプリント範囲.txt年月From.Text
                            gFromToData(mintDataNum).strTo = gFrmプリント範囲.txt年月To.Text
                        End If

                    Case 3  '日付
                        If .gudt項目Data(mintIndex).mintFlag = 1 Then
                            mintDataNum += 1
                            ReDim Preserve gFromToData(0 To mintDataNum)
                            '配列にFrom-Toの値を格納する
                            gFromToData(mintDataNum).strFrom = gFrmプリント範囲.txt日付From.Text
                            gFromToData(mintDataNum).strTo = gFrmプリント範囲.txt日付To.Text
                        End If

                    Case 4  '大分類
                        If .gudt項目Data(mintIndex).mintFlag = 1 Then
                            mintDataNum += 1
                            ReDim Preserve gFromToData(0 To mintDataNum)
                            '配列にFrom-Toの値を格納する
                            gFromToData(mintDataNum).strFrom = gFrmプリント範囲.txt大分類From.Text
                            gFromToData(mintDataNum).strTo = gFrmプリント範囲.txt大分類To.Text
                        End If

                    Case 5  '中分類
                        If .gudt項目Data(mintIndex).mintFlag = 1 Then
                            mintDataNum += 1
                            ReDim Preserve gFromToData(0 To mintDataNum)
                            '配列にFrom-Toの値を格納する
                            gFromToData(mintDataNum).strFrom = gFrmプリント範囲.txt分類From.Text
                            gFromToData(mintDataNum).strTo = gFrmプリント範囲.txt分類To.Text
                        End If

                    Case 6  '小分類
                        If .gudt項目Data(mintIndex).mintFlag = 1 Then
                            mintDataNum += 1
                            ReDim Preserve gFromToData(0 To mintDataNum)
                            '配列にFrom-Toの値を格納する
                            gFromToData(mintDataNum).strFrom = gFrmプリント範囲.txt部門From.Text
                            gFromToData(mintDataNum).strTo = gFrmプリント範囲.txt部門To.Text
                        End If

                    Case 7  '仕入先
                        If .gudt項目Data(mintIndex).mintFlag = 1 Then
                            mintDataNum += 1
                            ReDim Preserve gFromToData(0 To mintDataNum)
                            '配列にFrom-Toの値を格納する
                            gFromToData(mintDataNum).strFrom = gFrmプリント範囲.txt仕入先From.Text
                            gFromToData(mintDataNum).strTo = gFrmプリント範囲.txt仕入先To.Text
                        End If

                    Case 8  'メーカー
                        If .gudt項目Data(mintIndex).mintFlag = 1 Then
                            mintDataNum += 1
                            ReDim Preserve gFromToData(0 To mintDataNum)
                            '配列にFrom-Toの値を格納する
                            gFromToData(mintDataNum).strFrom = gFrmプリント範囲.txtメーカーFrom.Text
                            gFromToData(mintDataNum).strTo = gFrmプリント範囲.txtメーカーTo.Text
                        End If

                    Case 9  '商品
                        If .gudt項目Data(mintIndex).mintFlag = 1 Then
                            mintDataNum += 1
                            ReDim Preserve gFromToData(0 To mintDataNum)
                            '配列にFrom-Toの値を格納する
                            gFromToData(mintDataNum).strFrom = gFrmプリント範囲.txt商品From.Text
                            gFromToData(mintDataNum).strTo = gFrmプリント範囲.txt商品To.Text
                        End If

                    Case 10 '得意先
                        If .gudt項目Data(mintIndex).mintFlag = 1 Then
                            mintDataNum += 1
                            ReDim Preserve gFromToData(0 To mintDataNum)
                            '配列にFrom-Toの値を格納する
                            gFromToData(mintDataNum).strFrom = gFrmプリント範囲.txt得意先From.Text
                            gFromToData(mintDataNum).strTo = gFrmプリント範囲.txt得意先To.Text
                        End If

                    Case 11 '担当者
                        If .gudt項目Data(mintIndex).mintFlag = 1 Then
                            mintDataNum += 1
                            ReDim Preserve gFromToData(0 To mintDataNum)
                            '配列にFrom-Toの値を格納する
                            gFromToData(mintDataNum).strFrom = gFrmプリント範囲.txt担当者From.Text
                            gFromToData(mintDataNum).strTo = gFrmプリント範囲.txt担当者To.Text
                        End If

                    Case 12  'クラス
                        If .gudt項目Data(mintIndex).mintFlag = 1 Then
                            mintDataNum += 1
                            ReDim Preserve gFromToData(0 To mintDataNum)
                            '配列にFrom-Toの値を格納する
                            gFromToData(mintDataNum).strFrom = gFrmプリント範囲.txtクラスFrom.Text
                            gFromToData(mintDataNum).strTo = gFrmプリント範囲.txtクラスTo.Text
                        End If

                    Case 13  '委託
                        If .gudt項目Data(mintIndex).mintFlag = 1 Then
                            mintDataNum += 1
                            ReDim Preserve gFromToData(0 To mintDataNum)
                            '配列にFrom-Toの値を格納する
                            gFromToData(mintDataNum).strFrom = gFrmプリント範囲.txt委託From.Text
                            gFromToData(mintDataNum).strTo = gFrmプリント範囲.txt委託To.Text
                        End If

                    Case 14  'レポート
                        If .gudt項目Data(mintIndex).mintFlag = 1 Then
                            mintDataNum += 1
                            ReDim Preserve gFromToData(0 To mintDataNum)
                            '配列にFrom-Toの値を格納する
                            gFromToData(mintDataNum).strFrom = gFrmプリント範囲.txtレポートFrom.Text
                            gFromToData(mintDataNum).strTo = gFrmプリント範囲.txtレポートTo.Text
                        End If

                    Case 15  'レジ
                        If .gudt項目Data(mintIndex).mintFlag = 1 Then
                            mintDataNum += 1
                            ReDim Preserve gFromToData(0 To mintDataNum)
                            '配列にFrom-Toの値を格納する
                            gFromToData(mintDataNum).strFrom = gFrmプリント範囲.txtレジFrom.Text
                            gFromToData(mintDataNum).strTo = gFrmプリント範囲.txtレジTo.Text
                        End If

                End Select
            End With
        Next mintIndex
        '*-------------------------（End）stuFromToにデータを設定-------------------------*


        '------------------------------------------------------------------------------
        'プリント範囲画面
        'プリント範囲に指定された項目名をセット
        'プリント範囲に入力された文字列を出力
        '------------------------------------------------------------------------------
        For mintIndex = 1 To 15
            ' In this pass the Select uses each item's own mintIndex field instead of the loop
            ' counter, so the labels an item fills depend on the value stored in it. Only the
            ' values 1, 3, 4 and 5 fill labels; all other values leave the labels untouched.
            With gFrmプリント範囲
                Select Case .gudt項目Data(mintIndex).mintIndex

                    Case 1  '店舗

                        If .gudt項目Data(mintIndex).mintFlag = 1 Then
                            ' With the To flag at 1 the full From–To form is shown: the separator
                            ' and the To label become visible, and the To label gets entry 1's To
                            ' text. Otherwise only the caption and the From part are made visible.
                            If .gudt項目Data(mintIndex).mintToTxtFlag = 1 Then
                                lbl1Kara.Visible = True
                                lbl1To.Visible = True
                                lbl1To.Text = gFromToData(1).strTo
                            End If
                            lbl1.Visible = True
                            ' The caption is the item name with every '*' removed, e.g. "店舗*"
                            ' becomes "店舗". The From label gets entry 1's From text.
                            lbl1From.Visible = True
                            'ラベル（*が入っているとき削除する）
                            lbl1.Text = Replace(.gudt項目Data(mintIndex).mstrName, "*", "")
                            lbl1From.Text = gFromToData(1).strFrom
                        End If

                    ' Item numbers 3 and 4 both fill the same lbl9 date labels. Entry 5's From
                    ' text chooses the form and is converted with CInt, so it must hold a whole
                    ' number.
                    Case 3, 4  '日付

                        If .gudt項目Data(mintIndex).mintFlag = 1 Then
                            If .gudt項目Data(mintIndex).mintToTxtFlag = 1 Then
                                ' If entry 5 is 0, the To part shows entry 3's To text. For any
                                ' other value the separator and To label are hidden, although
                                ' lbl9To still receives entry 5's To text.
                                If CInt(gFromToData(5).strFrom) = 0 Then
                                    'FROM-TOの出力
                                    lbl9Kara.Visible = True
                                    lbl9To.Visible = True
                                    lbl9To.Text = gFromToData(3).strTo
                                Else
                                    'FROM-TOを出力しない
                                    lbl9Kara.Visible = False
                                    lbl9To.Visible = False
                                    lbl9To.Text = gFromToData(5).strTo
                                End If

                            End If
                            lbl9.Visible = True
                            lbl9From.Visible = True
                            ' If entry 5 is 0, the row is captioned 基準日付 and shows entry 3's From.
                            ' Otherwise it is captioned 締日, and the date is built from the year
                            ' and month in entry 2's From plus a day taken from entry 5.
                            If CInt(gFromToData(5).strFrom) = 0 Then
                                lbl9.Text = "基準日付"
                                lbl9From.Text = gFromToData(3).strFrom
                            Else
                                lbl9.Text = "締日"
                                ' The value 99 selects the last day of the month. Entry 2's From,
                                ' with slashes removed, must be a six-digit YYYYMM; multiplying by
                                ' 100 and adding 1 gives YYYYMM01, which becomes a Date only so
                                ' that DaysInMonth can return 28 to 31. That count is then added
                                ' to YYYYMM00, so a 30-day month ends in 30.
                                If CInt(gFromToData(5).strFrom) = 99 Then
                                    ' Assigning the formatted string to a Date relies on the
                                    ' implicit conversion allowed by Option Strict Off, and it
                                    ' fails at run time if the text is not a valid date.
                                    Dim DateTemp As Date = Format(CInt(Replace(gFromToData(2).strFrom, "/", "")) * 100 + 1, "0000/00/00")
                                    Dim Val_Month As Integer = DateTime.DaysInMonth(DateTemp.Year, DateTemp.Month)
                                    lbl9From.Text = Format(CInt(Replace(gFromToData(2).strFrom, "/", "")) * 100 + Val_Month, "0000/00/00")
                                Else
                                    ' Any other day value d is added directly to YYYYMM00, giving
                                    ' YYYYMMdd; e.g. d = 15 gives a day part of 15. The result is
                                    ' formatted for display and is not converted to a Date.
                                    lbl9From.Text = Format(CInt(Replace(gFromToData(2).strFrom, "/", "")) * 100 + CInt(gFromToData(5).strFrom), "0000/00/00")
                                End If
                            End If
                        End If

                    ' Item number 5 fills the lbl2 labels from entry 4 of gFromToData, using the
                    ' same To-flag and '*' rules as the store row.
                    Case 5  '大分類

                        If .gudt項目Data(mintIndex).mintFlag = 1 Then
                            If .gudt項目Data(mintIndex).mintToTxtFlag = 1 Then
                                'FROM-TOの出力
                                lbl2Kara.Visible = True
                                lbl2To.Visible = True
                                lbl2To.Text = gFromToData(4).strTo
                            End If
                            lbl2.Visible = True
                            lbl2From.Visible = True
                            'ラベル（*が入っているとき削除する）
                            lbl2.Text = Replace(.gudt項目Data(mintIndex).mstrName, "*", "")
                            lbl2From.Text = gFromToData(4).strFrom
                        End If

                End Select
            End With
        Next mintIndex
        '------------------------------------------------------------------------------
        'プリント範囲画面
        '------------------------------------------------------------------------------

        'ラジオボタン１
        mintIndex = 1
        ' Option group 1 is shown only when its flag is 1. Its text is the group name, two spaces,
        ' and then the first option's name when gblnOrderByCD is True or the second option's name
        ' otherwise; e.g. group "A" with options "B" and "C" gives "A  B".
        If gudtラジオボックス項目Data(mintIndex).mintFlag = 1 Then
            lbl11.Visible = True
            If gblnOrderByCD Then

                lbl11.Text = gudtラジオボックス項目Data(mintIndex).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(mintIndex).mstrchkNm1
            Else
                lbl11.Text = gudtラジオボックス項目Data(mintIndex).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(mintIndex).mstrchkNm2
            End If
        End If

        'ラジオボタン2
        mintIndex = 2
        ' Option group 2 follows the same pattern on lbl12 and chooses its option by
        ' gblnZanariOnly. An unflagged group leaves its label as the layout has it.
        If gudtラジオボックス項目Data(mintIndex).mintFlag = 1 Then
            lbl12.Visible = True
            If gblnZanariOnly Then

                lbl12.Text = gudtラジオボックス項目Data(mintIndex).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(mintIndex).mstrchkNm1
            Else
                lbl12.Text = gudtラジオボックス項目Data(mintIndex).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(mintIndex).mstrchkNm2

            End If
        End If

    End Sub


    ''' <summary>
    ''' Runs each time a store footer is laid out and resets the counter i, which DataInitialize
    ''' also sets to 0.
    ''' </summary>
    Private Sub GrpFTENPO_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrpFTENPO.Format
        i = 0
    End Sub
End Class
