' 代替: ActiveReports のセクションとコントロール (DataDynamics.ActiveReports)。このプロジェクトが呼ぶ分だけ。
Namespace DataDynamics.ActiveReports

    Public Enum SummaryRunning
        None
        Group
        All
    End Enum

    ''' <summary>
    ''' Only None, SubTotal and PageCount exist here; the ActiveReports SummaryType also has
    ''' GrandTotal and PageTotal.
    ''' </summary>
    Public Enum SummaryType
        None
        SubTotal
        PageCount
    End Enum

#Region "セクション"
    Public Class Section
        Public Name As String
        Public Height As Single
        Public Visible As Boolean = True
        Public BackColor As Color
        Public ReadOnly Controls As New List(Of ARControl)
        Friend mRpt As ActiveReport

        Public Event Format(ByVal sender As Object, ByVal e As EventArgs)

        Public Sub AddBookmark(ByVal strText As String)
            mRpt.Document.Bookmarks.Add(strText)
        End Sub

        Friend Sub subFormat()
            RaiseEvent Format(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class PageHeader
        Inherits Section
    End Class

    Public Class GroupHeader
        Inherits Section
        Public DataField As String = ""         '改グループのキー
        ''' <summary>
        ''' This is a Boolean here, where ActiveReports uses a NewPage enum with values such as
        ''' Before and After.
        ''' </summary>
        Public NewPage As Boolean               '改グループで改ページ
        Public RepeatOnPage As Boolean          '改ページ毎に再出力
    End Class

    Public Class Detail
        Inherits Section
    End Class

    Public Class GroupFooter
        Inherits Section
    End Class

    Public Class PageFooter
        Inherits Section
    End Class
#End Region

#Region "コントロール"
    Public Class ARControl
        Public Name As String
        Public Left, Top, Width, Height As Single
        Public Visible As Boolean = True
        Public Text As String = ""
        Public DataField As String = ""
        Public Font As Font
        Public Alignment As StringAlignment
    End Class

    Public Class Label
        Inherits ARControl
    End Class

    Public Class TextBox
        Inherits ARControl
        Public SummaryType As SummaryType
        Public SummaryRunning As SummaryRunning
        Public OutputFormat As String = ""
    End Class

    ''' <summary>(Left,Top) から (Left+Width,Top+Height) への線</summary>
    Public Class Line
        Inherits ARControl
    End Class
#End Region

End Namespace
