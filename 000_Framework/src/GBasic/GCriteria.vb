Namespace GBasic

    ''' <summary>
    ''' One criterion of a report's selection: Value (a code, a pattern with * and ?, or a comma
    ''' list), Egality (True includes, False excludes), Name (the text shown in the report's
    ''' filter lines) and Criteria (the more-info code it applies to, when it does).
    ''' </summary>
    Public Class GCriteria

        Public Value As New GBString
        Public Egality As New GBBoolean(True)
        Public Name As New GBString
        Public Label As New GBString
        Public Criteria As New GBString

        ''' <summary>A copy with its own values.</summary>
        Public Function Clone() As GCriteria
            Dim c As New GCriteria
            c.Value.Value = Value.Value
            c.Egality.Value = Egality.Value
            c.Name.Value = Name.Value
            c.Label.Value = Label.Value
            c.Criteria.Value = Criteria.Value
            Return c
        End Function

    End Class

End Namespace
