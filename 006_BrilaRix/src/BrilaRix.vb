' Keeps a local Access control database of cash-state records per company and cash desk, fills it
' from sale data, transmission and accounting lookups, and exchanges it with other sites as ZIP
' files on a drive. GCCashState holds one CCashState row and hands persistence to its
' GMCCashState. GControlSale gives MDBCS its database path in ConnectGControlSale, so the query
' and merge methods rely on that call having run first. InitControlSale and
' InsertFileInControlSale both walk two recordsets sorted by InternalRef in step, collect new and
' changed records, then write them in one transaction with updates before inserts. SendControlSale
' zips the database together with GSeason.ini, and ReceiveControlSale unzips each company ZIP,
' checks its season and merges it through InsertFileInControlSale.
Option Strict Off
Option Explicit On

Imports DAO
Imports System.IO
Imports VB = Microsoft.VisualBasic
Imports GBasic

''' <summary>
''' One row of the CCashState table; InitCCashState fills it from a recordset and AddNew or Update
''' writes it back through MCCashState.
''' </summary>
Public Class GCCashState

    Public CompanyCode As GBString
    Public InternalRef As GBString
    Public UserCode As GBString
    Public CashDeskCode As GBString
    Public CashDeskModelCode As GBString
    Public PositionNumber As Integer
    Public AccountingDate As GBDate
    Public CreationDate As GBDate
    Public NumFirstTicket As Integer
    Public NumLastTicket As Integer
    ''' <summary>
    ''' Bit flags from GSTCCashStateStatus (Transmitted, Received, Accounted, IsAjusted), always
    ''' tested and combined with And/Or masks.
    ''' </summary>
    Public Status As Short
    Public TurnOver As GBDouble
    ''' <summary>
    ''' Mirrors the IsAjusted bit of Status; both merge routines recompute it from Status after
    ''' merging.
    ''' </summary>
    Public IsAjusted As GBBoolean
    ''' <summary>
    ''' One of the EControlCashStateStatus values 1 to 4, derived from Status by SetControlStateInit
    ''' or SetControlStateReceive.
    ''' </summary>
    Public ControlState As Short
    Public Comment As GBString
    Public MCCashState As GMCCashState


    ''' <summary>
    ''' Every object field is created here so InitCCashState can call SQLToVB or set Value on it
    ''' without null checks; numeric fields start at 0.
    ''' </summary>
    Public Sub New()

        CompanyCode = New GBString
        InternalRef = New GBString
        UserCode = New GBString
        CashDeskCode = New GBString
        CashDeskModelCode = New GBString
        AccountingDate = New GBDate
        CreationDate = New GBDate
        TurnOver = New GBDouble
        IsAjusted = New GBBoolean
        Comment = New GBString

        MCCashState = New GMCCashState
    End Sub

    ''' <summary>
    ''' Passes the record itself to the persistence layer; the callers in GControlSale pass False
    ''' and wrap every call in their own MDBCS transaction.
    ''' </summary>
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean

        AddNew = MCCashState.AddNewCCashState(Me, GCommit)
    End Function

    Public Function Update(ByRef GCommit As Boolean) As Boolean

        Update = MCCashState.UpdateCCashState(Me, GCommit)
    End Function
