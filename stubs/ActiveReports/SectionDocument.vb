' Stand-in for the ActiveReports document (not the product): the pages a report run made, as text
' items, lines and filled rectangles in inches, drawn by one routine (subDrawPage) to the preview, to
' the printer stand-in and to PDF (PDFsharp with the Debian IPA Gothic font). There is no printer
' here: Print writes each job as <program folder>/PRINT/<printer or "default">_<yyyyMMddHHmmssfff>.pdf.
Imports System.IO
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf

Namespace DataDynamics.ActiveReports

    ''' <summary>One thing printed on a page. Kind: "Text", "Line" (from X,Y to X+W,Y+H) or
    ''' "Rect" (filled with Color).</summary>
    Public Class PageItem
        Public Kind As String
        Public X, Y, W, H As Single
        Public Text As String
        Public FontSize As Single
        Public Bold As Boolean
        Public Alignment As String
        Public Color As Color
        ''' <summary>"PageNumber" or "PageCount" when the text is filled in at paging.</summary>
        Public SummaryType As String
        Friend Function fncClone() As PageItem
            Return CType(MemberwiseClone(), PageItem)
        End Function
    End Class

    Public Class Page
        Public ReadOnly Items As New List(Of PageItem)
    End Class

    Public Class Bookmark
        Public Label As String
        Public PageIndex As Integer
    End Class

    ''' <summary>What one formatted section prints, relative to its top left.</summary>
    Friend Class Band
        Friend sngHeight As Single
        Friend lstItem As New List(Of PageItem)
        Friend lstBookmark As List(Of String)

        Friend Sub New(ByVal sec As Section, ByVal sngWidth As Single)
            sngHeight = sec.Height
            lstBookmark = New List(Of String)(sec.mlstBookmark)
            sec.mlstBookmark.Clear()
            If sec.BackColor.A > 0 Then
                lstItem.Add(New PageItem With {.Kind = "Rect", .W = sngWidth, .H = sngHeight, .Color = sec.BackColor})
            End If
            For Each ctl As ARControl In sec.Controls
                Dim lin As Line = TryCast(ctl, Line)
                If lin IsNot Nothing Then
                    If lin.Visible AndAlso lin.Y1 < sngHeight Then
                        lstItem.Add(New PageItem With {.Kind = "Line", .X = lin.X1, .Y = lin.Y1, .W = lin.X2 - lin.X1, .H = lin.Y2 - lin.Y1})
                    End If
                ElseIf ctl.Visible AndAlso ctl.Top < sngHeight Then
                    lstItem.Add(New PageItem With {.Kind = "Text", .X = ctl.Left, .Y = ctl.Top, .W = ctl.Width, .H = ctl.Height,
                        .Text = ctl.Text & "", .FontSize = ctl.FontSize, .Bold = ctl.Bold, .Alignment = ctl.Alignment, .SummaryType = ctl.SummaryType})
                End If
            Next
        End Sub
    End Class

    Public Class SectionDocument
        ' Page size and margins in inches (from the layout's root).
        Public PageWidth As Single = 8.27
        Public PageHeight As Single = 11.69
        Public MarginLeft, MarginRight, MarginTop, MarginBottom As Single
        Public ReadOnly Pages As New List(Of Page)
        Public ReadOnly Bookmarks As New List(Of Bookmark)

        Private mbandPageHeader, mbandPageFooter, mbandRepeat As Band
        Private msngY As Single
        Private mblnBody As Boolean

        Friend Sub subStart(ByVal bandPageHeader As Band, ByVal bandPageFooter As Band)
            Pages.Clear()
            Bookmarks.Clear()
            mbandPageHeader = bandPageHeader
            mbandPageFooter = bandPageFooter
            mbandRepeat = Nothing
        End Sub

        ''' <summary>
        ''' Puts a band on the current page, or on a new one when it does not fit or when
        ''' blnNewPage asks for it (a page already holding other bands). A band with blnRepeat
        ''' is printed again at the top of every following page until the next such band.
        ''' </summary>
        Friend Sub subAdd(ByVal band As Band, ByVal blnNewPage As Boolean, ByVal blnRepeat As Boolean)
            If band Is Nothing OrElse (band.sngHeight = 0 AndAlso band.lstItem.Count = 0) Then Exit Sub
            If blnRepeat Then mbandRepeat = Nothing
            If Pages.Count = 0 OrElse (blnNewPage AndAlso mblnBody) OrElse msngY + band.sngHeight > fncBodyBottom() Then
                subNewPage()
            End If
            subPut(band)
            If blnRepeat Then mbandRepeat = band Else mblnBody = True
        End Sub

        Private Function fncBodyBottom() As Single
            Return PageHeight - MarginBottom - If(mbandPageFooter Is Nothing, 0, mbandPageFooter.sngHeight)
        End Function

        Private Sub subNewPage()
            Pages.Add(New Page)
            mblnBody = False
            If mbandPageFooter IsNot Nothing Then
                msngY = PageHeight - MarginBottom - mbandPageFooter.sngHeight
                subPut(mbandPageFooter)
            End If
            msngY = MarginTop
            If mbandPageHeader IsNot Nothing Then subPut(mbandPageHeader)
            If mbandRepeat IsNot Nothing Then subPut(mbandRepeat)
        End Sub

        Private Sub subPut(ByVal band As Band)
            Dim pg As Page = Pages(Pages.Count - 1)
            For Each itm As PageItem In band.lstItem
                Dim itmNew As PageItem = itm.fncClone()
                itmNew.X += MarginLeft
                itmNew.Y += msngY
                If itm.SummaryType = "PageNumber" Then itmNew.Text = CStr(Pages.Count)
                pg.Items.Add(itmNew)
            Next
            For Each strMark As String In band.lstBookmark
                Bookmarks.Add(New Bookmark With {.Label = strMark, .PageIndex = Pages.Count - 1})
            Next
            msngY += band.sngHeight
        End Sub

        Friend Sub subFinish()
            For Each pg As Page In Pages
                For Each itm As PageItem In pg.Items
                    If itm.SummaryType = "PageCount" Then itm.Text = CStr(Pages.Count)
                Next
            Next
        End Sub

        ''' <summary>
        ''' The one draw routine: puts page intPage's items, in points, on a canvas (the PDF page or
        ''' the preview picture).
        ''' </summary>
        Friend Sub subDrawPage(ByVal intPage As Integer, ByVal cnv As PageCanvas)
            For Each itm As PageItem In Pages(intPage).Items
                Select Case itm.Kind
                    Case "Rect"
                        cnv.subRect(itm.X * 72, itm.Y * 72, itm.W * 72, itm.H * 72, itm.Color)
                    Case "Line"
                        cnv.subLine(itm.X * 72, itm.Y * 72, (itm.X + itm.W) * 72, (itm.Y + itm.H) * 72)
                    Case "Text"
                        cnv.subText(itm.Text, itm.FontSize, itm.Bold, itm.X * 72, itm.Y * 72, itm.W * 72, itm.H * 72, itm.Alignment)
                End Select
            Next
        End Sub

        ''' <summary>Writes every page to a PDF file.</summary>
        Public Sub ExportPdf(ByVal fileName As String)
            IpaFontResolver.subSet()
            Using pdf As New PdfDocument
                For intI As Integer = 0 To Pages.Count - 1
                    Dim pdfPage As PdfPage = pdf.AddPage()
                    pdfPage.Width = XUnit.FromInch(PageWidth)
                    pdfPage.Height = XUnit.FromInch(PageHeight)
                    Using gfx As XGraphics = XGraphics.FromPdfPage(pdfPage)
                        subDrawPage(intI, New PdfCanvas With {.gfx = gfx})
                    End Using
                Next
                pdf.Save(fileName)
            End Using
        End Sub

        ''' <summary>Printer stand-in: writes the job as a PDF into the PRINT folder of the program.</summary>
        Public Sub Print(ByVal printerName As String)
            Dim strDir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PRINT")
            Dim strName As String = If(printerName = "", "default", printerName)
            For Each chr As Char In Path.GetInvalidFileNameChars() & "\"
                strName = strName.Replace(chr, "_"c)
            Next
            Directory.CreateDirectory(strDir)
            ExportPdf(Path.Combine(strDir, strName & "_" & Now.ToString("yyyyMMddHHmmssfff") & ".pdf"))
        End Sub

        ''' <summary>Page intPage as a picture at intDpi dots per inch, for the preview.</summary>
        Public Function RenderPage(ByVal intPage As Integer, ByVal intDpi As Integer) As Bitmap
            Dim bmp As New Bitmap(CInt(PageWidth * intDpi), CInt(PageHeight * intDpi))
            bmp.SetResolution(intDpi, intDpi)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                subDrawPage(intPage, New GdiCanvas With {.g = g, .sngK = intDpi / 72.0F})
            End Using
            Return bmp
        End Function
    End Class

    ''' <summary>What subDrawPage draws on; units are points.</summary>
    Friend MustInherit Class PageCanvas
        Friend MustOverride Sub subRect(ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single, ByVal col As Color)
        Friend MustOverride Sub subLine(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single)
        Friend MustOverride Sub subText(ByVal str As String, ByVal sngSize As Single, ByVal blnBold As Boolean, ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single, ByVal strAlign As String)
    End Class

    Friend Class PdfCanvas
        Inherits PageCanvas
        Friend gfx As XGraphics
        Friend Overrides Sub subRect(ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single, ByVal col As Color)
            gfx.DrawRectangle(New XSolidBrush(XColor.FromArgb(col.ToArgb)), x, y, w, h)
        End Sub
        Friend Overrides Sub subLine(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single)
            gfx.DrawLine(New XPen(XColors.Black, 0.7), x1, y1, x2, y2)
        End Sub
        Friend Overrides Sub subText(ByVal str As String, ByVal sngSize As Single, ByVal blnBold As Boolean, ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single, ByVal strAlign As String)
            Dim fnt As New XFont(IpaFontResolver.FamilyName, sngSize, If(blnBold, XFontStyle.Bold, XFontStyle.Regular), New XPdfFontOptions(PdfFontEncoding.Unicode))
            Dim fmt As XStringFormat = If(strAlign = "Right", XStringFormats.CenterRight, If(strAlign = "Center", XStringFormats.Center, XStringFormats.CenterLeft))
            gfx.DrawString(str, fnt, XBrushes.Black, New XRect(x, y, w, h), fmt)
        End Sub
    End Class

    Friend Class GdiCanvas
        Inherits PageCanvas
        Friend g As Graphics
        ' Pixels per point (libgdiplus lays text out wrongly with PageUnit Point).
        Friend sngK As Single
        Friend Overrides Sub subRect(ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single, ByVal col As Color)
            Using brs As New SolidBrush(col)
                g.FillRectangle(brs, x * sngK, y * sngK, w * sngK, h * sngK)
            End Using
        End Sub
        Friend Overrides Sub subLine(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single)
            Using pen As New Pen(Color.Black, 0.7F * sngK)
                g.DrawLine(pen, x1 * sngK, y1 * sngK, x2 * sngK, y2 * sngK)
            End Using
        End Sub
        Friend Overrides Sub subText(ByVal str As String, ByVal sngSize As Single, ByVal blnBold As Boolean, ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single, ByVal strAlign As String)
            Using fnt As New Font(IpaFontResolver.FamilyName, sngSize, If(blnBold, FontStyle.Bold, FontStyle.Regular), GraphicsUnit.Point),
                  fmt As New StringFormat(StringFormatFlags.NoWrap)
                fmt.Alignment = If(strAlign = "Right", StringAlignment.Far, If(strAlign = "Center", StringAlignment.Center, StringAlignment.Near))
                fmt.LineAlignment = StringAlignment.Center
                ' A box three times as tall, centred alike: libgdiplus drops a line taller than its box.
                g.DrawString(str, fnt, Brushes.Black, New RectangleF(x * sngK, (y - h) * sngK, w * sngK, h * 3 * sngK), fmt)
            End Using
        End Sub
    End Class

    ''' <summary>PDFsharp font resolver: every family is the Debian IPA Gothic TrueType font.</summary>
    Friend Class IpaFontResolver
        Implements IFontResolver
        Friend Const FamilyName As String = "IPAGothic"
        Friend Const FontFile As String = "/usr/share/fonts/opentype/ipafont-gothic/ipag.ttf"
        Private Shared mblnSet As Boolean

        Friend Shared Sub subSet()
            If mblnSet Then Exit Sub
            GlobalFontSettings.FontResolver = New IpaFontResolver
            mblnSet = True
        End Sub

        Public Function ResolveTypeface(ByVal familyName As String, ByVal isBold As Boolean, ByVal isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Return New FontResolverInfo(IpaFontResolver.FamilyName, isBold, isItalic)
        End Function

        Public Function GetFont(ByVal faceName As String) As Byte() Implements IFontResolver.GetFont
            Return File.ReadAllBytes(FontFile)
        End Function
    End Class

End Namespace
