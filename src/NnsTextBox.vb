Namespace NnsTextBox
    ''' <summary>入力をShift_JISのバイト数で制限するテキストボックス（入力・貼り付けとも超える分は受け付けない）</summary>
    Public Class NnsTextBox
        Inherits TextBox

        Private Shared ReadOnly Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        ''' <summary>
        ''' Last accepted text, restored when an edit goes over the limit.
        ''' </summary>
        Private mstrOldText As String = ""
        Private mintOldStart As Integer

        ''' <summary>入力できる最大バイト数（0以下は制限なし）</summary>
        Public Property MaxByte As Integer

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            ' The caret position before the key is kept so it can be put back after a rollback.
            mintOldStart = Me.SelectionStart
            MyBase.OnKeyDown(e)
        End Sub

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            ' The count is in Shift_JIS bytes, so full-width characters count 2 and half-width 1;
            ' MaxByte 4 holds two full-width characters.
            If MaxByte > 0 AndAlso Shift_JIS.GetByteCount(Me.Text) > MaxByte Then
                '制限を超えた入力は取り消す
                Me.Text = mstrOldText
                Me.SelectionStart = Math.Min(mintOldStart, Me.Text.Length)
                Return
            End If
            mstrOldText = Me.Text
            ' The base TextChanged is raised only for text that fits the limit.
            MyBase.OnTextChanged(e)
        End Sub
    End Class
End Namespace
