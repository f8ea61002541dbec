''' <summary>
''' The print of a ticket by its printing format: each text field of the format, in the order it
''' stands on the ticket, becomes a print line of the device request, made of the values the sale
''' program put in GD's "ToEdit" members.
''' </summary>
Partial Public Class GPrintingFormat
    ''' <summary>
    ''' Lays the format's text fields out on Request (one print line each) and queues it for the
    ''' printer. False when the fields can't be read or the request can't be queued.
    ''' </summary>
    Public Function PrepareToEdit(ByVal Request As GDevice.GRequest, ByVal bDuplicate As Boolean) As Boolean
        ' Fields come ordered by YPos, then XPos, then InternalRef, so print lines follow the
        ' ticket from top to bottom and left to right, and InternalRef breaks ties between fields
        ' at the same spot. A failed read returns False before the request is touched, while an
        ' empty list still reaches AddNew with no lines.
        Dim Fields As List(Of GTextField) = ListOf(Of GTextField)("CompanyCode=? AND PrintingFormat_Code=?", "YPos, XPos, InternalRef", CompanyCode.Value, Code.Value)
        If Fields Is Nothing Then Return False
        ' Clearing first keeps lines left on a reused Request from an earlier ticket off this one.
        Request.PrintLines.Clear()
        For Each Field As GTextField In Fields
            Dim Text As String = FieldLine(Field, Request)
            ' FirstChar is 1-based: FirstChar 3 on "ABCDEF" keeps "CDEF". A value of 0 or 1, or a
            ' start past the end, leaves the text whole.
            If Field.FirstChar > 1 AndAlso Field.FirstChar <= Text.Length Then Text = Text.Substring(Field.FirstChar - 1)
            ' NumberOfChar cuts from the new start, so 2 after the example above gives "CD". A
            ' value of 0, or a count at least the text's length, keeps all of it.
            If Field.NumberOfChar > 0 AndAlso Field.NumberOfChar < Text.Length Then Text = Text.Substring(0, Field.NumberOfChar)
            ' An empty result adds no line, so the following fields move up rather than leaving a
            ' blank line.
            If Text <> "" Then Request.AddPrintLine(Text)
        Next
        Return Request.AddNew()
    End Function

    Private Shared Function FieldLine(ByVal Field As GTextField, ByVal Request As GDevice.GRequest) As String
        ' A joined text wins over every other setting of the field, TicketInfoType included.
        If Field.Info.Value.StartsWith("^{") Then Return JoinedText(Field.Info.Value)
        Select Case Field.TicketInfoType
            Case GDeclaration.ETicketInfoType.AddProdCode, GDeclaration.ETicketInfoType.AddProdDescription
                ' Linked-ticket fields read the GD list in turn with separate 1-based counters for
                ' codes and labels. The first AddProdCode field prints link 1's code and the
                ' second prints link 2's code, whatever label fields print.
                Dim Links As List(Of LinkTicketInfo) = GD.LinkTicketCodesToEdit
                Dim Index As Integer = If(Field.TicketInfoType = GDeclaration.ETicketInfoType.AddProdCode, GD.NumLinkTicketCodeToEdit, GD.NumLinkTicketLabelToEdit)
                ' A missing list or a counter past the last link prints nothing and leaves the
                ' counter where it is.
                If Links Is Nothing OrElse Index < 1 OrElse Index > Links.Count Then Return ""
                If Field.TicketInfoType = GDeclaration.ETicketInfoType.AddProdCode Then
                    GD.NumLinkTicketCodeToEdit += 1S
                    Return Links(Index - 1).Code
                End If
                GD.NumLinkTicketLabelToEdit += 1S
                Return Links(Index - 1).Label
            Case GDeclaration.ETicketInfoType.FixedText
                Return Field.Info.Value
        End Select
        ' A more-info is looked up in Request.RMoreInfos by its code in slot 1, and its value is
        ' taken from slot 2. When none matches, the field prints nothing.
        If Field.MoreInfo_Code.Value <> "" Then
            Dim Found As String() = Request.RMoreInfos.Find(Function(M) M(1) = Field.MoreInfo_Code.Value)
            Return If(Found Is Nothing, "", Found(2))
        End If
        ' With InfoCode FixedText, Info prints as stored; any other InfoCode is worked out by
        ' MacroValue.
        If Field.InfoCode = GDeclaration.EInfoCode.FixedText Then Return Field.Info.Value
        Return MacroValue(Field.InfoCode, Field.DisplayFormat)
    End Function

    ''' <summary>The pieces of a joined text field (GTextField.MakeFixedText, MakeMacro) put together.</summary>
    Private Shared Function JoinedText(ByVal Info As String) As String
        Dim Result As New Text.StringBuilder
        ' Each match is one "^{...}" piece whose content may hold doubled braces but no single
        ' brace. Text between pieces is dropped.
        For Each Piece As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(Info, "\^\{((?:[^{}]|\{\{|\}\})*)\}")
            Dim Inner As String = Piece.Groups(1).Value
            ' Only content that is exactly "#", digits, ";" and digits, as MakeMacro writes it, is
            ' a macro; anything else is fixed text.
            Dim Macro As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(Inner, "^#(\d+);(\d+)$")
            If Macro.Success Then
                Result.Append(MacroValue(CType(CInt(Macro.Groups(1).Value), GDeclaration.EInfoCode), CType(CInt(Macro.Groups(2).Value), GDeclaration.EFieldDisplayFormat)))
            Else
                ' Undoubling reverses MakeFixedText, so "a{{b}}" gives "a{b}".
                Result.Append(Inner.Replace("{{", "{").Replace("}}", "}"))
            End If
        Next
        Return Result.ToString()
    End Function

    ''' <summary>The value of a piece of sale information of the ticket being issued.</summary>
    Private Shared Function MacroValue(ByVal InfoCode As GDeclaration.EInfoCode, ByVal Format As GDeclaration.EFieldDisplayFormat) As String
        ' The ticket being issued is GD.TicketToEdit when set, else the main ticket.
        Dim Ticket As GTicket = If(GD.TicketToEdit, GD.MainTicketToEdit)
        Select Case InfoCode
            Case GDeclaration.EInfoCode.Title, GDeclaration.EInfoCode.ShortLabel, GDeclaration.EInfoCode.Description, GDeclaration.EInfoCode.CatArtLabel
                Return Ticket.Label.Value
            Case GDeclaration.EInfoCode.SubTitle
                ' SubTitle always takes the main ticket's label, even while a linked ticket
                ' prints.
                Return GD.MainTicketToEdit.Label.Value
            Case GDeclaration.EInfoCode.ArticleCode, GDeclaration.EInfoCode.CatArtCode
                ' The code is followed by the use count as two digits: code "ABC" with use 3 gives
                ' "ABC03".
                Return Ticket.Code.Value & GD.UseTicketToEdit.ToString("00")
            Case GDeclaration.EInfoCode.CompanyName, GDeclaration.EInfoCode.ReceiptCompany
                Dim Company As GCompany = GDataProxy.GetCompany(GD.CompanyToEdit)
                ' When the company can't be read, its code prints in place of its name.
                Return If(Company Is Nothing, GD.CompanyToEdit.Value, Company.Name.Value)
            Case GDeclaration.EInfoCode.CashierCode
                Return GD.UserToEdit.Value
            Case GDeclaration.EInfoCode.Price1
                Return If(GD.MainCurrency Is Nothing, GD.PriceToEdit.ToString(), GD.MainCurrency.FormatCurr(GD.PriceToEdit))
            Case GDeclaration.EInfoCode.Price2
                Return GD.PriceEUROToEdit
            Case GDeclaration.EInfoCode.Price3
                Return If(GD.MainCurrency Is Nothing, GD.UnitPrice.ToString(), GD.MainCurrency.FormatCurr(GD.UnitPrice))
            Case GDeclaration.EInfoCode.Tax
                ' With the invariant culture the rate prints with a "." decimal point, whatever
                ' the machine's culture.
                Return GD.TaxRate.ToString(Globalization.CultureInfo.InvariantCulture)
            Case GDeclaration.EInfoCode.CurrencyAlphaCode, GDeclaration.EInfoCode.CurrencySymbol
                Return If(GD.MainCurrency Is Nothing, "", GD.MainCurrency.CodeAlpha.Value)
            Case GDeclaration.EInfoCode.SaleDate
                Return DateText(GD.OperationDateToEdit, Format)
            Case GDeclaration.EInfoCode.StartOfValidity
                ' A null validity date prints nothing, so the field adds no line.
                Return If(GD.StartValidityDateToEdit.DateIsNull, "", DateText(GD.StartValidityDateToEdit.Value, Format))
            Case GDeclaration.EInfoCode.EndSaleDate
                Return If(GD.StopValidityDateToEdit.DateIsNull, "", DateText(GD.StopValidityDateToEdit.Value, Format))
            Case GDeclaration.EInfoCode.Barcode, GDeclaration.EInfoCode.MediumTicket
                ' The ticket number and control number are joined by a dash, so 1234 and 7 give
                ' "1234-7".
                Return GD.NumTicketToEdit.ToString() & "-" & GD.NumControlTicketToEdit.ToString()
            Case GDeclaration.EInfoCode.PriceGroup
                Return GD.PriceGroupToEdit.Value
            Case GDeclaration.EInfoCode.Name1
                Return GD.ContractCustomerToEdit.Value
            Case GDeclaration.EInfoCode.Optid
                Return GD.VoucherToEdit.Value
            Case GDeclaration.EInfoCode.PreSoldAmount
                Return GD.OrderNumberToEdit
        End Select
        ' Info codes not handled above print nothing, so PrepareToEdit adds no line for them.
        Return ""
    End Function

    ''' <summary>A date as a field's display format shows it.</summary>
    Private Shared Function DateText(ByVal Value As Date, ByVal Format As GDeclaration.EFieldDisplayFormat) As String
        Dim Pattern As String
        Select Case Format
            Case GDeclaration.EFieldDisplayFormat.DateWithYear : Pattern = "dd/MM/yyyy"
            Case GDeclaration.EFieldDisplayFormat.DateMonthYear : Pattern = "MM/yyyy"
            Case GDeclaration.EFieldDisplayFormat.DateText : Pattern = "dd MMM"
            Case GDeclaration.EFieldDisplayFormat.DateText2 : Pattern = "dd MMM yyyy"
            Case GDeclaration.EFieldDisplayFormat.LongDate : Pattern = "dddd d MMMM yyyy"
            Case GDeclaration.EFieldDisplayFormat.LongDateText : Pattern = "d MMMM yyyy"
            Case GDeclaration.EFieldDisplayFormat.MonthDateText : Pattern = "MMM dd"
            Case GDeclaration.EFieldDisplayFormat.MonthYearText : Pattern = "MMM yyyy"
            Case GDeclaration.EFieldDisplayFormat.MonthText : Pattern = "MMM"
            Case GDeclaration.EFieldDisplayFormat.MonthLong : Pattern = "MMMM"
            Case GDeclaration.EFieldDisplayFormat.DayOfWeekText : Pattern = "ddd"
            Case GDeclaration.EFieldDisplayFormat.DayOfWeekLong : Pattern = "dddd"
            Case GDeclaration.EFieldDisplayFormat.YearText : Pattern = "yyyy"
            Case GDeclaration.EFieldDisplayFormat.YearDisplay : Pattern = "yy"
            Case GDeclaration.EFieldDisplayFormat.Time24H : Pattern = "HH:mm"
            Case GDeclaration.EFieldDisplayFormat.LongTime24H : Pattern = "HH:mm:ss"
            Case GDeclaration.EFieldDisplayFormat.LongTime12H : Pattern = "hh:mm:ss tt"
            Case GDeclaration.EFieldDisplayFormat.IsoDateLong : Pattern = "yyyy-MM-dd"
            Case GDeclaration.EFieldDisplayFormat.IsoDateTime : Pattern = "yyyy-MM-ddTHH:mm:ss"
            Case Else : Pattern = "dd/MM/yyyy HH:mm"
        End Select
        ' Formatting uses the current culture, so month and day names follow the machine's
        ' language and "/" becomes its date separator. Formats not listed above print date and
        ' time, as in "05/03/2024 14:30".
        Return Value.ToString(Pattern)
    End Function
End Class
