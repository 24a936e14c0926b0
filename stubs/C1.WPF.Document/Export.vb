' Part of the stand-in for C1.WPF.Document (see C1PdfDocumentSource.vb).
Namespace Export

    Public Class ExportFilter
        Public Property FileName As String
    End Class

    ''' <summary>
    ''' Only PDF export is offered, and C1PdfDocumentSource.Export writes the loaded PDF as it is.
    ''' </summary>
    Public Class ExportProvider
        Public Shared ReadOnly PdfExportProvider As New ExportProvider

        Public Function NewExporter() As ExportFilter
            Return New ExportFilter
        End Function
    End Class
End Namespace
