''' <summary>
''' Declares rental write and read operations, each taking a request and returning its status;
''' implementers must supply both.
''' </summary>
Public Interface IPrinterRental

#Region "Declaration"

#End Region

#Region "Method"

    Function RentalWrite(ByVal Request As GRequest) As GDeclaration.ERequestStatus
    Function RentalRead(ByVal Request As GRequest) As GDeclaration.ERequestStatus

#End Region

End Interface
