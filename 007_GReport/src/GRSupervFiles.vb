' Holds one file entry for a supervision view: the owning cash-desk code, a file name, and
' F-prefixed details for desk model, desk, user, position number, creation and accounting dates,
' status and turnover. The constructor gives strings an empty value, numbers zero and both dates
' the current time. AddNew, Delete and DeleteAll each forward to GGlobal.MRSupervFiles with the
' commit flag and return its Boolean result. Callers fill the properties before AddNew or Delete,
' because the whole object is what the holder receives.
Imports GBasic
Public Class GRSupervFiles

    ''' <summary>
    ''' Shares its name with the code field in GRSupervCashDesks, but nothing in these classes links
    ''' the two.
    ''' </summary>
    Private mvarCashDeskCode As New GBString
    Private mvarFileName As New GBString
    Private mvarFCashDeskModel As New GBString
    Private mvarFCashDesk As New GBString
    Private mvarFUser As New GBString
    ''' <summary>
    ''' Short limits the position number to -32768 through 32767; a larger value raises an overflow
    ''' on conversion.
    ''' </summary>
    Private mvarFPositionNb As Short
    Private mvarFCreationDate As New GBDate
    Private mvarFAccountingDate As New GBDate
    Private mvarFStatus As New GBString
    Private mvarFTurnover As New GBDouble

    Public Property CashDeskCode() As GBasic.GBString
        Get
            CashDeskCode = mvarCashDeskCode
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarCashDeskCode = Value
        End Set
    End Property

    Public Property FileName() As GBasic.GBString
        Get
            FileName = mvarFileName
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarFileName = Value
        End Set
    End Property

    Public Property FCashDeskModel() As GBasic.GBString
        Get
            FCashDeskModel = mvarFCashDeskModel
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarFCashDeskModel = Value
        End Set
    End Property
    Public Property FCashDesk() As GBasic.GBString
        Get
            FCashDesk = mvarFCashDesk
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarFCashDesk = Value
        End Set
    End Property
    Public Property FUser() As GBasic.GBString
        Get
            FUser = mvarFUser
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarFUser = Value
        End Set
    End Property
    Public Property FPositionNb() As Short
        Get
            FPositionNb = mvarFPositionNb
        End Get
        Set(ByVal Value As Short)
            mvarFPositionNb = Value
        End Set
    End Property
    Public Property FCreationDate() As GBasic.GBDate
        Get
            FCreationDate = mvarFCreationDate
        End Get
        Set(ByVal Value As GBasic.GBDate)
            mvarFCreationDate = Value
        End Set
    End Property
    Public Property FAccountingDate() As GBasic.GBDate
        Get
            FAccountingDate = mvarFAccountingDate
        End Get
        Set(ByVal Value As GBasic.GBDate)
            mvarFAccountingDate = Value
        End Set
    End Property
    Public Property FStatus() As GBasic.GBString
        Get
            FStatus = mvarFStatus
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarFStatus = Value
        End Set
    End Property
    Public Property FTurnover() As GBasic.GBDouble
        Get
            FTurnover = mvarFTurnover
        End Get
        Set(ByVal Value As GBasic.GBDouble)
            mvarFTurnover = Value
        End Set
    End Property

    Public Function AddNew(ByRef p_commit As Boolean) As Boolean
        AddNew = GGlobal.MRSupervFiles.AddNew(Me, p_commit)
    End Function

    ''' <summary>
    ''' Passes this instance, so the fields set here decide what the holder's Delete acts on.
    ''' </summary>
    Public Function Delete(ByRef p_commit As Boolean) As Boolean
        Delete = GGlobal.MRSupervFiles.Delete(Me, p_commit)
    End Function

    ''' <summary>
    ''' Passes only the commit flag, so the result does not depend on this object's fields.
    ''' </summary>
    Public Function DeleteAll(ByRef p_commit As Boolean) As Boolean
        DeleteAll = GGlobal.MRSupervFiles.DeleteAll(p_commit)
    End Function
    ''' <summary>
    ''' Called from New. It sets the Value of each existing wrapper rather than replacing it, so
    ''' every field keeps the object created at its declaration.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarCashDeskCode.Value = String.Empty
        mvarFileName.Value = String.Empty
        mvarFCashDeskModel.Value = String.Empty
        mvarFCashDesk.Value = String.Empty
        mvarFUser.Value = String.Empty
        ' Assigning Nothing to a Short stores 0, so the position number starts at 0 like the other
        ' counters.
        mvarFPositionNb = Nothing
        ' Both dates read Now separately, so an unassigned creation or accounting date shows when
        ' the object was built, and the two can differ by a few ticks.
        mvarFCreationDate.Value = Now
        mvarFAccountingDate.Value = Now
        mvarFStatus.Value = String.Empty
        mvarFTurnover.Value = 0.0#
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        mvarCashDeskCode = Nothing
        mvarFileName = Nothing
        mvarFCashDeskModel = Nothing
        mvarFCashDesk = Nothing
        mvarFUser = Nothing
        mvarFCreationDate = Nothing
        mvarFAccountingDate = Nothing
        mvarFStatus = Nothing
        mvarFTurnover = Nothing
    End Sub
End Class
