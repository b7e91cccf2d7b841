''' <summary>ファンクションキー部（F1～F12・Shift+F1～F12、メッセージ、プログレスバー）</summary>
Public Class mCntFP
    Inherits UserControl

    ''' <summary>
    ''' Index 0 is cleared by mcntFP_Init but no label displays it; keys 1 to 24 map to labels 1 to
    ''' 24.
    ''' </summary>
    Public mcntFPintF_FUNC(24) As Boolean       '1-12:F1～F12 13-24:Shift+F1～F12 の使用可否
    Public mcntFPstrL_NAME(24) As String
    Public mcntFPstrB_NAME(24) As String
    Public mcntFPcolBColor(24) As Color
    Public mcntFPcolFColor(24) As Color
    Public mcntFPstrMsg As String
    Public mcntFPintPbar(1) As Integer          '0:最大値 1:現在値

    ''' <summary>使用可能なキーがクリックされた（キー番号）</summary>
    Public Event mcntFP_Click(ByVal intKey As Integer)

    ''' <summary>
    ''' Element 0 is never created and stays Nothing.
    ''' </summary>
    Private mlblKey(24) As Label
    Private mlblMsg As New Label
    Private mpbr As New ProgressBar

    Public Sub New()
        Me.Height = 110
        For i As Integer = 1 To 24
            ' Two rows of 12 with an 83-pixel pitch. Key 13 (Shift+F1) lands at column 0, row 1,
            ' which is (4, 40). Tag stores the key number that subKey_Click reads back.
            mlblKey(i) = New Label With {.BorderStyle = BorderStyle.Fixed3D, .TextAlign = ContentAlignment.MiddleCenter, .Tag = i,
                                         .Location = New Point(4 + ((i - 1) Mod 12) * 83, 4 + ((i - 1) \ 12) * 36), .Size = New Size(80, 34)}
            AddHandler mlblKey(i).Click, AddressOf subKey_Click
            Me.Controls.Add(mlblKey(i))
        Next
        mlblMsg.Location = New Point(4, 80)
        mlblMsg.Size = New Size(700, 24)
        mlblMsg.BorderStyle = BorderStyle.Fixed3D
        mpbr.Location = New Point(710, 80)
        mpbr.Size = New Size(290, 24)
        Me.Controls.Add(mlblMsg)
        Me.Controls.Add(mpbr)
    End Sub

    ''' <summary>
    ''' Only resets the arrays. The screen changes only after cntsubFP_Disp is called with 1, 5 or
    ''' 6.
    ''' </summary>
    Public Sub mcntFP_Init()
        For i As Integer = 0 To 24
            mcntFPintF_FUNC(i) = False
            mcntFPstrL_NAME(i) = ""
            mcntFPstrB_NAME(i) = ""
            mcntFPcolBColor(i) = SystemColors.Control
            mcntFPcolFColor(i) = Color.Black
        Next
        mcntFPstrMsg = ""
        mcntFPintPbar(0) = 0
        mcntFPintPbar(1) = 0
    End Sub

    ''' <summary>1:キー再表示 5:メッセージ表示 6:プログレスバー表示</summary>
    Public Sub cntsubFP_Disp(ByVal intNo As Integer)
        ' Any other number does nothing.
        Select Case intNo
            Case 1
                For i As Integer = 1 To 24
                    mlblKey(i).Text = mcntFPstrL_NAME(i) & vbCrLf & mcntFPstrB_NAME(i)
                    mlblKey(i).BackColor = mcntFPcolBColor(i)
                    mlblKey(i).ForeColor = mcntFPcolFColor(i)
                    mlblKey(i).Enabled = mcntFPintF_FUNC(i)
                Next
            Case 5
                mlblMsg.Text = mcntFPstrMsg
                ' Refresh repaints at once, so the message appears even while the UI thread is
                ' busy in a long loop.
                mlblMsg.Refresh()
            Case 6
                ' Maximum is set before Value so the clamp uses the new maximum, because an
                ' out-of-range Value would throw. A negative maximum becomes 0, and with maximum
                ' 100 a current value of 150 shows as 100.
                mpbr.Maximum = Math.Max(mcntFPintPbar(0), 0)
                mpbr.Value = Math.Max(Math.Min(mcntFPintPbar(1), mpbr.Maximum), 0)
                mpbr.Refresh()
        End Select
    End Sub

    Private Sub subKey_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim intKey As Integer = CInt(CType(sender, Label).Tag)
        ' The flag is checked again at click time, so a key that is disabled in the array but not
        ' yet redisplayed raises no event.
        If mcntFPintF_FUNC(intKey) Then RaiseEvent mcntFP_Click(intKey)
    End Sub
End Class
