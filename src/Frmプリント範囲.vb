Imports System.Data.OracleClient

''' <summary>
''' プリント範囲画面。メイン画面から渡された項目定義（gudt項目Data・チェック・ラジオ）で画面を組み立て、
''' 押されたファンクションキーをイベント Frmプリント範囲_Out でメイン画面へ渡す。
''' </summary>
Public Class Frmプリント範囲
    Inherits Form

#Region "イベント"
    ''' <summary>ファンクションキー番号（1-12:F1～F12 13-24:Shift+F1～F12）</summary>
    Public Event Frmプリント範囲_Out(ByVal e As Integer)
    ''' <summary>数値でない範囲を入力して離れた項目の番号</summary>
    Public Event Frmプリント範囲_TxtIn(ByVal e As Integer)
#End Region

#Region "メンバー変数"
    ''' <summary>
    ''' Key number 3, which is F3 in the 1-12 / 13-24 numbering used by Frmプリント範囲_Out.
    ''' </summary>
    Private Const C_F中止 As Integer = 3
    ''' <summary>
    ''' Key number 13, which is Shift+F1.
    ''' </summary>
    Private Const C_F担当 As Integer = 13

    Public mcnnMate As OracleConnection
    Public gobjCommDB As cls共通.mCls共通DB
    Public PblnRbn2_Date_Syori As Boolean
    Public mstr画面定義_File As String
    ''' <summary>
    ''' Set True only when F3 is processed in subKey処理; nothing in this form resets it.
    ''' </summary>
    Public mblnChk_Cancel As Boolean
    ''' <summary>
    ''' Copied from mdl共通.glngIni担当者 on Load and replaced by sub担当者変更 when a valid staff code is
    ''' entered.
    ''' </summary>
    Public glngIni担当者 As Long
    ''' <summary>
    ''' Slots 1-24 are used and slot 0 is not; a key whose slot is not True is ignored by subKey処理.
    ''' </summary>
    Public Fkey(24) As Boolean

    ''' <summary>
    ''' Load reads gudt項目Data(1..15), checkbox data (1..2) and radio data (1..3), so these arrays
    ''' must be sized and filled before the form is shown.
    ''' </summary>
    Public gudtCommandData() As CommandData
    Public gudtチェックボックス項目Data() As ボックス項目Data
    Public gudtラジオボックス項目Data() As ボックス項目Data
    Public gudt項目Data() As 項目Data

    Public CntHP As New mCntHP
    ''' <summary>
    ''' WithEvents so that CntFP_mcntFP_Click receives the footer's key clicks.
    ''' </summary>
    Public WithEvents CntFP As New mCntFP

    ''' <summary>
    ''' Fifteen From/To pairs of byte-limited boxes; New maps each pair to an item number.
    ''' </summary>
    Public txt店舗From, txt店舗To, txt年月From, txt年月To, txt日付From, txt日付To, txt大分類From, txt大分類To,
           txt分類From, txt分類To, txt部門From, txt部門To, txt仕入先From, txt仕入先To, txtメーカーFrom, txtメーカーTo,
           txt商品From, txt商品To, txt得意先From, txt得意先To, txt担当者From, txt担当者To, txtクラスFrom, txtクラスTo,
           txt委託From, txt委託To, txtレポートFrom, txtレポートTo, txtレジFrom, txtレジTo As New NnsTextBox.NnsTextBox
    Public lbl店舗, lbl年月, lbl日付, lbl大分類, lbl分類, lbl部門, lbl仕入先, lblメーカー, lbl商品, lbl得意先, lbl担当者,
           lblクラス, lbl委託, lblレポート, lblレジ As New Label
    ''' <summary>
    ''' Two groups of six checkboxes (chk1_*, chk2_*) and three groups of six radio buttons (rbn1_*
    ''' to rbn3_*).
    ''' </summary>
    Public chk1_1, chk1_2, chk1_3, chk1_4, chk1_5, chk1_6, chk2_1, chk2_2, chk2_3, chk2_4, chk2_5, chk2_6 As New CheckBox
    Public rbn1_1, rbn1_2, rbn1_3, rbn1_4, rbn1_5, rbn1_6, rbn2_1, rbn2_2, rbn2_3, rbn2_4, rbn2_5, rbn2_6,
           rbn3_1, rbn3_2, rbn3_3, rbn3_4, rbn3_5, rbn3_6 As New RadioButton

    '項目番号（1-15）で引く配列
    Private mtxtFrom(), mtxtTo() As NnsTextBox.NnsTextBox
    ''' <summary>
    ''' mlbl is assigned in New; the other two are created there, with slot 0 left unused.
    ''' </summary>
    Private mlbl(), mlblKara(15), mlblNote(15) As Label
    Private mgbx(5) As GroupBox                 '1-2:チェック 3-5:ラジオ
    ''' <summary>
    ''' Jagged array indexed as mbtn(group)(choice): group 1-5 and choice 1-6.
    ''' </summary>
    Private mbtn(5)() As ButtonBase
#End Region

    Public Sub New()
        Me.ClientSize = New Size(1010, 680)
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        ' KeyPreview lets the form's KeyDown see function keys before the focused text box does.
        Me.KeyPreview = True
        CntHP.Dock = DockStyle.Top
        CntFP.Dock = DockStyle.Bottom
        Me.Controls.Add(CntHP)
        Me.Controls.Add(CntFP)

        ' Slot 0 is Nothing so that item number i indexes gudt項目Data(i) directly; the order fixes
        ' the numbers, for example 2 for 年月 and 3 for 日付, which Load relies on.
        mtxtFrom = {Nothing, txt店舗From, txt年月From, txt日付From, txt大分類From, txt分類From, txt部門From, txt仕入先From,
                    txtメーカーFrom, txt商品From, txt得意先From, txt担当者From, txtクラスFrom, txt委託From, txtレポートFrom, txtレジFrom}
        mtxtTo = {Nothing, txt店舗To, txt年月To, txt日付To, txt大分類To, txt分類To, txt部門To, txt仕入先To,
                  txtメーカーTo, txt商品To, txt得意先To, txt担当者To, txtクラスTo, txt委託To, txtレポートTo, txtレジTo}
        mlbl = {Nothing, lbl店舗, lbl年月, lbl日付, lbl大分類, lbl分類, lbl部門, lbl仕入先, lblメーカー, lbl商品, lbl得意先,
                lbl担当者, lblクラス, lbl委託, lblレポート, lblレジ}
        mbtn(1) = {Nothing, chk1_1, chk1_2, chk1_3, chk1_4, chk1_5, chk1_6}
        mbtn(2) = {Nothing, chk2_1, chk2_2, chk2_3, chk2_4, chk2_5, chk2_6}
        mbtn(3) = {Nothing, rbn1_1, rbn1_2, rbn1_3, rbn1_4, rbn1_5, rbn1_6}
        mbtn(4) = {Nothing, rbn2_1, rbn2_2, rbn2_3, rbn2_4, rbn2_5, rbn2_6}
        mbtn(5) = {Nothing, rbn3_1, rbn3_2, rbn3_3, rbn3_4, rbn3_5, rbn3_6}

        ' Every item starts hidden, and Load decides what shows. Tag holds the item number so the
        ' shared Enter/Leave handlers can find the item's definition.
        For i As Integer = 1 To 15
            mlblKara(i) = New Label With {.Text = "～", .AutoSize = True, .Visible = False}
            mlblNote(i) = New Label With {.AutoSize = True, .Visible = False}
            mlbl(i).Visible = False
            mlbl(i).AutoSize = False
            mlbl(i).TextAlign = ContentAlignment.MiddleRight
            mtxtFrom(i).Visible = False
            mtxtTo(i).Visible = False
            mtxtFrom(i).Tag = i
            mtxtTo(i).Tag = i
            AddHandler mtxtFrom(i).Enter, AddressOf subTxt_Enter
            AddHandler mtxtTo(i).Enter, AddressOf subTxt_Enter
            AddHandler mtxtFrom(i).Leave, AddressOf subTxt_Leave
            AddHandler mtxtTo(i).Leave, AddressOf subTxt_Leave
            ' Controls are only created and added here; position and size come from the
            ' definitions in Load.
            Me.Controls.AddRange(New Control() {mlbl(i), mtxtFrom(i), mlblKara(i), mtxtTo(i), mlblNote(i)})
        Next
        ' Each choice is placed inside its own group box, so WinForms keeps radio buttons
        ' exclusive per box and the three radio groups are independent choices.
        For g As Integer = 1 To 5
            mgbx(g) = New GroupBox With {.Visible = False}
            For k As Integer = 1 To 6
                mbtn(g)(k).Visible = False
                mbtn(g)(k).AutoSize = True
                mgbx(g).Controls.Add(mbtn(g)(k))
            Next
            Me.Controls.Add(mgbx(g))
        Next
    End Sub

    Private Sub Frmプリント範囲_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' gintSTART_Date must have exactly the yyyyMMdd digits, or ParseExact throws
        ' FormatException; Nothing means the current culture is used.
        Dim dtm As Date = Date.ParseExact(CStr(gintSTART_Date), "yyyyMMdd", Nothing)     'サーバー日付

        ' Publishes this form's footer through the global gcntFP.
        gcntFP = CntFP
        glngIni担当者 = mdl共通.glngIni担当者

        '入力項目（1-15）
        For i As Integer = 1 To 15
            With gudt項目Data(i)
                ' Only a flag of 1 shows the item; any other value still lays it out but leaves it
                ' hidden.
                Dim blnUse As Boolean = (.mintFlag = 1)
                mlbl(i).Text = Trim(.mstrName)
                ' The label is placed 125 px left of the From box and is 120 px wide, so it ends 5
                ' px before the box.
                mlbl(i).SetBounds(.mintPosX - 125, .mintPosY, 120, 22)
                mtxtFrom(i).MaxByte = .mintNnsMaxByte
                mtxtTo(i).MaxByte = .mintNnsMaxByte
                ' The width is derived from the byte limit, e.g. 6 bytes gives 6 * 10 + 14 = 74
                ' px; the To box copies this width and starts 26 px after the From box, with "～"
                ' at +4.
                mtxtFrom(i).SetBounds(.mintPosX, .mintPosY, .mintNnsMaxByte * 10 + 14, 22)
                mlblKara(i).Location = New Point(mtxtFrom(i).Right + 4, .mintPosY + 3)
                mtxtTo(i).SetBounds(mtxtFrom(i).Right + 26, .mintPosY, mtxtFrom(i).Width, 22)
                mlblNote(i).Text = Trim(.mstrNoteContents)
                ' The note follows the To box when that box is in use, otherwise the From box.
                mlblNote(i).Location = New Point(If(.mintToTxtFlag = 1, mtxtTo(i).Right, mtxtFrom(i).Right) + 8, .mintPosY + 3)
                ' Each item takes two tab stops, so From comes before To and items follow
                ' mintIndex; index 3 gives 6 and 7.
                mtxtFrom(i).TabIndex = .mintIndex * 2
                mtxtTo(i).TabIndex = .mintIndex * 2 + 1
                Select Case i
                    ' 年月 starts as the server month in both boxes.
                    Case 2      '年月
                        mtxtFrom(i).Text = Format(dtm, "yyyy/MM")
                        mtxtTo(i).Text = mtxtFrom(i).Text
                    ' 日付 runs from the first day of the server month to the server day.
                    Case 3      '日付（月初～当日）
                        mtxtFrom(i).Text = Format(dtm, "yyyy/MM/01")
                        mtxtTo(i).Text = Format(dtm, "yyyy/MM/dd")
                    Case Else
                        ' Every other item shows its numeric initial values as text.
                        mtxtFrom(i).Text = CStr(.mlngInitFrom)
                        mtxtTo(i).Text = CStr(.mlngInitTo)
                End Select
                mlbl(i).Visible = blnUse
                mtxtFrom(i).Visible = blnUse
                ' And binds looser than =, so this reads blnUse And (.mintToTxtFlag = 1).
                mlblKara(i).Visible = blnUse And .mintToTxtFlag = 1
                mtxtTo(i).Visible = blnUse And .mintToTxtFlag = 1
                mlblNote(i).Visible = blnUse And .mintNoteFlag = 1
            End With
        Next

        'チェックボックス（1-2）・ラジオボックス（1-3）
        For g As Integer = 1 To 5
            ' Groups 1-2 take checkbox data 1-2, and groups 3-5 take radio data 1-3 through g - 2.
            subBox設定(mgbx(g), If(g <= 2, gudtチェックボックス項目Data(g), gudtラジオボックス項目Data(g - 2)), mbtn(g))
        Next
    End Sub

    ''' <summary>グループと選択肢を定義どおりに置く（ラジオは後の選択肢が優先）</summary>
    Private Sub subBox設定(ByVal gbx As GroupBox, ByVal udt As ボックス項目Data, ByVal btn() As ButtonBase)
        With udt
            gbx.Text = Trim(.mstrGbxNm)
            gbx.SetBounds(.mintLocationX, .mintLocationY, .mintSizeWidth, .mintSizeHeight)
            ' The group box's visibility follows the group flag; each choice also has its own flag
            ' below.
            gbx.Visible = (.mintFlag = 1)
            sub選択肢設定(gbx, btn(1), .mblnchkNm1Flag, .mintchkNm1_X, .mintchkNm1_Y, .mstrchkNm1, .mblnchkNm1_Chk)
            sub選択肢設定(gbx, btn(2), .mblnchkNm2Flag, .mintchkNm2_X, .mintchkNm2_Y, .mstrchkNm2, .mblnchkNm2_Chk)
            sub選択肢設定(gbx, btn(3), .mblnchkNm3Flag, .mintchkNm3_X, .mintchkNm3_Y, .mstrchkNm3, .mblnchkNm3_Chk)
            sub選択肢設定(gbx, btn(4), .mblnchkNm4Flag, .mintchkNm4_X, .mintchkNm4_Y, .mstrchkNm4, .mblnchkNm4_Chk)
            sub選択肢設定(gbx, btn(5), .mblnchkNm5Flag, .mintchkNm5_X, .mintchkNm5_Y, .mstrchkNm5, .mblnchkNm5_Chk)
            sub選択肢設定(gbx, btn(6), .mblnchkNm6Flag, .mintchkNm6_X, .mintchkNm6_Y, .mstrchkNm6, .mblnchkNm6_Chk)
        End With
    End Sub

    ''' <summary>
    ''' btn is typed Object so that Text, Location, Visible and Checked are late-bound for both
    ''' CheckBox and RadioButton.
    ''' </summary>
    Private Sub sub選択肢設定(ByVal gbx As GroupBox, ByVal btn As Object, ByVal blnFlag As Boolean, ByVal intX As Integer, ByVal intY As Integer,
                           ByVal strNm As String, ByVal blnChk As Boolean)
        btn.Text = Trim(strNm)
        btn.Location = New Point(intX, intY)
        btn.Visible = blnFlag
        ' A checkbox takes the stored state as is. A radio button is only ever set to True,
        ' because checking one clears the others in the same box.
        If TypeOf btn Is CheckBox Then
            btn.Checked = blnChk
        ElseIf blnChk Then
            btn.Checked = True
        End If
        '枠からはみ出す選択肢が見えるよう枠を広げる
        If blnFlag Then gbx.Height = Math.Max(gbx.Height, intY + 30)
    End Sub

#Region "キー制御"
    ''' <summary>Fkey の可否をファンクションキー部へ反映する</summary>
    Public Sub subFkey_Function()
        ' Slots 1-24 are copied before cntsubFP_Disp is called, so the call sees the current
        ' flags.
        For i As Integer = 1 To 24
            CntFP.mcntFPintF_FUNC(i) = Fkey(i)
        Next
        CntFP.cntsubFP_Disp(1)
    End Sub

    Private Sub Frmプリント範囲_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' F1-F12 are consecutive Keys values, so the offset plus 1 gives 1-12, and Shift adds 12;
        ' Shift+F3 gives 3 + 12 = 15. Handled stops the focused box from also handling the key.
        If e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F12 Then
            e.Handled = True
            subKey処理(e.KeyCode - Keys.F1 + 1 + If(e.Shift, 12, 0))
        End If
    End Sub

    ''' <summary>
    ''' Footer clicks pass the key number straight through and get the same Fkey check as the
    ''' keyboard.
    ''' </summary>
    Private Sub CntFP_mcntFP_Click(ByVal intKey As Integer) Handles CntFP.mcntFP_Click
        subKey処理(intKey)
    End Sub

    ''' <summary>使用可能なキーだけを処理する。担当者（Shift+F1）は本画面で処理し、他はメイン画面へ渡す</summary>
    Private Sub subKey処理(ByVal intKey As Integer)
        ' Disabled keys are dropped here for both the keyboard and footer clicks.
        If Fkey(intKey) = False Then Exit Sub
        Select Case intKey
            Case C_F担当
                sub担当者変更()
            Case C_F中止
                ' The flag is set before raising the event, so the main form's handler already
                ' sees it.
                mblnChk_Cancel = True
                RaiseEvent Frmプリント範囲_Out(intKey)
            Case Else
                RaiseEvent Frmプリント範囲_Out(intKey)
        End Select
    End Sub

    ''' <summary>担当者番号を入力させ、担当者マスタにあればヘッダーの担当者を変える。無ければメッセージ91</summary>
    Private Sub sub担当者変更()
        Dim lngCD As Long
        Dim blnOK As Boolean = False
        ' Non-numeric or cancelled input skips the lookup and falls through to the message path.
        If Long.TryParse(InputBox("担当者番号を入力してください。", "担当者変更"), lngCD) Then
            ' The shared staff object is cleared before the company and code are set, so no
            ' earlier lookup result is carried over.
            With gobjSname
                .sub_Clear_All()
                .mudtTANTO(0).mintKAISYA = gintIni会社
                .mudtTANTO(0).mlngCD = lngCD
                blnOK = .fnc社員_get()
            End With
        End If
        If blnOK Then
            glngIni担当者 = lngCD
            ' Header slot 8 shows the code zero-padded to five digits, e.g. 42 becomes "00042".
            CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            CntHP.mcntHP_Disp()
            CntFP.mcntFPstrMsg = ""
        ElseIf gobjCommDB.FncGET_MSG(91, 91) Then
            CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
        End If
        CntFP.cntsubFP_Disp(5)
    End Sub
#End Region

#Region "入力項目"
    Private Sub subTxt_Enter(ByVal sender As Object, ByVal e As EventArgs)
        ' Tag carries the item number, so the footer shows that item's memo while either its From
        ' or its To box has focus.
        CntFP.mcntFPstrMsg = Trim(gudt項目Data(CInt(sender.Tag)).mstrMemo1)
        CntFP.cntsubFP_Disp(5)
    End Sub

    ''' <summary>数値（/ を除く）でなければ項目番号を Frmプリント範囲_TxtIn で知らせる</summary>
    Private Sub subTxt_Leave(ByVal sender As Object, ByVal e As EventArgs)
        ' Slashes are removed so that "yyyy/MM" and "yyyy/MM/dd" text counts as numeric; an
        ' emptied box is not numeric and also raises the event. The event gives the item number,
        ' not which of the two boxes it came from.
        If Not IsNumeric(Replace(sender.Text, "/", "")) Then RaiseEvent Frmプリント範囲_TxtIn(CInt(sender.Tag))
    End Sub
#End Region

End Class
