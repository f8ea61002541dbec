<%@ WebService Language="VB" Class="GWSDTAService.GWS" %>