End Class
''' <summary>
''' Builds and exchanges the control database; MDBCS must be connected through ConnectGControlSale
''' before any other member is used.
''' </summary>
Public Class GControlSale

    ''' <summary>
    ''' Connection to the local control database, given its path by ConnectGControlSale.
    ''' </summary>
    Public MDBCS As GMDBDAO
    ''' <summary>
    ''' Full path of the local database copy; SendControlSale zips this exact file.
    ''' </summary>
    Public strPathControlSale As String

    ''' <summary>
    ''' Tag given to the archive when zipping and compared with the type returned by UnZIPFiles, so
    ''' only archives made by SendControlSale are merged.
    ''' </summary>
    Private Const ID_CONTROL_SALE As String = "CONTROL_SALE"

    ''' <summary>
    ''' Error codes passed to GADMI.Error.Init, numbered 0 to 3 in declaration order.
    ''' </summary>
    Private Enum Error_Renamed
        EBadZipFile
        EDiskEmpty
        EMakeTempDir
        ESeasonNotValid
    End Enum

    Public Sub New()

        MDBCS = New GMDBDAO
    End Sub

    Public Function ConnectGControlSale() As Boolean
        Dim strPathOfDB As String
        Dim ok As Boolean
        Dim strLocalDir As String
        Dim str As String


        str = ""
        ok = GGlobal.config.ReadString("Database", "GControlSale", "", str, False)
        If ok Then
            strLocalDir = GBasicGBGlobal_definst.GB.GLocalPath + "\LocalDB\" + GBasicGBGlobal_definst.GB.ActiveSeasonCode
            If Dir(strLocalDir, vbDirectory) = "" Then
                MkDir(strLocalDir)
            End If
            strPathControlSale = strLocalDir + "\" + str
            ' The model database is copied only when no local copy exists, so data already
            ' collected for the season is kept.
            If Dir(strPathControlSale) = "" Then
                FileCopy(GBasicGBGlobal_definst.GB.G7Path + "\ModelLocalDB\" + str, strPathControlSale)
            End If
            ok = MDBCS.Init(strPathControlSale)
        End If
        ConnectGControlSale = ok
    End Function

    Public Sub DisconnectGControlSale()

        MDBCS.Dispose()
    End Sub

    Public Function ExecuteQueryWithResult(ByRef req As String, ByRef rs As Recordset, ByRef nbr As Integer) As Boolean

        ExecuteQueryWithResult = MDBCS.ExecuteQueryWithResult(req, rs, nbr)
    End Function

    ''' <summary>
    ''' Sets the Received bit and copies position and accounting date whenever the account state is
    ''' found; it then returns True even if the copied values were already equal.
    ''' </summary>
    Private Function CheckTransmitted(ByRef CCashState As GCCashState) As Boolean
        Dim AccountState As GTransmission.GAccountState
        Dim bModified As Boolean

        AccountState = New GTransmission.GAccountState
        bModified = False
        If GTransmissionGTGlobal_definst.GT.FindAccountState(CCashState.CompanyCode, CCashState.InternalRef, AccountState) Then
            bModified = True
            CCashState.Status = CCashState.Status Or GSTCCashStateStatus.ECCSSReceived
            CCashState.PositionNumber = AccountState.PositionNumber
            CCashState.AccountingDate.Value = AccountState.AccountingDate.Value
        End If
        CheckTransmitted = bModified
    End Function

    ''' <summary>
    ''' Returns True only when the record changed. A found cash state wins when its
    ''' Accounted/IsAjusted bits, position or accounting date differ; if none is found, a set
    ''' Accounted bit is cleared.
    ''' </summary>
    Private Function CheckAccounted(ByRef CCashState As GCCashState) As Boolean
        Dim CashState As GAccount.GCashState
        Dim bModified As Boolean

        CashState = New GAccount.GCashState
        bModified = False
        If GAccountGAGlobal_definst.GA.FindCashState(CCashState.CompanyCode, CCashState.InternalRef, CashState) Then
            ' Only the Accounted and IsAjusted bits take part in the comparison; Received and
            ' Transmitted are local knowledge and are not compared.
            If ((CCashState.Status And (GSTCCashStateStatus.ECCSSAccounted Or GSTCCashStateStatus.ECCSSIsAjusted)) <> (CType(CashState.Status, Integer) And (GSTCCashStateStatus.ECCSSAccounted Or GSTCCashStateStatus.ECCSSIsAjusted))) Or (CCashState.PositionNumber <> CashState.PositionNumber) Or (DateTime.Compare(CCashState.AccountingDate.Value, CashState.AccountingDate.Value) <> 0) Then
                bModified = True
                ' Keeps the local Received and Transmitted bits, takes Accounted and IsAjusted
                ' from accounting, and drops any other bit. For example local Transmitted+Received
                ' with accounting Accounted gives Transmitted+Received+Accounted.
                CCashState.Status = (CCashState.Status And (GSTCCashStateStatus.ECCSSReceived Or GSTCCashStateStatus.ECCSSTransmitted)) + (CashState.Status And (GSTCCashStateStatus.ECCSSAccounted Or GSTCCashStateStatus.ECCSSIsAjusted))
                CCashState.PositionNumber = CashState.PositionNumber
                CCashState.AccountingDate.Value = CashState.AccountingDate.Value
            End If
        Else
            If (CCashState.Status And GSTCCashStateStatus.ECCSSAccounted) <> 0 Then
                bModified = True
                ' Subtracting clears the bit only because the test above proved it is set.
                CCashState.Status = CCashState.Status - GSTCCashStateStatus.ECCSSAccounted
            End If
        End If
        CheckAccounted = bModified
    End Function

    ''' <summary>
    ''' Reads the current row only. Comment is skipped for sale control rows (ForGuiSale), and
    ''' ControlState and IsAjusted are read only from CCashState rows (bControlSale); the callers
    ''' pass True/False or False/True to match the table.
    ''' </summary>
    Private Sub InitCCashState(ByRef CCashState As GCCashState, ByVal rs As Recordset, ByVal bControlSale As Boolean, ByVal ForGuiSale As Boolean)
        With CCashState
            .CompanyCode.SQLToVB(rs.Fields.Item("CompanyCode").Value)
            .InternalRef.SQLToVB(rs.Fields.Item("InternalRef").Value)
            .UserCode.SQLToVB(rs.Fields.Item("UserCode").Value)
            .CashDeskCode.SQLToVB(rs.Fields.Item("CashDeskCode").Value)
            .CashDeskModelCode.SQLToVB(rs.Fields.Item("CashDeskModelCode").Value)
            .CreationDate.Value = rs.Fields.Item("CreationDate").Value
            .PositionNumber = rs.Fields.Item("PositionNumber").Value
            .AccountingDate.Value = rs.Fields.Item("AccountingDate").Value
            .NumFirstTicket = rs.Fields.Item("NumFirstTicket").Value
            .NumLastTicket = rs.Fields.Item("NumLastTicket").Value
            .Status = rs.Fields.Item("Status").Value
            .TurnOver.Value = rs.Fields.Item("TurnOver").Value
            If Not ForGuiSale Then
                .Comment.SQLToVB(rs.Fields.Item("Comment").Value)
            End If
            If bControlSale Then
                .ControlState = rs.Fields.Item("ControlState").Value
                .IsAjusted.Value = rs.Fields.Item("IsAjusted").Value
            End If
        End With
    End Sub

    ''' <summary>
    ''' The first missing stage decides the state. A central site checks Transmitted then Accounted,
    ''' any other site checks Transmitted then Received; for example a non-central Status with only
    ''' Transmitted gives ECCSSNotTransmitted (2).
    ''' </summary>
    Private Function SetControlStateInit(ByRef Status As Short, ByRef bCentral As Boolean) As Short
        If bCentral Then
            If ((Status And GSTCCashStateStatus.ECCSSTransmitted) <> GSTCCashStateStatus.ECCSSTransmitted) Then
                SetControlStateInit = GDeclaration.EControlCashStateStatus.ECCSSNotStopped
            ElseIf ((Status And GSTCCashStateStatus.ECCSSAccounted) <> GSTCCashStateStatus.ECCSSAccounted) Then
                SetControlStateInit = GDeclaration.EControlCashStateStatus.ECCSSNotAcounted
            Else
                SetControlStateInit = GDeclaration.EControlCashStateStatus.ECCSSOK
            End If
        Else
            If ((Status And GSTCCashStateStatus.ECCSSTransmitted) <> GSTCCashStateStatus.ECCSSTransmitted) Then
                SetControlStateInit = GDeclaration.EControlCashStateStatus.ECCSSNotStopped
            ElseIf ((Status And GSTCCashStateStatus.ECCSSReceived) <> GSTCCashStateStatus.ECCSSReceived) Then
                SetControlStateInit = GDeclaration.EControlCashStateStatus.ECCSSNotTransmitted
            Else
                SetControlStateInit = GDeclaration.EControlCashStateStatus.ECCSSOK
            End If
        End If
    End Function

    ''' <summary>
    ''' Checks Transmitted, Received, then Accounted, and reports the first one missing;
    ''' Transmitted+Received without Accounted gives ECCSSNotAcounted (3).
    ''' </summary>
    Private Function SetControlStateReceive(ByRef Status As Short) As Short
        If ((Status And GSTCCashStateStatus.ECCSSTransmitted) <> GSTCCashStateStatus.ECCSSTransmitted) Then
            SetControlStateReceive = GDeclaration.EControlCashStateStatus.ECCSSNotStopped
        ElseIf ((Status And GSTCCashStateStatus.ECCSSReceived) <> GSTCCashStateStatus.ECCSSReceived) Then
            SetControlStateReceive = GDeclaration.EControlCashStateStatus.ECCSSNotTransmitted
        ElseIf ((Status And GSTCCashStateStatus.ECCSSAccounted) <> GSTCCashStateStatus.ECCSSAccounted) Then
            SetControlStateReceive = GDeclaration.EControlCashStateStatus.ECCSSNotAcounted
        Else
            SetControlStateReceive = GDeclaration.EControlCashStateStatus.ECCSSOK
        End If
    End Function

    ''' <summary>
    ''' Merges the sale control rows for one company and cash desk into the local CCashState table.
    ''' A central site then also refreshes the local rows of the other cash desks from accounting.
    ''' Returns False at once if a query fails.
    ''' </summary>
    Public Function InitControlSale(ByRef CompanyCode As GBString, ByRef CashDeskCode As GBString, ByRef bCentral As Boolean) As Boolean
        Dim rsCCS As Recordset
        Dim rsCS As Recordset
        Dim req As String
        Dim okQ As Boolean
        Dim nbr As Integer
        Dim ok As Boolean
        Dim bModified As Boolean
        Dim CCashState As GCCashState
        Dim colNew As Collection
        Dim colModif As Collection
        Dim bGCommit As Boolean
        Dim KeyCS As String
        Dim keyCCS As String
        Dim Status As Short

        rsCS = Nothing
        rsCCS = Nothing
        colNew = New Collection
        colModif = New Collection
        req = "SELECT * from SCashStateControl" +
            " WHERE CompanyCode" + CompanyCode.VBtoSQLEgal +
            " AND CashDeskCode" + CashDeskCode.VBtoSQLEgal +
            " ORDER BY InternalRef"
        ' Sale control rows come from MyGGUISale, local rows from MDBCS; both are ordered by
        ' InternalRef so they can be walked in one pass.
        okQ = MyGGUISale.ExecuteQueryWithResult(req, rsCS, nbr)
        If Not okQ Then
            Exit Function
        End If

        req = "SELECT * from CCashState" +
            " WHERE CompanyCode" + CompanyCode.VBtoSQLEgal +
            " AND CashDeskCode" + CashDeskCode.VBtoSQLEgal +
            " ORDER BY InternalRef"
        okQ = MDBCS.ExecuteQueryWithResult(req, rsCCS, nbr)
        If Not okQ Then
            Exit Function
        End If

        ' Merge join: for each sale row the local cursor moves forward to the first key not lower.
        ' Sale keys A,B,D against local keys B,C,D make A new, match B, skip C, and match D.
        Do While Not rsCS.EOF
            keyCCS = Nothing
            KeyCS = GBString.ConvertFromSQL(rsCS.Fields("InternalRef").Value)
            Do While Not rsCCS.EOF
                keyCCS = GBString.ConvertFromSQL(rsCCS.Fields("InternalRef").Value)
                ' The join only works if VB string comparison orders the keys the same way the
                ' database ORDER BY does.
                If keyCCS >= KeyCS Then Exit Do
                rsCCS.MoveNext()
            Loop
            CCashState = New GCCashState
            ' ok here means no local row with this key exists, so the record will be inserted.
            If rsCCS.EOF Then
                ok = True
            Else
                ok = (keyCCS <> KeyCS)
            End If
            bModified = False
            If ok Then
                InitCCashState(CCashState, rsCS, False, True)
            Else
                Status = rsCCS.Fields("Status").Value
                ' A matched local row whose stored Status has the ECCSSNotStopped bit set is
                ' rebuilt from the sale row and marked modified; otherwise the local row is kept.
                If (Status And GDeclaration.EControlCashStateStatus.ECCSSNotStopped) = GDeclaration.EControlCashStateStatus.ECCSSNotStopped Then
                    bModified = True
                    InitCCashState(CCashState, rsCS, False, True)
                Else
                    InitCCashState(CCashState, rsCCS, True, False)
                End If
            End If
            ' A non-central site asks transmission only for records that are transmitted but not
            ' yet received.
            If Not bCentral And (CCashState.Status And GSTCCashStateStatus.ECCSSTransmitted) = GSTCCashStateStatus.ECCSSTransmitted And (CCashState.Status And GSTCCashStateStatus.ECCSSReceived) <> GSTCCashStateStatus.ECCSSReceived Then
                bModified = bModified Or CheckTransmitted(CCashState)
            End If
            ' A central site checks accounting for every transmitted record.
            If bCentral And (CCashState.Status And GSTCCashStateStatus.ECCSSTransmitted) = GSTCCashStateStatus.ECCSSTransmitted Then
                bModified = bModified Or CheckAccounted(CCashState)
            End If
            ' ControlState and IsAjusted are recomputed for every row, but only new or modified
            ' records are saved below.
            CCashState.ControlState = SetControlStateInit(CCashState.Status, bCentral)
            CCashState.IsAjusted.Value = (CCashState.Status And GSTCCashStateStatus.ECCSSIsAjusted) = GSTCCashStateStatus.ECCSSIsAjusted
            ' Matched records that did not change are not written.
            If ok Then
                colNew.Add(CCashState)
            ElseIf bModified Then
                colModif.Add(CCashState)
            End If
            CCashState = Nothing
            rsCS.MoveNext()

        Loop
        rsCCS.Close()
        rsCS.Close()
        ' The second query uses VBtoSQLDiff on CashDeskCode, so it reads the local rows of the
        ' other cash desks, the same rows ResetControlSale deletes.
        If bCentral Then
            req = "SELECT * from CCashState" +
                " WHERE CompanyCode" + CompanyCode.VBtoSQLEgal +
                " AND CashDeskCode" + CashDeskCode.VBtoSQLDiff +
                " ORDER BY InternalRef"
            okQ = MDBCS.ExecuteQueryWithResult(req, rsCCS, nbr)
            If Not okQ Then
                Exit Function
            End If

            Do While Not rsCCS.EOF
                CCashState = New GCCashState
                InitCCashState(CCashState, rsCCS, True, False)
                ' AndAlso keeps CheckAccounted, which changes the record, from running on rows
                ' without the Received bit.
                If (CCashState.Status And GSTCCashStateStatus.ECCSSReceived) = GSTCCashStateStatus.ECCSSReceived AndAlso CheckAccounted(CCashState) Then
                    CCashState.ControlState = SetControlStateReceive(CCashState.Status)
                    CCashState.IsAjusted.Value = (CCashState.Status And GSTCCashStateStatus.ECCSSIsAjusted) = GSTCCashStateStatus.ECCSSIsAjusted
                    colModif.Add(CCashState)
                End If
                CCashState = Nothing
                rsCCS.MoveNext()
            Loop
            rsCCS.Close()

        End If

        ' Updates run before inserts in one transaction. The first failure stops the loops, and
        ' EndTransaction gets the final ok.
        ok = MDBCS.BeginTransaction()
        If ok Then
            For Each CCashState In colModif
                ' Reset before each call because the flag is passed ByRef and the call may change
                ' it.
                bGCommit = False
                ok = CCashState.Update(bGCommit)
                If Not ok Then Exit For
            Next
            If ok Then
                For Each CCashState In colNew
                    bGCommit = False
                    ok = CCashState.AddNew(bGCommit)
                    If Not ok Then Exit For
                Next
            End If
            MDBCS.EndTransaction(ok)
        End If
        InitControlSale = ok
    End Function

    ''' <summary>
    ''' Deletes the local rows of this company selected with CashDeskCode.VBtoSQLDiff, the same
    ''' selection InitControlSale refreshes on a central site.
    ''' </summary>
    Public Function ResetControlSale(ByRef CompanyCode As GBString, ByRef CashDeskCode As GBString) As Boolean
        Dim ok As Boolean
        Dim req As String

        req = " DELETE FROM CCashState"
        req = req & " WHERE CompanyCode" & CompanyCode.VBtoSQLEgal
        req = req & " AND CashDeskCode" & CashDeskCode.VBtoSQLDiff
        ok = MDBCS.ExecuteQuery(req)
        ResetControlSale = ok
    End Function

    ''' <summary>
    ''' Returns False if the drive is not accessible. Otherwise it zips the local database with
    ''' GSeason.ini into &lt;Drive&gt;&lt;Company&gt;-&lt;CashDesk&gt;.ZIP, the name pattern
    ''' ReceiveControlSale looks for.
    ''' </summary>
    Public Function SendControlSale(ByRef CompanyCode As GBString, ByRef CashDeskCode As GBString) As Boolean
        Dim strtop As String
        Dim oDrive As GBasic.GDrive
        Dim ok As Boolean
        Dim colFiles As GBasic.GCollectionString

        colFiles = New GBasic.GCollectionString
        oDrive = New GBasic.GDrive

        ok = False
        oDrive.Value = GBasicGBGlobal_definst.GB.Drive
        If Not oDrive.IsAccessible(True, True, False) Then Exit Function
        ' Drive is joined to the file name with no separator, so its value must already end in
        ' one; company C1 and cash desk 05 give C1-05.ZIP.
        strtop = GBasicGBGlobal_definst.GB.Drive + CompanyCode.Value + "-" + CashDeskCode.Value + ".ZIP"
        colFiles.Add(strPathControlSale, Nothing, Nothing, Nothing)
        colFiles.Add(GBasicGBGlobal_definst.GB.GPath + "\INI\GSeason.ini", Nothing, Nothing, Nothing)
        ok = GBasicGBGlobal_definst.GB.ZIPFiles(ID_CONTROL_SALE, colFiles, strtop, False, False, True, "", "", GBasic.GDeclaration.EZipFactor.EZFNormal, False)
        SendControlSale = ok
    End Function

    ''' <summary>
    ''' Merges every &lt;Company&gt;-*.ZIP found on the drive, one after another through the same
    ''' temp directory. It stops at the first archive that fails, and merges already done stay
    ''' committed.
    ''' </summary>
    Public Function ReceiveControlSale(ByRef CompanyCode As GBString) As Boolean
        Dim ok As Boolean
        Dim strFile As String
        Dim CashDeskZIP As GBasic.GBString
        Dim oDrive As New GBasic.GDrive
        Dim Nbr As Integer
        Dim ret As Boolean
        Dim strTypeZIP As String = ""
        Dim File As String
        Dim i, j As Integer
        Dim Files() As String = Nothing
        Dim strFileMDB As String
        Dim GSeason As New GBasic.GConfig
        Dim str As String = ""

        CashDeskZIP = New GBasic.GBString
        ReceiveControlSale = False

        ' répertoire temporaire
        If Not GBasicGBGlobal_definst.GB.MakeDirectory(GBasicGBGlobal_definst.GB.Temp) Then
            GGlobal.GADMI.Error.Init(GGlobal.MMessage, GDeclaration.EGADMDomain.EGADMDGMControlSale, Error_Renamed.EMakeTempDir, GBasic.GDeclaration.EErrorLevel.EEL_Error, "GControlSale", "ReceiveControlSale", GBasicGBGlobal_definst.GB.Temp, "", 0, "")
            Exit Function
        End If

        ' on recherche le nom du fichier pour récuperer le nom de la snack 
        oDrive.Value = GBasicGBGlobal_definst.GB.Drive
        If Not oDrive.IsAccessible(False, True, False) Then
            Exit Function
        End If

        Nbr = 0
        ' Files is filled from index 1 and index 0 stays unused; Dir() with no argument continues
        ' the same search.
        strFile = Dir(GBasicGBGlobal_definst.GB.Drive + CompanyCode.Value + "-" + "?*.ZIP", vbNormal)
        Do Until strFile = ""
            Nbr += 1
            ReDim Preserve Files(Nbr)
            Files(Nbr) = strFile
            strFile = Dir()
        Loop

        If Nbr = 0 Then
            GGlobal.GADMI.Error.Init(GGlobal.MMessage, GDeclaration.EGADMDomain.EGADMDGMControlSale, Error_Renamed.EDiskEmpty, GBasic.GDeclaration.EErrorLevel.EEL_Error, "GControlSale", "ReceiveControlSale", "", "", 0, "")
            Exit Function
        End If

        For i = 1 To Nbr
            File = Files(i)
            ' The cash desk code is the text between the first "-" and the next "."; for
            ' C1-05.ZIP, j is 3, the "." is at 6, so Mid takes 2 characters, "05".
            j = InStr(File, "-")
            CashDeskZIP.Value = Mid(File, j + 1, InStr(j, File, ".") - (j + 1))
            File = GBasicGBGlobal_definst.GB.Drive + File

            ' Temp is emptied before each unzip so files left by a previous archive cannot be
            ' merged by mistake.
            GBasicGBGlobal_definst.GB.DeleteFilesInDirectory(GBasicGBGlobal_definst.GB.Temp, "*.*", Nothing)

            ok = GBasicGBGlobal_definst.GB.UnZIPFiles(File, GBasicGBGlobal_definst.GB.Temp, "*.*", strTypeZIP)
            If ok Then
                GSeason.Init(GBasicGBGlobal_definst.GB.Temp + "\GSeason.ini")
                GSeason.ReadString("Season", "Code", "", str, False)
                ' The season code from the GSeason.ini inside the archive must equal the active
                ' season, so archives from another season are refused.
                ok = (str = GBasicGBGlobal_definst.GB.ActiveSeasonCode)
                If Not ok Then
                    GGlobal.GADMI.Error.Init(GGlobal.MMessage, GDeclaration.EGADMDomain.EGADMDGMControlSale, Error_Renamed.ESeasonNotValid, GBasic.GDeclaration.EErrorLevel.EEL_Error, "GControlSale", "ReceiveControlSale", File + " : <" + str + ">", "", 0, "")
                End If
            End If


            If ok Then
                ' Only the first .mdb found in temp is merged.
                strFileMDB = Dir(GBasicGBGlobal_definst.GB.Temp + "\*.mdb")
                ' The archive must carry the ID_CONTROL_SALE tag and contain an .mdb, otherwise
                ' EBadZipFile is reported.
                ok = (strTypeZIP = ID_CONTROL_SALE And strFileMDB <> "")
                If ok Then
                    ok = InsertFileInControlSale(GBasicGBGlobal_definst.GB.Temp + "\" + strFileMDB, CompanyCode, CashDeskZIP)
                Else
                    GGlobal.GADMI.Error.Init(GGlobal.MMessage, GDeclaration.EGADMDomain.EGADMDGMControlSale, Error_Renamed.EBadZipFile, GBasic.GDeclaration.EErrorLevel.EEL_Error, "GControlSale", "ReceiveControlSale", File, "", 0, "")
                End If
            End If
            If Not ok Then Exit For
        Next

        ' Runs after the loop whether it ended normally or at a failure.
        GBasicGBGlobal_definst.GB.DeleteAllDirectory(GBasicGBGlobal_definst.GB.Temp)

        ReceiveControlSale = ok
    End Function

    ''' <summary>
    ''' Merges a received database into the local one for one company and cash desk. Here rsCS is
    ''' the local table and rsCCS the received one; received rows drive the loop. MDBCCS is disposed
    ''' on every path after Init succeeds.
    ''' </summary>
    Public Function InsertFileInControlSale(ByRef strFileName As String, ByRef CompanyCode As GBString, ByRef CashDeskZIP As GBString) As Boolean
        Dim MDBCCS As New GMDBDAO
        Dim rsCS As Recordset
        Dim rsCCS As Recordset
        Dim ok As Boolean
        Dim bModified As Boolean
        Dim CCashState As GCCashState
        Dim colNew As Collection
        Dim colModif As Collection
        Dim bGCommit As Boolean
        Dim nbr As Integer
        Dim KeyCS As String
        Dim keyCCS As String
        Dim StatusCS As Short
        Dim Status As Short
        Dim req As String


        rsCS = Nothing
        rsCCS = Nothing
        colNew = New Collection
        colModif = New Collection
        ok = MDBCCS.Init(strFileName)
        If Not ok Then
            Exit Function
        End If


        req = "SELECT * from CCashState" +
            " WHERE CompanyCode" + CompanyCode.VBtoSQLEgal +
            " AND CashDeskCode" + CashDeskZIP.VBtoSQLEgal +
            " ORDER BY InternalRef"
        ok = MDBCS.ExecuteQueryWithResult(req, rsCS, nbr)
        If Not ok Then
            MDBCCS.Dispose()
            Exit Function
        End If

        req = "SELECT * from CCashState" +
            " WHERE CompanyCode" + CompanyCode.VBtoSQLEgal +
            " AND CashDeskCode" + CashDeskZIP.VBtoSQLEgal +
            " ORDER BY InternalRef"
        ok = MDBCCS.ExecuteQueryWithResult(req, rsCCS, nbr)
        If Not ok Then
            rsCS.Close()
            MDBCCS.Dispose()
            Exit Function
        End If

        ' Same merge join as InitControlSale, with the received rows as the outer loop. Local rows
        ' with no received counterpart are left unchanged.
        Do While Not rsCCS.EOF
            keyCCS = Nothing
            KeyCS = GBString.ConvertFromSQL(rsCCS.Fields("InternalRef").Value)
            Do While Not rsCS.EOF
                keyCCS = GBString.ConvertFromSQL(rsCS.Fields("InternalRef").Value)
                If keyCCS >= KeyCS Then Exit Do
                rsCS.MoveNext()
            Loop
            CCashState = New GCCashState
            If rsCS.EOF Then
                ok = True
            Else
                ok = (keyCCS <> KeyCS)
            End If
            bModified = False
            If ok Then
                InitCCashState(CCashState, rsCCS, True, False)
            Else
                StatusCS = rsCS.Fields("Status").Value
                Status = rsCCS.Fields("Status").Value
                ' A local row with the ECCSSNotStopped bit set is replaced by the received row.
                If (StatusCS And GDeclaration.EControlCashStateStatus.ECCSSNotStopped) = GDeclaration.EControlCashStateStatus.ECCSSNotStopped Then
                    bModified = True
                    InitCCashState(CCashState, rsCCS, True, False)
                ElseIf (StatusCS And GSTCCashStateStatus.ECCSSReceived) <> GSTCCashStateStatus.ECCSSReceived And Status <> StatusCS Then
                    bModified = True
                    InitCCashState(CCashState, rsCCS, True, False)
                Else
                    ' Otherwise the local row is kept, but it still gets the accounting check and
                    ' a new ControlState below.
                    InitCCashState(CCashState, rsCS, True, False)
                End If
            End If
            ' Only received records are compared with accounting, and ControlState uses the
            ' three-stage SetControlStateReceive.
            If (CCashState.Status And GSTCCashStateStatus.ECCSSReceived) = GSTCCashStateStatus.ECCSSReceived Then
                bModified = bModified Or CheckAccounted(CCashState)
            End If
            CCashState.ControlState = SetControlStateReceive(CCashState.Status)
            CCashState.IsAjusted.Value = (CCashState.Status And GSTCCashStateStatus.ECCSSIsAjusted) = GSTCCashStateStatus.ECCSSIsAjusted
            If ok Then
                colNew.Add(CCashState)
            ElseIf bModified Then
                colModif.Add(CCashState)
            End If
            CCashState = Nothing
            rsCCS.MoveNext()
        Loop
        rsCS.Close()
        rsCCS.Close()
        ' Same write order as InitControlSale: updates before inserts, one transaction, first
        ' failure stops.
        ok = MDBCS.BeginTransaction()
        If ok Then
            For Each CCashState In colModif
                bGCommit = False
                ok = CCashState.Update(bGCommit)
                If Not ok Then Exit For
            Next
            If ok Then
                For Each CCashState In colNew
                    bGCommit = False
                    ok = CCashState.AddNew(bGCommit)
                    If Not ok Then Exit For
                Next
            End If
            MDBCS.EndTransaction(ok)
        End If
        MDBCCS.Dispose()
        InsertFileInControlSale = ok
    End Function

    Private Function ShiftExisting(ByVal pathFileName As String) As Boolean

        ShiftExisting = File.Exists(pathFileName)
    End Function

    ''' <summary>
    ''' Returns True when the file is absent or no control row matches, and in that case damaged
    ''' stays False. damaged is set, while the result stays True, when the file exists but
    ''' GetSCashStateFromFile fails. notConformableCause is written only when verification fails.
    ''' </summary>
    Private Function ShiftConformable(ByVal companyCode As String, ByVal internalRef As String, ByVal pathFileName As String, ByRef damaged As Boolean, ByRef notConformableCause As String) As Boolean
        Dim SCashStateControl As GGGUISale.GSCashStateControl
        Dim conformable As Boolean

        conformable = True
        damaged = False
        If ShiftExisting(pathFileName) Then
            If GSaleGSLGlobal_definst.GSL.GetSCashStateFromFile(pathFileName) Then
                SCashStateControl = New GGGUISale.GSCashStateControl
                If GGGUISale.GSCashStateControl.FindSCashStateControlFromInternalRef(New GBString(companyCode), New GBString(internalRef), SCashStateControl) Then
                    conformable = SCashStateControl.VerifySCashStateFromSCashStateControl
                    ' The cause is read from the message of the error state that verification left
                    ' behind.
                    If Not conformable Then notConformableCause = GBasicGBGlobal_definst.GB.Error.message.Message
                End If
            Else
                damaged = True
            End If
        End If
        ShiftConformable = conformable
    End Function

    ''' <summary>
    ''' Deletes the record from the sale control table and from the local table, matching both by
    ''' user, cash desk model, cash desk, position number and accounting date formatted for Access.
    ''' The second delete runs even if the first one fails.
    ''' </summary>
    Public Function DeleteCCashState(ByRef CompanyCode As GBString, ByRef CCashState As GCCashState) As Boolean
        Dim ok As Boolean
        Dim req As String

        ok = True
        req = "DELETE FROM SCashStateControl WHERE UserCode" & CCashState.UserCode.VBtoSQLEgal
        req = req & " AND CashDeskModelCode" & CCashState.CashDeskModelCode.VBtoSQLEgal
        req = req & " AND CashDeskCode" & CCashState.CashDeskCode.VBtoSQLEgal
        req = req & " AND PositionNumber= " & CCashState.PositionNumber
        req = req & " AND AccountingDate=" & CCashState.AccountingDate.DateVBtoSQL(GBasic.GDeclaration.EDBDriverType.EDBTAccess)
        ok = MyGGUISale.ExecuteQuery(req)

        req = "DELETE FROM CCashState WHERE UserCode" & CCashState.UserCode.VBtoSQLEgal
        req = req & " AND CashDeskModelCode" & CCashState.CashDeskModelCode.VBtoSQLEgal
        req = req & " AND CashDeskCode" & CCashState.CashDeskCode.VBtoSQLEgal
        req = req & " AND PositionNumber= " & CCashState.PositionNumber
        req = req & " AND AccountingDate=" & CCashState.AccountingDate.DateVBtoSQL(GBasic.GDeclaration.EDBDriverType.EDBTAccess)

        ' The return value reflects both deletes.
        ok = MDBCS.ExecuteQuery(req) And ok

        DeleteCCashState = ok
    End Function
