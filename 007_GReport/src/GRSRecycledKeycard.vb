' Holds one recycled keycard entry with its company, two internal references, serial number and
' recycled date. The values are exposed through plain get/set properties. AddNew and Delete
' forward to GGlobal.MRSRecycledKeycard and return its result. Raz and the constructor both clear
' the strings and set RecycledDate to the current time, so one object can be refilled for each
' entry.
Option Strict Off
Option Explicit On
Public Class GRSRecycledKeycard
	Private mvarCompanyCode As New GBasic.GBString
	Private mvarSCashState_InternalRef As New GBasic.GBString
	Private mvarInternalRef As New GBasic.GBString
	Private mvarSerialNumber As New GBasic.GBString
	Private mvarRecycledDate As New GBasic.GBDate
	
	
	Public Property CompanyCode() As GBasic.GBString
		Get 
			CompanyCode = mvarCompanyCode
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarCompanyCode = value
		End Set
	End Property
	
	Public Property SCashState_InternalRef() As GBasic.GBString
		Get 
			SCashState_InternalRef = mvarSCashState_InternalRef
		End Get
		Set(ByVal Value As GBasic.GBString)
            mvarSCashState_InternalRef = value
        End Set
	End Property
	
	Public Property InternalRef() As GBasic.GBString
		Get 
			InternalRef = mvarInternalRef
		End Get
        Set(ByVal Value As GBasic.GBString)
            mvarInternalRef = value
        End Set
	End Property
	
	Public Property SerialNumber() As GBasic.GBString
		Get 
			SerialNumber = mvarSerialNumber
		End Get
        Set(ByVal Value As GBasic.GBString)
            mvarSerialNumber = value
        End Set
	End Property


    Public Property RecycledDate() As GBasic.GBDate
        Get
            RecycledDate = mvarRecycledDate
        End Get
        Set(ByVal Value As GBasic.GBDate)
            mvarRecycledDate = value
        End Set
    End Property


    ''' <summary>
    ''' Stores this entry, as its properties stand, through AddNewGRSRecycledKeycard.
    ''' </summary>
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        AddNew = GGlobal.MRSRecycledKeycard.AddNewGRSRecycledKeycard(Me, GCommit)

    End Function

    ''' <summary>
    ''' Only GCommit is passed, not Me, so the result of DeleteAllGRSRecycledKeycard does not depend
    ''' on this object's field values.
    ''' </summary>
    Public Function Delete(ByRef GCommit As Boolean) As Boolean
        Delete = GGlobal.MRSRecycledKeycard.DeleteAllGRSRecycledKeycard(GCommit)

    End Function

    ''' <summary>
    ''' Puts the entry back to its starting state. RecycledDate is stamped with Now at the time Raz
    ''' is called, not at construction.
    ''' </summary>
    Public Sub Raz()
        Me.mvarCompanyCode.Value = String.Empty
        Me.mvarInternalRef.Value = String.Empty
        Me.mvarSCashState_InternalRef.Value = String.Empty
        Me.mvarSerialNumber.Value = String.Empty
        Me.mvarRecycledDate.Value = Now
    End Sub

    ''' <summary>
    ''' Same steps as Raz, run once from the constructor.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        Me.mvarCompanyCode.Value = String.Empty
        Me.mvarInternalRef.Value = String.Empty
        Me.mvarSCashState_InternalRef.Value = String.Empty
        Me.mvarSerialNumber.Value = String.Empty
        Me.mvarRecycledDate.Value = Now
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    ''' <summary>
    ''' Sets all five wrapper fields to Nothing.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        Me.mvarCompanyCode = Nothing
        Me.mvarInternalRef = Nothing
        Me.mvarSCashState_InternalRef = Nothing
        Me.mvarSerialNumber = Nothing
        Me.mvarRecycledDate = Nothing
    End Sub
End Class
