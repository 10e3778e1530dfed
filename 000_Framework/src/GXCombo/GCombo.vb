Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports GBasic
Imports GXMask

Namespace GXCombo

    ''' <summary>
    ''' A code field beside a list filled by a query: SQL runs on the data source DSN, the list
    ''' shows each row's ListField, and the code field holds the BoundColumn of the row chosen.
    ''' Typing a code chooses its row; Text is the code, BoundText the bound value of the row
    ''' chosen (setting it chooses the row). The code field takes TextProportion of the width
    ''' (hidden without VisibleText) and follows Mask, MaxLength and UpperLower as a GMask does.
    ''' With Tabul, Enter moves on to the next field as Tab does. GConnectClose closes the
    ''' connection to the data source.
    ''' </summary>
    Public Class GCombo
        Inherits UserControl
        Implements ISupportInitialize

        Private ReadOnly mskCode As New GMask
        Private ReadOnly cboList As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
        Private mDB As GMDB
        Private mRows As DataTable
        Private mInitializing As Boolean
        Private mSyncing As Boolean
        Private mDSN As String = ""
        Private mSQL As String = ""
        Private mBoundColumn As String = ""
        Private mListField As String = ""
        Private mGEnabled As Boolean = True
        Private mTabul As Boolean
        Private mVisibleText As Boolean = True
        Private mTextProportion As Double = 0.25

        Public Sub New()
            Controls.Add(mskCode)
            Controls.Add(cboList)
            AddHandler mskCode.Change, AddressOf CodeChanged
            AddHandler cboList.SelectedIndexChanged, AddressOf ListChanged
            Height = cboList.Height
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            mInitializing = True
            mskCode.BeginInit()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            mskCode.EndInit()
            mInitializing = False
            LoadRows()
        End Sub

        ''' <summary>The name of the data source the query runs on.</summary>
        Public Property DSN() As String
            Get
                Return mDSN
            End Get
            Set(ByVal value As String)
                mDSN = If(value, "")
                GConnectClose()
                LoadRows()
            End Set
        End Property

        ''' <summary>The query of the list; setting it runs it.</summary>
        Public Property SQL() As String
            Get
                Return mSQL
            End Get
            Set(ByVal value As String)
                mSQL = If(value, "")
                LoadRows()
            End Set
        End Property

        ''' <summary>The column whose value of the row chosen is the code (Text, BoundText).</summary>
        Public Property BoundColumn() As String
            Get
                Return mBoundColumn
            End Get
            Set(ByVal value As String)
                mBoundColumn = If(value, "")
            End Set
        End Property

        ''' <summary>The column the list shows.</summary>
        Public Property ListField() As String
            Get
                Return mListField
            End Get
            Set(ByVal value As String)
                mListField = If(value, "")
                FillList()
            End Set
        End Property

        ''' <summary>The code: the bound value of the row chosen, or what was typed.</summary>
        <Browsable(True)>
        Public Overrides Property Text() As String
            Get
                Return mskCode.Text
            End Get
            Set(ByVal value As String)
                mskCode.Text = value
            End Set
        End Property

        ''' <summary>The bound value of the row chosen ("" when none); setting it chooses the row holding it.</summary>
        Public Property BoundText() As String
            Get
                If cboList.SelectedIndex < 0 Then Return ""
                Return BoundValue(cboList.SelectedIndex)
            End Get
            Set(ByVal value As String)
                cboList.SelectedIndex = FindRow(value)
            End Set
        End Property

        ''' <summary>The row chosen in the list, -1 for none.</summary>
        Public Property SelectedIndex() As Integer
            Get
                Return cboList.SelectedIndex
            End Get
            Set(ByVal value As Integer)
                If value < cboList.Items.Count Then cboList.SelectedIndex = value
            End Set
        End Property

        Public Property Mask() As String
            Get
                Return mskCode.Mask
            End Get
            Set(ByVal value As String)
                mskCode.Mask = value
            End Set
        End Property

        Public Property MaxLength() As Short
            Get
                Return mskCode.MaxLength
            End Get
            Set(ByVal value As Short)
                mskCode.MaxLength = value
            End Set
        End Property

        ''' <summary>True keeps upper and lower case in the code; False turns letters to upper case.</summary>
        Public Property UpperLower() As Boolean
            Get
                Return mskCode.UpperLower
            End Get
            Set(ByVal value As Boolean)
                mskCode.UpperLower = value
            End Set
        End Property

        Public Property FontSize() As Short
            Get
                Return CShort(Font.SizeInPoints)
            End Get
            Set(ByVal value As Short)
                Font = New Font(Font.FontFamily, value, Font.Style)
            End Set
        End Property

        Public Property GEnabled() As Boolean
            Get
                Return mGEnabled
            End Get
            Set(ByVal value As Boolean)
                mGEnabled = value
                mskCode.GEnabled = value
                cboList.Enabled = value
            End Set
        End Property

        ''' <summary>Enter moves on to the next field, as Tab does.</summary>
        Public Property Tabul() As Boolean
            Get
                Return mTabul
            End Get
            Set(ByVal value As Boolean)
                mTabul = value
            End Set
        End Property

        ''' <summary>Whether the code field is shown beside the list.</summary>
        Public Property VisibleText() As Boolean
            Get
                Return mVisibleText
            End Get
            Set(ByVal value As Boolean)
                mVisibleText = value
                mskCode.Visible = value
                PerformLayout()
            End Set
        End Property

        ''' <summary>The share of the width the code field takes (0.25: a quarter).</summary>
        Public Property TextProportion() As Double
            Get
                Return mTextProportion
            End Get
            Set(ByVal value As Double)
                mTextProportion = value
                PerformLayout()
            End Set
        End Property

        ''' <summary>Closes the connection to the data source; the list stays as it is.</summary>
        Public Sub GConnectClose()
            If mDB IsNot Nothing Then mDB.Dispose()
            mDB = Nothing
        End Sub

        ''' <summary>Runs the query on the data source once both are given; a failure leaves the list empty (GB.Error filled).</summary>
        Private Sub LoadRows()
            If mInitializing Then Exit Sub
            mRows = Nothing
            If mDSN <> "" AndAlso mSQL <> "" Then
                If mDB Is Nothing Then
                    mDB = New GMDB
                    If Not mDB.Init(mDSN) Then GConnectClose()
                End If
                If mDB IsNot Nothing AndAlso Not mDB.ExecuteQueryWithResultNoNbr(mSQL, mRows) Then mRows = Nothing
            End If
            FillList()
        End Sub

        Private Sub FillList()
            cboList.Items.Clear()
            If mRows Is Nothing OrElse Not mRows.Columns.Contains(mListField) Then Exit Sub
            For Each row As DataRow In mRows.Rows
                cboList.Items.Add(GBString.ConvertFromSQL(row(mListField)))
            Next
        End Sub

        Private Function BoundValue(ByVal index As Integer) As String
            If mRows Is Nothing OrElse Not mRows.Columns.Contains(mBoundColumn) Then Return ""
            Return GBString.ConvertFromSQL(mRows.Rows(index)(mBoundColumn))
        End Function

        ''' <summary>The row whose bound value is value (spaces around and case aside), -1 when none.</summary>
        Private Function FindRow(ByVal value As String) As Integer
            For i As Integer = 0 To cboList.Items.Count - 1
                If String.Equals(Trim(BoundValue(i)), Trim(value), StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        Private Sub ListChanged(ByVal sender As Object, ByVal e As EventArgs)
            If mSyncing Then Exit Sub
            mSyncing = True
            mskCode.Text = If(cboList.SelectedIndex < 0, "", BoundValue(cboList.SelectedIndex))
            mSyncing = False
        End Sub

        Private Sub CodeChanged(ByVal sender As Object, ByVal e As EventArgs)
            If mSyncing Then Exit Sub
            mSyncing = True
            cboList.SelectedIndex = FindRow(mskCode.Text)
            mSyncing = False
        End Sub

        Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
            MyBase.OnLayout(e)
            Dim codeWidth As Integer = If(mVisibleText, CInt(Width * mTextProportion), 0)
            mskCode.SetBounds(0, 0, codeWidth, cboList.Height)
            cboList.SetBounds(If(mVisibleText, codeWidth + 2, 0), 0, Width - If(mVisibleText, codeWidth + 2, 0), cboList.Height)
        End Sub

        Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
            If mTabul AndAlso keyData = Keys.Return AndAlso Parent IsNot Nothing Then
                Parent.SelectNextControl(Me, True, True, True, True)
                Return True
            End If
            Return MyBase.ProcessDialogKey(keyData)
        End Function

    End Class

End Namespace