End Class


Public Class GDeclaration
    ''' <summary>
    ''' Values produced by SetControlStateInit and SetControlStateReceive; each lower value names an
    ''' earlier missing stage.
    ''' </summary>
    Enum EControlCashStateStatus
        ECCSSNotStopped = 1
        ECCSSNotTransmitted = 2
        ECCSSNotAcounted = 3
        ECCSSOK = 4
    End Enum

    ''' <summary>
    ''' Powers of two, so contents combine with Or; Inventory plus Shifts gives 3.
    ''' </summary>
    <Flags()> Public Enum EBackupContent
        Inventory = 1
        Shifts = 2
        LocalData = 4
        AdminData = 8
        Invoicing = 16
        Accounting = 32
        Rental = 64
        CRM = 128
        DTA = 256
        Stock = 512
        SharedSale = 1024
    End Enum

    Public Enum GSeasonStatus
        ESSPreparing = 1
        ESSCurrent = 2
        ESSClosed = 3
    End Enum

    Public Enum EDBCreateMode
        EDBCCreate = 0
        EDBCAskParam = 1
    End Enum

    Public Enum EDBMessages
        EDBMConnectServer = 0
        EDBMSuccess = 1
        EDBMDatabaseNotFound = 2
        EDBMChooseDBName = 3
        EDBMDBList = 4
    End Enum

    ''' <summary>
    ''' Error domains passed to GADMI.Error.Init; ReceiveControlSale reports under
    ''' EGADMDGMControlSale.
    ''' </summary>
    Public Enum EGADMDomain
        EGADMDGMSeason = 0
        EGADMDGMFileSeason = 1
        EGADMDGMControlSale = 2
        EGADMDfrmCSAnalyserList = 3
        EGADMDfrmCSAnalyserListStatus = 4
        EGADMDfrmCSAnalyserDetailStatus = 5
        EGADMDfrmCSAnalyserDetail = 6
        EGADMDfrmAccountAnalyser = 7
        EGADMDfrmAccountAnalyserStatus = 8
        EGADMDfrmDBConfig = 9
        EGADMDfrmSQLServer = 10
        EGADMDfrmCrypt = 11
        EGADMDDBMessages = 12
        EGADMDfrmDBTransfert = 13
        EGADMBackupContent = 14
    End Enum

End Class
