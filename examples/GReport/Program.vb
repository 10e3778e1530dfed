Imports GBasic
Imports GReport.GDeclaration

''' <summary>
''' 007 started as a host starts it (New GRGlobal, GR.InitAccount), then the cancel book of
''' company 01 for a period (default January 2025), grouped by user: Make, Header, Edit to a file.
''' </summary>
Module Program

    ''' <summary>
    ''' The arguments are the company, the first date and the last date. The dates are read with the
    ''' invariant culture, so "2025-01-31" parses the same in any locale, and a malformed date
    ''' throws before the layer starts.
    ''' </summary>
    Function Main(ByVal args As String()) As Integer
        Dim company As New GBString(If(args.Length > 0, args(0), "01"))
        Dim first As New GBDate(Date.Parse(If(args.Length > 1, args(1), "2025-01-01"), Globalization.CultureInfo.InvariantCulture))
        Dim last As New GBDate(Date.Parse(If(args.Length > 2, args(2), "2025-01-31"), Globalization.CultureInfo.InvariantCulture))
        ' InitAccount must succeed for the company before the book is made; a failure is reported
        ' from GB.Error.
        Dim gr As GReport.GGReport = New GReport.GRGlobal().GR
        If Not gr.InitAccount(company) Then
            Console.Error.WriteLine(GB.Error.ToString())
            Return 1
        End If
        Dim comp As New GData.GCompany
        ' comp is filled here for Header, which takes it together with the company code.
        GData.GDGlobal.GD.FindCompany(company, comp)
        Dim book As New GReport.GReportCancelBook
        ' Make is given a status bar built over a StatusBar that no form shows.
        Dim bar As New GUI.GStatusBar(New Windows.Forms.StatusBar)
        ' The same user grouping goes to all three grouping arguments of both Make and Edit, so
        ' the file is grouped as the book was made.
        Dim grp As ESaleBookGrpCriteria = ESaleBookGrpCriteria.ESBGCUser
        If Not book.Make(company, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                         Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, first, last, Nothing, grp, grp, grp, True, True, bar) Then
            Console.Error.WriteLine(GB.Error.ToString())
            Return 1
        End If
        book.Header(comp, company.Value, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                    Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, first, last, Nothing)
        book.Edit(GUI.GReportViewer.DestinationEnum.eFile, grp, grp, grp, True, True, New GBString(""), Nothing, EGraphicType.EGTNone)
        Dim file As String = GB.GLocalPath & "\Temp\CancelBookEuro.txt"
        ' Replacing backslashes with the platform separator lets this Windows-style path open
        ' under Mono on Unix; on Windows the path is unchanged.
        file = file.Replace("\"c, IO.Path.DirectorySeparatorChar)
        Console.WriteLine(file)
        Console.Write(IO.File.ReadAllText(file))
        Return 0
    End Function

End Module
