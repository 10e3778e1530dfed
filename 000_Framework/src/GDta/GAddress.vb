Imports GBasic

Namespace GDta

    ''' <summary>An address of a contact (table Address).</summary>
    Public Class GAddress

        Public FirstAddress As New GBString
        Public SecondAddress As New GBString
        Public ThirdAddress As New GBString
        Public FourthAddress As New GBString
        Public Region As New GBString
        Public PostalCode As New GBString
        Public City As New GBString
        Public Country As New GBString

        ''' <summary>
        ''' Called by GB2CContact.FindLastAddress with a row of table Address. The row must hold all
        ''' eight columns, and each column is read through SQLToVB into its own field. Fields of an
        ''' address object that is reused are overwritten, not cleared.
        ''' </summary>
        Friend Sub Read(ByVal r As DataRow)
            FirstAddress.SQLToVB(r("FirstAddress"))
            SecondAddress.SQLToVB(r("SecondAddress"))
            ThirdAddress.SQLToVB(r("ThirdAddress"))
            FourthAddress.SQLToVB(r("FourthAddress"))
            Region.SQLToVB(r("Region"))
            PostalCode.SQLToVB(r("PostalCode"))
            City.SQLToVB(r("City"))
            Country.SQLToVB(r("Country"))
        End Sub

    End Class

End Namespace
