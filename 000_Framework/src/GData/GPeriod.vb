Imports GBasic

Namespace GData

    ''' <summary>A period of a calendar (table Period): its dates and its period type.</summary>
    Public Class GPeriod

        Public StartDate As New GBDate
        Public EndDate As New GBDate
        Public PeriodType_Code As New GBString

    End Class

End Namespace
