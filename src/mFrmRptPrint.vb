''' <summary>
''' 帳票出力画面。表示されたときにプリントSEQを進めて帳票を作成し、gintPrintType により
''' 1: プレビュー（閉じるまで表示） 2: 即印字 3: PDF 出力（mstrCSV_Write_File_Name）を行う。
''' </summary>
Public Class mFrmRptPrint
    Inherits System.Windows.Forms.Form

    Public mRpt As RptTS0807_Out
    Private mViewer As New DataDynamics.ActiveReports.Viewer.Viewer With {.Dock = DockStyle.Fill}

    Public Sub New()
        Me.Text = gHeaderTitle
        Me.Size = New Size(1200, 860)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Controls.Add(mViewer)
    End Sub

    ''' <summary>
    ''' All the work runs in Shown, after the form is visible. For print types 2 and 3 the form
    ''' closes again straight away.
    ''' </summary>
    Private Sub mFrmRptPrint_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        'プリントSEQ（999 の次は 1）
        With gobjCommDB
            ' For example 999 becomes 1 and 5 becomes 6. The new number is stored before the
            ' report is created and run.
            .mintPrintSEQ_999 = If(.mintPrintSEQ_999 >= 999, 1, .mintPrintSEQ_999 + 1)
            .Xml初期設定.XmlPrintNo = CStr(.mintPrintSEQ_999)
        End With

        mRpt = New RptTS0807_Out
        ' Run lays out every page before any of the output branches below.
        mRpt.Run()

        ' Any other gintPrintType leaves the viewer empty and the form open.
        Select Case gintPrintType
            Case 1  'プレビュー
                mViewer.Document = mRpt.Document
            Case 2  '即印字（プリンター名が空なら既定のプリンター）
                If gstrPrinterNm <> "" Then mRpt.Document.Printer.PrinterName = gstrPrinterNm
                mRpt.Document.Print()
                Me.Close()
            Case 3  'PDF
                Dim pdf As New DataDynamics.ActiveReports.Export.Pdf.PdfExport
                ' The PDF path comes from gobjCommDB.mstrCSV_Write_File_Name, which must be set
                ' before this form is shown.
                pdf.Export(mRpt.Document, gobjCommDB.mstrCSV_Write_File_Name)
                Me.Close()
        End Select

    End Sub
End Class
