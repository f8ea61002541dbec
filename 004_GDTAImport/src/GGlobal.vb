' Holds process-wide import state: data and basic-library globals, a trace source, service
' clients, the contractor language and a catalogue list. The text helpers choose one string from
' localized texts, trying the requested language, then the contractor language, then the entry
' mapping to the data layer's default language, and last the first non-empty text. TryGetG7Lang
' links the two language enumerations through the enum name before its first underscore.
Imports System.Threading.Thread
Imports GACDTA
Imports GBasic
Imports GData

Module GGlobal
    Friend MyGdata As New GDGlobal
    Friend MyGbasic As New GBGlobal
    Friend MyGSDControl As New GSDControl.GSDGlobal

    ''' <summary>
    ''' Stays Nothing until a GDTGlobal is constructed.
    ''' </summary>
    Friend GDTAI As GGDTAImport
    Friend Trace As New GBasicCS.GTrace(GBasicCS.TraceSourceEnum.GDTAImport)

    Friend MMessage As GMMessage
    Friend Config As GConfig

    Friend SizeFactor As Double
    Public Property ContractorLanguage As GACDTA.InventoryService.LanguageCodeEnum = GACDTA.InventoryService.LanguageCodeEnum._default

    Friend catalogInfoList As List(Of ContractorCatalogue)

#Region "Import Services"

    Friend InvServ As GACDTA.InventoryService.SkidataInventoryServicev16
    Friend SalesConfigServ As GACDTA.SalesConfigurationService.SkidataSalesConfigurationService
    Friend ContactServ As GACDTA.ContactService.SkidataContactServicev16

    Public Function TryGetG7Lang(lang As GACDTA.InventoryService.LanguageCodeEnum,
                                 ByRef g7Lang As GData.GDeclaration.EListLanguage) As Boolean
        Dim items() As String
        ' Only the first item is parsed, case-insensitively; "_default" splits into an empty first
        ' item, so parsing throws and False is returned.
        items = lang.ToString.Split("_"c)
        Try
            g7Lang = [Enum].Parse(GetType(GData.GDeclaration.EListLanguage), items(0), True)
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Function GetText(LocTxt() As GACDTA.InventoryService.LocalizedText, desiredLang As GACDTA.InventoryService.LanguageCodeEnum) As String
        If LocTxt Is Nothing Then
            GetText = ""
        Else
            For Each tmpLoc As GACDTA.InventoryService.LocalizedText In LocTxt
                ' A matching language with empty text is skipped.
                If Not String.IsNullOrEmpty(tmpLoc.Text) AndAlso tmpLoc.LanguageCode = desiredLang Then
                    GetText = tmpLoc.Text : Exit Function
                End If
            Next
            'if none is found give the text from  contractor configuration
            GetText = GetText(LocTxt)
        End If
    End Function

    ''' <summary>
    ''' Without a requested language, ContractorLanguage wins over the default-language mapping.
    ''' </summary>
    Public Function GetText(LocTxt() As GACDTA.InventoryService.LocalizedText) As String
        Dim tmpString As String = String.Empty

        If LocTxt Is Nothing Then
            GetText = "" : Exit Function
        End If
        For Each tmpLoc As GACDTA.InventoryService.LocalizedText In LocTxt
            If Not String.IsNullOrEmpty(tmpLoc.Text) Then
                ' Keeps the first non-empty text as the last resort.
                If String.IsNullOrEmpty(tmpString) Then tmpString = tmpLoc.Text
                If tmpLoc.LanguageCode = ContractorLanguage Then GetText = tmpLoc.Text : Exit Function
            End If
        Next

        For Each tmpLoc As GACDTA.InventoryService.LocalizedText In LocTxt
            If Not String.IsNullOrEmpty(tmpLoc.Text) Then
                Dim tmpLang As GData.GDeclaration.EListLanguage
                ' Entries whose language cannot be mapped are skipped.
                If TryGetG7Lang(tmpLoc.LanguageCode, tmpLang) AndAlso tmpLang = MyGdata.GD.DefaultLanguage Then
                    GetText = tmpLoc.Text : Exit Function
                End If
            End If
        Next

        ' Empty when no entry has text.
        GetText = tmpString
    End Function

#End Region

End Module
