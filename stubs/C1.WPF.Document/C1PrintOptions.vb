' Part of the stand-in for C1.WPF.Document (see C1PdfDocumentSource.vb).
Imports System.Printing

Public Class C1PrintOptions
    Public Property PrintQueue As PrintQueue
    Public Property PrintTicket As PrintTicket
    Public Property OutputRange As OutputRange
End Class

''' <summary>
''' The pages to print, counted from 1.
''' </summary>
Public Class OutputRange
    Friend ReadOnly FromPage As Integer
    Friend ReadOnly ToPage As Integer

    Public Sub New(ByVal fromPage As Integer, ByVal toPage As Integer)
        Me.FromPage = fromPage
        Me.ToPage = toPage
    End Sub
End Class
