' 代替: ActiveReports のレポート本体 (DataDynamics.ActiveReports.ActiveReport)。
' レイアウト (.rpx: このプロジェクト独自の簡単な XML) の読込み、フィールド、DataInitialize/FetchData、
' グループの改ブレイク、小計、ページ番号、ページへの割付けだけを行う。
Imports System.Globalization
Imports System.Xml

Namespace DataDynamics.ActiveReports

    Public Class Field
        Public Value As Object
    End Class

    Public Class FieldCollection
        Inherits Dictionary(Of String, Field)

        Public Overloads Sub Add(ByVal strName As String)
            MyBase.Item(strName) = New Field
        End Sub
    End Class

    Public Class ActiveReport

        Public Class FetchEventArgs
            Inherits EventArgs
            Public EOF As Boolean
        End Class

        Public Event DataInitialize(ByVal sender As Object, ByVal e As EventArgs)
        Public Event FetchData(ByVal sender As Object, ByVal eArgs As FetchEventArgs)

        Public ReadOnly Fields As New FieldCollection
        Public ReadOnly Document As New Document

        Private mlstSection As New List(Of Section)
        Private msngPaperW, msngPaperH, msngMarginL, msngMarginR, msngMarginT, msngMarginB As Single
        Private mlstRec As New List(Of Dictionary(Of String, Object))   '取得したレコード
        Private mlstActive As New List(Of GroupHeader)                  '出力中のグループヘッダー
        Private mPage As Page
        Private msngY As Single
        Private mblnEmpty As Boolean                                    'ページヘッダーだけのページ

        Public Function Sections(ByVal strName As String) As Section
            Return mlstSection.Find(Function(s) s.Name = strName)
        End Function

#Region "レイアウト読込"
        Public Sub LoadLayout(ByVal t As Type, ByVal strName As String)
            Dim xdoc As New XmlDocument
            Using st = t.Assembly.GetManifestResourceStream(strName)
                xdoc.Load(st)
            End Using
            Dim xr = xdoc.DocumentElement
            msngPaperW = fncSng(xr, "PaperWidth") : msngPaperH = fncSng(xr, "PaperHeight")
            msngMarginL = fncSng(xr, "MarginLeft") : msngMarginR = fncSng(xr, "MarginRight")
            msngMarginT = fncSng(xr, "MarginTop") : msngMarginB = fncSng(xr, "MarginBottom")
            For Each xs As XmlElement In xr.SelectNodes("Section")
                Dim sec As Section
                Select Case xs.GetAttribute("Type")
                    Case "PageHeader" : sec = New PageHeader
                    Case "GroupHeader"
                        sec = New GroupHeader With {.DataField = xs.GetAttribute("DataField"),
                            .NewPage = xs.GetAttribute("NewPage") = "True", .RepeatOnPage = xs.GetAttribute("RepeatOnPage") = "True"}
                    Case "Detail" : sec = New Detail
                    Case "GroupFooter" : sec = New GroupFooter
                    Case Else : sec = New PageFooter
                End Select
                sec.Name = xs.GetAttribute("Name")
                sec.Height = fncSng(xs, "Height")
                sec.Visible = xs.GetAttribute("Visible") <> "False"
                sec.mRpt = Me
                For Each xc As XmlElement In xs.SelectNodes("*")
                    Dim c As ARControl
                    Select Case xc.Name
                        Case "Label" : c = New Label
                        Case "Line" : c = New Line
                        Case Else
                            Dim tb As New TextBox With {.OutputFormat = xc.GetAttribute("OutputFormat")}
                            If xc.HasAttribute("SummaryType") Then tb.SummaryType = [Enum].Parse(GetType(SummaryType), xc.GetAttribute("SummaryType"))
                            If xc.HasAttribute("SummaryRunning") Then tb.SummaryRunning = [Enum].Parse(GetType(SummaryRunning), xc.GetAttribute("SummaryRunning"))
                            c = tb
                    End Select
                    c.Name = xc.GetAttribute("Name")
                    c.Left = fncSng(xc, "Left") : c.Top = fncSng(xc, "Top")
                    c.Width = fncSng(xc, "Width") : c.Height = fncSng(xc, "Height")
                    c.Text = xc.GetAttribute("Text")
                    c.DataField = xc.GetAttribute("DataField")
                    c.Visible = xc.GetAttribute("Visible") <> "False"
                    c.Font = New Font(xr.GetAttribute("FontName"), fncSng(xc, "FontSize", fncSng(xr, "FontSize")),
                                      If(xc.GetAttribute("Bold") = "True", FontStyle.Bold, FontStyle.Regular))
                    c.Alignment = If(xc.GetAttribute("Align") = "Right", StringAlignment.Far,
                                     If(xc.GetAttribute("Align") = "Center", StringAlignment.Center, StringAlignment.Near))
                    sec.Controls.Add(c)
                Next
                mlstSection.Add(sec)
            Next
        End Sub

        Private Function fncSng(ByVal xe As XmlElement, ByVal strName As String, Optional ByVal sngDef As Single = 0) As Single
            If Not xe.HasAttribute(strName) Then Return sngDef
            Return Single.Parse(xe.GetAttribute(strName), CultureInfo.InvariantCulture)
        End Function
