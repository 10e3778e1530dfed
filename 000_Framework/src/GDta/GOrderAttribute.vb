Imports GBasic

Namespace GDta

    ''' <summary>An attribute of an order (table OrderAttribute): a key with a text or a picture.</summary>
    Public Class GOrderAttribute

        Public AKey As New GBString
        Public Type As GDeclaration.EAttributeType
        Public StringValue As New GBString
        Public ImageValue As Byte()

        ''' <summary>Reads the attributes of table whose rows match where into attributes (made when Nothing, emptied first).</summary>
        Friend Shared Function ReadAll(Of T As {GOrderAttribute, New})(ByRef attributes As GGenericCollection(Of T), ByVal table As String, ByVal where As String, ByVal ParamArray values As Object()) As Boolean
            If attributes Is Nothing Then attributes = New GGenericCollection(Of T)
            attributes.Clear()
            Dim rows As DataTable = GGDta.Query("SELECT AKey, Type, StringValue, ImageValue FROM " & table & " WHERE " & where & " ORDER BY AKey", values)
            If rows Is Nothing Then Return False
            For Each r As DataRow In rows.Rows
                Dim a As New T
                a.AKey.SQLToVB(r("AKey"))
                a.Type = CType(Val(r("Type") & ""), GDeclaration.EAttributeType)
                a.StringValue.SQLToVB(r("StringValue"))
                If Not IsDBNull(r("ImageValue")) Then a.ImageValue = CType(r("ImageValue"), Byte())
                attributes.Add(a)
            Next
            Return True
        End Function

    End Class

End Namespace
