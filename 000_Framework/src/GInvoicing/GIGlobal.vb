Imports GBasic

Namespace GInvoicing

    ''' <summary>
    ''' The invoicing global: each company's invoicing database (GPath\DB\&lt;Company&gt;\GInvoicing.mdb,
    ''' the data source GPath\INI\GInvoicing.ini [Database] GInvoicing names, followed by the company
    ''' code). Every way the parts reach GI gives the one shared object. Failures fill GB.Error.
    ''' </summary>
    Public Class GIGlobal
        Inherits GDBGlobal

        Private Shared ReadOnly mGI As New GIGlobal

        Public Shared ReadOnly Property GI() As GIGlobal
            Get
                Return mGI
            End Get
        End Property

        Public Sub New()
            MyBase.New("GInvoicing", True)
        End Sub

        ''' <summary>Starts GB when it has not been started, then opens the invoicing database of the company.</summary>
        Public Function Init(ByVal companyCode As GBString) As Boolean
            Return InitCompany(companyCode.Value)
        End Function

    End Class

End Namespace
