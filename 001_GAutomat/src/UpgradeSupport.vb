''' <summary>
''' Builds one global object per library when the module is first used and keeps only its root
''' accessor in a short Friend field, such as GSL for the pay-later connection check and GD for
''' ticket lookups.
''' </summary>
Module UpgradeSupport
    Private GBasicGBGlobal_definst As New GBasic.GBGlobal
    ''' <summary>
    ''' Each Friend field reads the private instance declared just above it; module fields
    ''' initialize in textual order, so placing a Friend line before its instance would read
    ''' Nothing.
    ''' </summary>
    Friend GB As GBasic.GGBasic = GBasicGBGlobal_definst.GB
    Private GGCLientGGCGlobal_definst As New GGCLient.GGCGlobal
    Friend GGC As GGCLient.GGGCLient = GGCLientGGCGlobal_definst.GGC
    Private GTransmissionGTGlobal_definst As New GTransmission.GTGlobal
    Friend GT As GTransmission.GGTransmission = GTransmissionGTGlobal_definst.GT
    Private GUIGUIGlobal_definst As New GUI.GUIGlobal
    Friend GU As GUI.GGUI = GUIGUIGlobal_definst.GU
    Private GGCardSystemGCSGlobal_definst As New GGCardSystem.GCSGlobal
    Friend GGCS As GGCardSystem.GGGCardSystem = GGCardSystemGCSGlobal_definst.GGCS
    Private GCardGCGlobal_definst As New GCard.GCGlobal
    Friend GC As GCard.GGCard = GCardGCGlobal_definst.GC
    Private GSaleGSLGlobal_definst As New GSale.GSLGlobal
    Friend GSL As GSale.GGSale = GSaleGSLGlobal_definst.GSL
    Private GSDControlGSDGlobal_definst As New GSDControl.GSDGlobal
    Friend GGSDC As GSDControl.GGSDControl = GSDControlGSDGlobal_definst.GGSDC
    Private GDeviceGDevGlobal_definst As New GDevice.GDevGlobal
    Friend GDev As GDevice.GGDevice = GDeviceGDevGlobal_definst.GDev
    Private GDataGDGlobal_definst As New GData.GDGlobal
    Friend GD As GData.GGData = GDataGDGlobal_definst.GD
End Module
