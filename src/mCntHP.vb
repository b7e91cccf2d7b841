''' <summary>画面ヘッダー部（タイトル・名称・バージョン・店舗・端末・担当者・プリンター）</summary>
Public Class mCntHP
    Inherits UserControl

    ''' <summary>
    ''' Labels 9 and 10 have zero size, so text stored in those slots never shows.
    ''' </summary>
    Public mcntHP_NAME(11) As String            '0:タイトル 1:名称 2:バージョン 3-8:店舗・端末・担当者 11:プリンター
    Private mlblNAME(11) As Label

    Public Sub New()
        Me.BackColor = Color.AliceBlue
        Me.Height = 100
        '表示位置（X, Y, 幅）
        Dim intPos(,) As Integer = {{250, 8, 500}, {8, 8, 240}, {800, 8, 190}, {8, 60, 80}, {88, 60, 70}, {170, 60, 80}, {250, 60, 70},
                                     {330, 60, 70}, {400, 60, 80}, {0, 0, 0}, {0, 0, 0}, {600, 60, 390}}
        ' Row i of intPos gives the X position, Y position and width of label i; every label's
        ' height starts at 24.
        For i As Integer = 0 To 11
            mlblNAME(i) = New Label With {.Location = New Point(intPos(i, 0), intPos(i, 1)), .Size = New Size(intPos(i, 2), 24), .AutoSize = False}
            Me.Controls.Add(mlblNAME(i))
        Next
        mlblNAME(0).Font = New Font(Me.Font.FontFamily, 18, FontStyle.Bold)
        ' The title grows to 40 pixels to fit its 18-point bold font.
        mlblNAME(0).Height = 40
        mlblNAME(0).TextAlign = ContentAlignment.MiddleCenter
        mlblNAME(2).TextAlign = ContentAlignment.TopRight
        mlblNAME(11).TextAlign = ContentAlignment.TopRight
    End Sub

    Public Sub mcntHP_Init()
        For i As Integer = 0 To 11
            mcntHP_NAME(i) = ""
        Next
        ' After changing mcntHP_NAME later, mcntHP_Disp must be called again for the labels to
        ' change.
        mcntHP_Disp()
    End Sub

    Public Sub mcntHP_Disp()
        For i As Integer = 0 To 11
            mlblNAME(i).Text = mcntHP_NAME(i)
        Next
    End Sub
End Class
