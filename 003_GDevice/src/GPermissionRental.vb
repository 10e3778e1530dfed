' Two plain data holders with public fields: one pairs a client code with its rental divisions,
' the other holds a client's card type, contract code and validity end date.
Option Strict On
Option Explicit On
Imports GBasic.GError
Imports GBasic.GStream
Imports GBasic.GLogFile
Imports GDevice.GError
Imports GDevice.GWTicket
Imports GDevice.GWMF.GRParamModule
Imports GBasic.GLog
Imports GDevice.GTaxe
Imports System.Xml.Serialization

Public Class GPermissionRental
    Public ClientCode As String
    Public RentalDivisions As GRentalDivisionCollection
End Class

Public Class GPersoClient
    Public ClientCode As String
    Public CardType As Short
    Public ContractCode As String
    Public EndValidityDate As DateTime
End Class
