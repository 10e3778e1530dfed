' Builds a card-sales report in three steps: Make queries sales for one card type and a date
' range, filters and labels each aggregated row, and writes it through a GRCardBook record; Header
' and Edit then configure the shared report object GGlobal.GRI.CR and launch it. Up to three
' grouping criteria drive every stage: extra SELECT and GROUP BY columns, the six code/label
' columns filled by FillData, and the report title. Instance fields hold label collections that
' Make fills and FillData reads, so FillData only sees data after Make has built them. Header
' writes formula slots 0 to 4 and Edit writes from slot 5 upward; Edit ends by starting the
' report.
Option Strict Off
Option Explicit On

Imports GData
Imports GReport.GDeclaration
Imports GReport.GRCardBook

''' <summary>
''' Holds the per-run label collections shared between Make and FillData; an instance can be reused,
''' and these fields then carry over from one Make call to the next.
''' </summary>
Public Class GReportCardBook
    ''' <summary>
    ''' Message identifiers passed to MMessage.FindMessage, mostly under Section.SCardBook; explicit
    ''' values restart the numbering, so for example LTitleCardNumber follows LTitleOwnerCompany and
    ''' becomes 28, and ELHCardNum ends the header run at 40.
    ''' </summary>
    Private Enum Label
        LTitle = 0
        LTicket = 1
        LLabel = 2
        LQuantity
        LAmount
        LTotal
        LGeneral
        LAmountEuro
        LPrice
        LPriceEuro
        LCompany
        'Général
        ELBeginDate = 11
        ELEndDate
        'Total
        LTitleTime = 13
        LTitleProd
        LTitleCust
        LTitleProdCust
        LTitleTicket
        LTitleTicketType
        LTitleTicketAcc
        LTitleDate
        LTitlePriceGroup
        LPriceGroup
        LTitleUser
        LTitleCashDeskModel
        LTitleCashDesk
        LTitleContractcustomer
        LTitleOwnerCompany
        'TOTAL Section
        LTitleCardNumber

        'Header
        ELHTicket = 30
        ELHCompany
        ELHAccGrp
        ELHUser
        ELHCashDesk
        ELHCashDeskModel
        ELHtype
        ELHPG
        ELHCC
        ELHOwnCompany
        ELHCardNum

        'END
        LTitleDetail = 42
        ''' <summary>
        ''' LTitleBy is 50, so the two discount labels that follow implicitly take 51 and 52.
        ''' </summary>
        LTitleBy = 50
        ELDiscountPrice
        ELDiscountAmount

        ELHUnit = 53
        ELHProductType = 54
        ELHCustomerType = 55
        ELHValidity = 56
        ''' <summary>
        ''' Read from Section.SSaleBook in FillData rather than from Section.SCardBook like the
        ''' other members.
        ''' </summary>
        ETicketNotFoundMessage = 57
    End Enum
    ''' <summary>
    ''' TABU is the padding passed to GB.Tabul for most header labels; TABUP replaces it for the end
    ''' date and, when Detail is set, for every filter label.
    ''' </summary>
    Const TABU As Short = 17
    Const TABUComp As Short = 23
    Const TABUP As Short = 8

    ''' <summary>
    ''' Column label lookups for the first, second and third grouping, filled by
    ''' GGlobal.MakeColLabel in Make and searched in FillData's fallback case with the key built in
    ''' myTG.
    ''' </summary>
    Dim Col2 As New GBasic.GCollectionGBString
    Dim Col4 As New GBasic.GCollectionGBString
    Dim Col6 As New GBasic.GCollectionGBString

    ''' <summary>
    ''' Ticket type and accounting group labels, filled only when some grouping names those
    ''' criteria; FillData looks them up by company code plus ticket code plus minimum unit.
    ''' </summary>
    Dim TicketTypes As New GBasic.GCollectionGBString
    Dim TicketAccs As New GBasic.GCollectionGBString


    ''' <summary>
    ''' Runs the sales query, keeps each grouped row whose ticket has a label and whose quantity or
    ''' amount is non-zero, checks ticket-level filters, fills the six grouping columns and adds a
    ''' GRCardBook row. Returns the final value of result: False when the delete, the query or an
    ''' insert fails, otherwise the outcome of the last label-building step.
    ''' </summary>
    Public Function Make(ByRef Company As GBasic.GBString _
        , ByRef Users As GCollectionGCriteria _
        , ByRef CDMs As GCollectionGCriteria _
        , ByRef CDs As GCollectionGCriteria _
        , ByRef Tickets As GCollectionGCriteria _
        , ByRef Units As GCollectionGCriteria _
        , ByRef ProductTypes As GCollectionGCriteria _
        , ByRef CustomerTypes As GCollectionGCriteria _
        , ByRef Validities As GCollectionGCriteria _
        , ByRef Types As GCollectionGCriteria _
        , ByRef Accs As GCollectionGCriteria _
        , ByRef PGs As GCollectionGCriteria _
        , ByRef CCs As GCollectionGCriteria _
        , ByRef CardCompanys As GCollectionGCriteria _
        , ByRef CardNumbers As GCollectionGCriteria _
        , ByRef DateDeb As GBasic.GBDate _
        , ByRef DateEnd As GBasic.GBDate _
        , ByRef CardType As Short _
        , ByRef grp1 As ECardBookGrpCriteria _
        , ByRef grp2 As ECardBookGrpCriteria _
        , ByRef grp3 As ECardBookGrpCriteria _
        , ByRef Detail As Boolean _
        , ByVal StatusBar As GUI.GStatusBar _
        ) As Boolean
        ' Filled by ExecuteQueryWithResultNoNbr; only read once that call has succeeded.
        Dim myResult As GBasic.GMDBResultSet = Nothing
        ' One record object is reused for every insert, so each kept row overwrites its fields
        ' before AddNew; a field not assigned for a row keeps its previous value.
        Dim myRCardBook As New GRCardBook

        'Result code de la requete
        Dim SQL As String

        'result
        Dim result As Boolean

        ' Receive the converted price and amount from MainCurrency.Convert when a second currency
        ' exists.
        Dim codeP As Double
        Dim codeS As Double

        Dim Ticket As GData.GTicket

        ' Sale usage read from each row; it takes part in the ticket column, the validity filter
        ' key and the time grouping code.
        Dim TicketUsage As Integer

        Dim TicketCode As New GBasic.GBString
        Dim TicketLabel As New GBasic.GBString

        ' Ticket labels keyed by company code, ticket code and minimum unit joined without
        ' separators, built by MakeTS and used as the first gate on each row.
        Dim myTicketLabel As New GBasic.GCollectionGBString

        Dim myBeginDate As New GBasic.GBDate

        ' GiveNbGrp receives this local copy of grp1, while the rest of Make reads grp1 itself.
        Dim myGrp1 As ECardBookGrpCriteria = grp1

        'Nombre d'enregistrement traité
        Dim myCount As Integer

        'nb de grp à sortir
        Dim NbGrp As Integer

        Dim ProductTypesCode As System.Collections.Generic.List(Of String) 'contient la liste des codes des ProductTypes membres du groupe
        Dim ProductTypesProductCode As System.Collections.Generic.List(Of String) 'contient la liste des code des products du groupe
        Dim CustomerTypesCode As System.Collections.Generic.List(Of String) 'contient la liste des codes des CustomerTypes membres du groupe
        Dim CustomerTypesCustomerCode As System.Collections.Generic.List(Of String) 'contient la liste des code des customers du groupe
        Dim UnitsCode As System.Collections.Generic.List(Of String) 'contient la liste des codes des Units membres du groupe
        Dim UnitsValueCode As System.Collections.Generic.List(Of String) 'contient la liste des code des validity qui valident les criteres
        Dim ValiditiesCode As System.Collections.Generic.List(Of String) 'contient la liste des codes des Validities membres du groupe
        Dim ValiditiesValueCode As System.Collections.Generic.List(Of String) 'contient la liste des code des validityvalue qui valident les criteres

        ' NbGrp decides how many of grp1, grp2 and grp3 contribute columns to the query, the
        ' record and the labels; for example a value of 2 leaves grp3 out and blanks Col5 and
        ' Col6.
        NbGrp = GGlobal.GiveNbGrp(myGrp1, grp2, grp3)

        'Efface toutes les lignes de GRRevenue
        result = True

        'Mise à jour des critères de sélection
        StatusBar.State(GUI.GStatusBar.PaneEnum.StateAll, GGlobal.MMessage.FindMessage(Section.SMessage, Msg.MWait) & "...")
        ' Its outcome seeds result, so if the delete fails the query at the end of the SQL
        ' building is skipped and Make returns False.
        result = GGlobal.MRCardBook.DeleteAllGRCardBook(True)
        '
        'FROM SaleOperation AS S, CashState as CS , SaleMoreInfo as SMCard, SaleMoreInfo as SMCompany
        '
        SQL = "SELECT S.TicketCompanyCode,S.TicketCode,S.TicketMinUnit,S.TicketUsage"
        ' Discount rate, card number and price group are always selected because GROUP BY lists
        ' them and the insert loop reads them on every row.
        SQL = SQL & ", S.TicketPrice,s.discountrate,SMCard.info as infocard,S.PriceGroupCode"
        ' Quantities and amounts are summed per group; the amount adds the Difference column to
        ' each sale's Amount before summing.
        SQL = SQL & ", Sum(S.TicketQuantity) AS Quantity"
        SQL = SQL & ", Sum(S.Amount+ S.Difference) AS SAmount"

        'GRpCode
        Select Case grp1
            Case ECardBookGrpCriteria.ECBGCDate 'Date
                ' The alias keeps the column name AccountingDate, which FillData reads for the
                ' date grouping.
                SQL = SQL & ", CS.AccountingDate as AccountingDate"
            Case ECardBookGrpCriteria.ECBGCUser 'SaleNum
                SQL = SQL & ", CS.UserCode"
            Case ECardBookGrpCriteria.ECBGCCashDeskModel 'Magasin
                SQL = SQL & ", CS.CashDeskModelCode"
            Case ECardBookGrpCriteria.ECBGCCashdesk 'CashDeskCode
                SQL = SQL & ", CS.CashDeskCode"
            Case ECardBookGrpCriteria.ECBGCContractCustomer 'Client
                SQL = SQL & ", S.ContractCustomerCode"
            Case ECardBookGrpCriteria.ECBGCCardCompany
                ' Aliased InfoCompany because FillData reads that name for the card company
                ' grouping; the same column is also filtered below through CardCompanys.
                SQL = SQL & ", SMCompany.info as InfoCompany"
        End Select

        'GRpCode
        If NbGrp > 1 Then
            ' Second grouping is added only when at least two groups are requested, mirroring the
            ' first switch.
            Select Case grp2
                Case ECardBookGrpCriteria.ECBGCDate 'Date
                    SQL = SQL & ", CS.AccountingDate as AccountingDate"
                Case ECardBookGrpCriteria.ECBGCUser 'SaleNum
                    SQL = SQL & ", CS.UserCode"
                Case ECardBookGrpCriteria.ECBGCCashDeskModel 'Magasin
                    SQL = SQL & ", CS.CashDeskModelCode"
                Case ECardBookGrpCriteria.ECBGCCashdesk 'CashDeskCode
                    SQL = SQL & ", CS.CashDeskCode"
                Case ECardBookGrpCriteria.ECBGCContractCustomer 'Client
                    SQL = SQL & ", S.ContractCustomerCode"
                Case ECardBookGrpCriteria.ECBGCCardCompany
                    SQL = SQL & ", SMCompany.info as infoCompany"
            End Select
        End If

        'GRpCode
        If NbGrp > 2 Then
            Select Case grp3
                Case ECardBookGrpCriteria.ECBGCDate 'Date
                    SQL = SQL & ", CS.AccountingDate as AccountingDate"
                Case ECardBookGrpCriteria.ECBGCUser 'SaleNum
                    SQL = SQL & ", CS.UserCode"
                Case ECardBookGrpCriteria.ECBGCCashDeskModel 'Magasin
                    SQL = SQL & ", CS.CashDeskModelCode"
                Case ECardBookGrpCriteria.ECBGCCashdesk 'CashDeskCode
                    SQL = SQL & ", CS.CashDeskCode"
                Case ECardBookGrpCriteria.ECBGCContractCustomer 'Client
                    SQL = SQL & ", S.ContractCustomerCode"
                Case ECardBookGrpCriteria.ECBGCCardCompany
                    SQL = SQL & ", SMCompany.info as InfoCompany"
            End Select
        End If

        ' SaleMoreInfo is joined three times under different aliases, one per extra sale
        ' attribute: card type, card number and card-issuing company.
        SQL = SQL & " FROM SaleOperation AS S, CashState as CS , SaleMoreInfo as SMType"
        SQL = SQL & ", SaleMoreInfo as SMCard, SaleMoreInfo as SMCompany"

        'Lien vers CashState
        SQL = SQL & " WHERE CS.CompanyCode=S.CompanyCode"
        SQL = SQL & " AND CS.InternalRef=S.CashState_InternalRef "
        SQL = SQL & " AND CS.AccountingDate >= " & DateDeb.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
        SQL = SQL & " AND CS.AccountingDate <= " & DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)

        'Type de carte
        SQL = SQL & " AND S.CashState_internalRef=SMType.SaleOperation_CashStateRef"
        SQL = SQL & " AND S.InternalRef=SMType.SaleOperation_internalRef"
        SQL = SQL & " AND S.CompanyCode=SMType.SaleOperation_CompanyCode"
        SQL = SQL & " AND SMType.MoreInfoCode = 'MCTYP'"
        ' CardType is compared as text inside quotes, so a CardType of 4 produces SMType.Info =
        ' '4'.
        SQL = SQL & " AND SMType.Info = '" & CardType & "'"
        SQL = SQL & " AND SMType.Numorder = 1"

        'numéro de carte
        SQL = SQL & " AND S.CashState_internalRef=SMCard.SaleOperation_CashStateRef"
        SQL = SQL & " AND S.InternalRef=SMCard.SaleOperation_internalRef"
        SQL = SQL & " AND S.CompanyCode=SMCard.SaleOperation_CompanyCode"
        SQL = SQL & " AND SMCard.MoreInfoCode = 'MCNUM'"
        SQL = SQL & " AND SMCard.Numorder = 1"

        'Societe emettrice de carte
        SQL = SQL & " AND S.CashState_internalRef=SMCompany.SaleOperation_CashStateRef"
        SQL = SQL & " AND S.InternalRef=SMCompany.SaleOperation_internalRef"
        SQL = SQL & " AND S.CompanyCode=SMCompany.SaleOperation_CompanyCode"
        SQL = SQL & " AND SMCompany.MoreInfoCode = 'MCOWN'"
        SQL = SQL & " AND SMCompany.Numorder = 1"

        ' Company.VBtoSQLEgal supplies the comparison that follows the column name; everything
        ' after it is optional restrictions from the criteria collections.
        SQL = SQL & " AND S.TicketCompanyCode " & Company.VBtoSQLEgal
        ' Each helper returns a fragment appended directly to the WHERE clause, built from a
        ' criteria collection and the column it applies to.
        SQL = SQL & MakeLimit(Users, "CS.UserCode")
        SQL = SQL & MakeLimit(CDs, "CS.CashDeskCode")
        SQL = SQL & MakeLimit(CDMs, "CS.CashDeskModelCode")
        SQL = SQL & MakeLimit(PGs, "S.PriceGroupCode")
        SQL = SQL & MakeLimit(CardCompanys, "SMCompany.Info")
        SQL = SQL & MakeLimit(CardNumbers, "SMCard.Info")
        SQL = SQL & MakeTicketLimit(Tickets)
        SQL = SQL & MakeCCLimit(CCs, "S.ContractCustomerCode")
        ' GROUP BY must name every non-aggregated SELECT column, so the fixed list here matches
        ' the fixed SELECT list, and the switches below repeat the group columns added to SELECT.
        SQL = SQL & " GROUP BY S.TicketCompanyCode, S.TicketCode, S.TicketMinUnit, S.TicketUsage"
        SQL = SQL & ", S.TicketPrice, s.discountrate, S.PriceGroupCode, SMCARD.info"

        'GrpCode
        Select Case grp1
            Case ECardBookGrpCriteria.ECBGCDate 'Date
                SQL = SQL & ",CS.AccountingDate"
            Case ECardBookGrpCriteria.ECBGCUser 'SaleNum
                SQL = SQL & ", CS.UserCode"
            Case ECardBookGrpCriteria.ECBGCCashDeskModel 'Magasin
                SQL = SQL & ", CS.CashDeskModelCode"
            Case ECardBookGrpCriteria.ECBGCCashdesk 'CashDeskCode
                SQL = SQL & ", CS.CashDeskCode"
            Case ECardBookGrpCriteria.ECBGCContractCustomer 'Client
                SQL = SQL & ", S.ContractCustomerCode"
            Case ECardBookGrpCriteria.ECBGCCardCompany
                ' Here the underlying column is used rather than its InfoCompany alias.
                SQL = SQL & ", SMCompany.info"
        End Select

        'GrpCode
        If NbGrp > 1 Then
            Select Case grp2
                Case ECardBookGrpCriteria.ECBGCDate 'Date
                    SQL = SQL & ", CS.AccountingDate"
                Case ECardBookGrpCriteria.ECBGCUser 'SaleNum
                    SQL = SQL & ", CS.UserCode"
                Case ECardBookGrpCriteria.ECBGCCashDeskModel 'Magasin
                    SQL = SQL & ", CS.CashDeskModelCode"
                Case ECardBookGrpCriteria.ECBGCCashdesk 'CashDeskCode
                    SQL = SQL & ", CS.CashDeskCode"
                Case ECardBookGrpCriteria.ECBGCContractCustomer 'Client
                    SQL = SQL & ", S.ContractCustomerCode"
                Case ECardBookGrpCriteria.ECBGCCardCompany
                    SQL = SQL & ", SMCompany.info"
            End Select

        End If

        'Groupe 3
        If NbGrp > 2 Then
            Select Case grp3
                Case ECardBookGrpCriteria.ECBGCDate 'Date
                    SQL = SQL & ", CS.AccountingDate"
                Case ECardBookGrpCriteria.ECBGCUser 'SaleNum
                    SQL = SQL & ", CS.UserCode"
                Case ECardBookGrpCriteria.ECBGCCashDeskModel 'Magasin
                    SQL = SQL & ", CS.CashDeskModelCode"
                Case ECardBookGrpCriteria.ECBGCCashdesk 'CashDeskCode
                    SQL = SQL & ", CS.CashDeskCode"
                Case ECardBookGrpCriteria.ECBGCContractCustomer 'Client
                    SQL = SQL & ", S.ContractCustomerCode"
                Case ECardBookGrpCriteria.ECBGCCardCompany
                    SQL = SQL & ", SMCompany.info"
            End Select

        End If
        ' Rows come out sorted by ticket code and usage, both descending, then by card number.
        SQL = SQL & " ORDER BY S.TicketCode desc,S.TicketUsage desc,SMCard.info"

        ' The query only runs if the earlier delete succeeded; on failure control jumps straight
        ' to the exit label with result False.
        If result Then result = GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(SQL, myResult)
        If Not result Then GoTo Make_Quit

        'Creation de la collection de ticket
        result = MakeTS(Company, Nothing, Accs, Types, Tickets, myTicketLabel)
        'Mise à jour de la collection des labels pour les colonnes
        result = GGlobal.MakeColLabel(Col2, Company, grp1)
        If NbGrp > 1 AndAlso result Then
            result = GGlobal.MakeColLabel(Col4, Company, grp2)
        End If
        If NbGrp > 2 AndAlso result Then
            result = GGlobal.MakeColLabel(Col6, Company, grp3)
        End If

        'Creation de la collection de Type et acc (pour ticket)
        If grp1 = ECardBookGrpCriteria.ECBGCTicketType Or grp2 = ECardBookGrpCriteria.ECBGCTicketType Or grp3 = ECardBookGrpCriteria.ECBGCTicketType Then
            result = MakeGroupLabel(Company, Types, TicketTypes, GDataGDGlobal_definst.GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.TRTicketType))
        End If
        ' Same rule for the ticket accounting group labels, read by FillData through TicketAccs.
        If grp1 = ECardBookGrpCriteria.ECBGCTicketacc Or grp2 = ECardBookGrpCriteria.ECBGCTicketacc Or grp3 = ECardBookGrpCriteria.ECBGCTicketacc Then
            result = MakeGroupLabel(Company, Accs, TicketAccs, GDataGDGlobal_definst.GD.GetGroupTypeCode(GData.GDeclaration.EGroupTypeCode.TRTicketAccGrp))
        End If

        'Liste de product et customers
        'ProductTypesCode = (producttypecode, producttypeuse). Si producttypeuse est a Y alors filtre valide sur producttypecode
        'ProductTypesProductCode = (producttypecode, productcustomerCode). 
        '   Si ProducttypesCode = ProductTypesUseCode(producttypeuse = Y) alors le filtre est valide pour producttypecode/productcode
        '   Si ProducttypesCode = ProductTypesUseCode(producttypeuse = N) 
        '           tantque ProductTypesProductCode(Producttypecode) = ProductTypesUsecode (producttypeuse = N)
        '               si ProductTypesProductCode=Critere producttypecode alors productcode est membre du groupe
        ProductTypesCode = New System.Collections.Generic.List(Of String)
        ProductTypesProductCode = New System.Collections.Generic.List(Of String)
        ' Each criteria collection is split into two code lists, later passed together to
        ' ValidateValueInFilter for one ticket attribute.
        GGlobal.GetCodesInCriterion(ProductTypes, ProductTypesCode, ProductTypesProductCode)
        CustomerTypesCode = New System.Collections.Generic.List(Of String)
        CustomerTypesCustomerCode = New System.Collections.Generic.List(Of String)
        GGlobal.GetCodesInCriterion(CustomerTypes, CustomerTypesCode, CustomerTypesCustomerCode)
        UnitsCode = New System.Collections.Generic.List(Of String)
        UnitsValueCode = New System.Collections.Generic.List(Of String)
        GGlobal.GetCodesInCriterion(Units, UnitsCode, UnitsValueCode)
        ValiditiesCode = New System.Collections.Generic.List(Of String)
        ValiditiesValueCode = New System.Collections.Generic.List(Of String)
        GGlobal.GetCodesInCriterion(Validities, ValiditiesCode, ValiditiesValueCode)

        'Remplir la table GRRevenue avec les directives passées (Table GRTempRevenue)
        If result Then
            'Remplir GRRevenue
            If Not myResult.EOF Then
                ' Stops at end of data or as soon as result turns False; because MoveNext is
                ' skipped once result is False, a failed insert ends the loop on that row.
                Do While Not (myResult.EOF Or Not result)
                    'Creation de la ligne
                    '-------------------
                    Dim bListCriteria As Boolean = True

                    'Coeur de la clef principale = TicketCompanyCode+TicketCode+TicketMinUnit
                    myRCardBook.Label = myTicketLabel.FindItem(TrimObj(myResult.rdoColumns("TicketCompanyCode").Value) _
                    & TrimObj(myResult.rdoColumns("TicketCode").Value) & TrimObj(myResult.rdoColumns("TicketMinUnit").Value))
                    ' A row is kept only if its ticket has a non-empty label and either its summed
                    ' quantity or its summed amount is non-zero; since And does not short-circuit,
                    ' both numeric columns are converted for every row, labelled or not.
                    If (Not myRCardBook.Label Is Nothing AndAlso myRCardBook.Label.Value <> String.Empty) And _
                        (CDbl(myResult.rdoColumns("Quantity").Value) <> 0 Or CDbl(myResult.rdoColumns("SAmount").Value) <> 0) Then

                        ' Returns Nothing when the ticket is not defined, which switches the row
                        ' to the placeholder path below.
                        Ticket = GDataProxy.GetTicket( _
                            New GBasic.GBString(TrimObj(myResult.rdoColumns("TicketCompanyCode").Value)) _
                            , New GBasic.GBString(TrimObj(myResult.rdoColumns("TicketCode").Value)) _
                            , CShort(TrimObj(myResult.rdoColumns("TicketMinUnit").Value)) _
                            )
                        'Calcul du TicketUsage (+4 R18.03)
                        TicketUsage = CInt(Trim(CStr(myResult.rdoColumns("TicketUsage").Value)))

                        Dim bImport As Boolean
                        ' Placeholder tickets carry only company, code and minimum unit, bImport
                        ' is False, and none of the product, customer, unit or validity filters
                        ' are applied to them.
                        If Ticket Is Nothing Then
                            bImport = False

                            'attention tous les tickets ne sont pas créés !
                            'alors il faut créer des tickets speciaux
                            'Ces tickets se distinguent par la présence du mode de commercialisation

                            Ticket = New GData.GTicket
                            Ticket.CompanyCode = New GBasic.GBString(TrimObj(myResult.rdoColumns("TicketCompanyCode").Value))
                            Ticket.Code = New GBasic.GBString(TrimObj(myResult.rdoColumns("TicketCode").Value))
                            Ticket.MinUnit = CShort(TrimObj(myResult.rdoColumns("TicketMinUnit").Value))

                        Else
                            ' bImport tells FillData the ticket was found, so it can use the
                            ' ticket's type, unit and label data.
                            bImport = True

                            'vérification dans le ticket
                            'Rappel : les criteres tickettype et produit ont déjà été gérés
                            'plusieurs critères possibles : date et plage d'utilisation
                            If bListCriteria Then bListCriteria = GGlobal.ValidateValueInFilter(Ticket.ProductType_Code.Value.ToUpper, ProductTypesCode, ProductTypesProductCode)
                            If bListCriteria Then bListCriteria = GGlobal.ValidateValueInFilter(Ticket.CustomerType_Code.Value.ToUpper, CustomerTypesCode, CustomerTypesCustomerCode)
                            If bListCriteria Then bListCriteria = GGlobal.ValidateValueInFilter(Ticket.Unit_Code.Value.ToUpper, UnitsCode, UnitsValueCode)
                            ' The validity key is the upper-cased unit code followed by the
                            ' unpadded usage, for example unit J with usage 3 gives J3, unlike the
                            ' two-digit form used for the ticket column.
                            If bListCriteria Then bListCriteria = GGlobal.ValidateValueInFilter(Ticket.Unit_Code.Value.ToUpper & TicketUsage.ToString, ValiditiesCode, ValiditiesValueCode)

                        End If

                        If bListCriteria Then
                            myRCardBook.CompanyCode.Value = Ticket.CompanyCode.Value
                            ' The ticket column pads usage to two digits, so ticket T10 with usage
                            ' 3 is stored as T1003.
                            myRCardBook.Ticket.Value = Ticket.Code.Value & TicketUsage.ToString("00")
                            ' Under Option Strict Off these Object column values are assigned
                            ' without explicit conversion.
                            myRCardBook.Price.Value = myResult.rdoColumns("TicketPrice").Value
                            myRCardBook.Quantity = myResult.rdoColumns("Quantity").Value
                            myRCardBook.Amount.Value = myResult.rdoColumns("SAmount").Value
                            myRCardBook.PriceGroupCode.Value = TrimObj(myResult.rdoColumns("PriceGroupCode").Value)
                            myRCardBook.CardNumber.Value = TrimObj(myResult.rdoColumns("InfoCard").Value)
                            ' Discount fields are filled only for CardType 4; the discount amount
                            ' multiplies the row's discount rate by its summed quantity, for
                            ' example 2.5 times 4 gives 10.
                            If CardType = 4 Then
                                myRCardBook.DiscountPrice.Value = myResult.rdoColumns("Discountrate").Value
                                myRCardBook.DiscountAmount.Value = myRCardBook.DiscountPrice.Value * myRCardBook.Quantity

                            End If

                            ' Each grouping fills a code/label pair: grp1 into Col1 and Col2, grp2
                            ' into Col3 and Col4, grp3 into Col5 and Col6, each with its own label
                            ' collection.
                            FillData(grp1, Detail, myResult, Ticket, TicketUsage, bImport, Col2, myRCardBook.Col1, myRCardBook.Col2)
                            If NbGrp >= 2 Then
                                FillData(grp2, Detail, myResult, Ticket, TicketUsage, bImport, Col4, myRCardBook.Col3, myRCardBook.Col4)
                            Else
                                ' Unused group columns are blanked explicitly because the record
                                ' object is reused from the previous row.
                                myRCardBook.Col3.Value = String.Empty
                                myRCardBook.Col4.Value = String.Empty
                            End If
                            If NbGrp >= 3 Then
                                FillData(grp3, Detail, myResult, Ticket, TicketUsage, bImport, Col6, myRCardBook.Col5, myRCardBook.Col6)
                            Else
                                myRCardBook.Col5.Value = String.Empty
                                myRCardBook.Col6.Value = String.Empty
                            End If

                            ' Second-currency price and amount are set only when each conversion
                            ' succeeds; result is overwritten by AddNew just after, so a failed
                            ' conversion does not stop the run.
                            If Not GDataGDGlobal_definst.GD.SecondCurrency Is Nothing Then
                                'Remplir le second champs euro
                                result = GDataGDGlobal_definst.GD.MainCurrency.Convert(myRCardBook.Price.Value, GDataGDGlobal_definst.GD.SecondCurrency, codeP)
                                If result Then myRCardBook.EuroPrice.Value = codeP
                                result = GDataGDGlobal_definst.GD.MainCurrency.Convert(myRCardBook.Amount.Value, GDataGDGlobal_definst.GD.SecondCurrency, codeS)
                                If result Then myRCardBook.EuroAmount.Value = codeS
                            End If

                            ' A failed insert leaves result False, which ends the loop and becomes
                            ' Make's return value.
                            result = myRCardBook.AddNew(True)
                            If result Then
                                myCount = myCount + 1
                                ' The status bar shows progress every 50 inserted rows, for
                                ' example at 50, 100 and 150.
                                If myCount Mod 50 = 0 Then
                                    StatusBar.State(GUI.GStatusBar.PaneEnum.StateAll, GGlobal.MMessage.FindMessage(Section.SMessage, Msg.EWrite) & " (" & CStr(myCount) & ")")
                                End If
                            End If
                        End If
                    End If

                    ' Advancing only on success keeps the loop condition as the single exit point
                    ' for failures.
                    If result Then myResult.MoveNext()
                Loop
            Else
                'Dossier vide
            End If
        End If

' Reached both by the jump after a failed query and by falling through after the loop.
Make_Quit:
        Make = result
    End Function

    ''' <summary>
    ''' Sets one code/label column pair for one grouping criterion on the current row; a placeholder
    ''' ticket gets a fixed code and the not-found message whatever the criterion. For found tickets
    ''' the first switch sets the code and, for most criteria, a lookup key in myTG; the second
    ''' switch turns that into the label.
    ''' </summary>
    Private Sub FillData(ByVal grp As GDeclaration.ECardBookGrpCriteria _
        , ByVal detail As Boolean _
        , ByVal myResult As GBasic.GMDBResultSet _
        , ByVal Ticket As GData.GTicket _
        , ByVal TicketUsage As Integer _
        , ByVal ticketFound As Boolean _
        , ByVal LabelList As GBasic.GCollectionGBString _
        , ByRef colCode As GBasic.GBString _
        , ByRef colLabel As GBasic.GBString _
        )
        ' Lookup key for LabelList; criteria that do not set it leave it empty, and those criteria
        ' get their label elsewhere.
        Dim myTG As New GBasic.GBString

        If Not ticketFound Then
            ' Unpadded usage here, so ticket T10 with usage 3 gives T103.
            colCode.Value = Ticket.Code.Value & TicketUsage.ToString
            colLabel.Value = GGlobal.MMessage.FindMessage(GGlobal.Section.SSaleBook, Label.ETicketNotFoundMessage)

        Else
            ' Criteria that read a result column depend on Make having added that column to the
            ' SELECT for this grouping; InfoCard and PriceGroupCode are always selected.
            Select Case grp
                Case ECardBookGrpCriteria.ECBGCTime
                    ' The time grouping code is the unit code plus two-digit usage, for example
                    ' unit J with usage 3 gives J03.
                    colCode.Value = Ticket.Unit_Code.Value & TicketUsage.ToString("00")
                Case ECardBookGrpCriteria.ECBGCProduct
                    colCode.Value = Ticket.ProductType_Code.Value
                    ' The key joins company and code with a hyphen, so it must match the form used
                    ' when the label collection was built.
                    myTG.Value = Ticket.ProductType_CompanyCode.Value & "-" & Ticket.ProductType_Code.Value
                Case ECardBookGrpCriteria.ECBGCCustomer
                    colCode.Value = Ticket.CustomerType_Code.Value
                    myTG.Value = Ticket.CustomerType_CompanyCode.Value & "-" & Ticket.CustomerType_Code.Value
                Case ECardBookGrpCriteria.ECBGCProductCustomer
                    colCode.Value = Ticket.ProductType_Code.Value & Ticket.CustomerType_Code.Value
                    myTG.Value = Ticket.CompanyCode.Value & "-" & Ticket.ProductType_Code.Value & "-" & Ticket.CustomerType_Code.Value
                Case ECardBookGrpCriteria.ECBGCTicket
                    colCode.Value = Ticket.Code.Value & TicketUsage.ToString("00")
                    myTG.Value = String.Empty
                Case ECardBookGrpCriteria.ECBGCTicketType
                    ' The ticket type label found in TicketTypes becomes the code itself, and that
                    ' code, prefixed by the company, is the key into LabelList.
                    colCode.Value = GGlobal.FindLabel(TicketTypes, Ticket.CompanyCode.Value & TrimObj(myResult.rdoColumns("TicketCode").Value) & TrimObj(myResult.rdoColumns("TicketMinUnit").Value))
                    myTG.Value = Ticket.CompanyCode.Value & colCode.Value
                Case ECardBookGrpCriteria.ECBGCTicketacc
                    colCode.Value = GGlobal.FindLabel(TicketAccs, Ticket.CompanyCode.Value & TrimObj(myResult.rdoColumns("TicketCode").Value) & TrimObj(myResult.rdoColumns("TicketMinUnit").Value))
                    myTG.Value = Ticket.CompanyCode.Value & colCode.Value
                Case ECardBookGrpCriteria.ECBGCDate
                    ' The accounting date keeps two forms: the DateFormatStringRevDB form as code
                    ' and the DateFormatString form as label.
                    Dim mydate As New GBasic.GBDate(CDate(myResult.rdoColumns("AccountingDate").Value))
                    colCode.Value = mydate.DateFormatStringRevDB
                    colLabel.Value = mydate.DateFormatString
                Case ECardBookGrpCriteria.ECBGCPriceGroup
                    colCode.SQLToVB(myResult.rdoColumns("PriceGroupCode").Value)
                    myTG.Value = Ticket.CompanyCode.Value & colCode.Value
                Case ECardBookGrpCriteria.ECBGCUser
                    colCode.SQLToVB(myResult.rdoColumns("UserCode").Value)
                    myTG.Value = Ticket.CompanyCode.Value & colCode.Value
                Case ECardBookGrpCriteria.ECBGCCashDeskModel
                    colCode.SQLToVB(myResult.rdoColumns("CashDeskModelCode").Value)
                    myTG.Value = Ticket.CompanyCode.Value & colCode.Value
                Case ECardBookGrpCriteria.ECBGCCashdesk
                    colCode.SQLToVB(myResult.rdoColumns("CashDeskCode").Value)
                    myTG.Value = Ticket.CompanyCode.Value & colCode.Value
                Case ECardBookGrpCriteria.ECBGCContractCustomer
                    colCode.SQLToVB(myResult.rdoColumns("ContractCustomerCode").Value)
                    myTG.Value = Ticket.CompanyCode.Value & colCode.Value
                Case ECardBookGrpCriteria.ECBGCCardCompany
                    ' Card company and card number have no separate label source, so the label
                    ' repeats the code.
                    colCode.SQLToVB(myResult.rdoColumns("InfoCompany").Value)
                    colLabel.Value = colCode.Value
                Case ECardBookGrpCriteria.ECBGCCardNumber
                    colCode.SQLToVB(myResult.rdoColumns("InfoCard").Value)
                    colLabel.Value = colCode.Value
            End Select

            'Détermination du label du code colonne
            Select Case grp
                Case ECardBookGrpCriteria.ECBGCTime 'Ticket entier
                    ' Picks a validity label from the ticket's unit company, unit code and usage.
                    colLabel.Value = GGlobal.FindBestValidityLabel(Ticket.Unit_CompanyCode.Value, Ticket.Unit_Code.Value, TicketUsage)

                Case ECardBookGrpCriteria.ECBGCTicket
                    ' With detail on, the label is left empty here.
                    If Not detail Then
                        colLabel.Value = Ticket.Label.Value
                    Else
                        colLabel.Value = String.Empty
                    End If

                ' Labels for these criteria were already set alongside their codes, so nothing
                ' happens here.
                Case ECardBookGrpCriteria.ECBGCDate, ECardBookGrpCriteria.ECBGCCardCompany, ECardBookGrpCriteria.ECBGCCardNumber
                    'Ici, le label est converti en même temps que le code
                Case Else
                    'Gestion des codes non groupés
                    colLabel.Value = GGlobal.FindLabel(LabelList, myTG.Value)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Fills report formulas from slot 5 onward, builds the title from the card type and the
    ''' groupings, chooses the report file from Detail and CardType, and starts the report. Returns
    ''' early without launching when the report file name cannot be read from configuration.
    ''' </summary>
    Public Sub Edit(ByRef destination As Short _
    , ByRef grp1 As GDeclaration.ECardBookGrpCriteria _
    , ByRef grp2 As GDeclaration.ECardBookGrpCriteria _
    , ByRef grp3 As GDeclaration.ECardBookGrpCriteria _
    , ByRef CardType As Short _
    , ByRef Detail As Boolean _
    , ByRef RTitle As GBasic.GBString _
    )
        ' Receives the conversion rate into the second currency, read only when FindConvertRateIn
        ' succeeds.
        Dim f As New GBasic.GBDouble
        ' Holds the report file name read from configuration.
        Dim text As String = String.Empty

        Dim myGrp1 As ECardBookGrpCriteria = grp1

        Dim result As Boolean

        'Ticket info
        Dim PosTab As Short
        Dim NbGrp As Integer

        'Code de la devise
        Dim sCodeAlpha As String

        ' Same group count rule as Make, so title parts and the FNbGrp formula agree with the
        ' columns Make filled.
        NbGrp = GGlobal.GiveNbGrp(myGrp1, grp2, grp3)

        result = True

        'Titre du menu
        'Exemple : total des CA par jour et par guichet
        'GRpCode
        GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitle)
        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(Section.SCardType, CardType)
        GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleBy)
        ' The first grouping title follows a space; the second and third follow a slash, giving
        ' for example base, card type, by, date/user.
        Select Case grp1
            Case ECardBookGrpCriteria.ECBGCTime 'Temps
                GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleTime)
            Case ECardBookGrpCriteria.ECBGCProduct 'Produit
                GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleProd)
            Case ECardBookGrpCriteria.ECBGCCustomer 'Client
                GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleCust)
            Case ECardBookGrpCriteria.ECBGCProductCustomer 'Produit-Client
                GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleProdCust)
            Case ECardBookGrpCriteria.ECBGCTicket 'Ticket
                GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleTicket)
            Case ECardBookGrpCriteria.ECBGCTicketType
                GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleTicketType)
            Case ECardBookGrpCriteria.ECBGCTicketacc
                GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleTicketAcc)
            Case ECardBookGrpCriteria.ECBGCDate 'Date
                GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleDate)
            Case ECardBookGrpCriteria.ECBGCPriceGroup
                GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitlePriceGroup)
            Case ECardBookGrpCriteria.ECBGCUser 'SaleNum
                GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleUser)
            Case ECardBookGrpCriteria.ECBGCCashDeskModel 'Magasin
                GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleCashDeskModel)
            Case ECardBookGrpCriteria.ECBGCCashdesk 'CashDeskCode
                GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleCashDesk)
            Case ECardBookGrpCriteria.ECBGCContractCustomer 'Client
                GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleContractcustomer)
            Case ECardBookGrpCriteria.ECBGCCardCompany
                GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleOwnerCompany)
            Case ECardBookGrpCriteria.ECBGCCardNumber
                GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleCardNumber)
        End Select
        'Second groupe
        If NbGrp > 1 Then
            Select Case grp2
                Case ECardBookGrpCriteria.ECBGCTime 'Temps
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleTime)
                Case ECardBookGrpCriteria.ECBGCProduct 'Produit
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleProd)
                Case ECardBookGrpCriteria.ECBGCCustomer 'Client
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleCust)
                Case ECardBookGrpCriteria.ECBGCProductCustomer 'Produit-Client
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleProdCust)
                Case ECardBookGrpCriteria.ECBGCTicket 'Ticket
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleTicket)
                Case ECardBookGrpCriteria.ECBGCTicketType
                    'Titre Ticket type
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleTicketType)
                Case ECardBookGrpCriteria.ECBGCTicketacc
                    'Titre Ticket acc
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleTicketAcc)
                Case ECardBookGrpCriteria.ECBGCDate 'Date
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleDate)
                Case ECardBookGrpCriteria.ECBGCPriceGroup
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitlePriceGroup)
                Case ECardBookGrpCriteria.ECBGCUser 'SaleNum
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleUser)
                Case ECardBookGrpCriteria.ECBGCCashDeskModel 'Magasin
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleCashDeskModel)
                Case ECardBookGrpCriteria.ECBGCCashdesk 'CashDeskCode
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleCashDesk)
                Case ECardBookGrpCriteria.ECBGCContractCustomer 'Client
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleContractcustomer)
                Case ECardBookGrpCriteria.ECBGCCardCompany
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleOwnerCompany)
                Case ECardBookGrpCriteria.ECBGCCardNumber
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleCardNumber)
            End Select
        End If
        'troisième
        If NbGrp > 2 Then
            Select Case grp3
                Case ECardBookGrpCriteria.ECBGCTime 'Temps
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleTime)
                Case ECardBookGrpCriteria.ECBGCProduct 'Produit
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleProd)
                Case ECardBookGrpCriteria.ECBGCCustomer 'Client
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleCust)
                Case ECardBookGrpCriteria.ECBGCProductCustomer 'Produit-Client
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleProdCust)
                Case ECardBookGrpCriteria.ECBGCTicket 'Ticket
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleTicket)
                Case ECardBookGrpCriteria.ECBGCTicketType
                    'Titre Ticket type
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleTicketType)
                Case ECardBookGrpCriteria.ECBGCTicketacc
                    'Titre Ticket acc
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleTicketAcc)
                Case ECardBookGrpCriteria.ECBGCDate 'Date
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleDate)
                Case ECardBookGrpCriteria.ECBGCPriceGroup
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitlePriceGroup)
                Case ECardBookGrpCriteria.ECBGCUser 'SaleNum
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleUser)
                Case ECardBookGrpCriteria.ECBGCCashDeskModel 'Magasin
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleCashDeskModel)
                Case ECardBookGrpCriteria.ECBGCCashdesk 'CashDeskCode
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleCashDesk)
                Case ECardBookGrpCriteria.ECBGCContractCustomer 'Client
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleContractcustomer)
                Case ECardBookGrpCriteria.ECBGCCardCompany
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleOwnerCompany)
                Case ECardBookGrpCriteria.ECBGCCardNumber
                    GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & "/" & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleCardNumber)
            End Select
        End If

        'si le titre est déjà précisé
        If RTitle.Value <> String.Empty Then
            GGlobal.GRI.CR.ReportTitle = RTitle.Value
        End If

        If Detail Then
            GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTitleDetail)
        End If

        ' The window title copies the final report title.
        GGlobal.GRI.CR.WindowTitle = GGlobal.GRI.CR.ReportTitle

        ' Header uses formula slots 0 to 4, so Edit starts at 5 and numbers every slot relative to
        ' PosTab, reaching up to slot 25.
        PosTab = 5
        'Libellé du tableau
        GGlobal.GRI.CR.FFormulas(PosTab + 0) = "FGH1Quantity='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LQuantity)) & "'"
        GGlobal.GRI.CR.FFormulas(PosTab + 1) = "FGH1Amount='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LAmount)) & "'"
        GGlobal.GRI.CR.FFormulas(PosTab + 2) = "FGF1Total='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTotal)) & "'"
        GGlobal.GRI.CR.FFormulas(PosTab + 3) = "FRFGeneral='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LGeneral)) & "'"

        'Configuration de l'affichage de la devise
        'Mise à jour de la devise
        '------------------------
        'Code
        sCodeAlpha = GDataGDGlobal_definst.GD.MainCurrency.CodeAlpha.VBtoCR
        If GDataGDGlobal_definst.GD.MainCurrency.WithBlank.Value Then
            If GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value Then
                sCodeAlpha = sCodeAlpha & " "
            Else
                sCodeAlpha = " " & sCodeAlpha
            End If
        End If
        GGlobal.GRI.CR.FFormulas(PosTab + 4) = "FCodeAlpha='" & sCodeAlpha & "'"
        'Format
        GGlobal.GRI.CR.FFormulas(PosTab + 5) = "FFormat='" & GDataGDGlobal_definst.GD.MainCurrency.CFormat.VBtoCR & "'"

        ' Second-currency code, format and rate formulas are written only when a second currency
        ' exists and a conversion rate can be found; the rate is rounded to 8 decimals.
        If Not GDataGDGlobal_definst.GD.SecondCurrency Is Nothing Then
            result = GDataGDGlobal_definst.GD.MainCurrency.FindConvertRateIn(GDataGDGlobal_definst.GD.SecondCurrency, f)
            If result Then
                GGlobal.GRI.CR.FFormulas(PosTab + 6) = "FSecondCodeAlpha=' " & GDataGDGlobal_definst.GD.SecondCurrency.CodeAlpha.VBtoCR & "'"
                GGlobal.GRI.CR.FFormulas(PosTab + 7) = "FSecondFormat='" & GDataGDGlobal_definst.GD.SecondCurrency.CFormat.VBtoCR & "'"
                GGlobal.GRI.CR.FFormulas(PosTab + 8) = "FSecondRate='" & GBasicGBGlobal_definst.GB.RoundDouble(f.Value, 8) & "'"
            End If
        End If
        ' Date flags are set for all three groupings independently of NbGrp, each set to 1 only
        ' when that grouping is the date.
        If grp1 = ECardBookGrpCriteria.ECBGCDate Then
            GGlobal.GRI.CR.FFormulas(PosTab + 9) = "FIsDate='1'"
        Else
            GGlobal.GRI.CR.FFormulas(PosTab + 9) = "FIsDate='0'"
        End If
        If grp2 = ECardBookGrpCriteria.ECBGCDate Then
            GGlobal.GRI.CR.FFormulas(PosTab + 10) = "FIsDate2='1'"
        Else
            GGlobal.GRI.CR.FFormulas(PosTab + 10) = "FIsDate2='0'"
        End If
        If grp3 = ECardBookGrpCriteria.ECBGCDate Then
            GGlobal.GRI.CR.FFormulas(PosTab + 11) = "FIsDate3='1'"
        Else
            GGlobal.GRI.CR.FFormulas(PosTab + 11) = "FIsDate3='0'"
        End If

        'Le nombre de groupe à sortir sert à effectuer la mise en page (nombre de ligne à la place d'un stop)
        GGlobal.GRI.CR.FFormulas(PosTab + 12) = "FNbGrp='" & Trim(Str(NbGrp)) & "'"

        'Mise à jour des labels des paramètres
        '------------------------------------
        If GDataGDGlobal_definst.GD.MainCurrency.CurrencyType = GData.GDeclaration.ECurrencyType.ECTEuro Then
            GGlobal.GRI.CR.ParameterFields(0) = "PEuro;1;TRUE"
        Else
            GGlobal.GRI.CR.ParameterFields(0) = "PEuro;0;TRUE"
        End If

        'Symbol Place
        GGlobal.GRI.CR.FFormulas(PosTab + 13) = "FSymbolPlace='" & IIf(GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value, "Before", "After") & "'"

        ' Four report files are possible: ReportAct or Report with Detail, ReportLightAct or
        ' ReportLight without it, the Act variants chosen when CardType is 4.
        If Detail Then
            If CardType = 4 Then
                result = GGlobal.Config.ReadString("ReportCardBook", "ReportAct", String.Empty, text, False)
                ' In detail mode slot 14 holds the discount price caption and slot 15 the discount
                ' amount; in light mode slot 14 holds the discount amount caption instead.
                GGlobal.GRI.CR.FFormulas(PosTab + 14) = "FGH1DiscountPrice='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.ELDiscountPrice)) & "'"
                GGlobal.GRI.CR.FFormulas(PosTab + 15) = "FGH1DiscountAmount='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.ELDiscountAmount)) & "'"
            Else
                result = GGlobal.Config.ReadString("ReportCardBook", "Report", String.Empty, text, False)
            End If

            ' Card number, label, price, price group and ticket captions are written only in
            ' detail mode.
            GGlobal.GRI.CR.FFormulas(PosTab + 16) = "FGH1CardNum='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.ELHCardNum)) & "'"
            GGlobal.GRI.CR.FFormulas(PosTab + 17) = "FGH1Label='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LLabel)) & "'"
            GGlobal.GRI.CR.FFormulas(PosTab + 18) = "FGH1Price='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LPrice)) & "'"
            GGlobal.GRI.CR.FFormulas(PosTab + 19) = "FGH1PriceGroupCode='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LPriceGroup)) & "'"
            GGlobal.GRI.CR.FFormulas(PosTab + 20) = "FGH1Ticket='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.LTicket)) & "'"
        Else
            If CardType = 4 Then
                result = GGlobal.Config.ReadString("ReportCardBook", "ReportLightAct", String.Empty, text, False)
                GGlobal.GRI.CR.FFormulas(PosTab + 14) = "FGH1DiscountAmount='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.ELDiscountAmount)) & "'"
            Else
                result = GGlobal.Config.ReadString("ReportCardBook", "ReportLight", String.Empty, text, False)
            End If

        End If
        ' If the configuration read failed, the report is left configured but not launched.
        If Not result Then Exit Sub

        ' The file name read from configuration is resolved relative to GB.G7Path.
        GGlobal.GRI.CR.ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" & text

        'Affichage du resultat
        GGlobal.GRI.CR.Destination = CType(destination, GUI.GReportViewer.DestinationEnum)
        GGlobal.GRI.CR.WindowState = System.Windows.Forms.FormWindowState.Maximized
        ' InitCR is called before Action is set, which is the last step of the launch.
        GGlobal.GRI.InitCR()
        GGlobal.GRI.CR.Action = 1

    End Sub

    ''' <summary>
    ''' Resets the report object, then writes formula slots 0 to 4 with the print time, company,
    ''' date range and company list, and rebuilds the filter summary from each criteria collection.
    ''' It must come before Edit, since the reset at its start would otherwise discard Edit's
    ''' formulas and title.
    ''' </summary>
    Public Sub Header(ByRef Detail As Boolean _
        , ByRef Company As GData.GCompany _
        , ByRef companys As String _
        , ByRef Users As GCollectionGCriteria _
        , ByRef CDMs As GCollectionGCriteria _
        , ByRef CDs As GCollectionGCriteria _
        , ByRef Tickets As GCollectionGCriteria _
        , ByRef Units As GCollectionGCriteria _
        , ByRef ProductTypes As GCollectionGCriteria _
        , ByRef CustomerTypes As GCollectionGCriteria _
        , ByRef Validities As GCollectionGCriteria _
        , ByRef Types As GCollectionGCriteria _
        , ByRef Accs As GCollectionGCriteria _
        , ByRef PGs As GCollectionGCriteria _
        , ByRef CCs As GCollectionGCriteria _
        , ByRef CardCompanys As GCollectionGCriteria _
        , ByRef CardNumbers As GCollectionGCriteria _
        , ByRef DateDeb As GBasic.GBDate _
        , ByRef DateEnd As GBasic.GBDate _
        )
        'reset flag
        GGlobal.GRI.CR.Reset()

        'Date d'édition
        GGlobal.GRI.CR.FFormulas(0) = "FRHNow='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(Section.SGeneral, Msg.MNow)) & " " & CStr(Now) & " - " & GBasicGBGlobal_definst.GB.VBtoCR(GBasicGBGlobal_definst.GB.ActiveSeasonLabel) & "'"

        'Titre de l'édition
        GGlobal.GRI.CR.FFormulas(1) = "FRHEditComp='" & Company.Name.VBtoCR & " (" & Company.Code.VBtoCR & ")'"

        'Critères de l'impression
        GGlobal.GRI.CR.FFormulas(2) = "FRHBeginDate='" & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.ELBeginDate), TABU) & ": " & DateDeb.DateFormatString & "'"
        ' The end date label is padded with TABUP, unlike the begin date which uses TABU.
        GGlobal.GRI.CR.FFormulas(3) = "FRHEndDate='" & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.ELEndDate), TABUP) & ": " & DateEnd.DateFormatString & "'"

        'Companys
        GGlobal.GRI.CR.FFormulas(4) = "FRHCompany='" & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.ELHCompany), TABU) & ": " & GBasicGBGlobal_definst.GB.VBtoCR(companys) & "'"

        'Reinitialisation du tableau de filtre
        ClearReportFilter()

        ' Detail switches every filter label to the TABUP padding.
        Dim tabs As Short = TABU
        If Detail Then tabs = TABUP

        ' Each filter line is a padded label followed by ": " and the collection's criteria; every
        ' call passes False as the last argument.
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.ELHUser), tabs) & ": ", Users, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.ELHCashDeskModel), tabs) & ": ", CDMs, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.ELHCashDesk), tabs) & ": ", CDs, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.ELHTicket), tabs) & ": ", Tickets, False)

        'Loc8
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.ELHProductType), tabs) & ": ", ProductTypes, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.ELHCustomerType), tabs) & ": ", CustomerTypes, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.ELHUnit), tabs) & ": ", Units, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.ELHValidity), tabs) & ": ", Validities, False)

        ' Accounting group, ticket type, price group, contract customer, card company and card
        ' number criteria follow, each with its own header label.
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.ELHAccGrp), tabs) & ": ", Accs, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.ELHtype), tabs) & ": ", Types, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.ELHPG), tabs) & ": ", PGs, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.ELHCC), tabs) & ": ", CCs, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.ELHOwnCompany), tabs) & ": ", CardCompanys, False)
        MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(Section.SCardBook, Label.ELHCardNum), tabs) & ": ", CardNumbers, False)

    End Sub
End Class
