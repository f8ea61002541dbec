' Stand-in for ComponentOne's C1.Win.C1TrueDBGrid (third-party, not available here): the styles,
' event arguments and enums of the grid that the parts use.

Public Enum MarqueeEnum
    DottedCellBorder
    HighlightRow
    HighlightRowRaiseCell
    NoMarquee
    FloatingEditor
End Enum

Public Enum MultiSelectEnum
    None
    Simple
    Extended
End Enum

Public Enum FlatModeEnum
    Standard
    Flat
End Enum

Public Enum RowSizingEnum
    None
    AllRows
    IndividualRows
End Enum

Public Enum PresentationEnum
    Normal
    ComboBox
    SortedComboBox
End Enum

Public Enum ForeGroundPicturePositionEnum
    LeftOfText
    PictureOnly
End Enum

''' <summary>The look of a cell, a row or a column.</summary>
Public Class Style
    Private mForeColor As Color = Color.Empty
    Private mBackColor As Color = Color.Empty

    Friend Event Changed()

    Public Property ForeColor() As Color
        Get
            Return mForeColor
        End Get
        Set(ByVal value As Color)
            mForeColor = value
            RaiseEvent Changed()
        End Set
    End Property

    Public Property BackColor() As Color
        Get
            Return mBackColor
        End Get
        Set(ByVal value As Color)
            mBackColor = value
            RaiseEvent Changed()
        End Set
    End Property

    Public Property ForegroundImage() As Image
    Public Property ForeGroundPicturePosition() As ForeGroundPicturePositionEnum = ForeGroundPicturePositionEnum.LeftOfText
End Class

Public Class RowColChangeEventArgs
    Inherits EventArgs
End Class

Public Class ColEventArgs
    Inherits EventArgs

    Public Sub New(ByVal colIndex As Integer)
        Me.ColIndex = colIndex
    End Sub

    Public ReadOnly Property ColIndex() As Integer
End Class

Public Class CancelEventArgs
    Inherits EventArgs
End Class

''' <summary>Asks for the style of a whole row (raised while FetchRowStyles is True).</summary>
Public Class FetchRowStyleEventArgs
    Inherits EventArgs

    Public Sub New(ByVal row As Integer, ByVal cellStyle As Style)
        Me.Row = row
        Me.CellStyle = cellStyle
    End Sub

    Public ReadOnly Property Row() As Integer
    Public ReadOnly Property CellStyle() As Style
End Class

''' <summary>Asks for the style of one cell of a column whose FetchStyle is True.</summary>
Public Class FetchCellStyleEventArgs
    Inherits FetchRowStyleEventArgs

    Public Sub New(ByVal row As Integer, ByVal col As Integer, ByVal cellStyle As Style)
        MyBase.New(row, cellStyle)
        Me.Col = col
    End Sub

    Public ReadOnly Property Col() As Integer
End Class

''' <summary>Print preview settings (kept; this grid has no print preview).</summary>
Public Class PrintPreviewWinSettings
    Public Property Location() As Point
    Public Property Size() As Size
    Public Property ZoomFactor() As Double = 75
End Class

''' <summary>Print settings (kept; this grid does not print).</summary>
Public Class PrintInfo
    Public Property PageSettings() As System.Drawing.Printing.PageSettings
End Class
