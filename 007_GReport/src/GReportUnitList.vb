' Copies the rows of a caller-supplied query into the UnitList table, then sets up and starts a
' report. Make empties UnitList, runs the query and builds one GRUnitList per row, and each
' GRUnitList writes itself back with an INSERT. Edit resets GRI.CR, loads the formulas, sets the
' file, titles, destination and maximized window, calls GRI.InitCR and finally sets Action to 1.
Imports GBasic.CrystalReportUtil 
Imports System.Collections.Generic
Imports GBasic
Imports GData

Public Class GReportUnitList
    ''' <summary>
    ''' Holds one UnitList row. The constructor creates the wrapper fields so that SQLToVB can fill
    ''' them.
    ''' </summary>
    Private Class GRUnitList
        Public CompanyCode As GBString
        Public Code As GBString
        Public UnitCode As GBString
        Public Label As GBString
        Public RefUnit As Integer
        Public NumberOfRefUnit As GBDouble
        Public Usage As Integer

        Public Sub New()
            CompanyCode = New GBasic.GBString()
            Code = New GBasic.GBString()
            UnitCode = New GBasic.GBString()
            Label = New GBasic.GBString()
            NumberOfRefUnit = New GBasic.GBDouble()
        End Sub
        ''' <summary>
        ''' Builds the INSERT by joining each wrapper's VBtoSQL text. RefUnit and Usage are appended
        ''' as bare numbers. Returns what ExecuteQuery returns.
        ''' </summary>
        Public Function AddNew() As Boolean
            Dim Req As String = String.Empty

            Req = "INSERT INTO UnitList (CompanyCode,Code,UnitCode,Label,RefUnit,NumberOfRefUnit,Usage"

            Req += ") VALUES (" & CompanyCode.VBtoSQL()
            Req += "," & Code.VBtoSQL()
            Req += "," & UnitCode.VBtoSQL()
            Req += "," & Label.VBtoSQL()
            Req += "," & RefUnit
            Req += "," & NumberOfRefUnit.VBtoSQL()
            Req += "," & Usage

            Req += ")"


            AddNew = MDB.ExecuteQuery(Req)

        End Function
    End Class
    Public Shared Function Make(ByVal Company As GData.GCompany, ByVal req As String) As Boolean
        Dim ret As Boolean
        Dim rs As GBasic.GMDBResultSet = Nothing
        Dim retu As Boolean
        Dim UnitList As GRUnitList

        'Remove old data
        MDB.ExecuteQuery("DELETE FROM UnitList")

        retu = GD.ExecuteQueryWithResultNoNbr(req, rs)
        If retu = False Then
            Return False
        End If

        ' Each source row gets its own INSERT. An empty result leaves UnitList empty and still
        ' returns True.
        Do While rs.EOF = False
            UnitList = New GRUnitList
            With UnitList
                .CompanyCode.SQLToVB(rs.rdoColumns("CompanyCode").Value)
                ' The source column ReportCode is stored in the Code field.
                .Code.SQLToVB(rs.rdoColumns("ReportCode").Value)
                .UnitCode.SQLToVB(rs.rdoColumns("UnitCode").Value)
                .Label.SQLToVB(rs.rdoColumns("Label").Value)
                .RefUnit = rs.rdoColumns("RefUnit").Value
                .NumberOfRefUnit.SQLToVB(rs.rdoColumns("NumberOfRefUnit").Value)
                .Usage = rs.rdoColumns("Usage").Value

            End With

            ret = UnitList.AddNew()

            rs.MoveNext()

        Loop

        If Not rs Is Nothing Then
            rs.Close()
        End If

        Return True

    End Function

    Public Shared Sub Edit(ByVal Company As GData.GCompany, _
                           ByVal destination As GUI.GReportViewer.DestinationEnum, _
                           ByVal ReportTitle As String, _
                           ByVal ReportFileName As String, _
                           ByVal Formulas As List(Of String) _
                     )
        With GRI.CR
            .Reset()
            ' Formula i goes to FFormulas(i). An empty list sets no formulas.
            For i As Integer = 0 To Formulas.Count - 1
                .FFormulas(i) = Formulas(i)
            Next

            .ReportFileName = ReportFileName
            .ReportTitle = ReportTitle
            .WindowTitle = ReportTitle
            .Destination = destination
            .WindowState = System.Windows.Forms.FormWindowState.Maximized
            ' InitCR runs only after every property is set, and setting Action comes last.
            GRI.InitCR()
            .Action = 1
        End With
    End Sub

End Class
