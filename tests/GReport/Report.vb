Imports System.IO
Imports GBasic

''' <summary>007 started as a host starts it (New GRGlobal, GR.InitAccount) on the sample installation, once per test process.</summary>
Friend Module Report

    Private mGR As GReport.GGReport

    Public Function Start() As GReport.GGReport
        Installation.Use()
        If mGR Is Nothing Then
            mGR = New GReport.GRGlobal().GR
            Assert.True(mGR.InitAccount(New GBString("01")), GB.Error.ToString())
        End If
        Return mGR
    End Function

    ''' <summary>A criterion collection of one value (include, or exclude when egal is False).</summary>
    Public Function Crit(ByVal value As String, Optional ByVal egal As Boolean = True) As GCollectionGCriteria
        Dim c As New GCriteria
        c.Value.Value = value
        c.Name.Value = value
        c.Egality.Value = egal
        Dim col As New GCollectionGCriteria
        col.Add(c)
        Return col
    End Function

    Public Function Day(ByVal s As String) As GBDate
        Return New GBDate(Date.Parse(s, Globalization.CultureInfo.InvariantCulture))
    End Function

    Public Function Bar() As GUI.GStatusBar
        Return New GUI.GStatusBar(New Windows.Forms.StatusBar)
    End Function

    ''' <summary>The rows of a work table, as text lines "a|b|c".</summary>
    Public Function Rows(ByVal sql As String) As List(Of String)
        Dim rs As DAO.Recordset = Nothing
        Dim n As Integer
        Dim list As New List(Of String)
        Assert.True(GetType(GReport.GGReport).Assembly.GetType("GReport.GGlobal").GetField("MDB").GetValue(Nothing).ExecuteQueryWithResult(sql, rs, n), GB.Error.ToString())
        Do While Not rs.EOF
            Dim cells As New List(Of String)
            For i As Integer = 0 To rs.Fields.Count - 1
                cells.Add(Convert.ToString(rs.Fields(i).Value, Globalization.CultureInfo.InvariantCulture))
            Next
            list.Add(String.Join("|", cells))
            rs.MoveNext()
        Loop
        Return list
    End Function

    ''' <summary>What the report engine printed to file for a report file (GLocalPath\Temp\&lt;name&gt;.txt).</summary>
    Public Function Printed(ByVal name As String) As String
        Return File.ReadAllText(Path.Combine(Installation.Use(), "Local", "Temp", name & ".txt"))
    End Function

    ''' <summary>The text of the report window the engine opened last (closed afterwards).</summary>
    Public Function Window() As String
        Dim f = Windows.Forms.Application.OpenForms(Windows.Forms.Application.OpenForms.Count - 1)
        Dim text As String = f.Controls(0).Text
        f.Close()
        Return text
    End Function

End Module
