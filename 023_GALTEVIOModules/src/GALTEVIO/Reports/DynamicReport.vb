' Remote-call entry points for dynamic reports. Each method first runs InitRequest on the incoming
' ASObject and, if that fails, returns the inherited response unchanged; otherwise it hands the
' request to a new Framework.Services instance.
Imports GALTEVIO.Modules
Imports System.Runtime.Remoting
Imports com.TheSilentGroup.Fluorine

Namespace Global.GALTEVIO.Reports
	Public Class DynamicReport
		Inherits GALTEVIO.Framework.RemoteObjectHandler
		
		Public Function initDynamicReport(request As ASObject) as ASObject

			If Not InitRequest(request, True, False) Then Return response
			
			Dim oService As New Framework.Services
			Return oService.initDynamicReport(request)
			
		End Function
		
		Public Function runDynamicReport(request As ASObject) as ASObject

			If Not InitRequest(request, True, False) Then Return response
			Dim requestedReport As ObjectHandle
			
			' The reportID parameter picks the report class, which is created by name from the
			' WJRpt assembly; the ObjectHandle is passed on without being unwrapped.
			requestedReport = Activator.CreateInstance("WJRpt", "GALTEVIO.Reports.DynamicReports." & parms("reportID"))
			
			Dim oService As New Framework.Services
			Return oService.runDynamicReport(request,requestedReport)
			
		End Function
		
		Public Function saveDynamicReport(request As ASObject) as ASObject

			If Not InitRequest(request, True, False) Then Return response
			
			Dim oService As New Framework.Services
			Return oService.saveDynamicReport(request)
			
		End Function
		
		Public Function deleteDynamicReport(request As ASObject) as ASObject

			If Not InitRequest(request, True, False) Then Return response
			
			Dim oService As New Framework.Services
			Return oService.deleteDynamicReport(request)
			
		End Function
		
	End Class
End Namespace