#End Region

#Region "実行（ページ割付け）"
        Public Sub Run()
            ' Only DataInitialize and FetchData are raised, and every record is fetched before
            ' layout starts. ActiveReports also raises events such as ReportStart and ReportEnd.
            RaiseEvent DataInitialize(Me, EventArgs.Empty)
            Do
                Dim e As New FetchEventArgs
                RaiseEvent FetchData(Me, e)
                If e.EOF Then Exit Do
                mlstRec.Add(Fields.ToDictionary(Function(f) f.Key, Function(f) f.Value.Value))
            Loop

            'ヘッダーは外側から、フッターは内側から並ぶので、ftr(i) が hdr(i) と対になる
            Dim hdr = mlstSection.OfType(Of GroupHeader)().ToList()
            Dim ftr = mlstSection.OfType(Of GroupFooter)().Reverse().ToList()
            Dim intStart(hdr.Count) As Integer          'グループ開始レコード
            subNewPage()
            For r = 0 To mlstRec.Count - 1
                Dim g As Integer = hdr.Count            'ブレイクしたグループ
                For i = 0 To hdr.Count - 1
                    If r = 0 OrElse Not Equals(mlstRec(r)(hdr(i).DataField), mlstRec(r - 1)(hdr(i).DataField)) Then g = i : Exit For
                Next
                If r > 0 Then
                    For i = hdr.Count - 1 To g Step -1
                        subSection(ftr(i), intStart(i), r - 1)
                    Next
                End If
                For Each kv In mlstRec(r)
                    Fields(kv.Key).Value = kv.Value
                Next
                mlstActive.RemoveRange(g, mlstActive.Count - g)
                For i = g To hdr.Count - 1
                    intStart(i) = r
                    If hdr(i).NewPage AndAlso Not mblnEmpty Then subNewPage()
                    subSection(hdr(i), r, r)
                    mlstActive.Add(hdr(i))
                Next
                subSection(mlstSection.OfType(Of Detail)().First(), r, r)
            Next
            For i = hdr.Count - 1 To 0 Step -1
                If mlstRec.Count > 0 Then subSection(ftr(i), intStart(i), mlstRec.Count - 1)
            Next
            subPageFooter()

            'ページ番号（1: ページ番号 2: 総ページ数）
            For p = 0 To Document.Pages.Count - 1
                For Each it In Document.Pages(p).Items.Where(Function(x) x.PageNo > 0)
                    it.Text = CStr(If(it.PageNo = 1, p + 1, Document.Pages.Count))
                Next
            Next
        End Sub

        Private Function fncPageFooter() As Section
            Return mlstSection.OfType(Of PageFooter)().FirstOrDefault()
        End Function

        Private Sub subNewPage()
            If mPage IsNot Nothing Then subPageFooter()
            mPage = New Page With {.Width = msngPaperW, .Height = msngPaperH}
            Document.Pages.Add(mPage)
            msngY = msngMarginT
            Dim ph = mlstSection.OfType(Of PageHeader)().FirstOrDefault()
            If ph IsNot Nothing Then subBind(ph, 0, -1) : subRender(ph)
            For Each h In mlstActive.Where(Function(x) x.RepeatOnPage)
                subBind(h, 0, -1) : subRender(h)
            Next
            mblnEmpty = True
        End Sub

        Private Sub subPageFooter()
            Dim pf = fncPageFooter()
            If pf Is Nothing Then Exit Sub
            msngY = msngPaperH - msngMarginB - pf.Height
            subBind(pf, 0, -1) : subRender(pf)
        End Sub

        ''' <summary>セクションを1つ出力する（intFrom～intTo は小計の対象レコード）</summary>
        Private Sub subSection(ByVal sec As Section, ByVal intFrom As Integer, ByVal intTo As Integer)
            subBind(sec, intFrom, intTo)
            sec.subFormat()
            If Not sec.Visible Then Exit Sub
            Dim pf = fncPageFooter()
            If msngY + sec.Height > msngPaperH - msngMarginB - If(pf Is Nothing, 0, pf.Height) Then subNewPage()
            subRender(sec)
            mblnEmpty = False
        End Sub

        ''' <summary>DataField の値と小計をコントロールに入れる（書式付きの文字列はカンマと括弧を除いて合計）</summary>
        Private Sub subBind(ByVal sec As Section, ByVal intFrom As Integer, ByVal intTo As Integer)
            For Each c In sec.Controls
                Dim tb = TryCast(c, TextBox)
                If c.DataField = "" OrElse (tb IsNot Nothing AndAlso tb.SummaryType = SummaryType.PageCount) Then Continue For
                If tb IsNot Nothing AndAlso tb.SummaryType = SummaryType.SubTotal Then
                    Dim decSum As Decimal = 0
                    For r = intFrom To intTo
                        decSum += CDec(Val(Replace(Replace(Replace(Convert.ToString(mlstRec(r)(c.DataField)), ",", ""), "(", ""), ")", "")))
                    Next
                    c.Text = Format(decSum, tb.OutputFormat)
                Else
                    c.Text = Convert.ToString(Fields(c.DataField).Value)
                End If
            Next
        End Sub

        Private Sub subRender(ByVal sec As Section)
            If Not sec.Visible Then Exit Sub
            If sec.BackColor.A > 0 Then
                mPage.Items.Add(New PageItem With {.Kind = 2, .Color = sec.BackColor,
                    .Rect = New RectangleF(msngMarginL, msngY, msngPaperW - msngMarginL - msngMarginR, sec.Height)})
            End If
            For Each c In sec.Controls.Where(Function(x) x.Visible)
                Dim it As New PageItem With {.Kind = If(TypeOf c Is Line, 1, 0), .Text = c.Text, .Font = c.Font, .Alignment = c.Alignment,
                    .Rect = New RectangleF(msngMarginL + c.Left, msngY + c.Top, c.Width, c.Height)}
                Dim tb = TryCast(c, TextBox)
                ' In ActiveReports, Group restarts the page number per group. Here any
                ' SummaryRunning other than None gives the running page number over the whole
                ' report, and None gives the total page count.
                If tb IsNot Nothing AndAlso tb.SummaryType = SummaryType.PageCount Then it.PageNo = If(tb.SummaryRunning = SummaryRunning.None, 2, 1)
                mPage.Items.Add(it)
            Next
            ' Each section always takes exactly its layout Height, and text is drawn without
            ' wrapping, so long values are clipped. There is no CanGrow or KeepTogether, unlike
            ' ActiveReports, where sections and text boxes can grow to fit their content.
            msngY += sec.Height
        End Sub
#End Region

    End Class

End Namespace
