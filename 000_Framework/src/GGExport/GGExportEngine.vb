Imports GBasic
Imports GData

Namespace GGExport

    ''' <summary>
    ''' The export engine. Its definitions are kept in the company's export database (the data
    ''' source GPath\INI\GGExport.ini [Database] GGExport names, followed by the company code):
    ''' TableExp (a table of the company's data, its date column and its data source, as G7Path\odbc.ini
    ''' names it; none: this database), ExportLine (the output fields
    ''' of an export: source column, width, format, translation), ExportDef (an export: its file name
    ''' under GPath, with {counter} and {date}; its table export, separator (none: fixed width),
    ''' limit and counter), Translation (value to value), ExportLimit (rows whose column holds a
    ''' value), NumCounter (a number taken and advanced per run), ExportBatch (exports run in the
    ''' order listed, whether automatic runs are allowed, whether dates are needed, the last day run).
    ''' Failures fill GB.Error.
    ''' </summary>
    Public Class GGExportEngine
        Inherits GDBGlobal

        Public Cashier As New GCashier
        Public Company As New GCompany

        Public Sub New()
            MyBase.New("GGExport", True)
        End Sub

        ''' <summary>Starts GB; an automatic run (no login) starts GD too.</summary>
        Public Function Init(ByVal automatic As Boolean) As Boolean
            If Not GBGlobal.GB.Initialized AndAlso Not GBGlobal.GB.Init() Then Return False
            Return Not automatic OrElse GDGlobal.GD.Init()
        End Function

        ''' <summary>Opens the export database of the cashier's company.</summary>
        Public Function ConnectDBUnderCompany() As Boolean
            Return InitCompany(If(Cashier.CompanyCode.Value <> "", Cashier.CompanyCode.Value, Company.Code.Value))
        End Function

        ''' <summary>A batch's running dates without a user: from the day after its last run (yesterday when never run) to yesterday.</summary>
        Public Sub SetDefaultRunningDates(ByVal batch As GBatch)
            batch.ToDate.Value = Today.AddDays(-1)
            batch.FromDate.Value = If(batch.LastRun.DateIsNull(), batch.ToDate.Value, batch.LastRun.Value.Date.AddDays(1))
        End Sub

        Public Sub ShowBatchList()
            ShowList("Batches", "ExportBatch", 1, True)
        End Sub

        Public Sub ShowExportList()
            ShowList("Exports", "ExportDef", 1, False)
        End Sub

        ''' <summary>The export wizard: the list of exports.</summary>
        Public Sub ShowWizard()
            ShowExportList()
        End Sub

        Public Sub ShowLineList()
            ShowList("Lines", "ExportLine", 2, False)
        End Sub

        Public Sub ShowTableExpList()
            ShowList("Table exports", "TableExp", 1, False)
        End Sub

        Public Sub ShowTranslationList()
            ShowList("Translations", "Translation", 2, False)
        End Sub

        Public Sub ShowLimitList()
            ShowList("Limits", "ExportLimit", 1, False)
        End Sub

        Public Sub ShowNumCounterList()
            ShowList("Counters", "NumCounter", 1, False)
        End Sub

        Private Sub ShowList(ByVal title As String, ByVal table As String, ByVal keys As Integer, ByVal withRun As Boolean)
            Dim run As Func(Of String, String) = Nothing
            If withRun Then run = AddressOf RunBatch
            Call New GUI.frmDefinitionList(Me, title, table, keys, Cashier.Allow("SEUpdate"), run).ShowInMain()
        End Sub

        ''' <summary>Runs a batch on demand (its dates asked when it needs them); the outcome to show.</summary>
        Private Function RunBatch(ByVal code As String) As String
            Dim batch As New GBatch
            If batch.Find(Cashier.CompanyCode, New GBString(code)) Then
                If batch.NeedDates Then
                    SetDefaultRunningDates(batch)
                    If Not Date.TryParse(InputBox("From", code, batch.FromDate.Value.ToShortDateString()), batch.FromDate.Value) Then Return "Cancelled."
                    If Not Date.TryParse(InputBox("To", code, batch.ToDate.Value.ToShortDateString()), batch.ToDate.Value) Then Return "Cancelled."
                End If
                If batch.Run() Then Return "Batch " & code & " run: " & batch.Rows & " rows written."
            End If
            Return "Batch " & code & " failed: " & GBGlobal.GB.Error.ToString()
        End Function

    End Class

End Namespace
