' Prints a PDF that a constructor loads into a C1PdfDocumentSource. PrintPDF first resolves
' Skrivare to a print queue: null, empty or "<standard>" means the default printer, "<valj>" opens
' a print dialog, a name starting with "\\" is split into server and queue, and any other name is
' a local queue. It then fills the print ticket, optionally exports an archive copy, prints, and
' checks the queue for paper or door problems, returning False with a message on failure.
Imports C1.WPF.Document
Imports C1.WPF.Document.Export 'Viktig för att Export ska fungera
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Drawing.Printing
Imports System.Printing
Imports System.Collections.Generic
Public Class PVPrinting

    ''' <summary>
    ''' The constructors are the only code that loads this document source; the ticket is replaced
    ''' by the dialog's ticket when "&lt;valj&gt;" is used.
    ''' </summary>
    Dim pds As New C1PdfDocumentSource
    Dim po = New C1PrintOptions
    Dim pt As New PrintTicket
    Dim printerQ As PrintQueue = Nothing
    Private _isLandscape As Boolean
    Public Property IsLandscape As Boolean
        Get
            Return _isLandscape
        End Get
        Set(value As Boolean)
            _isLandscape = value
        End Set
    End Property
    ''' <summary>
    ''' PrintPDF reads this dialog's page range later, so a user page range can take effect only if
    ''' the dialog was shown.
    ''' </summary>
    Private pdialog As New PrintDialog

    Private _skrivare As String

    Public Property Skrivare() As String
        Get
            Return _skrivare
        End Get

        Set(ByVal value As String)
            _skrivare = value
        End Set
    End Property
    ''' <summary>
    ''' Zero leaves the ticket's input bin unchanged; positive values are cast straight to InputBin.
    ''' </summary>
    Private _skrivareFack As Integer = 0

    Public Property SkrivareFack() As Integer
        Get
            Return _skrivareFack
        End Get

        Set(ByVal value As Integer)
            _skrivareFack = value
        End Set
    End Property
    Private _antal As Integer = 1

    Public Property AntalKopior() As Integer
        Get
            Return _antal
        End Get

        Set(ByVal value As Integer)
            _antal = value
        End Set
    End Property
    Private _arkivmapp As String
    Public Property Arkivmapp() As String
        Get

            If Not IsNothing(_arkivmapp) Then

                ' The getter rewrites the stored value, so "C:\arkiv" becomes "C:\arkiv\" before
                ' Filnamn is appended; Nothing skips the archive export.
                _arkivmapp = IIf(_arkivmapp.EndsWith("\"), _arkivmapp, _arkivmapp & "\")
            End If
            Return _arkivmapp

        End Get

        Set(ByVal value As String)
            _arkivmapp = value
        End Set
    End Property
    Private _filnamn As String = ""

    Public Property Filnamn() As String
        Get
            Return _filnamn
        End Get

        Set(ByVal value As String)
            _filnamn = value
        End Set
    End Property
    Public Sub New()

    End Sub
    Public Sub New(ByVal pdfStream As Stream)
        pds.LoadFromStream(pdfStream)

    End Sub
    Public Sub New(ByVal pdfFilePath As String)
        pds.LoadFromFile(pdfFilePath)

    End Sub
    Public Sub New(ByVal pdfStream As Stream, printer As String, iAntal As Integer)
        pds.LoadFromStream(pdfStream)
        Me.Skrivare = printer
        Me.AntalKopior = iAntal

    End Sub
    Public Sub New(ByVal pdfFilePath As String, printer As String, iAntal As Integer)
        pds.LoadFromFile(pdfFilePath)
        Me.Skrivare = printer
        Me.AntalKopior = iAntal


    End Sub
    ''' <summary>
    ''' Skriver ut den PDF som laddats i ConstructorMetoderna
    ''' </summary>
    Public Function PrintPDF() As Boolean

        ' Null, empty or "<standard>" in any letter case all select the default printer; for null
        ' the OrElse short-circuits, so Length is never read on Nothing.
        If Not (Not IsNothing(Skrivare) AndAlso Skrivare.ToLower <> "<standard>") OrElse Skrivare.Length = 0 Then
            Dim s = New System.Drawing.Printing.PrinterSettings
            Me.Skrivare = s.PrinterName
        End If
        Try
            If Skrivare.ToLower = "<valj>" Then
                With pdialog
                    .MaxPage = pds.PageCount
                    .UserPageRangeEnabled = True
                    If .ShowDialog().GetValueOrDefault Then
                        printerQ = .PrintQueue
                        pt = .PrintTicket
                    Else

                        ' Cancelling returns the default False without any message.
                        Exit Function

                    End If

                End With

            ElseIf Skrivare.StartsWith("\\") Then


                ' For "\\srv\queue" the last backslash is at position 6, so the server is "\\srv"
                ' and GetFileName gives the queue "queue".
                Dim sServer = Left(Skrivare, InStrRev(Skrivare, "\") - 1)

                printerQ = New PrintQueue(New PrintServer(sServer), Path.GetFileName(Skrivare))

            Else

                printerQ = New PrintQueue( _
                    New LocalPrintServer(), Me.Skrivare)

            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("{0} ({1})", "Skrivare ej giltig!", Skrivare), "Error", MessageBoxButton.OK, MessageBoxImage.Error)
            Return False
        End Try

        ' The dialog ticket already holds the user's copy count, so AntalKopior applies only to
        ' named printers.
        If Skrivare.ToLower <> "<valj>" Then
            pt.CopyCount = AntalKopior
        End If
        If SkrivareFack > 0 Then
            pt.InputBin = CType(SkrivareFack, InputBin)
        End If


        ' Media size always comes from the queue's default, even over a size picked in the dialog.
        pt.PageMediaSize = (printerQ.DefaultPrintTicket.PageMediaSize)
        If IsLandscape Then
            pt.PageOrientation = PageOrientation.Landscape

        End If
        pt.PageBorderless = PageBorderless.Borderless


        po.PrintQueue = printerQ
        po.PrintTicket = pt

        If pdialog.PageRangeSelection = PageRangeSelection.UserPages Then

            po.OutputRange = New OutputRange(pdialog.PageRange.PageFrom, pdialog.PageRange.PageTo)
        End If

        Dim exporter As ExportFilter = ExportProvider.PdfExportProvider.NewExporter

        Try
            ' Export and print share one Try, so a failed archive export also stops printing.
            If Not IsNothing(Arkivmapp) Then
                exporter.FileName = Arkivmapp & Filnamn

                pds.Export(exporter)
            End If
            pds.Print(po)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButton.OK, MessageBoxImage.Error)
            Return False
        End Try

        ' Status is read after the job is submitted, so a problem yields False even though
        ' printing started.
        Dim statusText As String = checkPrinterQue(printerQ)

        If statusText.Length > 0 Then

            MessageBox.Show(String.Format("{0}, {1}", "Kontrollera skrivare", statusText), String.Format("Skrivarproblem {0}", Me.Skrivare), MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Checks run in priority order: jam or paper problem, then out of paper, then open door; an
    ''' empty string means none was found.
    ''' </summary>
    Private Function checkPrinterQue(ByVal pq As PrintQueue) As String
        Dim statusText As String = ""

        If pq.HasPaperProblem Or pq.IsPaperJammed Then
            statusText = "Papperstrassel."
        ElseIf pq.IsOutOfPaper Then
            statusText = "Papper är slut."
        ElseIf pq.IsDoorOpened Then
            statusText = "Skrivare har en öppen lucka."
        End If

        Return statusText

    End Function
End Class
