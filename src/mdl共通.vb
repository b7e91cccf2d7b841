Imports System.Data.OracleClient

''' <summary>
''' 買掛管理表の共通変数・共通構造体。オブジェクトは Load で直ちに使われるため宣言時に生成する。
''' </summary>
Public Module mdl共通

#Region "構造体"
    Public Structure CommandData
        Public mstrCommand As String
    End Structure

    ''' <summary>チェックボックス・ラジオボックスの見出し定義（両方の配列で共用）</summary>
    Public Structure ボックス項目Data
        ''' <summary>
        ''' One group box: its position and size, plus up to six entries, each with a use flag,
        ''' position, caption and checked state.
        ''' </summary>
        Public mintFlag As Integer
        Public mstrGbxNm As String
        Public mintLocationX, mintLocationY, mintSizeWidth, mintSizeHeight As Integer
        Public mblnchkNm1Flag, mblnchkNm2Flag, mblnchkNm3Flag, mblnchkNm4Flag, mblnchkNm5Flag, mblnchkNm6Flag As Boolean
        Public mintchkNm1_X, mintchkNm2_X, mintchkNm3_X, mintchkNm4_X, mintchkNm5_X, mintchkNm6_X As Integer
        Public mintchkNm1_Y, mintchkNm2_Y, mintchkNm3_Y, mintchkNm4_Y, mintchkNm5_Y, mintchkNm6_Y As Integer
        Public mstrchkNm1, mstrchkNm2, mstrchkNm3, mstrchkNm4, mstrchkNm5, mstrchkNm6 As String
        Public mblnchkNm1_Chk, mblnchkNm2_Chk, mblnchkNm3_Chk, mblnchkNm4_Chk, mblnchkNm5_Chk, mblnchkNm6_Chk As Boolean
    End Structure

    Public Structure 項目Data
        Public mstrName As String
        Public mintFlag, mintKey, mintPosX, mintPosY, mintIndex, mintTabStop, mintHome, mintOrder, mintNoteFlag As Integer
        Public mstrNoteContents As String
        Public mintToTxtFlag As Integer
        Public mlngInitFrom, mlngInitTo As Long
        Public mintNnsMaxByte, mintCopyFlag As Integer
        Public mstrMemo1, mstrMemo2 As String
    End Structure

    Public Structure 帳票ヘッダー項目Data
        ''' <summary>
        ''' Thirty header name slots per element; gudt帳票ヘッダー項目Data holds five of them.
        ''' </summary>
        Public mstrHeaderNm1, mstrHeaderNm2, mstrHeaderNm3, mstrHeaderNm4, mstrHeaderNm5, mstrHeaderNm6, mstrHeaderNm7, mstrHeaderNm8, mstrHeaderNm9, mstrHeaderNm10 As String
        Public mstrHeaderNm11, mstrHeaderNm12, mstrHeaderNm13, mstrHeaderNm14, mstrHeaderNm15, mstrHeaderNm16, mstrHeaderNm17, mstrHeaderNm18, mstrHeaderNm19, mstrHeaderNm20 As String
        Public mstrHeaderNm21, mstrHeaderNm22, mstrHeaderNm23, mstrHeaderNm24, mstrHeaderNm25, mstrHeaderNm26, mstrHeaderNm27, mstrHeaderNm28, mstrHeaderNm29, mstrHeaderNm30 As String
    End Structure

    ''' <summary>対象仕入先と締日範囲（yyyyMMdd）</summary>
    Public Structure Siire_Item
        Public intSiire As Integer
        Public intSime_DateS As Integer
        Public intSime_DateE As Integer
    End Structure

    Public Structure FromToData
        ''' <summary>
        ''' Both ends of the range are kept as strings, so any numeric meaning is up to the caller.
        ''' </summary>
        Public strFrom As String
        Public strTo As String
    End Structure
#End Region

#Region "共通オブジェクト"
    Public gobjCommDB As New cls共通.mCls共通DB
    Public gobjTenpo As New cls共通.mCls店舗
    Public gobjBumon As New cls共通.mCls部門
    Public gobjSiire As New cls共通.mCls仕入先
    Public gobjSyohn As New cls共通.mCls商品
    Public gobjSname As New cls共通.mCls社員
    Public gobjSystm As New cls共通.mClsシステム
    Public gobj日付管理 As New cls共通.mCls日付管理
    Public gFrmMs_Get As New FrmMs_Get
    Public gFrm買掛売掛明細 As New Frm買掛売掛明細
    Public gFrmプリント範囲 As New Frmプリント範囲
    ''' <summary>
    ''' Nothing until that screen assigns it, so earlier use throws NullReferenceException.
    ''' </summary>
    Public gcntFP As mCntFP                     'プリント範囲画面のファンクションパネル（画面が設定する）
    ''' <summary>
    ''' This connection is separate from gobjCommDB.mcnnMate, which is the one gFnc店舗名称取得 queries.
    ''' </summary>
    Public mcnnMate As New OracleConnection
#End Region

#Region "データテーブル・配列"
    Public gdtbMain As New DataTable
    Public dtbSiire As New DataTable
    ''' <summary>
    ''' VB bounds are upper indexes: (5) gives six elements, 0 to 5. Likewise the arrays below hold
    ''' 3, 4, 16 and 5 elements.
    ''' </summary>
    Public gudtCommandData(5) As CommandData
    Public gudtチェックボックス項目Data(2) As ボックス項目Data
    Public gudtラジオボックス項目Data(3) As ボックス項目Data
    Public gudt項目Data(15) As 項目Data
    Public gudt帳票ヘッダー項目Data(4) As 帳票ヘッダー項目Data
    ''' <summary>
    ''' Nothing until a ReDim gives it a size; gSiire_Max is kept alongside it.
    ''' </summary>
    Public gSiire_Item() As Siire_Item
    Public gSiire_Max As Integer
