' 代替: ActiveReports の出力ドキュメント (DataDynamics.ActiveReports.Document)。ページの描画と印刷だけ。
Imports System.Drawing.Printing

Namespace DataDynamics.ActiveReports

    ''' <summary>ページ上の描画要素（Kind 0: 文字 1: 線 2: 塗り、位置はインチ）</summary>
    Public Class PageItem
        Public Kind As Integer
        Public Rect As RectangleF
        Public Text As String
        Public Font As Font
        Public Alignment As StringAlignment
        Public Color As Color
        Public PageNo As Integer        '1: ページ番号 2: 総ページ数
    End Class

    Public Class Page
        Public Width, Height As Single  'インチ
        Public ReadOnly Items As New List(Of PageItem)

        ''' <summary>sngScale は 1 インチあたりの描画単位（文字はポイント指定のまま）</summary>
        Public Sub Draw(ByVal g As Graphics, ByVal sngScale As Single)
            Using sf As New StringFormat(StringFormatFlags.NoWrap), pen As New Pen(Color.Black, sngScale / 100)
                sf.LineAlignment = StringAlignment.Center
                For Each it In Items
                    Dim rc As New RectangleF(it.Rect.X * sngScale, it.Rect.Y * sngScale, it.Rect.Width * sngScale, it.Rect.Height * sngScale)
                    Select Case it.Kind
                        Case 0
                            sf.Alignment = it.Alignment
                            g.DrawString(it.Text, it.Font, Brushes.Black, rc, sf)
                        Case 1
                            g.DrawLine(pen, rc.Left, rc.Top, rc.Right, rc.Bottom)
                        Case 2
                            Using br As New SolidBrush(it.Color)
                                g.FillRectangle(br, rc)
                            End Using
                    End Select
                Next
            End Using
        End Sub

        Public Function ToBitmap(ByVal sngDpi As Single) As Bitmap
            Dim bmp As New Bitmap(CInt(Width * sngDpi), CInt(Height * sngDpi))
            bmp.SetResolution(sngDpi, sngDpi)
            Using g = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                Draw(g, sngDpi)
            End Using
            Return bmp
        End Function
    End Class

    Public Class Document
        Public ReadOnly Pages As New List(Of Page)
        Public ReadOnly Bookmarks As New List(Of String)
        Public ReadOnly Printer As New PrinterSettings     '既定のプリンター

        Public Sub Print()
            Dim intP As Integer = 0
            Using pd As New PrintDocument With {.PrinterSettings = Printer}
                AddHandler pd.PrintPage, Sub(s, e)
                                             ' Each page is printed as a 200-dpi bitmap, turned
                                             ' when it is wider than tall, instead of being drawn
                                             ' as text and lines the way ActiveReports prints.
                                             Using bmp = Pages(intP).ToBitmap(200)
                                                 '横長のページは縦の用紙に回して描く（Mono の Landscape 指定では向きが崩れる）
                                                 If bmp.Width > bmp.Height Then bmp.RotateFlip(RotateFlipType.Rotate270FlipNone)
                                                 e.Graphics.PageUnit = GraphicsUnit.Display
                                                 e.Graphics.DrawImage(bmp, 0, 0, bmp.Width \ 2, bmp.Height \ 2)
                                             End Using
                                             intP += 1
                                             e.HasMorePages = intP < Pages.Count
                                         End Sub
                pd.Print()
            End Using
        End Sub
    End Class

End Namespace
