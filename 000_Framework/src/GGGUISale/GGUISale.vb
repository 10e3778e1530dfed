Imports GBasic

Namespace GGGUISale

    ''' <summary>
    ''' The sale GUI's local database of the active season, GLocalPath\LocalDB\&lt;season&gt;\GuiSale.mdb
    ''' (a copy of G7Path\ModelLocalDB\GuiSale.mdb made when it is missing), opened on first use and
    ''' again when the active season changes. It keeps the control records of the shifts
    ''' (table SCashStateControl). Failures fill GB.Error.
    ''' </summary>
    Public Class GGUISale

        Private ReadOnly mDB As New GMDBDAO
        Private mPath As String = ""

        ''' <summary>Runs a query (Jet SQL); nbr is the number of rows.</summary>
        Public Function ExecuteQueryWithResult(ByVal sql As String, ByRef rs As DAO.Recordset, ByRef nbr As Integer) As Boolean
            Return Connect() AndAlso mDB.ExecuteQueryWithResult(sql, rs, nbr)
        End Function

        Public Function ExecuteQuery(ByVal sql As String) As Boolean
            Return Connect() AndAlso mDB.ExecuteQuery(sql)
        End Function

        ''' <summary>Runs the framework's own query, its values given as parameters @p0, @p1 ...; Nothing when it fails.</summary>
        Friend Function Query(ByVal sql As String, ByVal ParamArray values As Object()) As DataTable
            Return If(Connect(), mDB.Query(sql, values), Nothing)
        End Function

        Private Function Connect() As Boolean
            Dim GB As GBGlobal = GBGlobal.GB
            Dim folder As String = GB.GLocalPath & "\LocalDB\" & GB.ActiveSeasonCode
            Dim path As String = folder & "\GuiSale.mdb"
            If path = mPath Then Return True
            mPath = ""
            If Not GB.FileIsAccessible(path) Then
                If Not GB.MakeDirectory(folder) OrElse Not GB.CopyFile(GB.G7Path & "\ModelLocalDB\GuiSale.mdb", path) Then Return False
            End If
            If Not mDB.Init(path) Then Return False
            mPath = path
            Return True
        End Function

    End Class

End Namespace