#End Region

#Region "初期設定"
    Public gintIni会社, gintIni店舗, gintIni端末, gintIni担当Level As Integer
    Public glngIni担当者 As Long
    Public gstrIni名称, gstrIni端末名称, gstrIniオラクル As String
    Public gintInt複数起動 As Integer
    Public gstrIniCSV_READ_PATH, gstrIniCSV_READ_PATHLast, gstrIniCSV_WRITE_PATH, gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_READ_Last, gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH, gstrIniPDF_PATH, gstrIniLOG_PATH, gstrIniLOG, gstrIniプリンター As String
    Public gintIni端末Level, gintIniメンテMode, gintIniSuperPassWord, gintIniPrintNo, gintIni検索 As Integer
    Public gblnIni実行chk As Boolean
    Public gintIni処理店舗, gintIni週開始曜日, gintIniTotalPage As Integer
#End Region

#Region "その他"
    Public gstrPGMID As String = "TS0807"
    Public gstrVER, gstrAPL_PATH, gstrName, gHeaderTitle, gstrPrinterNm As String
    ''' <summary>
    ''' Background and foreground pairs, one pair for each output kind: display, immediate print,
    ''' PDF and CSV.
    ''' </summary>
    Public gcolB表示 As Color = Color.LightSkyBlue, gcolF表示 As Color = Color.Black
    Public gcolB即印字 As Color = Color.LightGreen, gcolF即印字 As Color = Color.Black
    Public gcolBＰＤＦ As Color = Color.Khaki, gcolFＰＤＦ As Color = Color.Black
    Public gcolBＣＳＶ As Color = Color.Plum, gcolFＣＳＶ As Color = Color.Black
    Public gintSTART_Date, gintSTART_Time As Integer
    Public gint期首, gint締日 As Integer
    ''' <summary>
    ''' The same codes are matched by the Select Case in mFrmRptPrint_Shown.
    ''' </summary>
    Public gintPrintType As Integer                 '1:表示 2:即印字 3:PDF
    Public gblnTenpo_Item, gblnTenpo_All, gblnItem, gblnOrderByCD, gblnZanariOnly As Boolean
    ''' <summary>
    ''' Both dates hold Date's default of 0001-01-01 until assigned.
    ''' </summary>
    Public gdtmS_Date, gdtmE_Date As Date
#End Region

    ''' <summary>店舗名称を店舗マスタから取得する（見つからなければ空文字）</summary>
    Public Function gFnc店舗名称取得(ByVal intTENPO As Integer) As String
        ' Needs gobjCommDB.mcnnMate to be open; the company code comes from gintIni会社. A missing
        ' row and a NULL name both return "", so the caller cannot tell them apart.
        Dim cmd As New OracleCommand("SELECT TENPONM FROM TENPO WHERE KAISYA = :KAISYA AND TENPO = :TENPO", gobjCommDB.mcnnMate)
        cmd.Parameters.AddWithValue("KAISYA", gintIni会社)
        cmd.Parameters.AddWithValue("TENPO", intTENPO)
        Dim objNM As Object = cmd.ExecuteScalar()
        If objNM Is Nothing OrElse IsDBNull(objNM) Then Return ""
        Return CStr(objNM)
    End Function

End Module
