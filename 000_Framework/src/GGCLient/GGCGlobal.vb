Imports GBasic

Namespace GGCLient

    ''' <summary>
    ''' The clients global (CRM): the clients' database, the data source GPath\INI\GGCLient.ini
    ''' [Database] GGCLient names (table Client and its badges, and what sales wrote for the clients:
    ''' their orders, payment orders and miles), and the folder of the clients' photos. Every way the
    ''' parts reach GGC gives the one shared object. Failures fill GB.Error.
    ''' </summary>
    Public Class GGCGlobal
        Inherits GDBGlobal

        Private Shared ReadOnly mGGC As New GGCGlobal

        Public Shared ReadOnly Property GGC() As GGCGlobal
            Get
                Return mGGC
            End Get
        End Property

        ''' <summary>The tables that sales write for the clients.</summary>
        Private Shared ReadOnly SaleTables() As String = {"MileHisto", "PaymentOrder", "SMIOrder", "SOOrder", "CurrentOrder"}
        ''' <summary>The tables of the clients themselves.</summary>
        Private Shared ReadOnly ClientTables() As String = {"BadgeHisto", "Client"}

        Public Sub New()
            MyBase.New("GGCLient", False)
        End Sub

        ''' <summary>
        ''' Starts GB when it has not been started, then opens the clients' database. When it cannot,
        ''' with showError the error is also shown in a message box titled caption.
        ''' </summary>
        Public Function Init(ByVal showError As Boolean, ByVal caption As String) As Boolean
            Dim GB As GBGlobal = GBGlobal.GB
            If (GB.Initialized OrElse GB.Init()) AndAlso InitDB("") Then Return True
            If GB.Initialized Then GetDSN() ' an unknown data source fills GB.Error
            If showError Then MsgBox(GB.Error.ToString(), MsgBoxStyle.Critical, caption)
            Return False
        End Function

        ''' <summary>The folder of the clients' photos (&lt;code&gt;.jpg): GGCLient.ini [Database] PhotoPath.</summary>
        Public Property GClientPhotoPath() As String
            Get
                Dim path As String = ""
                Config.ReadString("Database", "PhotoPath", "", path)
                Return path
            End Get
            Set(ByVal value As String)
                Config.WriteString("Database", "PhotoPath", value)
            End Set
        End Property

        ''' <summary>The clients' database keeps the clients' photos (GClientPhotoPath) beside it.</summary>
        Protected Overrides ReadOnly Property HasPhotoPath() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Empties, in one transaction, what sales wrote for the clients (their orders, payment orders
        ''' and miles); with all, the clients and their badges as well.
        ''' </summary>
        Public Function ResetClients(ByVal all As Boolean) As Boolean
            Dim base As GMDB = DB
            If base Is Nothing OrElse Not base.BeginTransaction() Then Return False
            Dim tables As New List(Of String)(SaleTables)
            If all Then tables.AddRange(ClientTables)
            Dim ok As Boolean = True
            For Each table As String In tables
                ok = ok AndAlso ExecuteQuery("DELETE FROM " & table)
            Next
            Return base.EndTransaction(ok) AndAlso ok
        End Function

    End Class

End Namespace
