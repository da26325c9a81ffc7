' Stand-in for the ActiveReports preview control (not the product): shows a SectionDocument's pages
' as pictures, one at a time, with previous / next page buttons.

Namespace DataDynamics.ActiveReports

    Public Class Viewer
        Inherits UserControl

        Private WithEvents btnPrev As New Button With {.Text = "前頁", .Width = 80, .Dock = DockStyle.Left}
        Private WithEvents btnNext As New Button With {.Text = "次頁", .Width = 80, .Dock = DockStyle.Left}
        Private lblPage As New System.Windows.Forms.Label With {.Width = 120, .Dock = DockStyle.Left, .TextAlign = ContentAlignment.MiddleCenter}
        Private pnlTool As New Panel With {.Height = 30, .Dock = DockStyle.Top}
        Private pnlPage As New Panel With {.AutoScroll = True, .Dock = DockStyle.Fill, .BackColor = Color.DimGray}
        Private picPage As New PictureBox With {.SizeMode = PictureBoxSizeMode.AutoSize, .Location = New Point(10, 10)}
        Private mdoc As SectionDocument
        ''' <summary>Index of the page shown.</summary>
        Public PageIndex As Integer

        Public Sub New()
            ' The toolbar holds only previous and next page buttons, while the real ActiveReports
            ' viewer's toolbar also offers printing and zoom.
            pnlTool.Controls.AddRange(New Control() {lblPage, btnNext, btnPrev})
            pnlPage.Controls.Add(picPage)
            Controls.AddRange(New Control() {pnlPage, pnlTool})
        End Sub

        Public Property Document As SectionDocument
            Get
                Return mdoc
            End Get
            Set(ByVal value As SectionDocument)
                mdoc = value
                subShow(0)
            End Set
        End Property

        Private Sub subShow(ByVal intPage As Integer)
            PageIndex = intPage
            picPage.Image = If(mdoc.Pages.Count = 0, Nothing, mdoc.RenderPage(intPage, 96))
            lblPage.Text = (intPage + 1) & " / " & mdoc.Pages.Count
            btnPrev.Enabled = intPage > 0
            btnNext.Enabled = intPage < mdoc.Pages.Count - 1
        End Sub

        Private Sub btnPrev_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPrev.Click
            subShow(PageIndex - 1)
        End Sub

        Private Sub btnNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNext.Click
            subShow(PageIndex + 1)
        End Sub
    End Class

End Namespace
