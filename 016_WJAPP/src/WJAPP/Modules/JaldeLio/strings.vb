' Handles remote calls: loadApp only validates the request through initRequest and returns the
' response, while loadStrings also runs sptAppStringLoad for the requested ActionID and adds any
' rows as the "list" table.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.JaldeLio

	Public Class Strings
		Inherits GALTEVIO.Framework.RemoteObjectHandler

		Public Function loadApp(ByVal request As ASObject) As ASObject
			If Not Me.initRequest(request, True, False) Then Return Me.response Else Return Me.setResponse
		End Function

		Public Function loadStrings(ByVal request As ASObject) As ASObject
			If Not Me.initRequest(request, True, False) Then Return Me.response
			d.RemoveParameters(False)
			d.AddParameter("@ActionID", u.DBValue(parms("ActionID")), 0, 0)
			Dim dt As DataTable = d.ExecuteDataTable("sptAppStringLoad")
			If d.Populated Then MyBase.addTable(dt, "list", "")
			Return Me.setResponse
		End Function

	End Class
End Namespace
