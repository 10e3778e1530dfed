' Holds one cash-desk entry for a supervision view: desk code and label, a tree level and a
' has-files flag. The constructor sets the strings to empty, the level to 0 and the flag to False.
' AddNew, Delete and DeleteAll each forward to GGlobal.MRSupervCashDesks and return its Boolean
' result.
Imports GBasic

Public Class GRSupervCashDesks

    Private mvarCashDeskCode As New GBString
    Private mvarCashDeskLabel As New GBString
    ''' <summary>
    ''' A GBDouble rather than an integer, so the level is stored as a double and starts at 0.0.
    ''' </summary>
    Private mvarTreeLevel As New GBDouble
    Private mvarHasFiles As New GBBoolean


    Public Property CashDeskCode() As GBasic.GBString
        Get
            CashDeskCode = mvarCashDeskCode
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarCashDeskCode = Value
        End Set
    End Property

    Public Property CashDeskLabel() As GBasic.GBString
        Get
            CashDeskLabel = mvarCashDeskLabel
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarCashDeskLabel = Value
        End Set
    End Property
    Public Property TreeLevel() As GBasic.GBDouble
        Get
            TreeLevel = mvarTreeLevel
        End Get
        Set(ByVal Value As GBasic.GBDouble)
            mvarTreeLevel = Value
        End Set
    End Property

    Public Property HasFiles() As GBasic.GBBoolean
        Get
            HasFiles = mvarHasFiles
        End Get
        Set(ByVal Value As GBasic.GBBoolean)
            mvarHasFiles = Value
        End Set
    End Property

    Public Function AddNew(ByRef p_commit As Boolean) As Boolean
        AddNew = GGlobal.MRSupervCashDesks.AddNew(Me, p_commit)
    End Function

    ''' <summary>
    ''' Passes this instance to the holder's Delete, so the fields set here decide what that call
    ''' acts on.
    ''' </summary>
    Public Function Delete(ByRef p_commit As Boolean) As Boolean
        Delete = GGlobal.MRSupervCashDesks.Delete(Me, p_commit)
    End Function

    ''' <summary>
    ''' Passes no instance, only the commit flag, so the result does not depend on this object's
    ''' fields.
    ''' </summary>
    Public Function DeleteAll(ByRef p_commit As Boolean) As Boolean
        DeleteAll = GGlobal.MRSupervCashDesks.DeleteAll(p_commit)
    End Function
    ''' <summary>
    ''' Called from New. It sets the Value of each existing wrapper, so every field keeps the object
    ''' created at its declaration.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarCashDeskCode.Value = String.Empty
        mvarCashDeskLabel.Value = String.Empty
        mvarTreeLevel.Value = 0.0#
        mvarHasFiles.Value = False
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        mvarCashDeskCode = Nothing
        mvarCashDeskLabel = Nothing

        mvarTreeLevel = Nothing
        mvarHasFiles = Nothing
    End Sub
End Class
