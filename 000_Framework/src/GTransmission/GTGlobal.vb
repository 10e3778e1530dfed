Imports GBasic

Namespace GTransmission

    ''' <summary>
    ''' The transmission global: this machine's transmission database of the active season,
    ''' GLocalPath\LocalDB\&lt;season&gt;\GTransmission.MDB, reached through the data source that
    ''' GPath\INI\GTransmission.ini [Database] GTransmission names. Its table AccountState holds the
    ''' shifts the central site has received. Every way the parts reach GT gives the one shared
    ''' object. Failures fill GB.Error.
    ''' </summary>
    Public Class GTGlobal
        Inherits GDBGlobal

        Private Shared ReadOnly mGT As New GTGlobal

        Public Shared ReadOnly Property GT() As GTGlobal
            Get
                Return mGT
            End Get
        End Property

        Public Sub New()
            MyBase.New("GTransmission", False)
        End Sub

        ''' <summary>
        ''' Starts GB when it has not been started, points the data source at the active season's
        ''' transmission database, then opens it.
        ''' </summary>
        Public Function Init() As Boolean
            Dim GB As GBGlobal = GBGlobal.GB
            If Not GB.Initialized AndAlso Not GB.Init() Then Return False
            Dim source As New GDsn
            source.InitAccess(DSNName(""), GB.GLocalPath & "\LocalDB\" & GB.ActiveSeasonCode & "\GTransmission.MDB")
            Return source.Save() AndAlso InitDB("")
        End Function

        ''' <summary>Reads into accountState the received state of the shift of that reference; False when there is none.</summary>
        Public Function FindAccountState(ByVal companyCode As GBString, ByVal internalRef As GBString, ByRef accountState As GAccountState) As Boolean
            Dim rows As DataTable = Query("SELECT PositionNumber, AccountingDate FROM AccountState WHERE CompanyCode=@p0 AND InternalRef=@p1", companyCode.Value, internalRef.Value)
            If rows Is Nothing OrElse rows.Rows.Count = 0 Then Return False
            If accountState Is Nothing Then accountState = New GAccountState
            accountState.PositionNumber = CInt(rows.Rows(0)("PositionNumber"))
            accountState.AccountingDate.SQLToVB(rows.Rows(0)("AccountingDate"))
            Return True
        End Function

    End Class

End Namespace
