''' <summary>
''' A currency: its display (CFormat, symbol CodeAlpha before or after the amount, with or without a
''' blank), its precision and rounding rule, and its Rate (the value of one unit in the main
''' currency) for Convert.
''' </summary>
Public Class GCurrency
    Inherits GDataObject

    Public Code As New GBString
    Public CompanyCode As New GBString
    Public Label As New GBString
    Public CodeAlpha As New GBString
    Public CodeIso As New GBString
    Public ExternalRef As New GBString
    Public CFormat As New GBString
    Public SymbolFirst As New GBBoolean
    Public WithBlank As New GBBoolean
    Public Rate As New GBDouble
    Public CurrencyPrecision As New GBDouble
    Public BusinessRound As New GBDouble
    Public BusinessRoundRule As GBasic.GDeclaration.ERoundDoubleMode
    Public CashPrecision As New GBDouble
    Public CashRoundRule As GBasic.GDeclaration.ERoundDoubleMode
    Public CurrencyType As GDeclaration.ECurrencyType

    Public Sub New()
        MyBase.New("TCurrency", "CompanyCode,Code")
    End Sub

    ''' <summary>Value rounded to a multiple of Precision by Rule (rmTruncate: to the nearest, rmUp: away from zero, rmDown: toward zero).</summary>
    Private Shared Function RoundTo(ByVal Value As Double, ByVal Precision As Double, ByVal Rule As GBasic.GDeclaration.ERoundDoubleMode) As Double
        If Precision <= 0 Then Return Value
        Dim Units As Double = Math.Abs(Value) / Precision
        Select Case Rule
            Case GBasic.GDeclaration.ERoundDoubleMode.rmUp
                Units = Math.Ceiling(Math.Round(Units, 9))
            Case GBasic.GDeclaration.ERoundDoubleMode.rmDown
                Units = Math.Floor(Math.Round(Units, 9))
            Case Else
                Units = Math.Round(Units, MidpointRounding.AwayFromZero)
        End Select
        Return Math.Round(Math.Sign(Value) * Units * Precision, 10)
    End Function

    ''' <summary>An amount rounded to the currency's precision by its business rounding rule.</summary>
    Public Function RoundCurrencyPrecision(ByVal Value As Double) As Double
        Return RoundTo(Value, CurrencyPrecision.Value, BusinessRoundRule)
    End Function

    Public Function RoundCurrencyPrecision_Decimal(ByVal Value As Double) As Decimal
        Return CDec(RoundCurrencyPrecision(Value))
    End Function

    ''' <summary>The display format of amounts: CFormat, with the symbol where the currency puts it when WithSymbol.</summary>
    Public Function GetFormatCurr(Optional ByVal WithSymbol As Boolean = True) As String
        Dim Format As String = If(CFormat.Value = "", "0.00", CFormat.Value)
        If Not WithSymbol OrElse CodeAlpha.Value = "" Then Return Format
        Dim Blank As String = If(WithBlank.Value, " ", "")
        Dim Symbol As String = """" & CodeAlpha.Value & """"
        If SymbolFirst.Value Then Return Symbol & Blank & Format
        Return Format & Blank & Symbol
    End Function

    ''' <summary>An amount as the currency shows it, e.g. "12.50 EUR".</summary>
    Public Function FormatCurr(ByVal Value As Double) As String
        Return RoundCurrencyPrecision(Value).ToString(GetFormatCurr(True))
    End Function

    ''' <summary>
    ''' Converts an amount of this currency into Target by their rates, rounded to Target's
    ''' precision. False when Target is Nothing or has no rate.
    ''' </summary>
    Public Function Convert(ByVal Value As Double, ByVal Target As GCurrency, ByRef Result As Double) As Boolean
        If Target Is Nothing OrElse Target.Rate.DoubleIsNull OrElse Target.Rate.Value = 0 OrElse Rate.DoubleIsNull Then
            GD.SetError("GCurrency", "Convert", "No rate to convert " & Code.Value)
            Return False
        End If
        Result = Target.RoundCurrencyPrecision(Value * Rate.Value / Target.Rate.Value)
        Return True
    End Function
End Class
