' 代替: ActiveReports のプレビュー画面 (DataDynamics.ActiveReports.Viewer.Viewer)。ページを縦に並べて表示するだけ。
Imports System.Windows.Forms

Namespace DataDynamics.ActiveReports.Viewer

    ''' <summary>
    ''' Stacks each document page, drawn as a 96-dpi image, down a scrolling panel.
    ''' </summary>
    Public Class Viewer
        Inherits Panel

        Private mDocument As Document

        Public Sub New()
            AutoScroll = True
            BackColor = Color.DimGray
        End Sub

        Public Property Document As Document
            Get
                Return mDocument
            End Get
            Set(ByVal value As Document)
                mDocument = value
                Controls.Clear()
                Dim intY As Integer = 8
                For Each pg In value.Pages
                    Dim pic As New PictureBox With {.Image = pg.ToBitmap(96), .SizeMode = PictureBoxSizeMode.AutoSize, .Location = New Point(8, intY)}
                    Controls.Add(pic)
                    intY += pic.Height + 8
                Next
            End Set
        End Property
    End Class

End Namespace
