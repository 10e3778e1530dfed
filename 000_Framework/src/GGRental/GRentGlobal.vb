Imports GBasic

Namespace GGRental

    ''' <summary>
    ''' The rental global: the rental database (rentals, their history, guarantees), the data source
    ''' GPath\INI\GGRental.ini [Database] GGRental names. Every way the parts reach GRent gives the
    ''' one shared object. Failures fill GB.Error.
    ''' </summary>
    Public Class GRentGlobal
        Inherits GDBGlobal

        Private Shared ReadOnly mGRent As New GRentGlobal

        Public Shared ReadOnly Property GRent() As GRentGlobal
            Get
                Return mGRent
            End Get
        End Property

        Public Sub New()
            MyBase.New("GGRental", False)
        End Sub

        ''' <summary>Starts GB when it has not been started, then opens the rental database.</summary>
        Public Overloads Function InitDB() As Boolean
            If Not GBGlobal.GB.Initialized AndAlso Not GBGlobal.GB.Init() Then Return False
            If InitDB("") Then Return True
            GetDSN() ' an unknown data source fills GB.Error
            Return False
        End Function

    End Class

End Namespace
