' Describes one printable field of a request layout: its position, frame, font metrics, colors and
' style bits. MakePrintTextParam turns these into the drawing parameters that the printing code
' consumes, deriving FontStyle and TextRotation from the integer Style and WritingDirection codes.
' The Short properties XPos, YPos, XDim and YDim are rounded views onto the floating-point
' Location and font size fields. They are excluded from XML serialization, so only the floating
' values are stored.
Imports System.Drawing
Imports GKDLibCS.Coding.Rental
Imports SkiData.FiscalDeviceInterface

'/--------------------------------------------------------------------------------------\ 
'/  TYPE                 : Request.GRField
'/  ROLE                 : One Field for invoice account,ticket... 
'/--------------------------------------------------------------------------------------\ 
Public Class GRField
    Public FieldType As GDeclaration.EFieldType                      ' type of record
    Public Info As String                                            ' if account or ticket : dont'loppe print to ....
    Public Style As Integer                                          ' type of style (bold, italic...)
    Public WritingDirection As Short
    Public Format As Integer                                         ' reserved
    Public Font As String                                            ' type of font to print
    Public BackColor As Integer
    Public TextColor As Integer
    Public AutoIncr As Short                                         ' This filed is auto increment
    Public Location As PointF                                        ' field location position
    Public Frame As SizeF                                            ' frame dimension
    Public FontHeight As Single                                      ' field height
    Public FontWidth As Single                                       ' field width 
    Public Alignment As StringAlignment
    Public LineAlignment As StringAlignment

    ''' <summary>
    ''' The getter rounds Location.X with Math.Round, which rounds halves to even: 12.5 gives 12 and
    ''' 12.6 gives 13. The setter writes the whole value back. XmlIgnore keeps this view out of the
    ''' XML, so the value is stored once, through Location.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property XPos As Short
        Get
            Return CType(Math.Round(Location.X), Short)
        End Get
        Set(ByVal Value As Short)
            Location.X = Value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore>
    Public Property YPos As Short
        Get
            Return CType(Math.Round(Location.Y), Short)
        End Get
        Set(ByVal Value As Short)
            Location.Y = Value
        End Set
    End Property
    ''' <summary>
    ''' XDim and YDim are the same rounded Short views, but onto FontWidth and FontHeight rather
    ''' than the location.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property XDim As Short
        Get
            Return CType(Math.Round(FontWidth), Short)
        End Get
        Set(ByVal Value As Short)
            FontWidth = Value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore>
    Public Property YDim As Short
        Get
            Return CType(Math.Round(FontHeight), Short)
        End Get
        Set(ByVal Value As Short)
            FontHeight = Value
        End Set
    End Property
    Public ReadOnly Property FontStyle As System.Drawing.FontStyle
        Get
            Return ConvertFontStyle(CType(Style, GDeclaration.EFieldStyle))
        End Get
    End Property
    ''' <summary>
    ''' Starts from Regular and ORs in a flag for each bold, italic or underline bit present in st.
    ''' Any other bits are dropped, so a value with none of these bits yields Regular.
    ''' </summary>
    Public Shared Function ConvertFontStyle(st As GDeclaration.EFieldStyle) As System.Drawing.FontStyle
        Dim rval As System.Drawing.FontStyle = System.Drawing.FontStyle.Regular
        If (st And GDeclaration.EFieldStyle.EFSBold) <> 0 Then
            rval = rval Or System.Drawing.FontStyle.Bold
        End If
        If (st And GDeclaration.EFieldStyle.EFSItalic) <> 0 Then
            rval = rval Or System.Drawing.FontStyle.Italic
        End If
        If (st And GDeclaration.EFieldStyle.EFSUnderLine) <> 0 Then
            rval = rval Or System.Drawing.FontStyle.Underline
        End If
        Return rval
    End Function
    Public ReadOnly Property TextRotation As Integer
        Get
            ' Maps the direction code to degrees: 3 gives 90, 1 gives 180 and 4 gives 270. Any
            ' other value, including 0 and 2, gives 0.
            Select Case WritingDirection
                Case 3
                    Return 90
                Case 1
                    Return 180
                Case 4
                    Return 270
                Case Else
                    Return 0
            End Select
        End Get
    End Property
    Public Function MakePrintTextParam() As GBasicCS.PrintTextParam
        Dim p As New GBasicCS.PrintTextParam
        With p
            .Alignment = Me.Alignment
            .LineAlignment = Me.LineAlignment
            .FontHeight = Me.FontHeight
            .FontWidth = Me.FontWidth
            .FontName = Me.Font
            .Frame = Me.Frame
            .Rotation = Me.TextRotation
            .Style = Me.FontStyle
            ' WhiteOnBlack is read straight from the lowest bit of the raw Style value, separately
            ' from the conversion done for FontStyle.
            .WhiteOnBlack = ((Me.Style And 1) <> 0)
            .TextColor = Me.TextColor
            .BackColor = Me.BackColor
        End With
        Return p
    End Function
End Class
