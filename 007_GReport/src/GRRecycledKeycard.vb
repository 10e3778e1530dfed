' Holds one recycled-keycard report row as GBasic wrapper fields behind plain get/set properties,
' and hands the whole record to GGlobal.MRRecycledKeycard to insert or delete. The constructor
' must create every wrapper before Class_Initialize_Renamed writes blank values through them. Raz
' later repeats the same reset on an instance that already exists. Text fields start empty,
' NbOfTimes starts at zero and all three dates start at the current time rather than a null date.
Option Strict Off
Option Explicit On

Imports GBasic
Imports GBasic.GDate

Public Class GRRecycledKeycard
    ''' <summary>
    ''' Every field except NbOfTimes is a wrapper whose content lives in its Value. The properties
    ''' below replace the wrapper itself, while the reset code only writes into Value.
    ''' </summary>
    Private mvarCompanyCode As GBString
    Private mvarSCashState_InternalRef As GBString
    Private mvarInternalRef As GBString
    Private mvarSerialNumber As GBString
    Private mvarRecycledDate As GBDate
    Private mvarCol1 As GBString
    Private mvarCol2 As GBString
    Private mvarCol3 As GBString
    Private mvarCol4 As GBString
    Private mvarCol5 As GBString
    Private mvarCol6 As GBString
    ''' <summary>
    ''' NbOfTimes is a plain Integer, so it has no Value member and needs no construction; it
    ''' already reads zero before the reset runs.
    ''' </summary>
    Private mvarNbOfTimes As Integer
    Private mvarFirstTimeDate As GBDate
    Private mvarLastTimeDate As GBDate

    ''' <summary>
    ''' Getters return the field as stored and setters assign any wrapper without checks, Nothing
    ''' included. Raz writes through Value, so it expects each field to hold an instance.
    ''' </summary>
    Public Property CompanyCode() As GBString
        Get
            CompanyCode = mvarCompanyCode
        End Get
        Set(ByVal Value As GBString)
            mvarCompanyCode = Value
        End Set
    End Property
    Public Property SCashState_InternalRef() As GBString
        Get
            SCashState_InternalRef = mvarSCashState_InternalRef
        End Get
        Set(ByVal Value As GBString)
            mvarSCashState_InternalRef = Value
        End Set
    End Property
    Public Property InternalRef() As GBString
        Get
            InternalRef = mvarInternalRef
        End Get
        Set(ByVal Value As GBString)
            mvarInternalRef = Value
        End Set
    End Property
    Public Property SerialNumber() As GBString
        Get
            SerialNumber = mvarSerialNumber
        End Get
        Set(ByVal Value As GBString)
            mvarSerialNumber = Value
        End Set
    End Property
    Public Property RecycledDate() As GBDate
        Get
            RecycledDate = mvarRecycledDate
        End Get
        Set(ByVal Value As GBDate)
            mvarRecycledDate = Value
        End Set
    End Property
    Public Property Col1() As GBString
        Get
            Col1 = mvarCol1
        End Get
        Set(ByVal Value As GBString)
            mvarCol1 = Value
        End Set
    End Property
    Public Property Col2() As GBString
        Get
            Col2 = mvarCol2
        End Get
        Set(ByVal Value As GBString)
            mvarCol2 = Value
        End Set
    End Property
    Public Property Col3() As GBString
        Get
            Col3 = mvarCol3
        End Get
        Set(ByVal Value As GBString)
            mvarCol3 = Value
        End Set
    End Property
    Public Property Col4() As GBString
        Get
            Col4 = mvarCol4
        End Get
        Set(ByVal Value As GBString)
            mvarCol4 = Value
        End Set
    End Property
    Public Property Col5() As GBString
        Get
            Col5 = mvarCol5
        End Get
        Set(ByVal Value As GBString)
            mvarCol5 = Value
        End Set
    End Property
    Public Property Col6() As GBString
        Get
            Col6 = mvarCol6
        End Get
        Set(ByVal Value As GBString)
            mvarCol6 = Value
        End Set
    End Property
    Public Property NbOfTimes() As Integer
        Get
            NbOfTimes = mvarNbOfTimes
        End Get
        Set(ByVal Value As Integer)
            mvarNbOfTimes = Value
        End Set
    End Property
    Public Property FirstTimeDate() As GBDate
        Get
            FirstTimeDate = mvarFirstTimeDate
        End Get
        Set(ByVal Value As GBDate)
            mvarFirstTimeDate = Value
        End Set
    End Property
    Public Property LastTimeDate() As GBDate
        Get
            LastTimeDate = mvarLastTimeDate
        End Get
        Set(ByVal Value As GBDate)
            mvarLastTimeDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Forwards this record and the ByRef GCommit to the module and returns the module's Boolean as
    ''' is. The method adds no logic of its own around that result.
    ''' </summary>
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        AddNew = GGlobal.MRRecycledKeycard.AddNewGRRecycledKeycard(Me, GCommit)
    End Function

    ''' <summary>
    ''' Unlike Delete, no record is passed, so the field values of this instance play no part in the
    ''' call; an empty new instance serves as well as a filled one.
    ''' </summary>
    Public Function DeleteAll(ByRef GCommit As Boolean) As Boolean
        DeleteAll = GGlobal.MRRecycledKeycard.DeleteAllGRRecycledKeycard(GCommit)
    End Function

    ''' <summary>
    ''' Passes Me, so whichever fields the module relies on must be filled before the call; they are
    ''' read in their state at that moment.
    ''' </summary>
    Public Function Delete(ByRef GCommit As Boolean) As Boolean
        Delete = GGlobal.MRRecycledKeycard.DeleteGRRecycledKeycard(Me, GCommit)
    End Function
    ''' <summary>
    ''' Sets the same values as Class_Initialize_Renamed, but on the wrappers already held rather
    ''' than new ones. The two lists must be kept in step when a field is added.
    ''' </summary>
    Public Sub Raz()
        mvarCompanyCode.Value = String.Empty
        mvarInternalRef.Value = String.Empty
        mvarSCashState_InternalRef.Value = String.Empty
        mvarSerialNumber.Value = String.Empty
        ' Now is read separately for each date, so RecycledDate, FirstTimeDate and LastTimeDate
        ' can differ by a few ticks. For example, a reset that spans a clock tick leaves
        ' LastTimeDate later than RecycledDate.
        mvarRecycledDate.Value = Now
        mvarCol1.Value = String.Empty
        mvarCol2.Value = String.Empty
        mvarCol3.Value = String.Empty
        mvarCol4.Value = String.Empty
        mvarCol5.Value = String.Empty
        mvarCol6.Value = String.Empty
        mvarNbOfTimes = 0
        mvarFirstTimeDate.Value = Now
        mvarLastTimeDate.Value = Now

    End Sub
    ''' <summary>
    ''' Runs once from New and relies on New having already created all thirteen wrappers it writes
    ''' into.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarCompanyCode.Value = String.Empty
        mvarInternalRef.Value = String.Empty
        mvarSCashState_InternalRef.Value = String.Empty
        mvarSerialNumber.Value = String.Empty
        mvarRecycledDate.Value = Now
        mvarCol1.Value = String.Empty
        mvarCol2.Value = String.Empty
        mvarCol3.Value = String.Empty
        mvarCol4.Value = String.Empty
        mvarCol5.Value = String.Empty
        mvarCol6.Value = String.Empty
        mvarNbOfTimes = 0
        mvarFirstTimeDate.Value = Now
        mvarLastTimeDate.Value = Now
    End Sub
    Public Sub New()
        MyBase.New()
        mvarCompanyCode = New GBString
        mvarSCashState_InternalRef = New GBString
        mvarInternalRef = New GBString
        mvarSerialNumber = New GBString
        mvarRecycledDate = New GBDate
        mvarCol1 = New GBString
        mvarCol2 = New GBString
        mvarCol3 = New GBString
        mvarCol4 = New GBString
        mvarCol5 = New GBString
        mvarCol6 = New GBString
        mvarFirstTimeDate = New GBDate
        mvarLastTimeDate = New GBDate
        ' Must stay after the wrapper creation above, because it writes through each wrapper's
        ' Value.
        Class_Initialize_Renamed()
    End Sub
    ''' <summary>
    ''' Drops the thirteen wrapper references. It is called only from Finalize, so it runs whenever
    ''' the garbage collector finalises the object, at no fixed time.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        mvarCompanyCode = Nothing
        mvarInternalRef = Nothing
        mvarSCashState_InternalRef = Nothing
        mvarSerialNumber = Nothing
        mvarRecycledDate = Nothing
        mvarCol1 = Nothing
        mvarCol2 = Nothing
        mvarCol3 = Nothing
        mvarCol4 = Nothing
        mvarCol5 = Nothing
        mvarCol6 = Nothing
        mvarFirstTimeDate = Nothing
        mvarLastTimeDate = Nothing
    End Sub

    ''' <summary>
    ''' Clears the fields first and keeps the base finaliser call last.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class
