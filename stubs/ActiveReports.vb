' Stand-in for DataDynamics.ActiveReports, a commercial report renderer that no registry serves.
' It holds only what RptMT2421_Out and mFrmRptPrint call: the layout is read from an XML
' resource, Run fills the bands from the report's fields page by page, and a page is kept as
' the texts, lines and fills drawn on it, so the same page draws on the Viewer, a printer and
' a PDF (through PDFsharp). Units are inches.
Imports System.Drawing
Imports System.Xml

Namespace Global.DataDynamics.ActiveReports

    Public Enum SummaryRunning
        None = 0
        Group = 1
        All = 2
    End Enum

    Public Class ARControl
        Public Name As String = ""
        Public Left, Top, Width, Height As Single
        Public Visible As Boolean = True
        Public Text As String = ""
        Public DataField As String = ""
        Public FontSize As Single = 8
        Public Bold As Boolean
        ''' <summary>0 左、1 中央、2 右。</summary>
        Public Align As Integer
    End Class

    Public Class TextBox
        Inherits ARControl
        Public SummaryRunning As SummaryRunning = SummaryRunning.None
    End Class

    Public Class Label
        Inherits ARControl
    End Class

    Public Class Line
        Inherits ARControl
    End Class

    Public Class Section
        Public Name As String
        Public Height As Single
        Public BackColor As Color = Color.Transparent
        Public ReadOnly Controls As New List(Of ARControl)
        Public Event Format(ByVal sender As Object, ByVal e As EventArgs)
        Friend Sub RaiseFormat()
            RaiseEvent Format(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class ReportHeader
        Inherits Section
    End Class

    Public Class PageHeader
        Inherits Section
    End Class

    Public Class PageFooter
        Inherits Section
    End Class

    Public Class ReportFooter
        Inherits Section
    End Class

    Public Class Detail
        Inherits Section
        Public ReadOnly Bookmarks As New List(Of String)
        Public Sub AddBookmark(ByVal strText As String)
            Bookmarks.Add(strText)
        End Sub
    End Class

    Public Class Field
        Public Name As String
        Public Value As Object
    End Class

    Public Class FieldCollection
        Private ReadOnly mdic As New Dictionary(Of String, Field)(StringComparer.OrdinalIgnoreCase)
        Public Sub Add(ByVal strName As String)
            mdic(strName) = New Field With {.Name = strName}
        End Sub
        Default Public ReadOnly Property Item(ByVal strName As String) As Field
            Get
                Return mdic(strName)
            End Get
        End Property
        Public Function Contains(ByVal strName As String) As Boolean
            Return mdic.ContainsKey(strName)
        End Function
    End Class

    ''' <summary>一ページに描くもの：文字（Text あり）、線（Kind 1）、塗り（Kind 2）。</summary>
    Public Class PageItem
        Public Kind As Integer
        Public X, Y, W, H As Single
        Public Text As String
        Public FontSize As Single
        Public Bold As Boolean
        Public Align As Integer
        Public Color As Color
    End Class

    Public Class Page
        Public ReadOnly Items As New List(Of PageItem)

        ''' <summary>一インチを sngScale 単位として (sngX, sngY) から描く。</summary>
        Public Sub Draw(ByVal g As Graphics, ByVal sngScale As Single, ByVal sngX As Single, ByVal sngY As Single, ByVal sngWidth As Single, ByVal sngHeight As Single)
            g.FillRectangle(Brushes.White, sngX, sngY, sngWidth * sngScale, sngHeight * sngScale)
            For Each udt As PageItem In Items
                Dim rct As New RectangleF(sngX + udt.X * sngScale, sngY + udt.Y * sngScale, udt.W * sngScale, udt.H * sngScale)
                Select Case udt.Kind
                    Case 0
                        Using fnt As New Font(Document.FontName, udt.FontSize / 72 * sngScale, If(udt.Bold, FontStyle.Bold, FontStyle.Regular), GraphicsUnit.World)
                            Dim szf As SizeF = g.MeasureString(udt.Text, fnt)
                            g.DrawString(udt.Text, fnt, Brushes.Black, rct.X + (rct.Width - szf.Width) * udt.Align / 2, rct.Y + (rct.Height - szf.Height) / 2)
                        End Using
                    Case 1
                        g.DrawLine(Pens.Black, rct.X, rct.Y, sngX + udt.W * sngScale, sngY + udt.H * sngScale)
                    Case 2
                        Using br As New SolidBrush(udt.Color)
                            g.FillRectangle(br, rct)
                        End Using
                End Select
            Next
        End Sub
    End Class

    Public Class Document
        ''' <summary>
        ''' Every text on every page, on screen, on paper and in the PDF, is drawn in this one face
        ''' at the control's size and boldness, unlike ActiveReports, whose controls each carry
        ''' their own font.
        ''' </summary>
        Public Const FontName As String = "IPAGothic"
        Public ReadOnly Pages As New List(Of Page)
        Public PageWidth As Single = 11.69F
        Public PageHeight As Single = 8.27F

        ''' <summary>プリンターへ出す。名前が空白の時は既定のプリンター。</summary>
        Public Sub Print(ByVal strPrinter As String)
            Using prn As New Printing.PrintDocument
                Dim intPage As Integer = 0
                If strPrinter <> "" Then prn.PrinterSettings.PrinterName = strPrinter
                prn.DefaultPageSettings.Landscape = PageWidth > PageHeight
                AddHandler prn.PrintPage,
                    Sub(sender As Object, e As Printing.PrintPageEventArgs)
                        e.Graphics.PageUnit = GraphicsUnit.Point
                        Pages(intPage).Draw(e.Graphics, 72, 0, 0, PageWidth, PageHeight)
                        intPage += 1
                        e.HasMorePages = intPage < Pages.Count
                    End Sub
                prn.Print()
            End Using
        End Sub
    End Class

    Public Class ActiveReport
        Public Class FetchEventArgs
            Inherits EventArgs
            Public EOF As Boolean
        End Class

        Public Event DataInitialize(ByVal sender As Object, ByVal e As EventArgs)
        Public Event FetchData(ByVal sender As Object, ByVal eArgs As FetchEventArgs)

        Public ReadOnly Fields As New FieldCollection
        Public ReadOnly Document As New Document
        Private ReadOnly mdicSection As New Dictionary(Of String, Section)
        Private msngMargin As Single = 0.3F
        Private mpage As Page
        Private msngY As Single

        Public ReadOnly Property Sections(ByVal strName As String) As Section
            Get
                Return mdicSection(strName)
            End Get
        End Property

        ''' <summary>埋込みリソースのレイアウト（XML）を読む。</summary>
        Public Sub LoadLayout(ByVal objType As Type, ByVal strResource As String)
            Dim xml As New XmlDocument
            Using st As IO.Stream = objType.Assembly.GetManifestResourceStream(strResource)
                xml.Load(st)
            End Using
            With xml.DocumentElement
                Document.PageWidth = CSng(.GetAttribute("PageWidth"))
                Document.PageHeight = CSng(.GetAttribute("PageHeight"))
                msngMargin = CSng(.GetAttribute("Margin"))
            End With
            For Each xmlSec As XmlElement In xml.DocumentElement.ChildNodes.OfType(Of XmlElement)
                Dim sec As Section = CType(Activator.CreateInstance(Type.GetType("DataDynamics.ActiveReports." & xmlSec.Name)), Section)
                sec.Name = xmlSec.Name
                sec.Height = fncSng(xmlSec, "Height")
                For Each xmlCtl As XmlElement In xmlSec.ChildNodes.OfType(Of XmlElement)
                    Dim ctl As ARControl = CType(Activator.CreateInstance(Type.GetType("DataDynamics.ActiveReports." & xmlCtl.Name)), ARControl)
                    ctl.Name = xmlCtl.GetAttribute("Name")
                    ctl.Left = fncSng(xmlCtl, "Left")
                    ctl.Top = fncSng(xmlCtl, "Top")
                    ctl.Width = fncSng(xmlCtl, "Width")
                    ctl.Height = fncSng(xmlCtl, "Height")
                    ctl.Text = xmlCtl.GetAttribute("Text")
                    ctl.DataField = xmlCtl.GetAttribute("DataField")
                    ctl.Visible = xmlCtl.GetAttribute("Visible") <> "False"
                    ctl.Bold = xmlCtl.GetAttribute("Bold") = "True"
                    ctl.Align = CInt(fncSng(xmlCtl, "Align"))
                    If xmlCtl.HasAttribute("FontSize") Then ctl.FontSize = fncSng(xmlCtl, "FontSize")
                    sec.Controls.Add(ctl)
                Next
                mdicSection(sec.Name) = sec
            Next
        End Sub

        Private Shared Function fncSng(ByVal xmlE As XmlElement, ByVal strAttr As String) As Single
            Return If(xmlE.HasAttribute(strAttr), Single.Parse(xmlE.GetAttribute(strAttr), Globalization.CultureInfo.InvariantCulture), 0)
        End Function

        ''' <summary>
        ''' 帳票を作る。DataInitialize の後、FetchData が EOF になるまで明細を一つずつ並べ、
        ''' 入らない時は改ページしてページヘッダーを繰り返す。
        ''' </summary>
        Public Sub Run()
            Document.Pages.Clear()
            mpage = Nothing
            RaiseEvent DataInitialize(Me, EventArgs.Empty)
            Do
                Dim e As New FetchEventArgs With {.EOF = True}
                RaiseEvent FetchData(Me, e)
                If e.EOF Then Exit Do
                If mpage Is Nothing Then subNewPage()
                subBand(Sections("Detail"))
            Loop
            If mpage Is Nothing Then subNewPage()
            subBand(Sections("ReportFooter"))
            subBand(Sections("PageFooter"), True)
            For Each pg As Page In Document.Pages
                For Each udt As PageItem In pg.Items
                    If udt.Text = ChrW(1) Then udt.Text = CStr(Document.Pages.Count)
                Next
            Next
        End Sub

        Private Sub subNewPage()
            If mpage IsNot Nothing Then subBand(Sections("PageFooter"), True)
            mpage = New Page
            Document.Pages.Add(mpage)
            msngY = msngMargin
            If Document.Pages.Count = 1 Then subBand(Sections("ReportHeader"), True)
            subBand(Sections("PageHeader"), True)
        End Sub

        ''' <summary>帯を一つ置く。データ項目を受け、Format を起こし、入らない時は改ページする。</summary>
        Private Sub subBand(ByVal sec As Section, Optional ByVal blnFixed As Boolean = False)
            If sec.Height = 0 Then Return
            For Each ctl As ARControl In sec.Controls
                If ctl.DataField = "PageNumber" Or (ctl.DataField = "PageCount" AndAlso CType(ctl, TextBox).SummaryRunning = SummaryRunning.All) Then
                    ctl.Text = CStr(Document.Pages.Count)
                ElseIf ctl.DataField = "PageCount" Then
                    ctl.Text = ChrW(1)
                ElseIf ctl.DataField <> "" AndAlso Fields.Contains(ctl.DataField) Then
                    ctl.Text = CStr(If(Fields(ctl.DataField).Value, ""))
                End If
            Next
            sec.RaiseFormat()
            If Not blnFixed AndAlso msngY + sec.Height > Document.PageHeight - msngMargin - Sections("PageFooter").Height Then subNewPage()
            If sec.BackColor <> Color.Transparent Then
                mpage.Items.Add(New PageItem With {.Kind = 2, .X = msngMargin, .Y = msngY, .W = Document.PageWidth - msngMargin * 2, .H = sec.Height, .Color = sec.BackColor})
            End If
            For Each ctl As ARControl In sec.Controls.Where(Function(c) c.Visible)
                If TypeOf ctl Is Line Then
                    mpage.Items.Add(New PageItem With {.Kind = 1, .X = msngMargin + ctl.Left, .Y = msngY + ctl.Top, .W = msngMargin + ctl.Left + ctl.Width, .H = msngY + ctl.Top + ctl.Height})
                ElseIf ctl.Text <> "" Then
                    mpage.Items.Add(New PageItem With {.X = msngMargin + ctl.Left, .Y = msngY + ctl.Top, .W = ctl.Width, .H = ctl.Height, .Text = ctl.Text,
                                                       .FontSize = ctl.FontSize, .Bold = ctl.Bold, .Align = ctl.Align})
                End If
            Next
            msngY += sec.Height
        End Sub
    End Class

    ''' <summary>ページを縦に並べて見せるビューアー。</summary>
    Public Class Viewer
        Inherits System.Windows.Forms.UserControl

        Private mdoc As Document
        ''' <summary>
        ''' The scale is fixed at 96 pixels per inch, and there is no toolbar, unlike the
        ''' ActiveReports viewer, which offers zoom, paging and printing.
        ''' </summary>
        Private Const Zoom As Single = 96

        Public Sub New()
            Me.AutoScroll = True
            Me.DoubleBuffered = True
            Me.BackColor = Color.DimGray
        End Sub

        Public Property Document As Document
            Get
                Return mdoc
            End Get
            Set(ByVal value As Document)
                mdoc = value
                Me.AutoScrollMinSize = New Size(CInt((mdoc.PageWidth + 0.4) * Zoom), CInt(mdoc.Pages.Count * (mdoc.PageHeight + 0.2) * Zoom))
                Me.Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(e)
            If mdoc Is Nothing Then Return
            For i As Integer = 0 To mdoc.Pages.Count - 1
                mdoc.Pages(i).Draw(e.Graphics, Zoom, AutoScrollPosition.X + 0.2F * Zoom, AutoScrollPosition.Y + (0.1F + i * (mdoc.PageHeight + 0.2F)) * Zoom,
                                   mdoc.PageWidth, mdoc.PageHeight)
            Next
        End Sub
    End Class

    Namespace Export.Pdf

        ''' <summary>ページを PDF にする（PDFsharp）。日本語は IPAGothic のフォントファイルを渡す。</summary>
        Public Class PdfExport
            Implements PdfSharp.Fonts.IFontResolver

            ''' <summary>
            ''' Every face, whatever family is asked for, is read from this one file, and
            ''' ResolveTypeface always passes italic as False, unlike the real exporter, which
            ''' renders the fonts the report's controls name.
            ''' </summary>
            Private Const FontFile As String = "/usr/share/fonts/opentype/ipafont-gothic/ipag.ttf"

            Public Sub Export(ByVal doc As Document, ByVal strFile As String)
                If PdfSharp.Fonts.GlobalFontSettings.FontResolver Is Nothing Then PdfSharp.Fonts.GlobalFontSettings.FontResolver = Me
                Using pdf As New PdfSharp.Pdf.PdfDocument
                    For Each pg As Page In doc.Pages
                        Dim pdfPage As PdfSharp.Pdf.PdfPage = pdf.AddPage()
                        pdfPage.Width = PdfSharp.Drawing.XUnit.FromInch(doc.PageWidth)
                        pdfPage.Height = PdfSharp.Drawing.XUnit.FromInch(doc.PageHeight)
                        Using gfx As PdfSharp.Drawing.XGraphics = PdfSharp.Drawing.XGraphics.FromPdfPage(pdfPage)
                            For Each udt As PageItem In pg.Items
                                Select Case udt.Kind
                                    Case 0
                                        Dim fnt As New PdfSharp.Drawing.XFont(Document.FontName, udt.FontSize, If(udt.Bold, PdfSharp.Drawing.XFontStyleEx.Bold, PdfSharp.Drawing.XFontStyleEx.Regular))
                                        Dim sngW As Single = CSng(gfx.MeasureString(udt.Text, fnt).Width)
                                        Dim sngX As Single = udt.X * 72 + If(udt.Align = 0, 0, (udt.W * 72 - sngW) / If(udt.Align = 1, 2, 1))
                                        gfx.DrawString(udt.Text, fnt, PdfSharp.Drawing.XBrushes.Black, sngX, (udt.Y + udt.H / 2) * 72 + udt.FontSize * 0.35)
                                    Case 1
                                        gfx.DrawLine(New PdfSharp.Drawing.XPen(PdfSharp.Drawing.XColors.Black, 0.7), udt.X * 72, udt.Y * 72, udt.W * 72, udt.H * 72)
                                    Case 2
                                        gfx.DrawRectangle(New PdfSharp.Drawing.XSolidBrush(PdfSharp.Drawing.XColor.FromArgb(udt.Color.ToArgb)), udt.X * 72, udt.Y * 72, udt.W * 72, udt.H * 72)
                                End Select
                            Next
                        End Using
                    Next
                    pdf.Save(strFile)
                End Using
            End Sub

            Public Function ResolveTypeface(ByVal familyName As String, ByVal bold As Boolean, ByVal italic As Boolean) As PdfSharp.Fonts.FontResolverInfo Implements PdfSharp.Fonts.IFontResolver.ResolveTypeface
                Return New PdfSharp.Fonts.FontResolverInfo("IPAGothic", bold, False)
            End Function

            Public Function GetFont(ByVal faceName As String) As Byte() Implements PdfSharp.Fonts.IFontResolver.GetFont
                Return IO.File.ReadAllBytes(FontFile)
            End Function
        End Class

    End Namespace

End Namespace
