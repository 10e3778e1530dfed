Imports GBasic
Imports GDevice

''' <summary>
''' Starts the device layer as its callers do, starts the print task, sends it one ticket request for
''' the sample's printer and waits until it is printed; shows its status and the printed ticket.
'''   MONO_IOMAP=all mono GDeviceExample.exe [request code [ticket code]]
''' </summary>
Module Program

    Function Main(ByVal args As String()) As Integer
        Dim dev As GGDevice = New GDevGlobal().GDev
        If Not dev.Init() Then
            Console.Error.WriteLine("GDev.Init failed: " & GB.Error.ToString())
            Return 1
        End If
        If Not GTskPrinting.StartTskPrinting() Then
            Console.Error.WriteLine("The print task did not start: " & dev.Error.ToString())
            Return 1
        End If
        Try
            Dim printer As GPrinter = GPrinter.GetPrinter(1)
            Dim request As New GRequest
            request.CompanyCode.Value = "01"
            request.CashDeskCode.Value = "C1"
            request.Code.Value = If(args.Length > 0, args(0), "1-1-1")
            request.TicketCode.Value = If(args.Length > 1, args(1), "DAY")
            request.PrintingFormatCode.Value = "F1"
            request.LocalPrinterCode = printer.LocalPrinterCode
            request.DistantPrinterCode = printer.DistantPrinterCode
            request.PaperSource = GDevice.GDeclaration.EPaperSource.EPSPaper
            Dim field As New GRField
            field.Info = "Day pass " & request.TicketCode.Value
            field.Location = New Drawing.PointF(10, 20)
            request.RFields.Add(field)
            If Not request.AddNew() OrElse Not request.WaitUntilBeginningTreatingRequest() _
                    OrElse Not request.WaitingStatus("Paper", printer.PrinterName, printer.LocalPrinterCode) Then
                Console.Error.WriteLine("Request " & request.Code.Value & " not printed")
                Return 1
            End If
            Console.WriteLine("Request " & request.BuildFileName() & ": " & request.GetStatus())
            Console.Write(IO.File.ReadAllText((printer.Connection & "\PRINT\OUT\" & request.BuildFileName() & ".txt").Replace("\"c, IO.Path.DirectorySeparatorChar)))
        Finally
            GTskPrinting.StopTskPrinting()
        End Try
        Return 0
    End Function

End Module
