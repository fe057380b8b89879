' Stand-in for the reporting product's API (DataDynamics.ActiveReports): the report base class,
' a plain engine (sections of text controls and lines laid out on pages) and the document it
' fills. Units are points (1/72 inch).
Imports System.IO
Imports PdfSharp.Drawing

Namespace DataDynamics.ActiveReports

    ''' <summary>A report: page header, detail and page footer sections. Run lays one detail per
    ''' record (FetchData) on as many pages as needed.</summary>
    Public Class ActiveReport
        ''' <summary>Text tokens replaced when a page is laid out.</summary>
        Public Const PageNumberToken As String = "{PageNumber}"
        Public Const TotalPagesToken As String = "{TotalPages}"

        Public ReadOnly Property Document As New Document
        Public ReadOnly Property PageHeader As New Section
        Public ReadOnly Property Detail As New Section
        Public ReadOnly Property PageFooter As New Section
        Public Property PageWidth As Single = 595.3F      'A4 縦
        Public Property PageHeight As Single = 841.9F
        Public Property Margin As Single = 20

        ''' <summary>Puts record intIndex (0 based) into the detail controls; False when there are
        ''' no more records.</summary>
        Protected Overridable Function FetchData(ByVal intIndex As Integer) As Boolean
            Return False
        End Function

        Public Sub Run()
            Run(False)
        End Sub

        ''' <summary>Lays out the whole report at once (the engine is always synchronous, so
        ''' syncDocument changes nothing) and then tells the viewers showing the document.</summary>
        Public Sub Run(ByVal syncDocument As Boolean)
            Dim pg As Page = Nothing
            Dim y As Single
            Dim i As Integer = 0
            Document.Pages.Clear()
            Do
                Dim bln有 As Boolean = FetchData(i)
                If pg Is Nothing OrElse (bln有 AndAlso y + Detail.Height > PageHeight - Margin - PageFooter.Height) Then
                    pg = New Page(PageWidth, PageHeight)
                    Document.Pages.Add(pg)
                    subPlace(pg, PageHeader, Margin)
                    subPlace(pg, PageFooter, PageHeight - Margin - PageFooter.Height)
                    y = Margin + PageHeader.Height
                End If
                If Not bln有 Then Exit Do
                subPlace(pg, Detail, y)
                y += Detail.Height
                i += 1
            Loop
            For Each p As Page In Document.Pages
                For Each t As TextBox In p.Items.OfType(Of TextBox)()
                    t.Text = t.Text.Replace(TotalPagesToken, Document.Pages.Count.ToString)
                Next
            Next
            Document.subChanged()
        End Sub

        Private Sub subPlace(ByVal pg As Page, ByVal sec As Section, ByVal y As Single)
            For Each c As ReportControl In sec.Controls
                Dim n As ReportControl = c.fncCopy(Margin, y)
                If TypeOf n Is TextBox Then
                    With CType(n, TextBox)
                        .Text = (.Text & "").Replace(PageNumberToken, Document.Pages.Count.ToString)
                    End With
                End If
                pg.Items.Add(n)
            Next
        End Sub
    End Class

    Public Class Section
        Public Property Height As Single
        Public ReadOnly Property Controls As New List(Of ReportControl)
    End Class

    ''' <summary>A control placed in a section, position relative to the section.</summary>
    Public MustInherit Class ReportControl
        Public Property Left As Single
        Public Property Top As Single
        Public Property Width As Single
        Public Property Height As Single

        Friend Function fncCopy(ByVal dx As Single, ByVal dy As Single) As ReportControl
            Dim c As ReportControl = CType(MemberwiseClone(), ReportControl)
            c.Left += dx
            c.Top += dy
            Return c
        End Function

        Friend MustOverride Sub Draw(ByVal g As Graphics)
        Friend MustOverride Sub Draw(ByVal g As XGraphics)
    End Class

    ''' <summary>One line of text in its box, vertically centred, clipped to the box.</summary>
    Public Class TextBox
        Inherits ReportControl
        Public Const FontName As String = "IPAGothic"
        Public Property Text As String = ""
        Public Property FontSize As Single = 9
        Public Property Bold As Boolean
        Public Property Alignment As StringAlignment = StringAlignment.Near

        Friend Overrides Sub Draw(ByVal g As Graphics)
            Using f As New Font(FontName, FontSize, If(Bold, FontStyle.Bold, FontStyle.Regular), GraphicsUnit.World),
                  sf As New StringFormat(StringFormatFlags.NoWrap) With {.Alignment = Alignment, .LineAlignment = StringAlignment.Center}
                g.DrawString(Text, f, Brushes.Black, New RectangleF(Left, Top, Width, Height), sf)
            End Using
        End Sub

        Friend Overrides Sub Draw(ByVal g As XGraphics)
            Dim r As New XRect(Left, Top, Width, Height)
            Dim st As XGraphicsState = g.Save()
            g.IntersectClip(r)
            g.DrawString(Text, New XFont(FontName, FontSize, If(Bold, XFontStyleEx.Bold, XFontStyleEx.Regular), New XPdfFontOptions(PdfSharp.Pdf.PdfFontEncoding.Unicode)),
                         XBrushes.Black, r, New XStringFormat With {.Alignment = CType(Alignment, XStringAlignment), .LineAlignment = XLineAlignment.Center})
            g.Restore(st)
        End Sub
    End Class

    ''' <summary>A straight line from (Left, Top) to (Left + Width, Top + Height).</summary>
    Public Class Line
        Inherits ReportControl
        Public Property LineWeight As Single = 0.5F

        Friend Overrides Sub Draw(ByVal g As Graphics)
            Using p As New Pen(Color.Black, LineWeight)
                g.DrawLine(p, Left, Top, Left + Width, Top + Height)
            End Using
        End Sub

        Friend Overrides Sub Draw(ByVal g As XGraphics)
            g.DrawLine(New XPen(XColors.Black, LineWeight), Left, Top, Left + Width, Top + Height)
        End Sub
    End Class

    Public Class Page
        Public ReadOnly Property Width As Single
        Public ReadOnly Property Height As Single
        Public ReadOnly Property Items As New List(Of ReportControl)

        Public Sub New(ByVal sngWidth As Single, ByVal sngHeight As Single)
            Width = sngWidth
            Height = sngHeight
        End Sub

        ''' <summary>Draws the page in points at the graphics' current transform.</summary>
        Friend Sub Draw(ByVal g As Graphics)
            g.FillRectangle(Brushes.White, 0, 0, Width, Height)
            For Each c As ReportControl In Items
                c.Draw(g)
            Next
        End Sub
    End Class

    ''' <summary>The pages of a run report; prints as a PDF into the spool folder.</summary>
    Public Class Document
        Public ReadOnly Property Pages As New List(Of Page)
        Public ReadOnly Property Printer As New Printer
        Friend Event Changed As EventHandler

        Friend Sub subChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        ''' <summary>There is no printer device here: the job is written as a PDF file named
        ''' yyyyMMddHHmmssfff[_printer].pdf into the folder BK2401_SPOOL names (else the temp
        ''' folder). The print dialog, when asked for, can cancel or choose a page range. The status
        ''' dialog and the printing thread are not needed for a file and are ignored.</summary>
        Public Sub Print(ByVal showPrintDialog As Boolean, ByVal showStatusDialog As Boolean, ByVal usePrintingThread As Boolean)
            If showPrintDialog Then
                Using dlg As New PrintDialog With {.Document = Printer, .AllowSomePages = True}
                    If dlg.ShowDialog() <> DialogResult.OK Then Exit Sub
                End Using
            End If
            Dim intFrom As Integer = 1
            Dim intTo As Integer = Pages.Count
            With Printer.PrinterSettings
                If .PrintRange = Drawing.Printing.PrintRange.SomePages Then
                    intFrom = Math.Max(1, .FromPage)
                    intTo = Math.Min(Pages.Count, .ToPage)
                End If
            End With
            Dim strDir As String = Environment.GetEnvironmentVariable("BK2401_SPOOL")
            If String.IsNullOrEmpty(strDir) Then strDir = Path.GetTempPath()
            Directory.CreateDirectory(strDir)
            Dim strName As String = Now.ToString("yyyyMMddHHmmssfff")
            If Printer.PrinterName <> "" Then strName &= "_" & Printer.PrinterName
            For Each c As Char In Path.GetInvalidFileNameChars()
                strName = strName.Replace(c, "_"c)
            Next
            Export.Pdf.PdfExport.subPdf出力(Me, Path.Combine(strDir, strName & ".pdf"), intFrom, intTo, Export.Pdf.PdfExport.AllPermissions)
        End Sub
    End Class

    ''' <summary>The print settings. PrinterName is kept apart from PrinterSettings.PrinterName,
    ''' which throws under Mono for a printer that is not installed.</summary>
    Public Class Printer
        Inherits System.Drawing.Printing.PrintDocument
        Private mstrPrinterName As String = ""

        Public Property PrinterName As String
            Get
                Return If(mstrPrinterName <> "", mstrPrinterName, PrinterSettings.PrinterName & "")
            End Get
            Set(ByVal value As String)
                mstrPrinterName = value & ""
            End Set
        End Property
    End Class

End Namespace
