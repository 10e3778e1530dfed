' Gives a generic list of GRRental items its own type name, adding no members of its own.
Option Strict On
Option Explicit On

Imports GDevice.GTime
Imports GBasic.GError
Imports GDevice.GInvoice
Imports GBasic.GLogFile
Imports GDevice.GError
Imports GBasic.GLog
Imports GDevice.GTaxe
Imports System.Collections.Generic
Imports System.Data.SqlClient

Public Class GRentalDivisionCollection
    Inherits Collections.Generic.List(Of GRRental)

End Class
