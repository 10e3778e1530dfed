Imports GBasic
Imports GdtaSale

''' <summary>
''' 001 started as a host starts it (GGDtaSale.Init, New GSaleGenerator), then the pending online
''' orders of a company (default 01) generated as sales of a date (default 15 January 2025),
''' each event printed.
''' </summary>
Module Program

    Function Main(ByVal args As String()) As Integer
        Dim company As New GBString(If(args.Length > 0, args(0), "01"))
        Dim day As New GBDate(Date.Parse(If(args.Length > 1, args(1), "2025-01-15"), Globalization.CultureInfo.InvariantCulture))
        If Not GGDtaSale.Init() Then
            Console.Error.WriteLine(GB.Error.ToString())
            Return 1
        End If
        Dim generator As New GSaleGenerator(company, True)
        AddHandler generator.MessageEvent, Sub(m) Console.WriteLine("message: " & m)
        AddHandler generator.ProgressEvent, Sub(total, current) Console.WriteLine("progress: " & current & "/" & total)
        AddHandler generator.StartCashStateEvent, Sub(m) Console.WriteLine("shift: " & m)
        AddHandler generator.CashStateEvent, Sub(shift, transaction, m) Console.WriteLine("sale: " & shift & " " & transaction & " " & m)
        AddHandler generator.ErrorEvent, Sub(e) Console.WriteLine("error: " & e.message.Message & " (" & e.Info & ")")
        ' the result is the last order's: False when that one failed (and was rolled back)
        Console.WriteLine("Generate: " & generator.Generate(day))
        Return 0
    End Function

End Module
