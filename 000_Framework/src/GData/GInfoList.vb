Namespace GData

    ''' <summary>An info list (InfoListItem.InfoList_Code names it).</summary>
    Public Class GInfoList

        Public Code As String = ""

    End Class

End Namespace
