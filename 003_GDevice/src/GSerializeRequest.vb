' Gives a GRequest a flat form that XmlSerializer can write and read, and turns that form back
' into a GRequest. The constructor reads each carried value out of a GRequest, taking .Value from
' its code and date wrappers. ConvertToGRequest writes the same values back. The ArrayLists and
' the keycard StringCollection get fresh lists on the way in and are appended to item by item on
' the way out. TraceData, RMoreInfos, PermissionsRawData, RFDataCarrier, Support, PersoClient and
' PermissionRental pass as the same references both ways, and a field added here must be copied in
' both methods to survive the round trip.
Imports System.Xml.Serialization
Imports GBasic
Imports GKDLibCS
Imports System.Collections.Generic

''' <summary>
''' XmlSerializer writes public fields, so each field below becomes a child of a "Request" element,
''' and the empty constructor is the one used when reading.
''' </summary>
<XmlType("Request")> _
Public Class GSerializeRequest

    Public CompanyCode As String
    Public Code As String
    Public CashDeskCode As String
    Public CashDeskModelCode As String
    Public UserCode As String
    Public PrintingFormatCode As String
    Public LocalPrinterCode As Short
    Public DistantPrinterCode As Short
    Public Quantity As Short
    Public NumberOfPrinted As Short
    Public Status As ERequestStatus
    Public PaperSource As EPaperSource
    Public Support As GCodeAndCompany
    Public IsSpecimen As Boolean
    Public StartValidityDate As Date
    Public StopValidityDate As Date
    Public BatchNumOrder As Integer
    Public BatchQuantity As Integer
    Public SerialNumber As String
    Public ContractCustomerCode As String
    Public PriceGroupCode As String
    Public ClientCode As String
    Public IsDeposit As Boolean

    Public StatusText As String
    Public SerialNumberToCheck As String
    Public PrintingFormatXDim As Short
    Public PrintingFormatYDim As Short
    Public RequestType As ERequestType
    Public TicketCode As String
    Public MoneticData As String
    Public MoneticFunction As ERTRequestMoneticType
    Public MoneticCompId As Short
    Public MoneticSerialNumber As String
    Public MoneticWithEject As Boolean
    Public PersoClient As GPersoClient
    Public MainTicketCode As String
    Public LogMessage As String

    Public TraceRequest As Boolean
    ''' <summary>
    ''' TraceData and RMoreInfos start as Nothing and only hold a list once the constructor copies
    ''' the source's reference.
    ''' </summary>
    Public TraceData As System.Collections.Generic.List(Of String)


    ''' <summary>
    ''' An untyped ArrayList tells the serializer nothing about its items, so each XmlArrayItem
    ''' names the single class its items are written and read as.
    ''' </summary>
    <XmlArrayItem(Type:=GetType(GRTicketCode))> _
    Public RTicketsCodes As New ArrayList
    <XmlArrayItem(Type:=GetType(GRField))> _
     Public RFields As New ArrayList
    <XmlArrayItem(Type:=GetType(GRBackground))> _
    Public RBackGrounds As New ArrayList
    Public RMoreInfos As System.Collections.Generic.List(Of GRMoreInfo)

    <XmlArrayItem(Type:=GetType(GRRental))> _
    Public RRentals As New ArrayList
    ''' <summary>
    ''' Created with the field so that CopyCollection in the constructor has a list to append to.
    ''' </summary>
    Public RRecycledKeycards As New System.Collections.Specialized.StringCollection

    ' Permission, Payment or Serial
    Public PermissionsRawData As Byte()

    Public RFDataCarrier As GKDLibCS.RFDataCarrier

    ' position of the datamatrix behind the ticket code if necessary
    Public BarcodeData As String

    ' rental permission
    Public PermissionRental As GPermissionRental

#Region " Constructors "
    '---------------------------------------------------------------------------------
    ' Constructor
    '---------------------------------------------------------------------------------
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Specialized constructor for serialization purpose
    ''' </summary>
    ''' <param name="re">The GRequest object to serialize</param>
    Public Sub New(ByVal re As GRequest)

        ' --- Copy data from the original equest
        Status = re._Status
        StatusText = re._StatusText
        LogMessage = re._LogMessage

        ' Each .Value read assumes the wrapper on re is not Nothing, or a NullReferenceException
        ' is raised here.
        CompanyCode = re.CompanyCode.Value
        Code = re.Code.Value
        CashDeskCode = re.CashDeskCode.Value
        CashDeskModelCode = re.CashDeskModelCode.Value
        UserCode = re.UserCode.Value
        PrintingFormatCode = re.PrintingFormatCode.Value
        LocalPrinterCode = re.LocalPrinterCode
        DistantPrinterCode = re.DistantPrinterCode
        Quantity = re.Quantity
        NumberOfPrinted = re.NumberOfPrinted
        PaperSource = re.PaperSource
        Support = re.Support
        IsSpecimen = re.IsSpecimen
        StartValidityDate = re.StartValidityDate.Value
        StopValidityDate = re.StopValidityDate.Value
        BatchNumOrder = re.BatchNumOrder
        BatchQuantity = re.BatchQuantity
        SerialNumber = re.SerialNumber.Value
        ContractCustomerCode = re.ContractCustomerCode.Value
        PriceGroupCode = re.PriceGroupCode.Value
        ClientCode = re.ClientCode.Value
        IsDeposit = re.IsDeposit

        SerialNumberToCheck = re.SerialNumberToCheck.Value
        PrintingFormatXDim = re.PrintingFormatXDim
        PrintingFormatYDim = re.PrintingFormatYDim
        RequestType = re.RequestType
        TicketCode = re.TicketCode.Value
        MoneticData = re.MoneticData
        MoneticFunction = re.MoneticFunction
        MoneticCompId = re.MoneticCompId
        MoneticSerialNumber = re.MoneticSerialNumber
        MoneticWithEject = re.MoneticWithEject
        PersoClient = re.PersoClient
        MainTicketCode = re.MainTicketCode.Value

        TraceRequest = re.TraceRequest
        ' The trace list is shared rather than copied, so entries added later through either
        ' object show in both.
        TraceData = re.TraceData

        ' New ArrayList copies the item references into a new list, so later adds or removes on
        ' re's lists leave these alone, while the items themselves stay shared.
        RTicketsCodes = New ArrayList(re.RTicketsCodes)
        RFields = New ArrayList(re.RFields)
        RBackGrounds = New ArrayList(re.RBackGrounds)
        RRentals = New ArrayList(re.RRentals)
        PermissionsRawData = re.PermissionsRawData
        RFDataCarrier = re.RFDataCarrier
        BarcodeData = re.BarcodeData
        PermissionRental = re.PermissionRental
        RMoreInfos = re.RMoreInfos
        ' StringCollection has no copying constructor, so the codes are appended one by one.
        CopyCollection(re.RRecycledKeycards, RRecycledKeycards)

    End Sub

#End Region

    ''' <summary>
    ''' Appends each item of Source to Dest in enumeration order without clearing Dest, so existing
    ''' items stay and duplicates are kept; a Nothing Source throws when enumerated.
    ''' </summary>
    Public Sub CopyCollection(ByVal Source As IEnumerable, ByVal Dest As IList)
        For Each o As Object In Source
            Dest.Add(o)
        Next
    End Sub

    ''' <summary>
    ''' Converts the current object in a GRequest
    ''' </summary>
    ''' <param name="re">The converted request</param>
    Public Sub ConvertToGRequest(ByVal re As GRequest)

        ' Values go into re's existing wrapper objects through .Value, so re must already hold
        ' those wrappers.
        With re

            ' --- Copy data from the original equest
            ._Status = Status
            ._StatusText = StatusText
            ._LogMessage = LogMessage

            .CompanyCode.Value = CompanyCode
            .Code.Value = Code
            .CashDeskCode.Value = CashDeskCode
            .CashDeskModelCode.Value = CashDeskModelCode
            .UserCode.Value = UserCode
            .PrintingFormatCode.Value = PrintingFormatCode
            .LocalPrinterCode = LocalPrinterCode
            .DistantPrinterCode = DistantPrinterCode
            .Quantity = Quantity
            .NumberOfPrinted = NumberOfPrinted
            .PaperSource = PaperSource
            .Support = Support
            .IsSpecimen = IsSpecimen
            .StartValidityDate.Value = StartValidityDate
            .StopValidityDate.Value = StopValidityDate
            .BatchNumOrder = BatchNumOrder
            .BatchQuantity = BatchQuantity
            .SerialNumber.Value = SerialNumber
            .ContractCustomerCode.Value = ContractCustomerCode
            .PriceGroupCode.Value = PriceGroupCode
            .ClientCode.Value = ClientCode
            .IsDeposit = IsDeposit

            .SerialNumberToCheck.Value = SerialNumberToCheck
            .PrintingFormatXDim = PrintingFormatXDim
            .PrintingFormatYDim = PrintingFormatYDim
            .RequestType = RequestType
            .TicketCode.Value = TicketCode
            .MoneticData = MoneticData
            .MoneticFunction = MoneticFunction
            .MoneticCompId = MoneticCompId
            .MoneticSerialNumber = MoneticSerialNumber
            .MoneticWithEject = MoneticWithEject
            .PersoClient = PersoClient
            .MainTicketCode.Value = MainTicketCode

            .TraceRequest = TraceRequest
            .TraceData = TraceData

        End With

        ' The target collections are appended to, not replaced, so items re already holds stay
        ' ahead of the copied ones.
        CopyCollection(RTicketsCodes, re.RTicketsCodes.Collection)
        CopyCollection(RFields, re.RFields.Collection)
        CopyCollection(RBackGrounds, re.RBackGrounds.Collection)
        CopyCollection(RRentals, re.RRentals.Collection)
        re.PermissionsRawData = PermissionsRawData
        re.RFDataCarrier = RFDataCarrier
        re.BarcodeData = BarcodeData
        re.PermissionRental = PermissionRental
        ' The same list object is handed over, so re and this object share it afterwards.
        re.RMoreInfos = Me.RMoreInfos
        For Each keycardCode As String In RRecycledKeycards
            re.RRecycledKeycards.Add(keycardCode)
        Next

    End Sub
End Class
