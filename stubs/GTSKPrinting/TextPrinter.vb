' Writes each print request as a text file, named after the request, in the printer connection's
' PRINT\OUT folder: its header fields, then each field's position and text, with every copy
' counted as printed. Init, ConfigureAndTest and GetStatus succeed only while that folder exists,
' and Cancel deletes the file.
Imports System.IO
Imports GDevice

''' <summary>
''' Stand-in for a ticket printer: each request becomes a text file PRINT\OUT\&lt;request file&gt;.txt of
''' the printer's machine, holding the ticket's fields.
''' </summary>
Public Class TextPrinter
    Inherits GPrinterDriver

    Public Sub New(ByVal printer As GPrinter)
        MyBase.New(printer)
    End Sub

    Private ReadOnly Property Folder() As String
        Get
            Return (Printer.Connection & "\PRINT\OUT").Replace("\"c, Path.DirectorySeparatorChar)
        End Get
    End Property

    Private Function TicketFile(ByVal request As GRequest) As String
        Return Path.Combine(Folder, request.BuildFileName() & ".txt")
    End Function

    Public Overrides Function Init(ByVal bBatch As Boolean, ByRef errorMsg As String) As Boolean
        If ConfigureAndTest() Then Return True
        errorMsg = "No printer " & If(Printer Is Nothing, "", Printer.PrinterName)
        Return False
    End Function

    Public Overrides Function ConfigureAndTest() As Boolean
        Return Printer IsNot Nothing AndAlso Directory.Exists(Folder)
    End Function

    Public Overrides Function GetStatus() As ERequestStatus
        Return If(ConfigureAndTest(), ERequestStatus.ERSSuccess, ERequestStatus.ERSPrinterNotFound)
    End Function

    ''' <summary>Writes the ticket; StringToPrint gets its text.</summary>
    Public Overrides Function Edit(ByVal Request As GRequest, ByRef StringToPrint As String) As ERequestStatus
        Dim t As New Text.StringBuilder
        t.AppendLine("Printer: " & Printer.PrinterName & " (" & Printer.PrinterType.Label & ")")
        t.AppendLine("Company: " & Request.CompanyCode.Value)
        t.AppendLine("Request: " & Request.Code.Value)
        t.AppendLine("Cash desk: " & Request.CashDeskCode.Value)
        t.AppendLine("Format: " & Request.PrintingFormatCode.Value)
        t.AppendLine("Ticket: " & Request.TicketCode.Value)
        t.AppendLine("Paper source: " & GDevI().FindPaperSourceLabel(Request.PaperSource))
        t.AppendLine("Valid: " & Request.StartValidityDate.Value.ToString("yyyy-MM-dd") & " - " & Request.StopValidityDate.Value.ToString("yyyy-MM-dd"))
        t.AppendLine("Serial number: " & Request.SerialNumber.Value)
        t.AppendLine("Copies: " & Request.Quantity)
        Dim field As GRField = Nothing
        Dim more As Boolean = Request.FindFirstField(field)
        Do While more
            t.AppendLine("Field " & field.Location.X & "," & field.Location.Y & ": " & field.Info)
            more = Request.FindNextField(field)
        Loop
        StringToPrint = t.ToString()
        File.WriteAllText(TicketFile(Request), StringToPrint)
        Request.NumberOfPrinted = Request.Quantity
        Return ERequestStatus.ERSSuccess
    End Function

    Public Overrides Function Cancel(ByVal Request As GRequest) As ERequestStatus
        File.Delete(TicketFile(Request))
        Return ERequestStatus.ERSCanceled
    End Function

    Public Overrides Sub Dispose()
    End Sub

    Private Shared Function GDevI() As GGDevice
        Return New GDevGlobal().GDev
    End Function

End Class
