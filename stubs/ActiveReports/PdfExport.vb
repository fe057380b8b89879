' Stand-in for the reporting product's API (DataDynamics.ActiveReports.Export.Pdf): PDF export,
' handed on to PDFsharp 6 with Debian's IPA Gothic font embedded.
Imports System.IO
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf

Namespace DataDynamics.ActiveReports.Export.Pdf

    ''' <summary>
    ''' Writes a Document's pages to a PDF file through PDFsharp, sizing each PDF page in points
    ''' from the report page and letting each control draw itself. Unless all seven permission flags
    ''' are set, a random owner password guards the withheld permissions. Every font resolves to one
    ''' IPA Gothic file read from disk.
    ''' </summary>
    <Flags()> Public Enum PdfPermissions
        None = 0
        AllowPrinting = 1
        AllowModifyContents = 2
        AllowCopy = 4
        AllowModifyAnnotations = 8
        AllowFillIn = 16
        AllowScreenReaders = 32
        AllowAssembly = 64
    End Enum

    Public Class PdfSecurity
        Public Property Permissions As PdfPermissions = PdfExport.AllPermissions
    End Class

    Public Class PdfExport
        Inherits System.ComponentModel.Component
        Friend Const AllPermissions As PdfPermissions = CType(127, PdfPermissions)

        Public ReadOnly Property Security As New PdfSecurity

        Public Sub Export(ByVal document As Document, ByVal fileName As String)
            subPdf出力(document, fileName, 1, document.Pages.Count, Security.Permissions)
        End Sub

        ''' <summary>Writes pages intFrom to intTo (1 based). A withheld permission takes effect
        ''' through an owner password nobody knows (PDFsharp has no screen-reader flag of its own;
        ''' it follows AllowCopy).</summary>
        Friend Shared Sub subPdf出力(ByVal doc As Document, ByVal strFile As String, ByVal intFrom As Integer, ByVal intTo As Integer, ByVal perm As PdfPermissions)
            If GlobalFontSettings.FontResolver Is Nothing Then GlobalFontSettings.FontResolver = New IPAFontResolver
            Using pdf As New PdfDocument
                For i As Integer = intFrom To intTo
                    Dim pg As Page = doc.Pages(i - 1)
                    Dim pp As PdfPage = pdf.AddPage()
                    pp.Width = XUnit.FromPoint(pg.Width)
                    pp.Height = XUnit.FromPoint(pg.Height)
                    Using g As XGraphics = XGraphics.FromPdfPage(pp)
                        For Each c As ReportControl In pg.Items
                            c.Draw(g)
                        Next
                    End Using
                Next
                If perm <> AllPermissions Then
                    With pdf.SecuritySettings
                        .OwnerPassword = Guid.NewGuid().ToString()
                        .PermitPrint = perm.HasFlag(PdfPermissions.AllowPrinting)
                        .PermitFullQualityPrint = .PermitPrint
                        .PermitModifyDocument = perm.HasFlag(PdfPermissions.AllowModifyContents)
                        .PermitExtractContent = perm.HasFlag(PdfPermissions.AllowCopy)
                        .PermitAnnotations = perm.HasFlag(PdfPermissions.AllowModifyAnnotations)
                        .PermitFormsFill = perm.HasFlag(PdfPermissions.AllowFillIn)
                        .PermitAssembleDocument = perm.HasFlag(PdfPermissions.AllowAssembly)
                    End With
                End If
                pdf.Save(strFile)
            End Using
        End Sub
    End Class

    ''' <summary>Every face is IPA Gothic (bold simulated).</summary>
    Friend Class IPAFontResolver
        Implements IFontResolver
        Private Const mstrFontFile As String = "/usr/share/fonts/opentype/ipafont-gothic/ipag.ttf"

        Public Function ResolveTypeface(ByVal familyName As String, ByVal bold As Boolean, ByVal italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Return New FontResolverInfo("IPAGothic", bold, italic)
        End Function

        Public Function GetFont(ByVal faceName As String) As Byte() Implements IFontResolver.GetFont
            Return File.ReadAllBytes(mstrFontFile)
        End Function
    End Class

End Namespace
