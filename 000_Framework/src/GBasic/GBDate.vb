Imports System.Globalization

Namespace GBasic

    ''' <summary>
    ''' A Date value as the parts keep it. The null date is the empty Date (#1/1/0001 00:00:00#), the
    ''' value of a new GBDate and of a database null; its SQL literal (that date in the driver's form)
    ''' stands for a database null: compared with =, it matches the rows whose date is still null.
    ''' </summary>
    Public Class GBDate

        Public Value As Date

        Public Sub New()
        End Sub

        Public Sub New(ByVal v As Date)
            Value = v
        End Sub

        Public Sub SetDateNull()
            Value = Date.MinValue.Add(Value.TimeOfDay)
        End Sub

        Public Sub SetDateTimeNull()
            Value = Date.MinValue
        End Sub

        ''' <summary>True when the date part is the null date, whatever the time.</summary>
        Public Function DateIsNull() As Boolean
            Return Value.Date = Date.MinValue
        End Function

        ''' <summary>True when neither a date nor a time is set.</summary>
        Public Function DateTimeIsNull() As Boolean
            Return Value = Date.MinValue
        End Function

        ''' <summary>True when the time part is midnight.</summary>
        Public Function TimeIsNull() As Boolean
            Return Value.TimeOfDay = TimeSpan.Zero
        End Function

        ''' <summary>The date literal for the driver: #mm/dd/yyyy# (Access), 'yyyymmdd' (SQL Server).</summary>
        Public Function DateVBtoSQL(ByVal driver As GDeclaration.EDBDriverType) As String
            If driver = GDeclaration.EDBDriverType.ESQLServer Then Return Value.ToString("\'yyyyMMdd\'", CultureInfo.InvariantCulture)
            Return Value.ToString("\#MM/dd/yyyy\#", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The date and time literal for the driver: #mm/dd/yyyy hh:nn:ss# (Access), 'yyyymmdd hh:mm:ss' (SQL Server).</summary>
        Public Function DateTimeVBtoSQL(ByVal driver As GDeclaration.EDBDriverType) As String
            If driver = GDeclaration.EDBDriverType.ESQLServer Then Return Value.ToString("\'yyyyMMdd HH:mm:ss\'", CultureInfo.InvariantCulture)
            Return Value.ToString("\#MM/dd/yyyy HH:mm:ss\#", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Reads a value, a column or another GB value; a null gives the null date.</summary>
        Public Sub SQLToVB(ByVal v As Object)
            v = GGBasic.ColumnValue(v)
            If GGBasic.IsDBValueNull(v) Then SetDateTimeNull() Else Value = CDate(v)
        End Sub

        ''' <summary>The short date format of this machine in the VB/Access form (mm for the month), with no space.</summary>
        Public Shared Function StringFormatOfDate() As String
            Return Replace(CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern, "M", "m")
        End Function

        ''' <summary>The date as this machine shows a short date.</summary>
        Public Function DateFormatString() As String
            Return Value.ToString(CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern)
        End Function

        ''' <summary>The date and time as this machine shows them.</summary>
        Public Function DateTimeFormatString() As String
            Return Value.ToString(CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern & " " & CultureInfo.CurrentCulture.DateTimeFormat.LongTimePattern)
        End Function

        ''' <summary>Date and time as the databases sort them: yyyy-MM-dd HH:mm:ss.</summary>
        Public Function DateTimeFormatStringDB() As String
            Return Value.ToString("yyyy-MM-dd HH:mm:ss")
        End Function

        ''' <summary>The date as sortable text yyyy-mm-dd.</summary>
        Public Function DateFormatStringDB() As String
            Return Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The date as sortable text yyyymmdd.</summary>
        Public Function DateFormatStringRevDB() As String
            Return Value.ToString("yyyyMMdd", CultureInfo.InvariantCulture)
        End Function

        Public Function IsSupTo(ByVal d As GBDate) As Boolean
            Return Value > d.Value
        End Function

        Public Function IsSupOrEgalTo(ByVal d As GBDate) As Boolean
            Return Value >= d.Value
        End Function

        Public Function IsInfOrEgalTo(ByVal d As GBDate) As Boolean
            Return Value <= d.Value
        End Function

        Public Overrides Function ToString() As String
            Return CStr(Value)
        End Function

    End Class

End Namespace
