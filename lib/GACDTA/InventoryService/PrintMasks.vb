Namespace InventoryService

    ''' <summary>
    ''' A ticket or receipt layout: its size, printer type, items, and the mask it extends.
    ''' </summary>
    Public Class PrintMask
        ''' <summary>
        ''' BasePrintMask holds another mask's Id as a string, not the mask itself; Width and Height
        ''' are Decimals with no unit given here.
        ''' </summary>
        Public Property Id As String
        Public Property Name As LocalizedText()
        Public Property PrinterType As String
        Public Property BasePrintMask As String
        Public Property Width As Decimal
        Public Property Height As Decimal
        Public Property PrintMaskItems As PrintMaskItem()
    End Class

    ''' <summary>
    ''' Serves for both a position and a size: in PrintMaskItem, Location uses X and Y as
    ''' coordinates, and Size uses X for width and Y for height.
    ''' </summary>
    Public Class PrintPoint
        Public Property X As Decimal
        Public Property Y As Decimal
    End Class

    Public Class PrintColor
        ''' <summary>
        ''' Each channel is a Byte, from 0 to 255.
        ''' </summary>
        Public Property R As Byte
        Public Property G As Byte
        Public Property B As Byte
    End Class

    Public Class PrintFont
        Public Property Name As String
        Public Property Size As Decimal
        ''' <summary>
        ''' An array, so styles combine by listing several, such as Bold and Underline together.
        ''' </summary>
        Public Property Style As FontStyleEnum()
    End Class

    Public Class PrintFrame
        Public Property FrameColor As PrintColor
    End Class

    ''' <summary>
    ''' The mask's items are typed as PrintMaskItem; the XmlInclude list lets text and bitmap items
    ''' be told apart through xsi:type.
    ''' </summary>
    <XmlInclude(GetType(TextPrintMaskItem)), XmlInclude(GetType(BitmapPrintMaskItem))>
    Public Class PrintMaskItem
        Public Property Location As PrintPoint
        Public Property Size As PrintPoint
    End Class

    Public Class TextPrintMaskItem
        Inherits PrintMaskItem
        Public Property Angle As Integer
        Public Property Alignment As StringAlignmentEnum
        Public Property LineAlignment As StringAlignmentEnum
        Public Property Font As PrintFont
        Public Property TextColor As PrintColor
        Public Property Frame As PrintFrame
        ''' <summary>
        ''' Each piece is fixed text, a placeholder or an attribute key, as listed in the XmlInclude
        ''' of TextPrintItem.
        ''' </summary>
        Public Property TextPrintItems As TextPrintItem()
    End Class

    Public Class BitmapPrintMaskItem
        Inherits PrintMaskItem
        Public Property BitmapPrintItem As BitmapPrintItem
    End Class

    ''' <summary>
    ''' The placeholder is the only listed subclass, so a bitmap item whose element carries no
    ''' xsi:type reads as a bare BitmapPrintItem with no members.
    ''' </summary>
    <XmlInclude(GetType(BitmapPrintItemPlaceHolder))>
    Public Class BitmapPrintItem
    End Class

    Public Class BitmapPrintItemPlaceHolder
        Inherits BitmapPrintItem
        Public Property PlaceHolder As BitmapPlaceHolderEnum
    End Class

    ''' <summary>
    ''' One piece of a text item: a fixed text, a placeholder filled at sale time, or an
    ''' attribute's value.
    ''' </summary>
    <XmlInclude(GetType(TextPrintItemFixText)), XmlInclude(GetType(TextPrintItemPlaceHolder)), XmlInclude(GetType(TextPrintItemAttributeName))>
    Public Class TextPrintItem
        ''' <summary>
        ''' FormatString and Condition apply to every kind of piece, and Condition counts only when
        ''' ConditionSpecified is set.
        ''' </summary>
        Public Property FormatString As String
        Public Property Condition As TextPrintItemConditionEnum
        <XmlIgnore> Public Property ConditionSpecified As Boolean
    End Class

    Public Class TextPrintItemFixText
        Inherits TextPrintItem
        Public Property Text As String
    End Class

    Public Class TextPrintItemPlaceHolder
        Inherits TextPrintItem
        Public Property PlaceHolder As TextPlaceHolderEnum
    End Class

    Public Class TextPrintItemAttributeName
        Inherits TextPrintItem
        ''' <summary>
        ''' Names the attribute by its key string rather than holding the attribute.
        ''' </summary>
        Public Property AttributeKey As String
    End Class

End Namespace
