' Stand-in for ComponentOne's C1.WPF.Document, which no registry here serves. It holds only the
' members that PVPrinting calls: it keeps the loaded PDF, hands page count and page images on to
' PDFtoImage, and prints the pages through WPF's own printing.
Imports System.IO
Imports System.Printing
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media.Imaging
Imports C1.WPF.Document.Export

Public Class C1PdfDocumentSource

    Private Const Dpi As Integer = 300
    Private _pdf As Byte()

    Public Sub LoadFromFile(ByVal path As String)
        _pdf = File.ReadAllBytes(path)
    End Sub

    Public Sub LoadFromStream(ByVal stream As Stream)
        Dim ms As New MemoryStream
        stream.CopyTo(ms)
        _pdf = ms.ToArray
    End Sub

    Public ReadOnly Property PageCount() As Integer
        Get
            Return PDFtoImage.Conversion.GetPageCount(_pdf)
        End Get
    End Property

    ''' <summary>
    ''' Writes the loaded PDF, as it is, to the filter's file.
    ''' </summary>
    Public Sub Export(ByVal filter As ExportFilter)
        File.WriteAllBytes(filter.FileName, _pdf)
    End Sub

    ''' <summary>
    ''' Prints the pages of OutputRange, or every page when it is Nothing, as one job to the
    ''' options' queue with the options' ticket.
    ''' </summary>
    Public Sub Print(ByVal options As C1PrintOptions)
        Dim fromPage As Integer = 1
        Dim toPage As Integer = PageCount
        If Not IsNothing(options.OutputRange) Then
            fromPage = options.OutputRange.FromPage
            toPage = options.OutputRange.ToPage
        End If

        Dim doc As New FixedDocument
        For pageNo As Integer = fromPage To toPage
            Dim png As New MemoryStream
            PDFtoImage.Conversion.SavePng(png, _pdf, pageNo - 1, options:=New PDFtoImage.RenderOptions(Dpi:=Dpi))
            png.Position = 0

            Dim bmp As New BitmapImage
            bmp.BeginInit()
            bmp.CacheOption = BitmapCacheOption.OnLoad
            bmp.StreamSource = png
            bmp.EndInit()

            Dim page As New FixedPage With {.Width = bmp.PixelWidth * 96 / Dpi, .Height = bmp.PixelHeight * 96 / Dpi}
            page.Children.Add(New Image With {.Source = bmp, .Width = page.Width, .Height = page.Height})
            doc.Pages.Add(New PageContent With {.Child = page})
        Next

        PrintQueue.CreateXpsDocumentWriter(options.PrintQueue).Write(doc, options.PrintTicket)
    End Sub
End Class
