''' <summary>
''' 画面定義設定（Shift+F5）。主画面の mXml画面定義 の各レコードを一覧で修正し、ＯＫで画面定義ファイルへ書き込む。
''' 書き込んだ定義は次回起動時から有効。キャンセルは何も書き込まない。
''' </summary>
Public Class FrmTS0807_設定
    Inherits System.Windows.Forms.Form

#Region "メンバー変数"
    ''' <summary>
    ''' Main form whose mXml画面定義 structure is read into the text boxes and written back on OK.
    ''' </summary>
    Private mFrm As mFrmTS0807                                  '開いている主画面
    ''' <summary>
    ''' GetFields returns only public fields, and the index into this array is shared with mTxt, so
    ''' field i is always edited in box i.
    ''' </summary>
    Private mFld() As Reflection.FieldInfo = GetType(mFrmTS0807.XmlData).GetFields()   'XmlData の項目（宣言順）
    ''' <summary>
    ''' Field initializers run in declaration order, so mFld is already filled when this array is
    ''' sized to one box per field.
    ''' </summary>
    Private mTxt(mFld.Length - 1) As TextBox                    '項目ごとのレコード入力欄
    ''' <summary>
    ''' Declared WithEvents so that the Handles clause on btnOK_Click binds to this button.
    ''' </summary>
    Private WithEvents btnOK As New Button
    Private btnCancel As New Button
#End Region

    Public Sub New()
        Dim pnl As New Panel
        Dim i As Integer

        ' First throws InvalidOperationException when no mFrmTS0807 is open, so this dialog can
        ' only be built while the main form is open.
        mFrm = Application.OpenForms.OfType(Of mFrmTS0807)().First()

        Me.Text = gstrPGMID & " 画面定義設定"
        Me.ClientSize = New Size(1000, 720)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.Font = New Font("ＭＳ ゴシック", 9.0!)

        '項目名とレコード（名称の並びは Xml名称 のとおり）
        pnl.SetBounds(0, 0, 1000, 680)
        pnl.AutoScroll = True
        For i = 0 To mFld.Length - 1
            ' Mid is 1-based, so the label drops the first three characters of the field name;
            ' rows are 25 px apart, so row 2 sits at y = 12 + 50 = 62.
            pnl.Controls.Add(New Label With {.Text = Mid(mFld(i).Name, 4), .Location = New Point(8, 12 + i * 25), .AutoSize = True})
            ' GetValue returns the current field value as Object, and VB's implicit conversion
            ' turns it into the box text.
            mTxt(i) = New TextBox With {.Name = "txt" & mFld(i).Name, .Location = New Point(130, 8 + i * 25), .Width = 850,
                                        .Text = mFld(i).GetValue(mFrm.mXml画面定義)}
            pnl.Controls.Add(mTxt(i))
        Next

        btnOK.Name = "btnOK"
        btnOK.Text = "ＯＫ"
        btnOK.SetBounds(780, 688, 100, 26)
        btnCancel.Name = "btnCancel"
        btnCancel.Text = "キャンセル"
        btnCancel.SetBounds(890, 688, 100, 26)
        ' The Cancel result closes the modal dialog without running any write, and CancelButton
        ' also maps Esc to it.
        btnCancel.DialogResult = DialogResult.Cancel
        Me.CancelButton = btnCancel

        Me.Controls.AddRange(New Control() {pnl, btnOK, btnCancel})
    End Sub

    ''' <summary>
    ''' 入力したレコードを主画面の mXml画面定義 へ戻し、画面定義ファイルへ Shift_JIS で書き込む。
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim objXml As ValueType = mFrm.mXml画面定義       '構造体をボックス化して項目へ書き込む（Object 型では VB が複写するため ValueType）
        Dim i As Integer

        For i = 0 To mFld.Length - 1
            ' SetValue works on the boxed copy in objXml, so every field is changed inside that
            ' one box; it throws ArgumentException if a field cannot take a String.
            mFld(i).SetValue(objXml, mTxt(i).Text)
        Next
        ' Unboxing back into the main form's field is what makes the edits visible there; without
        ' it they stay only in the box.
        mFrm.mXml画面定義 = objXml

        ' Append is False, so the definition file is overwritten. The path is the application
        ' folder plus the file name held by gFrmプリント範囲.
        Using objStrWriter As New System.IO.StreamWriter(gstrAPL_PATH & gFrmプリント範囲.mstr画面定義_File, False, System.Text.Encoding.GetEncoding("Shift_JIS"))
            Call New Xml.Serialization.XmlSerializer(GetType(mFrmTS0807.XmlData)).Serialize(objStrWriter, mFrm.mXml画面定義)
        End Using

        ' Setting DialogResult closes the modal dialog. An exception while writing leaves the
        ' handler before this line, so the dialog does not report OK, even though mXml画面定義 was
        ' already replaced.
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
