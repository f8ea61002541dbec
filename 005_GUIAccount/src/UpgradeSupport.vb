''' <summary>
''' Creates one instance of the global class of each listed library as a project-wide Friend field.
''' The initializers run once, when the module is first used. Nothing in the module reassigns the
''' fields.
''' </summary>
Friend Module UpgradeSupport

    Friend GBasicGBGlobal_definst As GBasic.GBGlobal = New GBasic.GBGlobal
    Friend GDataGDGlobal_definst As GData.GDGlobal = New GData.GDGlobal
    Friend GSaleGSLGlobal_definst As GSale.GSLGlobal = New GSale.GSLGlobal
    Friend GUIGUIGlobal_definst As GUI.GUIGlobal = New GUI.GUIGlobal
    Friend GAccountGAGlobal_definst As GAccount.GAGlobal = New GAccount.GAGlobal
    Friend GReportGRGlobal_definst As GReport.GRGlobal = New GReport.GRGlobal
    Friend GUIGeskiGUIGlobal_definst As GUIGeski.GUIGlobal = New GUIGeski.GUIGlobal
    Friend GGPLApplication_definst As GPLApplication.GGPLApplication = New GPLApplication.GGPLApplication
End Module
