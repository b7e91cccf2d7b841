' 代替: ActiveReports の PDF 出力 (DataDynamics.ActiveReports.Export.Pdf.PdfExport)。各ページを JPEG 画像にして最小限の PDF に書く。
Imports System.Globalization
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Text

Namespace DataDynamics.ActiveReports.Export.Pdf

    Public Class PdfExport

        Public Sub Export(ByVal doc As Document, ByVal strFile As String)
            Const C_DPI As Single = 150
            Dim lstPos As New List(Of Long)
            Using fs As New FileStream(strFile, FileMode.Create)
                Dim subW = Sub(s As String)
                               Dim b = Encoding.ASCII.GetBytes(s)
                               fs.Write(b, 0, b.Length)
                           End Sub
                Dim subObj = Sub(s As String)
                                 lstPos.Add(fs.Position)
                                 subW(lstPos.Count & " 0 obj" & vbLf & s & vbLf)
                             End Sub
                'オブジェクト: 1 カタログ 2 ページ一覧、ページ k ごとに 3+3k ページ 4+3k 内容 5+3k 画像
                subW("%PDF-1.4" & vbLf)
                subObj("<< /Type /Catalog /Pages 2 0 R >>" & vbLf & "endobj")
                subObj("<< /Type /Pages /Count " & doc.Pages.Count & " /Kids [" &
                       String.Join(" ", doc.Pages.Select(Function(p, k) (3 + 3 * k) & " 0 R")) & "] >>" & vbLf & "endobj")
                For k = 0 To doc.Pages.Count - 1
                    Dim strW = (doc.Pages(k).Width * 72).ToString("0.##", CultureInfo.InvariantCulture)
                    Dim strH = (doc.Pages(k).Height * 72).ToString("0.##", CultureInfo.InvariantCulture)
                    Dim strCnt = "q " & strW & " 0 0 " & strH & " 0 0 cm /Im0 Do Q"
                    subObj("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 " & strW & " " & strH & "] /Resources << /XObject << /Im0 " &
                           (5 + 3 * k) & " 0 R >> >> /Contents " & (4 + 3 * k) & " 0 R >>" & vbLf & "endobj")
                    subObj("<< /Length " & strCnt.Length & " >>" & vbLf & "stream" & vbLf & strCnt & vbLf & "endstream" & vbLf & "endobj")
                    ' Every page becomes a 150-dpi JPEG, so the PDF has no selectable text or
                    ' bookmarks. The ActiveReports PDF export writes text and lines as PDF
                    ' content.
                    Using bmp = doc.Pages(k).ToBitmap(C_DPI), ms As New MemoryStream
                        bmp.Save(ms, ImageFormat.Jpeg)
                        subObj("<< /Type /XObject /Subtype /Image /Width " & bmp.Width & " /Height " & bmp.Height &
                               " /ColorSpace /DeviceRGB /BitsPerComponent 8 /Filter /DCTDecode /Length " & ms.Length & " >>" & vbLf & "stream")
                        ms.WriteTo(fs)
                        subW(vbLf & "endstream" & vbLf & "endobj" & vbLf)
                    End Using
                Next
                Dim lngXref = fs.Position
                subW("xref" & vbLf & "0 " & (lstPos.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
                For Each lngPos In lstPos
                    subW(lngPos.ToString("0000000000") & " 00000 n " & vbLf)
                Next
                subW("trailer" & vbLf & "<< /Size " & (lstPos.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & lngXref & vbLf & "%%EOF" & vbLf)
            End Using
        End Sub

    End Class

End Namespace
