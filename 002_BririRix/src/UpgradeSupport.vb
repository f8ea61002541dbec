''' <summary>
''' Holds one module-level instance of each library's global object so code across the project
''' shares them. GA is read from GAccountGAGlobal_definst while the module initialises, so that
''' field must stay declared above GA.
''' </summary>
Friend Module UpgradeSupport
	Friend BririRixGlobal_definst As New BririRixGlobal
	Friend GAccountGAGlobal_definst As New GAccount.GAGlobal
	Friend GA As GAccount.GGAccount = GAccountGAGlobal_definst.GA
	Friend GBasicGBGlobal_definst As New GBasic.GBGlobal
	Friend GDataGDGlobal_definst As New GData.GDGlobal
	Friend GGCLientGGCGlobal_definst As New GGCLient.GGCGlobal
	Friend GInvoicingGIGlobal_definst As New GInvoicing.GIGlobal
	Friend GUIGUIGlobal_definst As New GUI.GUIGlobal
	Friend GCardGCGlobal_definst As New GCard.GCGlobal
	Friend GUIGeskiGUIGlobal_definst As New GUIGeski.GUIGlobal
	Friend GSaleGSLGlobal_definst As New GSale.GSLGlobal
	Friend GSDControlGSDGlobal_definst As New GSDControl.GSDGlobal
	Friend GGPLApplication_definst As New GPLApplication.GGPLApplication
End Module
