' Builds a ski-ticket report: it fills a report table with sold ticket quantities for a date range
' and then sets up a report viewer to display them. Make runs one SQL query over sale operations
' joined to cash states. It filters each sale row through ticket lookups and code lists, fills one
' or two grouping columns, derives day counts from the validity dates, and writes rows through a
' GRSkiBook buffer. Header writes the header formulas and the filter text. Edit sets the
' parameters, title and column captions and opens the report. The lookup collections are filled by
' Make, and Header starts with CR.Reset while Edit ends by firing the viewer action, so Header is
' expected to run before Edit.
Option Explicit On
Imports GBasic
Imports GData
Imports GSale

''' <summary>
''' One instance carries the lookup collections filled during Make. Those collections are only ever
''' added to, so a new instance starts with empty lookups.
''' </summary>
Public Class GReportSkiBook
    '-------------------------------------------------
    'Constantes locales
    '-------------------------------------------------
    Const TABU As Short = 15
    ''' <summary>
    ''' Shorter pad width, used only for the end-date label in the header.
    ''' </summary>
    Const TABUP As Short = 8

    '-------------------------------------------------
    'Enumerations locales
    '-------------------------------------------------
    Private Enum ELabel
        'Titles
        ELTitle = 0
        ''' <summary>
        ''' Each value equals the second index passed as a literal to FindMessage(17, n) in Edit and
        ''' Header. For example, 12 labels the begin date, 16 the user filter, 21 the date caption
        ''' and 23 to 25 the AM, PM and season captions.
        ''' </summary>
        ELTitleDate = 1
        ELTitleGrpStat = 2
        ELTitleContractcustomer = 3
        ELTitlePriceGroup = 4

        'Header and footer
        eLGeneral = 10
        eLCompany = 11

        eLBeginDate = 12
        eLEndDate = 13

        eLHTicket = 14
        eLHCompany = 15
        eLHUser = 16
        eLHCashDesk = 17
        eLHCashDeskModel = 18
        eLHUnit = 19


        eLTotal = 20          'Montants
        eLDate = 21           'Date
        eLDay = 22
        eLAM = 23
        eLPM = 24
        eLSeason = 25

        eLHProductType = 26
        eLHCustomerType = 27
        eLHValidity = 28
    End Enum
    '------------------------------------
    'Variables locales
    '-----------------------------------
    Private coldate As New GCollectionGBString
    ''' <summary>
    ''' Stat-group lookup keyed by ticket code followed directly by min unit, holding
    ''' "groupcode;label". Filled by LoadGStat and read by findGrpStat.
    ''' </summary>
    Private GrpStats As New GBasic.GCollectionString
    ''' <summary>
    ''' Contract customer code to name, filled by LoadCC and read by FindCC.
    ''' </summary>
    Private CCs As New GBasic.GCollectionString
    ''' <summary>
    ''' Price group code to label. Inside Make, a parameter of the same name hides this field, so
    ''' only LoadPG and findPG reach it.
    ''' </summary>
    Private PGs As New GBasic.GCollectionString
    ''' <summary>
    ''' Group values that already received a full set of dated rows. findcol2 fills it so each value
    ''' is seeded only once.
    ''' </summary>
    Private Col2 As New GBasic.GCollectionGBString

    ''' <summary>
    ''' Keyed by unit code plus "|**". The value is multiplied by TicketUsage to give a ticket's
    ''' length in days. A sale whose unit has no key here is skipped before any lookup that would
    ''' fail.
    ''' </summary>
    Private RefUnits As Dictionary(Of String, Double)

    ''' <summary>
    ''' Returns True only after every fetched sale row has been processed. It returns False if the
    ''' main query fails or if stat-group names are needed and cannot be loaded. grp1 and grp2 are
    ''' read but never assigned, even though they are passed ByRef.
    ''' </summary>
    Public Function Make(ByVal Company As GBasic.GBString, ByVal refUnit As Short, ByVal Users As GCollectionGCriteria, _
                         ByVal Tickets As GCollectionGCriteria, ByVal Units As GCollectionGCriteria, _
                         ByVal ProductTypes As GCollectionGCriteria, ByVal CustomerTypes As GCollectionGCriteria, _
                         ByVal Validities As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, _
                         ByVal PVs As GCollectionGCriteria, ByVal PGs As GCollectionGCriteria, _
                         ByVal DateDeb As GBasic.GBDate, ByVal DateEnd As GBasic.GBDate, ByRef grp1 As GDeclaration.ESkiBookGrpCriteria, ByRef grp2 As GDeclaration.ESkiBookGrpCriteria, _
                         ByVal AMPM As Boolean, ByVal UnitAM As String, ByVal UnitPM As String, ByVal UnitSeason As String, _
                         ByVal StatusBar As GUI.GStatusBar) As Boolean

        Dim IndX As Integer
        Dim Myrst As GBasic.GMDBResultSet = Nothing
        Dim SQLQueryCol1 As New GBasic.GBString
        'Alim de SkiBook
        Dim SQLQuery As String
        Dim RecCount As Integer
        ' kple counts the rows written with AddNew, for progress messages. tablePos tells
        ' Rows.Update which column holds dates: 1 for the first, 2 for the second.
        Dim kple As Integer, tablePos As Short
        ' Single row buffer: the Col, label and Count fields are set, and then AddNewA, AddNew or
        ' Update writes them.
        Dim Rows As GRSkiBook = New GRSkiBook
        Dim coldatestr As New GBasic.GBString, datestr As New GBDate, startdate As New GBDate, stopdate As New GBDate, d As New GBDate, label1 As New GBDate
        Dim colDeb As New GBasic.GBString, sdate As String, database As Boolean
        Dim nbjr As Short
        Dim LabelStr As String = String.Empty, RefTicket As String
        Dim BCount As Integer

        Dim Check2 As Boolean
        Dim ListPT As List(Of String), ListDsPT As List(Of String)
        Dim ListCusT As List(Of String), ListDsCusT As List(Of String)
        Dim ListUnitCode As List(Of String), ListDsUnitCode As List(Of String)
        Dim ListValidCode As List(Of String), ListDsValidCode As List(Of String)

        'le controle pour afficher 2 colonnes
        Dim NbCriteriaInEdit As Integer
        Dim g As New GData.GCompany
        ' Set first so that every early Exit Function reports failure.
        Make = False

        ' Number of active grouping criteria. A value above 1 turns on the second column in both
        ' Make and Edit.
        NbCriteriaInEdit = GGlobal.GiveNbGrp(CType(grp1, ESaleBookGrpCriteria), grp2, CType(grp2, ESaleBookGrpCriteria))
        ' Empties the report table before it is refilled, so each run starts from no rows.
        database = GGlobal.MRSkiBook.DeleteAllGRSkiBook(True)

        ' Builds RefUnits for this company and reference unit. The sale loop depends on it both
        ' for filtering and for day lengths.
        database = GGlobal.MakeRefUnits(Company, CType(refUnit, GData.GDeclaration.ERefUnit), RefUnits)

        '----------------------------------------------------------------------------
        'Démarrage de la barre d'état
        '----------------------------------------------------------------------------
        StatusBar.State(1, GGlobal.MMessage.FindMessage(0, 0) & "...")

        '---------------------------------------------------------------------------
        'ALIMENTATION DU REPORT GCSKIBOOK EN CONSIDERANT LA TABLE SALEOPERATION
        '---------------------------------------------------------------------------

        SQLQuery = "SELECT S.TicketCompanyCode,S.TicketCode,S.TicketMinUnit, S.TicketQuantity, S.TicketUsage"
        SQLQuery &= ", S.StartValidityDate as StartValidity,S.EndValidityDate as EndValidity"
        SQLQuery &= ", S.ContractCustomerCode AS ContractCustomer"
        SQLQuery &= ", S.PriceGroupCode AS PriceGroup "
        SQLQuery &= " FROM SaleOPeration as S, CashState as CS "
        SQLQuery &= " WHERE S.TicketCompanyCode " & Company.VBtoSQLEgal
        SQLQuery &= " AND CS.CompanyCode=S.CompanyCode"
        SQLQuery &= " AND CS.InternalRef=S.CashState_InternalRef"
        SQLQuery &= " AND ( (S.StartValidityDate>=" & DateDeb.DateTimeVBtoSQL(UpgradeSupport.GAccountGAGlobal_definst.GA.BaseType)
        SQLQuery &= " AND S.StartValidityDate<=" & DateEnd.DateTimeVBtoSQL(UpgradeSupport.GAccountGAGlobal_definst.GA.BaseType)
        SQLQuery &= ") OR  (S.EndValidityDate>=" & DateDeb.DateTimeVBtoSQL(UpgradeSupport.GAccountGAGlobal_definst.GA.BaseType)
        SQLQuery &= " AND S.EndValidityDate<=" & DateEnd.DateTimeVBtoSQL(UpgradeSupport.GAccountGAGlobal_definst.GA.BaseType)
        SQLQuery &= ") OR  (S.StartValidityDate<" & DateDeb.DateTimeVBtoSQL(UpgradeSupport.GAccountGAGlobal_definst.GA.BaseType)
        SQLQuery &= " AND S.EndValidityDate>" & DateEnd.DateTimeVBtoSQL(UpgradeSupport.GAccountGAGlobal_definst.GA.BaseType)
        SQLQuery &= ") )"
        ' Users, cash desks, cash desk models, price groups and tickets are limited in SQL.
        ' Product type, customer type, unit and validity are checked row by row in the loop below.
        SQLQuery &= GGlobal.MakeLimit(Users, "CS.UserCode")
        SQLQuery &= GGlobal.MakeLimit(CDs, "CS.CashDeskCode")
        SQLQuery &= GGlobal.MakeLimit(PVs, "CS.CashDeskModelCode")
        SQLQuery &= GGlobal.MakeLimit(PGs, "S.PriceGroupCode")
        SQLQuery &= GGlobal.MakeTicketLimit(Tickets)

        database = UpgradeSupport.GAccountGAGlobal_definst.GA.ExecuteQueryWithResult(SQLQuery, Myrst, RecCount)
        ' A failed query leaves Make as False.
        If Not database Then Exit Function
        '***********************************************
        'Calcul du nombre de colonnes date de 1 ou 2 colonnes
        '***********************************************
        nbjr = DateDiff(DateInterval.Day, DateDeb.Value, DateEnd.Value) + 1
        datestr.Value = DateDeb.Value
        coldatestr.Value = DateDeb.DateFormatStringRevDB()

        ' Registers each day of the range in coldate. With only a date grouping, it also writes
        ' one row per day, so days without sales still appear.
        For IndX = 1 To nbjr
            coldate.Add(coldatestr, coldatestr.Value, Nothing, Nothing)
            If NbCriteriaInEdit = 1 And grp1 = ESkiBookGrpCriteria.ESkiBGCDate Then
                tablePos = 1
                Rows.Col1.Value = coldatestr.Value
                Rows.AddNewA(True)
            End If
            ' Moves to the next day and rebuilds the key string in the same reversed format used
            ' by coldate.
            datestr.Value = DateAdd(DateInterval.Day, 1, datestr.Value)
            coldatestr.Value = datestr.DateFormatStringRevDB()
        Next

        'Chargement du nom de groupe
        If grp1 = ESkiBookGrpCriteria.ESkiBGCGrpStat Or grp2 = ESkiBookGrpCriteria.ESkiBGCGrpStat Then
            database = LoadGStat(Company)
            If Not database Then Myrst.Close() : Exit Function
        End If

        'Charge les nom des contractcustomer
        If grp1 = ESkiBookGrpCriteria.ESkiBGCContractCustomer Or grp2 = ESkiBookGrpCriteria.ESkiBGCContractCustomer Then
            ' There is no result to test here. If loading fails, CCs stays short and FindCC leaves
            ' those columns blank.
            LoadCC(Company)
        End If

        'Charge les nom des priceGroup
        If grp1 = ESkiBookGrpCriteria.ESkiBGCPriceGroup Or grp2 = ESkiBookGrpCriteria.ESkiBGCPriceGroup Then
            LoadPG(Company)
        End If

        'Maj detail

        'Productypes
        ListPT = New List(Of String)
        ListDsPT = New List(Of String)
        GetCodesInCriterion(ProductTypes, ListPT, ListDsPT)

        'Customerypes
        ListCusT = New List(Of String)
        ListDsCusT = New List(Of String)
        GetCodesInCriterion(CustomerTypes, ListCusT, ListDsCusT)

        'UnitCode
        ListUnitCode = New List(Of String)
        ListDsUnitCode = New List(Of String)
        GetCodesInCriterion(Units, ListUnitCode, ListDsUnitCode)

        'ValidityCode
        ListValidCode = New List(Of String)
        ListDsValidCode = New List(Of String)
        GetCodesInCriterion(Validities, ListValidCode, ListDsValidCode)

        While Not Myrst.EOF
            ' Resolves the ticket from trimmed company, code and min unit. Nothing returned means
            ' the sale is skipped.
            Dim ticket As GData.GTicket = GData.GDataProxy.GetTicket(New GBasic.GBString(GGlobal.TrimObj(Myrst.rdoColumns("TicketCompanyCode").Value)), _
                                                                     New GBasic.GBString(GGlobal.TrimObj(Myrst.rdoColumns("TicketCode").Value)), _
                                                                     CType(GGlobal.TrimObj(Myrst.rdoColumns("TicketMinUnit").Value), Short))
            ' Usage count, read again later as Short to compute the ticket's length in days.
            Dim uasge As Integer = CType(Trim(CType(Myrst.rdoColumns("TicketUsage").Value, String)), Integer)

            'Mise à jour des détail que si les conditions de filtre sont  remplie
            Check2 = Not ticket Is Nothing
            If Check2 Then
                Check2 = RefUnits.ContainsKey(ticket.Unit_Code.Value & "|**")
            End If
            'Filtre ProducType
            If Check2 Then
                Check2 = ValidateValueInFilter(ticket.ProductType_Code.Value.ToUpper, _
                                              ListPT, _
                                              ListDsPT)
            End If

            'Filtre Publicpricing
            If Check2 Then
                Check2 = ValidateValueInFilter(ticket.CustomerType_Code.Value.ToUpper, _
                                              ListCusT, _
                                              ListDsCusT)
            End If

            'Filtre Unit
            If Check2 Then
                Check2 = ValidateValueInFilter(ticket.Unit_Code.Value.ToUpper, _
                                              ListUnitCode, _
                                              ListDsUnitCode)
            End If

            'Filtre Validity
            If Check2 Then
                ' The validity key is the upper-cased unit code followed by the usage. For
                ' example, unit "D" with usage 3 is tested as "D3".
                Check2 = ValidateValueInFilter(ticket.Unit_Code.Value.ToUpper & uasge.ToString, _
                                              ListValidCode, _
                                              ListDsValidCode)
            End If

            If Check2 Then
                ' The start is clamped to the range. A ticket starting two days before DateDeb is
                ' counted from DateDeb.
                startdate.SQLToVB(Myrst.rdoColumns("StartValidity").Value)
                If startdate.Value < DateDeb.Value Then startdate.Value = DateDeb.Value

                'alimentation col1
                Select Case grp1
                    Case ESkiBookGrpCriteria.ESkiBGCDate
                        sdate = startdate.DateFormatStringRevDB
                        Rows.Col1.Value = sdate
                        Rows.Col1label.Value = String.Empty

                    Case ESkiBookGrpCriteria.ESkiBGCGrpStat
                        ' Built the same way as the keys in LoadGStat: ticket code immediately
                        ' followed by min unit.
                        RefTicket = CType(Myrst.rdoColumns("TicketCode").Value & Myrst.rdoColumns("TicketMinUnit").Value, String)
                        database = findGrpStat(RefTicket, LabelStr)
                        If database = True Then
                            ' Splits the stored "code;label" text. For example, "G1;Adults" puts
                            ' "G1" in the column and "Adults" in the label, which is capped at 50
                            ' characters.
                            IndX = InStr(1, LabelStr, ";", CompareMethod.Binary)
                            Rows.Col1.Value = Mid(LabelStr, 1, IndX - 1)
                            Rows.Col1label.Value = Mid(LabelStr, IndX + 1, 50)
                        Else
                            Rows.Col1.Value = String.Empty
                            Rows.Col1label.Value = String.Empty
                        End If

                    Case ESkiBookGrpCriteria.ESkiBGCContractCustomer
                        database = False
                        ' A null contract customer skips the lookup, and database stays False, so
                        ' both fields are blanked.
                        If Not IsDBNull(Myrst.rdoColumns("ContractCustomer").Value) Then
                            RefTicket = CType(Myrst.rdoColumns("ContractCustomer").Value, String)
                            database = FindCC(RefTicket, LabelStr)
                        End If
                        If database = True Then
                            Rows.Col1.SQLToVB(Myrst.rdoColumns("ContractCustomer").Value)
                            Rows.Col1label.SQLToVB(CType(LabelStr, Object))
                        Else
                            Rows.Col1.Value = String.Empty
                            Rows.Col1label.Value = String.Empty
                        End If

                    Case ESkiBookGrpCriteria.ESkiBGCPriceGroup
                        RefTicket = CType(Myrst.rdoColumns("PriceGroup").Value, String)
                        database = findPG(RefTicket, LabelStr)
                        If database = True Then
                            Rows.Col1.Value = GGlobal.TrimObj(Myrst.rdoColumns("PriceGroup").Value)
                            Rows.Col1label.Value = Trim(LabelStr)
                        Else
                            Rows.Col1.Value = String.Empty
                            Rows.Col1label.Value = String.Empty
                        End If
                End Select

                ' Reset so that the second-column price-group case, which may skip its lookup,
                ' falls into the blank branch.
                database = False
                'alimentation col2 quand il y en a une
                'modif le 04/12/2003 rajout du custamoutID quand il est vide
                If (NbCriteriaInEdit > 1) Then
                    Select Case grp2
                        Case ESkiBookGrpCriteria.ESkiBGCDate
                            sdate = startdate.DateFormatStringRevDB
                            Rows.Col2.Value = sdate
                            Rows.Col2label.Value = String.Empty

                        Case ESkiBookGrpCriteria.ESkiBGCGrpStat
                            RefTicket = CType(Myrst.rdoColumns("TicketCode").Value & Myrst.rdoColumns("TicketMinunit").Value, String)
                            'Branchement sur les résultats du grp1
                            database = findGrpStat(RefTicket, LabelStr)
                            If database = True Then
                                IndX = InStr(1, LabelStr, ";", CompareMethod.Binary)
                                Rows.Col2.Value = Mid(LabelStr, 1, IndX - 1)
                                Rows.Col2label.Value = Mid(LabelStr, IndX + 1, 50)
                            Else
                                Rows.Col2.Value = String.Empty
                                Rows.Col2label.Value = String.Empty
                            End If

                        Case ESkiBookGrpCriteria.ESkiBGCContractCustomer
                            database = False
                            If Not IsDBNull(Myrst.rdoColumns("ContractCustomer").Value) Then
                                RefTicket = CType(Myrst.rdoColumns("ContractCustomer").Value, String)
                                database = FindCC(RefTicket, LabelStr)
                            End If
                            If database = True Then
                                Rows.Col2.Value = GGlobal.TrimObj(Myrst.rdoColumns("Contractcustomer").Value)
                                Rows.Col2label.Value = Trim(LabelStr)
                            Else
                                Rows.Col2.Value = String.Empty
                                Rows.Col2label.Value = String.Empty
                            End If

                        Case ESkiBookGrpCriteria.ESkiBGCPriceGroup
                            ' An empty price group code skips the lookup and leaves database False
                            ' from above, which blanks the column.
                            If (Myrst.rdoColumns("PriceGroup").Value <> String.Empty) Then
                                RefTicket = CType(Myrst.rdoColumns("PriceGroup").Value, String)
                                database = findPG(RefTicket, LabelStr)
                            End If
                            If database = True Then
                                Rows.Col2.SQLToVB(Myrst.rdoColumns("PriceGroup").Value)
                                Rows.Col2label.SQLToVB(CType(LabelStr, Object))
                            Else
                                Rows.Col2.Value = String.Empty
                                Rows.Col2label.Value = String.Empty
                            End If
                    End Select
                End If

                'Init Count
                Rows.Count.Value = CType(Myrst.rdoColumns("TicketQuantity").Value, Double)

                'Si AMPM coché, calcule            
                If AMPM Then
                    ' Matches the ticket unit against the three configured units. Any other unit
                    ' is counted in both AM and PM, and never in the season total.
                    Select Case ticket.Unit_Code.Value
                        Case UnitAM
                            Rows.CountAM.Value = CType(Myrst.rdoColumns("TicketQuantity").Value, Double)
                            Rows.CountPM.Value = 0
                            Rows.CountSeason.Value = 0
                        Case UnitPM
                            Rows.CountAM.Value = 0
                            Rows.CountPM.Value = CType(Myrst.rdoColumns("TicketQuantity").Value, Double)
                            Rows.CountSeason.Value = 0
                        Case UnitSeason
                            Rows.CountAM.Value = 0
                            Rows.CountPM.Value = 0
                            Rows.CountSeason.Value = CType(Myrst.rdoColumns("TicketQuantity").Value, Double)
                        Case Else
                            'Met 1 dans les autres cas
                            Rows.CountAM.Value = CType(Myrst.rdoColumns("TicketQuantity").Value, Double)
                            Rows.CountPM.Value = CType(Myrst.rdoColumns("TicketQuantity").Value, Double)
                            Rows.CountSeason.Value = 0
                    End Select
                End If
                ' Restarts the date walk at DateDeb for the seeding loops below.
                d.Value = DateDeb.Value
                colDeb.Value = d.DateFormatStringRevDB()
                'Dans le cas ou l'un des 2 critere ou les 2 sont sur des dates
                If grp1 = ESkiBookGrpCriteria.ESkiBGCDate Or grp2 = ESkiBookGrpCriteria.ESkiBGCDate Then
                    ' With two criteria and dates in one column, the first sale showing a new
                    ' value in the other column writes one row per day for that value. This keeps
                    ' the date axis complete for every group.
                    If NbCriteriaInEdit > 1 Then
                        If grp1 = ESkiBookGrpCriteria.ESkiBGCDate Then
                            If Not findcol2(Rows.Col2) Then
                                tablePos = 1
                                BCount = coldate.Count
                                For IndX = 1 To BCount
                                    Rows.Col1.Value = colDeb.Value
                                    Rows.AddNewA(True)
                                    d.Value = DateAdd(DateInterval.Day, 1, d.Value)
                                    colDeb.Value = d.DateFormatStringRevDB()
                                Next
                            End If
                        Else
                            ' Mirror of the case above: dates sit in the second column and the new
                            ' value is the first column. It is still recorded in Col2.
                            If Not findcol2(Rows.Col1) Then
                                tablePos = 2
                                BCount = coldate.Count
                                For IndX = 1 To BCount
                                    Rows.Col2.Value = colDeb.Value
                                    Rows.AddNewA(True)
                                    d.Value = DateAdd(DateInterval.Day, 1, d.Value)
                                    colDeb.Value = d.DateFormatStringRevDB()
                                Next
                            End If
                        End If
                    End If

                    ' Season tickets under the AM/PM split end at their stored end date. Others
                    ' end after usage times the RefUnits multiplier days, counted from the raw
                    ' start. For example, usage 2 with multiplier 1 from the 10th gives a stop
                    ' date of the 11th.
                    If AMPM And ticket.Unit_Code.Value.ToUpper = UCase(UnitSeason) Then
                        stopdate.Value = CType(Myrst.rdoColumns("EndValidity").Value, Date)
                    Else
                        nbjr = CType(CType(Myrst.rdoColumns("TicketUsage").Value, Short) * CInt(RefUnits(ticket.Unit_Code.Value & "|**")), Short)
                        stopdate.Value = DateAdd(DateInterval.Day, nbjr - 1, CType(Myrst.rdoColumns("startvalidity").Value, Date))
                    End If
                    ' Re-tests the overlap with the computed stop date instead of the stored end,
                    ' so a sale selected by SQL can still drop out here.
                    If ((DateDeb.Value <= Myrst.rdoColumns("StartValidity").Value _
                             And Myrst.rdoColumns("StartValidity").Value <= DateEnd.Value) _
                             Or ((DateDeb.Value <= stopdate.Value And stopdate.Value <= DateEnd.Value)) _
                             Or (DateDeb.Value >= Myrst.rdoColumns("StartValidity").Value And (stopdate.Value >= DateEnd.Value))) Then

                        ' Passes the clamped start and the computed stop to Rows.Update, with
                        ' tablePos naming the date column. Each date-grouped sale goes through
                        ' Update rather than adding a single row.
                        Rows.Update(tablePos, startdate, stopdate, True)
                    End If
                Else
                    ' Dans le cas ou je regarde les articles par durée
                    ' Ici il se peut qu'un article soit coupé pendant la période 
                    If AMPM And ticket.Unit_Code.Value.ToUpper = UCase(UnitSeason) Then
                        stopdate.Value = CType(Myrst.rdoColumns("EndValidity").Value, Date)
                    Else
                        nbjr = CType(CType(Myrst.rdoColumns("TicketUsage").Value, Short) * CInt(RefUnits(ticket.Unit_Code.Value & "|**")), Short)
                        stopdate.Value = DateAdd(DateInterval.Day, nbjr - 1, CType(Myrst.rdoColumns("StartValidity").Value, Date))
                    End If

                    If ((DateDeb.Value <= Myrst.rdoColumns("StartValidity").Value _
                             And Myrst.rdoColumns("StartValidity").Value <= DateEnd.Value) _
                             Or ((DateDeb.Value <= stopdate.Value And stopdate.Value <= DateEnd.Value)) _
                             Or (DateDeb.Value >= Myrst.rdoColumns("StartValidity").Value And (stopdate.Value >= DateEnd.Value))) Then

                        ' Clamps both ends to the range, and falls back to DateEnd when no stop
                        ' date was produced.
                        If Myrst.rdoColumns("StartValidity").Value < DateDeb.Value Then startdate.Value = DateDeb.Value
                        If stopdate.Value > DateEnd.Value Then stopdate.Value = DateEnd.Value
                        If stopdate.DateIsNull Then stopdate.Value = DateEnd.Value

                        ' Days the ticket is in use inside the range. For example, range 1st–10th,
                        ' ticket 8th–12th, quantity 2: the stop becomes the 10th, nbjr is 3, and
                        ' Count is 6.
                        nbjr = DateDiff(DateInterval.Day, startdate.Value, stopdate.Value) + 1
                        If nbjr > 0 Then
                            'Si l'article est utilisé au moins 1 jour
                            'Alors mise à jour
                            Rows.Count.Value = Rows.Count.Value * nbjr
                            Rows.CountSeason.Value = Rows.CountSeason.Value * nbjr
                            Rows.CountAM.Value = Rows.CountAM.Value * nbjr
                            Rows.CountPM.Value = Rows.CountPM.Value * nbjr

                            database = Rows.AddNew(True)
                            If database Then
                                kple = kple + 1
                                ' Refreshes the status bar every 50 written rows, for example at
                                ' 50 and 100.
                                If kple Mod 50 = 0 Then
                                    StatusBar.State(1, GGlobal.MMessage.FindMessage(0, 1) & " (" & CType(kple, String) & ")")
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            Myrst.MoveNext()
        End While
        ' The result set is closed only on this path and when LoadGStat fails. Make reports
        ' success only after the whole loop has run.
        Myrst.Close()

        Make = True
    End Function


    '-----------------------------------------------------
    'Editions techniques et reports
    '-----------------------------------------------------
    Public Sub Edit(ByVal destination As Short, ByVal grp1 As GDeclaration.ESkiBookGrpCriteria, ByVal grp2 As GDeclaration.ESkiBookGrpCriteria, ByVal AMPM As Boolean, ByVal RTitle As GBasic.GBString)
        ' Receives the .rpt file name read from the configuration below.
        Dim SFileName As String = String.Empty
        Dim retour As Short
        Dim NbCtrlInEdit As Integer

        'Récuperer le nombre de critere en cours d'edition 
        NbCtrlInEdit = GGlobal.GiveNbGrp(CType(grp1, ESaleBookGrpCriteria), grp2, CType(grp2, ESaleBookGrpCriteria))
        'Si plusieurs colonnes
        If NbCtrlInEdit > 1 Then
            ' Parameter strings take the form name;value;flag. Value 1 shows the second grouping
            ' block and 0 hides it.
            GGlobal.GRI.CR.ParameterFields(0) = "PGrp;1;TRUE"
        Else
            GGlobal.GRI.CR.ParameterFields(0) = "PGrp;0;TRUE"
        End If

        'Envoyer le tableau AMPM si le check est coché
        'le tableau va etre affiché ou supprimé
        If AMPM = True Then
            ' Turns the AM, PM and season columns on or off to match the AMPM split done in Make.
            GGlobal.GRI.CR.ParameterFields(1) = "PAMPM;1;TRUE"
        Else
            GGlobal.GRI.CR.ParameterFields(1) = "PAMPM;0;TRUE"
        End If

        ' Base title, and a default PDate1 of 0. Only a date first grouping switches PDate1 to 1.
        GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(17, 0)
        GGlobal.GRI.CR.ParameterFields(2) = "PDate1;0;TRUE"

        ' Appends the first criterion's name to the title, using messages 1 to 4.
        Select Case grp1
            Case ESkiBookGrpCriteria.ESkiBGCDate
                'Titre du rapport + critère
                GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(17, 1)
                GGlobal.GRI.CR.ParameterFields(2) = "PDate1;1;TRUE"

            Case ESkiBookGrpCriteria.ESkiBGCGrpStat
                'Titre du rapport + critère
                GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(17, 2)

            Case ESkiBookGrpCriteria.ESkiBGCContractCustomer
                'Titre du rapport + critère
                GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(17, 3)

            Case ESkiBookGrpCriteria.ESkiBGCPriceGroup
                'Titre du rapport + critère
                GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(17, 4)

        End Select
        ' PDate2 defaults to 0 and is set to 1 only when a second date grouping is active.
        GGlobal.GRI.CR.ParameterFields(3) = "PDate2;0;TRUE"

        ' The second criterion's name is appended after " / ". For example, a price-group grouping
        ' followed by a date grouping gives "title price group / date".
        If NbCtrlInEdit > 1 Then
            Select Case grp2
                Case ESkiBookGrpCriteria.ESkiBGCDate
                    'Titre du rapport + critère
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " / " & GGlobal.MMessage.FindMessage(17, 1)
                    GGlobal.GRI.CR.ParameterFields(3) = "PDate2;1;TRUE"

                Case ESkiBookGrpCriteria.ESkiBGCGrpStat
                    'Titre du rapport + critère
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " / " & GGlobal.MMessage.FindMessage(17, 2)

                Case ESkiBookGrpCriteria.ESkiBGCContractCustomer
                    'Titre du rapport + critère
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " / " & GGlobal.MMessage.FindMessage(17, 3)

                Case ESkiBookGrpCriteria.ESkiBGCPriceGroup
                    'Titre du rapport + critère
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " / " & GGlobal.MMessage.FindMessage(17, 4)

            End Select
        End If

        'Modif pour permettre un nouveau titre de report dans le cas où l on arrive par skilft à ce report. Le titre est changé coté Skilift et donc
        'le rapport prend ce titre..
        If RTitle.Value <> String.Empty Then GGlobal.GRI.CR.ReportTitle = RTitle.Value
        ' Set after the optional override, so the window caption always matches the final title.
        GGlobal.GRI.CR.WindowTitle = GGlobal.GRI.CR.ReportTitle

        '---------------------------------------------------
        'Charger les formules supplémentaires du rapport
        'FRFGeneral = Général
        'FRHDate = Date
        'FGHTitleCount = Count
        'FGFTotal=Total
        '---------------------------------------------------
        GGlobal.GRI.CR.FFormulas(13) = "FRFGeneral='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(CType(GGlobal.MMessage.FindMessage(17, 10), String)) & "'"
        ' Caption of the first group column: the date label (message 21) for dates, otherwise the
        ' same name used in the title.
        Select Case grp1
            Case ESkiBookGrpCriteria.ESkiBGCDate
                GGlobal.GRI.CR.FFormulas(14) = "FGHDate='" & GGlobal.MMessage.FindMessage(17, 21) & "'"

            Case ESkiBookGrpCriteria.ESkiBGCGrpStat
                GGlobal.GRI.CR.FFormulas(14) = "FGHDate='" & GGlobal.MMessage.FindMessage(17, 2) & "'"

            Case ESkiBookGrpCriteria.ESkiBGCContractCustomer
                GGlobal.GRI.CR.FFormulas(14) = "FGHDate='" & GGlobal.MMessage.FindMessage(17, 3) & "'"

            Case ESkiBookGrpCriteria.ESkiBGCPriceGroup
                GGlobal.GRI.CR.FFormulas(14) = "FGHDate='" & GGlobal.MMessage.FindMessage(17, 4) & "'"

        End Select
        'Les rapports ne sont pas construit de la même façon
        GGlobal.GRI.CR.FFormulas(15) = "FGHTitleCount='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(17, 22)) & "'"

        'les total des footers
        GGlobal.GRI.CR.FFormulas(16) = "FGFTotal='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(17, 20)) & "'"

        ' Captions for the AM, PM and season columns, which are shown only when PAMPM is 1.
        GGlobal.GRI.CR.FFormulas(17) = "FGHAM='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(17, 23)) & "'"

        GGlobal.GRI.CR.FFormulas(18) = "FGHPM='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(17, 24)) & "'"
        GGlobal.GRI.CR.FFormulas(19) = "FGHSeason='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(17, 25)) & "'"

        ' The report file name is read from the "Report" key of the "ReportSkiBook" section.
        ' Nothing is printed if the key is missing.
        retour = CShort(Config.ReadString("ReportSkiBook", "Report", String.Empty, SFileName, False))
        ' Without a report file name, InitCR and the action are never reached.
        If retour = 0 Then Exit Sub

        'Déterminer le nom du fichier .rpt du rapport
        GGlobal.GRI.CR.ReportFileName = UpgradeSupport.GBasicGBGlobal_definst.GB.G7Path & "\" & SFileName
        'Standard windows size
        GGlobal.GRI.CR.WindowState = Windows.Forms.FormWindowState.Maximized
        'Ouverture du rapport à l'écran
        GGlobal.GRI.CR.Destination = GUI.GReportViewer.DestinationEnum.ToWindow
        ' Destination, file and window state are all set before InitCR. The action value of 1 then
        ' displays the report.
        GGlobal.GRI.InitCR()
        GGlobal.GRI.CR.Action = CType(1, Short)
    End Sub

    '---------------------------------------------------------------
    'Header
    '---------------------------------------------------------------
    Public Sub Header(ByVal Company As GData.GCompany, ByVal SCompany As String, _
                      ByVal Users As GCollectionGCriteria, ByVal Tickets As GCollectionGCriteria, ByVal Units As GCollectionGCriteria, _
                      ByVal ProductTypes As GCollectionGCriteria, ByVal CustomerTypes As GCollectionGCriteria, _
                      ByVal Validities As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, ByVal PVs As GCollectionGCriteria, _
                      ByVal PGs As GCollectionGCriteria, ByVal SRefUnit As String, ByVal DateDeb As GBasic.GBDate, ByVal DateEnd As GBasic.GBDate)

        ' Runs before any formula is written here. Edit writes its parameters and formulas
        ' afterwards, so Header must precede Edit.
        GGlobal.GRI.CR.Reset()
        ' Timestamp line: a message, the current time and the active season label, each message
        ' text passed through VBtoCR.
        GGlobal.GRI.CR.FFormulas(0) = "FRHNow='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(CType(GGlobal.MMessage.FindMessage(1, 0), String)) & " " & Now & " - " & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(UpgradeSupport.GBasicGBGlobal_definst.GB.ActiveSeasonLabel) & "'"
        GGlobal.GRI.CR.FFormulas(2) = "FRHEditComp='" & Company.Name.VBtoCR & " (" & Company.Code.VBtoCR & ")'"
        ' Labels are padded with Tabul to TABU so the colon-separated values line up.
        GGlobal.GRI.CR.FFormulas(3) = "FRHCompany='" & UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(17, 15), TABU) & ": " & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(SCompany) & "'"
        GGlobal.GRI.CR.FFormulas(4) = "FRHBeginDate='" & UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(17, 12), TABU) & ": " & DateDeb.DateFormatString & "'"
        GGlobal.GRI.CR.FFormulas(5) = "FRHEndDate='" & UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(17, 13), TABUP) & ": " & DateEnd.DateFormatString & "'"

        ' The filter text is cleared and then rebuilt with one labelled entry per criterion
        ' collection. The calls share the same False argument, and their order is the order the
        ' entries are added.
        ClearReportFilter()
        MakeReportFilter(UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(17, 16), TABU) & ": ", Users, False)
        MakeReportFilter(UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(17, 18), TABU) & ": ", PVs, False)
        MakeReportFilter(UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(17, 17), TABU) & ": ", CDs, False)
        MakeReportFilter(UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(17, 14), TABU) & ": ", Tickets, False)
        MakeReportFilter(UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(17, 26), TABU) & ": ", ProductTypes, False)
        MakeReportFilter(UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(17, 27), TABU) & ": ", CustomerTypes, False)
        MakeReportFilter(UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(17, 19), TABU) & ": ", Units, False)
        MakeReportFilter(UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(17, 28), TABU) & ": ", Validities, False)
        MakeReportFilter(UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(17, 4), TABU) & ": ", PGs, False)

    End Sub
    '----------------------------------------------------------------------------------------
    'Methodes locales
    '----------------------------------------------------------------------------------------

    '-------------------------------------------------------------------
    'cette fonction verifie si la valeur du champs est dans la collection 
    'si elle n'existe pas, alors, on la rajoute dans la collection Col2
    '-------------------------------------------------------------------
    Private Function findcol2(ByRef FindValue As GBasic.GBString) As Boolean
        ' The lookup is by string value. Make uses a False result to seed a full set of dated rows
        ' for a value it has not yet met, so each value is seeded once per instance.
        Dim resultItem As GBasic.GBString
        resultItem = Col2.FindItem(FindValue.Value)
        If resultItem Is Nothing Then
            Col2.Add(FindValue, FindValue.Value, Nothing, Nothing)
            findcol2 = False
        Else
            findcol2 = True
        End If
    End Function

    ''' <summary>
    ''' Same pattern as findcol2 but against the per-day coldate collection. It returns True if the
    ''' date string is already present; otherwise it adds it and returns False.
    ''' </summary>
    Private Function FindColDate(ByRef FindValue As GBasic.GBString) As Boolean
        Dim resultItem As GBasic.GBString
        resultItem = coldate.FindItem(FindValue.Value)
        If resultItem Is Nothing Then
            coldate.Add(FindValue, FindValue.Value, Nothing, Nothing)
            FindColDate = False
        Else
            FindColDate = True
        End If
    End Function

    '-----------------------------------------------------------------------------------
    'Recupere le libéllé du groupe ticket à partir du libre du ticket 
    '-----------------------------------------------------------------------------------
    Private Function findGrpStat(ByVal Code As String, ByRef ResultItem As String) As Boolean
        ' Any error raised while reading or converting the item jumps to L0 and returns False,
        ' leaving ResultItem as it was. Make then blanks the column.
        On Error GoTo L0

        ResultItem = CType(GrpStats.Item(Code), String)

        findGrpStat = True
        Exit Function
L0:
        findGrpStat = False

    End Function

    '-------------------------------------------------------------------
    'cette fonction retourne le nom du CustAmount
    '-------------------------------------------------------------------
    Private Function FindCC(ByVal Code As String, ByRef ResultItem As String) As Boolean
        ' Same error-to-False pattern as findGrpStat. Make blanks both contract customer fields
        ' when this returns False.
        On Error GoTo L0

        ResultItem = CType(CCs.Item(Code), String)

        FindCC = True
        Exit Function
L0:
        FindCC = False
    End Function

    '-------------------------------------------------------------------
    'cette fonction retourne le nom du PriceGroup
    '-------------------------------------------------------------------
    Private Function findPG(ByVal Code As String, ByRef ResultItem As String) As Boolean
        ' Same error-to-False pattern, used by Make to fill or blank the price-group columns.
        On Error GoTo L0

        ResultItem = CType(PGs.Item(Code), String)

        findPG = True
        Exit Function
L0:
        findPG = False

    End Function

    '-----------------------------------------------------------------------------------
    'Charger les courts libéllés à partir de la table des group ticket
    '-----------------------------------------------------------------------------------
    Private Function LoadGStat(ByVal Company As GBasic.GBString) As Boolean
        ' A runtime error here is logged through GB.Error with this class and method name, and the
        ' function returns False, so Make stops.
        On Error GoTo L0

        Dim Reskiser As String
        Dim reskilift As String
        Dim SQLQuery As String
        Dim myRst As GBasic.GMDBResultSet = Nothing
        Dim Tr As Boolean
        Dim RecCount As Integer

        ' Selects, for this company's stat-type groups, each group code and label together with
        ' the ticket code and min unit it applies to.
        SQLQuery = "SELECT distinct GT.Group_Code,TG.Label,GT.Ticket_Code,GT.Ticket_MinUnit"
        SQLQuery &= " FROM GroupTicket as GT, TGroup as TG"
        SQLQuery &= " WHERE GT.CompanyCode " & Company.VBtoSQLEgal
        SQLQuery &= " AND GT.GROUP_TYPE" & UpgradeSupport.GDataGDGlobal_definst.GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.ETGroupStat).VBtoSQLEgal
        SQLQuery &= " AND TG.GroupType_Code = GT.GROUP_TYPE"
        SQLQuery &= " AND TG.Code=GT.Group_Code"
        SQLQuery &= " AND TG.CompanyCode = GT.CompanyCode "

        Tr = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResult(SQLQuery, myRst, RecCount)
        If Tr = True Then

            While Not myRst.EOF
                ' Stored as "code;label" for Make to split. The key joins ticket code and min unit
                ' with no separator: for example, "ABC" and "1" give "ABC1".
                Reskiser = CType(myRst.rdoColumns("Group_Code").Value & ";" & myRst.rdoColumns("Label").Value, String)
                'enlevé le blanc
                reskilift = CType(myRst.rdoColumns("Ticket_Code").Value & myRst.rdoColumns("Ticket_MinUnit").Value, String)
                GrpStats.Add(Reskiser, reskilift, Nothing, Nothing)
                myRst.MoveNext()
            End While
            myRst.Close()
        End If
        ' A query that fails without raising an error returns False here with nothing logged.
        LoadGStat = Tr
        Exit Function
L0:
        UpgradeSupport.GBasicGBGlobal_definst.GB.Error.InitWithString(Err.Description, GBasic.GDeclaration.EErrorLevel.GErr_ERROR, "GReportSkiBook", "LoadGstat", String.Empty, Err.Description, Err.Number, "")
        LoadGStat = False
    End Function

    '-----------------------------------------------------------------------------------
    'Charger les courts libéllés de la table contractcustomer
    '-----------------------------------------------------------------------------------
    Private Sub LoadCC(ByVal Company As GBasic.GBString)
        ' There is no error handler. A failed query leaves CCs unchanged and returns silently.
        Dim resultstr As String
        Dim checkstr As String
        Dim SQLQuery As String
        Dim Myrst As GBasic.GMDBResultSet = Nothing
        Dim Tr As Boolean
        Dim i As Integer

        SQLQuery = "SELECT Code,name FROM ContractCustomer"
        SQLQuery &= " WHERE CompanyCode" & Company.VBtoSQLEgal
        Tr = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResult(SQLQuery, Myrst, i)
        If Tr = True Then
            While Not Myrst.EOF
                resultstr = CType(Myrst.rdoColumns("name").Value, String)
                checkstr = CType(Myrst.rdoColumns("Code").Value, String)
                ' Stored as name keyed by code, which matches the ContractCustomer value read in
                ' Make.
                CCs.Add(resultstr, checkstr, Nothing, Nothing)
                Myrst.MoveNext()
            End While
            Myrst.Close()
        End If
    End Sub

    '-----------------------------------------------------------------------------------
    'Charger les courts libéllés de la table PriceGroup
    '-----------------------------------------------------------------------------------
    Private Sub LoadPG(ByVal Company As GBasic.GBString)
        ' Same shape as LoadCC: a failed query leaves the field unchanged.
        Dim resultstr As String
        Dim checkstr As String
        Dim SQLQuery As String
        Dim Myrst As GBasic.GMDBResultSet = Nothing
        Dim Tr As Boolean
        Dim RecCount As Integer

        SQLQuery = "SELECT Code,label FROM PriceGroup"
        SQLQuery &= " WHERE CompanyCode " & Company.VBtoSQLEgal

        Tr = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResult(SQLQuery, Myrst, RecCount)
        If Tr = True Then
            While Not Myrst.EOF
                resultstr = CType(Myrst.rdoColumns("label").Value, String)
                checkstr = CType(Myrst.rdoColumns("Code").Value, String)
                ' Stored as label keyed by code, which is the PriceGroup value Make passes to
                ' findPG.
                PGs.Add(resultstr, checkstr, Nothing, Nothing)
                Myrst.MoveNext()
            End While
            Myrst.Close()
        End If

    End Sub

End Class
