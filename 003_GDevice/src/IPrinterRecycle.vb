''' <summary>
''' Declares one operation that handles a recycle request and returns its request status.
''' </summary>
Public Interface IPrinterRecycle

#Region "Declaration"

#End Region

#Region "Method"

    Function Recycle(ByVal Request As GRequest) As GDeclaration.ERequestStatus

#End Region

End Interface
