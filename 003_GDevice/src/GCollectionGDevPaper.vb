''' <summary>A printer's papers, 1-based, keyed by company code and paper source number.</summary>
Public Class GCollectionGDevPaper
    Inherits GBasic.GGenericCollection(Of GDevPaper)
End Class
