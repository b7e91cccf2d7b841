Imports System.Data.OracleClient

''' <summary>
''' 買掛売掛明細の問合せ画面。ShowDialog で表示されると、パラメータから SITZT の SELECT を１本組み立てて実行し、
''' 結果を gudtOutTable_1 に置いて自分で閉じる。gblnFrmDisp が False の時は表示しない。
''' </summary>
Public Class Frm買掛売掛明細
    Inherits System.Windows.Forms.Form

#Region "パラメータ構造体"
    Public Structure ヒントData
        Public strHinto As String
    End Structure

    Public Structure 基本Data
        Public blnWhereFlag As Boolean      '範囲条件あり
        Public lngFrom As Long
        Public lngTo As Long
        ''' <summary>
        ''' Values 0 and up give the GROUP BY position; -1 leaves the column out of both the select
        ''' and the grouping.
        ''' </summary>
        Public intGroup As Integer          '集計順（-1:集計しない）
    End Structure

    Public Structure 取得Data
        Public blnGetFlag As Boolean
        Public intTotal41 As Integer
    End Structure

    Public Structure 明細Data
        Public blnGetFlag As Boolean
    End Structure
#End Region

    Public gcnnMate As OracleConnection
    Public gintDataTableNo As Integer
    Public gintBaraType As Integer
    Public gblnFrmDisp As Boolean           '画面を表示する
    Public gblnCancel As Boolean            '問合せ失敗
    ''' <summary>
    ''' Replaced by a new table on every query, so earlier results are not kept.
    ''' </summary>
    Public gudtOutTable_1 As New DataTable

    Public gParaヒント(10) As ヒントData
    ''' <summary>
    ''' Index 0 is unused by the column loops but is still included in the order search.
    ''' </summary>
    Public gPara基本(3) As 基本Data         '1:日付 2:店舗 3:仕入先
    ''' <summary>
    ''' Only slot 1 is read by the query builder.
    ''' </summary>
    Public gPara取得(41) As 取得Data        '1:前残（日付より前） 3:金額（日付範囲）
    ''' <summary>
    ''' Only slots 1, 2, 3, 4, 6 and 28 are read by the query builder.
    ''' </summary>
    Public gPara明細(28) As 明細Data

    '基本項目の列名（出力列は "G" & 列名）
    Private ReadOnly mstr基本列() As String = {"", "HIZUKE", "TENPO", "SIIRE"}

    Private lbl処理 As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}

    Public Sub New()
        Me.Text = "買掛売掛明細"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(360, 80)
        ' No control box: the form closes itself once the query finishes.
        Me.ControlBox = False
        Me.ShowInTaskbar = False
        Me.Controls.Add(lbl処理)
    End Sub

    ''' <summary>パラメータを初期化する（集計順は全て -1）</summary>
    Public Sub subPara_new()
        ' Array.Clear leaves intGroup at 0, which would mean "group first", so the loop below
        ' resets every slot to -1.
        Array.Clear(gParaヒント, 0, gParaヒント.Length)
        Array.Clear(gPara基本, 0, gPara基本.Length)
        Array.Clear(gPara取得, 0, gPara取得.Length)
        Array.Clear(gPara明細, 0, gPara明細.Length)
        For intI As Integer = 0 To UBound(gPara基本)
            gPara基本(intI).intGroup = -1
        Next
        gblnCancel = False
        Me.WindowState = FormWindowState.Normal
    End Sub

    ''' <summary>gblnFrmDisp が False の時は表示せずに問合せだけ行う</summary>
    Public Shadows Function ShowDialog() As DialogResult
        ' Shadows only applies through a Frm買掛売掛明細 reference; a call through a Form reference
        ' shows the form, and VisibleChanged still runs the query.
        If gblnFrmDisp = False Then
            sub問合せ()
            Return DialogResult.OK
        End If
        Return MyBase.ShowDialog()
    End Function

    '表示の度に、画面の処理が始まってから問合せて閉じる
    Private Sub Frm買掛売掛明細_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible = False Then Exit Sub
        ' The date numbers are shown with "0000/00/00", so 12345678 is displayed as 1234/56/78.
        lbl処理.Text = "仕入先 " & gPara基本(3).lngFrom & " の伝票を集計しています…" & vbCrLf & _
            Format(gPara基本(1).lngFrom, "0000/00/00") & " ～ " & Format(gPara基本(1).lngTo, "0000/00/00")
        ' BeginInvoke queues the work until showing has finished; DoEvents lets the label paint;
        ' Close then ends ShowDialog.
        Me.BeginInvoke(New MethodInvoker(Sub()
                                             Application.DoEvents()      '進捗の文字を描いてから
                                             sub問合せ()
                                             Me.Close()
                                         End Sub))
    End Sub

    ''' <summary>SELECT を組み立てて実行し、gudtOutTable_1 へ入れる。失敗時はエラーを表示し gblnCancel = True</summary>
    Private Sub sub問合せ()
        Dim strSelect As String = ""
        Dim strWhere As String = " WHERE KAISYA = :KAISYA"
        Dim strGroup As String = ""
        Dim intI, intG As Integer
        Dim cmd As New OracleCommand("", gcnnMate)

        cmd.Parameters.AddWithValue("KAISYA", gintIni会社)

        '集計列（intGroup 順）
        For intG = 0 To UBound(gPara基本)
            ' The outer loop goes through order values 0-3 and the inner loop through items, so
            ' columns come out in intGroup order: 店舗 = 0 and 日付 = 1 give "TENPO, HIZUKE". Equal
            ' values keep item order.
            For intI = 1 To UBound(gPara基本)
                If gPara基本(intI).intGroup = intG Then
                    strGroup &= If(strGroup = "", "", ", ") & mstr基本列(intI)
                    strSelect &= ", " & mstr基本列(intI) & " AS G" & mstr基本列(intI)
                End If
            Next
        Next

        '範囲条件（日付は 前残:開始日より前 / 金額:範囲内）
        For intI = 1 To UBound(gPara基本)
            ' Each flagged item adds a range that includes both ends, with its :F and :T
            ' parameters.
            If gPara基本(intI).blnWhereFlag = True Then
                ' When 前残 is requested, the date uses only its start, "HIZUKE < :F1", and no :T1
                ' is added; other items use BETWEEN.
                If intI = 1 And gPara取得(1).blnGetFlag = True Then
                    strWhere &= " AND HIZUKE < :F1"
                Else
                    strWhere &= " AND " & mstr基本列(intI) & " BETWEEN :F" & intI & " AND :T" & intI
                    cmd.Parameters.AddWithValue("T" & intI, gPara基本(intI).lngTo)
                End If
                cmd.Parameters.AddWithValue("F" & intI, gPara基本(intI).lngFrom)
            End If
        Next

        '取得項目
        If gPara明細(1).blnGetFlag Then strSelect &= ", SUM(SIIREKIN + HENPINKIN + TAX - HARAI) AS TOT1_KURI"
        ' Each requested detail adds one SUM column; the running balance TOT1_KURI is purchases
        ' plus returns plus tax minus payments.
        If gPara明細(2).blnGetFlag Then strSelect &= ", SUM(SIIREKIN) AS K_MEISAI_SIIRE"
        If gPara明細(3).blnGetFlag Then strSelect &= ", SUM(HENPINKIN) AS K_MEISAI_HENPIN"
        If gPara明細(4).blnGetFlag Then strSelect &= ", SUM(TAX) AS K_MEISAI_TAX"
        If gPara明細(6).blnGetFlag Then strSelect &= ", SUM(HARAI) AS K_MEISAI_HARAI"
        If gPara明細(28).blnGetFlag Then strSelect &= ", SUM(TKKEI) AS K_MEISAI_TKKEI"

        ' Mid from position 2 removes only the leading comma, so the space stays after SELECT and
        ' any hint text. The ORDER BY repeats the grouping columns.
        cmd.CommandText = "SELECT" & gParaヒント(7).strHinto & Mid(strSelect, 2) & " FROM SITZT" & strWhere & _
            If(strGroup = "", "", " GROUP BY " & strGroup & " ORDER BY " & strGroup)

        gudtOutTable_1 = New DataTable
        Try
            Dim dta As New OracleDataAdapter(cmd)
            dta.Fill(gudtOutTable_1)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            gblnCancel = True
        End Try
    End Sub

End Class
