' Writes rows into the FreeBook table in two ways. AddNewGRFreeBook builds an INSERT statement and
' runs it through GGlobal.MDB. AddNewDAOGRFreeBook opens the table as a DAO recordset so it can
' also store picture files in the binary columns PictureInfo1 and PictureInfo2.
' DeleteAllGRFreeBook empties the table before a new batch is written. The SQL methods report
' failure through their Boolean result and GB.Error, while the DAO method lets exceptions
' propagate instead.
Imports GData.GDataDTO.GMR
Imports GBasic
Imports GData.GDataDTO.GMR.GRFreeBook
Imports System.Windows.Forms
Imports GUI

''' <summary>
''' The ProgId is the name COM clients use to create this class.
''' </summary>
<System.Runtime.InteropServices.ProgId("GMRFreeBook_NET.GMRFreeBook")> Public Class GMRFreeBook
    ''' <summary>
    ''' supprime toutes les lignes de la table FreeBook
    ''' </summary>
    ''' <param name="GCommit"></param>
    ''' <remarks></remarks>
    Public Function DeleteAllGRFreeBook( _
       ByVal GCommit As Boolean) As Boolean
        Dim Sql As String
        Dim lRes As Boolean = True

        Sql = "DELETE From FreeBook"
        lRes = GGlobal.MDB.ExecuteQuery(Sql)
        If Not lRes Then
            With GB.Error
                .Class = "GMRFreeBook"
                .Method = "DeleteAllGRFreeBook"
            End With
        End If

        Return lRes
    End Function
    ''' <summary>
    ''' ajoute un article
    ''' </summary>
    ''' <param name="FreeBook"></param>
    ''' <remarks></remarks>
    Public Function AddNewGRFreeBook( _
        ByVal FreeBook As GRFreeBook, _
        ByVal GCommit As Boolean) As Boolean
        Dim sSQL As String
        Dim lRes As Boolean = True

        sSQL = "INSERT INTO FreeBook (CompanyCode,Ticket,PriceGroupCode,NumTicket,Label,"
        sSQL = sSQL & "InfoQte,Info,InfoLabel,Info1,Info2,Col1,Col2,Col3,Col4,Col5,Col6"
        sSQL = sSQL & ",PeriodStartDate,PeriodEndDate,PeriodLabel)"
        ' Values follow the column list order. NumTicket and InfoQte go in by plain string
        ' conversion rather than VBtoSQL.
        sSQL = sSQL & " Values (" & FreeBook.CompanyCode.VBtoSQL
        sSQL = sSQL & "," & FreeBook.Ticket.VBtoSQL
        sSQL = sSQL & "," & FreeBook.PriceGroupCode.VBtoSQL
        sSQL = sSQL & "," & FreeBook.NumTicket
        sSQL = sSQL & "," & FreeBook.Label.VBtoSQL
        sSQL = sSQL & "," & FreeBook.InfoQte
        sSQL = sSQL & "," & FreeBook.Info.VBtoSQL
        sSQL = sSQL & "," & FreeBook.InfoLabel.VBtoSQL
        sSQL = sSQL & "," & FreeBook.Info1.VBtoSQL
        sSQL = sSQL & "," & FreeBook.Info2.VBtoSQL
        sSQL = sSQL & "," & FreeBook.Col1.VBtoSQL
        sSQL = sSQL & "," & FreeBook.Col2.VBtoSQL
        sSQL = sSQL & "," & FreeBook.Col3.VBtoSQL
        sSQL = sSQL & "," & FreeBook.Col4.VBtoSQL
        sSQL = sSQL & "," & FreeBook.Col5.VBtoSQL
        sSQL = sSQL & "," & FreeBook.Col6.VBtoSQL
        sSQL = sSQL & "," & FreeBook.PeriodStartDate.DateTimeVBtoSQL(GGlobal.MDB.BaseType)
        sSQL = sSQL & "," & FreeBook.PeriodEndDate.DateTimeVBtoSQL(GGlobal.MDB.BaseType)
        sSQL = sSQL & "," & FreeBook.PeriodLabel.VBtoSQL
        sSQL = sSQL & ")"

        If lRes Then lRes = GGlobal.MDB.ExecuteQuery(sSQL)

        If Not lRes Then
            With GB.Error
                .Class = "GRFreeBook"
                .Method = "AddNewGRFreeBook"
                .Info = FreeBook.Ticket.Value
            End With
        End If

        Return lRes
    End Function
    ''' <summary>
    ''' ajoute un enregistrement avec DAO pour stocker la photo en binaire
    ''' </summary>
    ''' <remarks></remarks>
    Public Function AddNewDAOGRFreeBook( _
        ByRef FreeBook As GRFreeBook, _
        ByRef PictureInfo1 As Boolean, _
        ByRef PictureInfo2 As Boolean) As Boolean

        ' The recordset is opened before the Try, so if opening throws there is nothing to close.
        ' Once it is open, the Finally closes it whether or not a field assignment or Update
        ' throws.
        Dim lTableDAO As DAO.Recordset = GGlobal.MDB.Base.OpenRecordset("FreeBook", DAO.RecordsetTypeEnum.dbOpenTable)

        Try
        With lTableDAO
            ' AddNew starts a pending row, and nothing reaches the table until Update below. This
            ' lets the picture steps still overwrite Info1 and Info2.
            .AddNew()
            ' Every string column goes through GBStringToDAO, so a missing or empty value is
            ' stored as a single space. Numbers and the two period dates are assigned directly.
            .Fields("CompanyCode").Value = GBStringToDAO(FreeBook.CompanyCode)
            .Fields("Ticket").Value = GBStringToDAO(FreeBook.Ticket)
            .Fields("PriceGroupCode").Value = GBStringToDAO(FreeBook.PriceGroupCode)
            .Fields("NumTicket").Value = FreeBook.NumTicket
            .Fields("Label").Value = GBStringToDAO(FreeBook.Label)
            .Fields("InfoQte").Value = FreeBook.InfoQte
            .Fields("Info").Value = GBStringToDAO(FreeBook.Info)
            .Fields("InfoLabel").Value = GBStringToDAO(FreeBook.InfoLabel)
            .Fields("Info1").Value = GBStringToDAO(FreeBook.Info1)
            .Fields("Info2").Value = GBStringToDAO(FreeBook.Info2)
            .Fields("Col1").Value = GBStringToDAO(FreeBook.Col1)
            .Fields("Col2").Value = GBStringToDAO(FreeBook.Col2)
            .Fields("Col3").Value = GBStringToDAO(FreeBook.Col3)
            .Fields("Col4").Value = GBStringToDAO(FreeBook.Col4)
            .Fields("Col5").Value = GBStringToDAO(FreeBook.Col5)
            .Fields("Col6").Value = GBStringToDAO(FreeBook.Col6)
            .Fields("PeriodEndDate").Value = FreeBook.PeriodEndDate.Value
            .Fields("PeriodStartDate").Value = FreeBook.PeriodStartDate.Value
            .Fields("PeriodLabel").Value = GBStringToDAO(FreeBook.PeriodLabel)

            Dim picName As String
            'si le field info est marque pour etre une image mais non renseigne ou vide: on travail pas
            If PictureInfo1 AndAlso
                FreeBook.Info1 IsNot Nothing AndAlso
                Not String.IsNullOrEmpty(FreeBook.Info1.Value) Then
                picName = FreeBook.Info1.Value
                ' A name without any dot gets a .jpg extension: P42 becomes P42.jpg, while P42.png
                ' is kept as it is. The file is looked up under Photo\MoreInfo in GSharedPath.
                If Not picName.Contains(".") Then picName = picName & ".jpg"
                Dim path As String = IO.Path.Combine(GData.GDataDTO.GDGlobal.GD.GSharedPath, "Photo\MoreInfo\" & picName)
                'si echec de sauvegarde dans la base de donnees
                'on introduit le chemin du fichier dans la colonne Info1
                If GGlobal.MDB.CopyPictureIntoField(.Fields("PictureInfo1"), path) Then
                    ' When the picture is stored, Info1 is replaced by a single space, the same
                    ' value GBStringToDAO gives an empty field.
                    .Fields("Info1").Value = " "
                Else
                    .Fields("Info1").Value = path
                End If
            End If
            ' Info2 follows the same steps as Info1, with its own PictureInfo2 flag and column.
            If PictureInfo2 AndAlso
                FreeBook.Info2 IsNot Nothing AndAlso
                Not String.IsNullOrEmpty(FreeBook.Info2.Value) Then
                picName = FreeBook.Info2.Value
                If Not picName.Contains(".") Then picName = picName & ".jpg"
                Dim path As String = IO.Path.Combine(GData.GDataDTO.GDGlobal.GD.GSharedPath, "Photo\MoreInfo\" & picName)
                If GGlobal.MDB.CopyPictureIntoField(.Fields("PictureInfo2"), path) Then
                    .Fields("Info2").Value = " "
                Else
                    .Fields("Info2").Value = path
                End If
            End If

            ' Update writes all fields, including any picture bytes, as one row.
            .Update()
        End With
        Finally
        'on doit fermer explicitement lTableDAO
        lTableDAO.Close()
        End Try

        ' True is returned whenever no exception escapes. A failed picture copy does not make it
        ' False; it only leaves the file path in Info1 or Info2.
        Return True

    End Function

    ''' <summary>
    ''' Maps Nothing and an empty Value to a single space and returns any other Value unchanged. For
    ''' example, an empty Value gives a space and ABC gives ABC.
    ''' </summary>
    Private Function GBStringToDAO(ByRef s As GBasic.GBString) As String
        Dim lRes As String = " "
        If s IsNot Nothing Then
            If Not s.Value = String.Empty Then lRes = s.Value
        End If
        Return lRes
    End Function
End Class
