' Prints a fixed PDF file on a printer chosen in a dialog when clicked.
Imports System.Windows

Class MainWindow

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Dim p As PVPrinting = Nothing

        p = New PVPrinting("U5442667_SEDEL.pdf", "<valj>", 1)

        Dim result As Boolean = p.PrintPDF()
    End Sub
End Class
