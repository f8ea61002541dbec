''' <summary>
''' A more-info: a piece of information asked at sale or kept with it (name, photo, contract number,
''' ...), of a value type (MIType); InfoSys ones are the system's own, PersonalData ones hold
''' personal data that may be deleted.
''' </summary>
Public Class GMoreInfo
    Inherits GDataObject

    Public Code As New GBString
    Public CompanyCode As New GBString
    Public Label As New GBString
    Public ExternalRef As New GBString
    Public MIType As GDeclaration.EMoreInfoType
    Public InfoSys As New GBBoolean
    Public Visible As New GBBoolean
    Public PersonalData As New GBBoolean
    Public FreeEdit As New GBBoolean
    Public MultiLine As New GBBoolean
    Public MaxLength As Integer
    Public Format As New GBString
    Public RegExp As New GBString
    Public DefaultValue As New GBString
    Public MinValue As New GBString
    Public MaxValue As New GBString
    Public InfoListCode As New GBString
    Public InfoList_CompanyCode As New GBString
    Public ProcessType As GDeclaration.EMoreInfoProcess

    Public Sub New()
        MyBase.New("MoreInfo", "CompanyCode,Code", "MIType=Type")
    End Sub

    Public Shared Function FindByExternalRef(ByVal Ref As GBString) As GGenericCollection(Of GMoreInfo)
        Return ByExternalRef(Of GMoreInfo)(Ref)
    End Function

    ''' <summary>
    ''' A value as a more-info holds it (DefaultValue, MinValue, MaxValue): numbers in invariant
    ''' form, booleans as 1/0, dates as yyyy-MM-dd (with HH:mm:ss for eMIDateTime).
    ''' </summary>
    Public Shared Function GetStringValue(ByVal Value As Object, Optional ByVal MIType As GDeclaration.EMoreInfoType = GDeclaration.EMoreInfoType.eMIString) As String
        If Value Is Nothing Then Return ""
        If TypeOf Value Is Boolean Then Return If(CBool(Value), "1", "0")
        If TypeOf Value Is Date Then
            If MIType = GDeclaration.EMoreInfoType.eMIDateTime Then Return New GBDate(CDate(Value)).DateTimeFormatString()
            Return New GBDate(CDate(Value)).DateFormatString()
        End If
        Return Convert.ToString(Value, Globalization.CultureInfo.InvariantCulture)
    End Function
End Class
