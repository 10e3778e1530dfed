' Holds one counting row with two column values, their labels and four counters: total, AM, PM and
' season. The values are exposed through plain get/set properties. AddNew, AddNewA and Update each
' pass the object and GCommit to GGlobal.MRSkiBook and return that call's result. Update also
' carries a column number and a date range. The constructor clears the strings and zeroes the
' counters through Class_Initialize_Renamed.
Option Strict Off
Option Explicit On
Public Class GRSkiBook
	Private mvarCount As New GBasic.GBDouble
	Private mvarCountAM As New GBasic.GBDouble
	Private mvarCountPM As New GBasic.GBDouble
	Private mvarCountSeason As New GBasic.GBDouble
	Private mvarCol1 As New GBasic.GBString
	Private mvarCol1label As New GBasic.GBString
	Private mvarCol2 As New GBasic.GBString
	Private mvarCol2label As New GBasic.GBString
	
	
	Public Property Col1() As GBasic.GBString
		Get 
			Col1 = mvarCol1
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarCol1 = value
		End Set
	End Property
	
	Public Property Col1label() As GBasic.GBString
		Get 
			Col1label = mvarCol1label
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarCol1label = value
		End Set
	End Property
	
	Public Property Col2() As GBasic.GBString
		Get 
			Col2 = mvarCol2
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarCol2 = value
		End Set
	End Property
	
	Public Property Col2label() As GBasic.GBString
		Get 
			Col2label = mvarCol2label
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarCol2label = value
		End Set
	End Property


    Public Property Count() As GBasic.GBDouble
        Get
            Count = mvarCount
        End Get
        Set(ByVal Value As GBasic.GBDouble)
            mvarCount = value
        End Set
    End Property


    Public Property CountAM() As GBasic.GBDouble
        Get
            CountAM = mvarCountAM
        End Get
        Set(ByVal Value As GBasic.GBDouble)
            mvarCountAM = value
        End Set
    End Property


    Public Property CountPM() As GBasic.GBDouble
        Get
            CountPM = mvarCountPM
        End Get
        Set(ByVal Value As GBasic.GBDouble)
            mvarCountPM = value
        End Set
    End Property


    Public Property CountSeason() As GBasic.GBDouble
        Get
            CountSeason = mvarCountSeason
        End Get
        Set(ByVal Value As GBasic.GBDouble)
            mvarCountSeason = value
        End Set
    End Property


    ''' <summary>
    ''' Stores the row through AddNewGRSkiBook.
    ''' </summary>
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        AddNew = GGlobal.MRSkiBook.AddNewGRSkiBook(Me, GCommit)

    End Function

    ''' <summary>
    ''' Uses the separate AddNewGRSkiBookA call, with the same arguments as AddNew.
    ''' </summary>
    Public Function AddNewA(ByRef GCommit As Boolean) As Boolean
        AddNewA = GGlobal.MRSkiBook.AddNewGRSkiBookA(Me, GCommit)

    End Function

    ''' <summary>
    ''' Forwards col and the begin and end dates unchanged, together with Me. The update therefore
    ''' uses this row's current values for the column chosen by col and the given period.
    ''' </summary>
    Public Function Update(ByRef col As Short, ByRef datebegin As GBasic.GBDate, ByRef DateEnd As GBasic.GBDate, ByRef GCommit As Boolean) As Boolean
        Update = GGlobal.MRSkiBook.UpdateGRSkiBook(Me, col, datebegin, DateEnd, GCommit)

    End Function

    ''' <summary>
    ''' Assigns into the existing wrappers, leaving every label and column empty and every counter
    ''' at zero.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        Me.mvarCol1.Value = String.Empty
        Me.mvarCol1label.Value = String.Empty
        Me.mvarCol2.Value = String.Empty
        Me.mvarCol2label.Value = String.Empty
        Me.mvarCount.Value = 0
        Me.mvarCountAM.Value = 0
        Me.mvarCountPM.Value = 0
        Me.mvarCountSeason.Value = 0
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    ''' <summary>
    ''' Sets the four column wrappers and several count wrappers to Nothing.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        Me.mvarCol1 = Nothing
        Me.mvarCol1label = Nothing
        Me.mvarCol2 = Nothing
        Me.mvarCol2label = Nothing
        mvarCount = Nothing
        mvarCount = Nothing
        mvarCountAM = Nothing
        mvarCountPM = Nothing
    End Sub
End Class
