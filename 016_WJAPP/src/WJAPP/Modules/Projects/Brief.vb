' Three remote-callable functions read or write a project's creative brief through stored
' procedures, all keyed by the ProjectKey request parameter. Each first calls initRequest and, if
' that returns False, hands back the existing response without touching the database. initBrief
' and print both run sptProjectCreativeBriefGet and put the result in data("brief"). initBrief
' also calls packageSetup, but only when loaded("loaded") is false. updateBrief sends twelve
' subject and description pairs to sptProjectCreativeBriefUpdate and then records a log event.
Imports System.Web
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects
    Public Class Brief

        Inherits GALTEVIO.Framework.RemoteObjectHandler

        Function initBrief(ByVal request As ASObject) As ASObject
            If MyBase.initRequest(request, True) = False Then
                Return response
            End If

            ' packageSetup is skipped once loaded("loaded") is true, so the brief is then fetched
            ' without repeating that setup.
            If Not loaded("loaded") Then
                packageSetup(data)
            End If

            ' RemoveParameters runs before any AddParameter, so only @ProjectKey reaches the Get
            ' procedure and nothing from an earlier call on this handler is passed with it.
            d.RemoveParameters()
            d.AddParameter("@ProjectKey", parms("ProjectKey"))
            data("brief") = d.ExecuteASObject("sptProjectCreativeBriefGet")

            Return setResponse()
        End Function

        Function updateBrief(ByVal request As ASObject) As ASObject
            If MyBase.initRequest(request, True) = False Then
                Return response
            End If

            ' All twelve Subject/Description pairs are sent on every update, each wrapped in
            ' DBValue, while ProjectKey is passed as received.
            d.RemoveParameters()
            d.AddParameter("@ProjectKey", parms("ProjectKey"))
            d.AddParameter("@Subject1", DBValue(parms("Subject1")))
            d.AddParameter("@Description1", DBValue(parms("Description1")))
            d.AddParameter("@Subject2", DBValue(parms("Subject2")))
            d.AddParameter("@Description2", DBValue(parms("Description2")))
            d.AddParameter("@Subject3", DBValue(parms("Subject3")))
            d.AddParameter("@Description3", DBValue(parms("Description3")))
            d.AddParameter("@Subject4", DBValue(parms("Subject4")))
            d.AddParameter("@Description4", DBValue(parms("Description4")))
            d.AddParameter("@Subject5", DBValue(parms("Subject5")))
            d.AddParameter("@Description5", DBValue(parms("Description5")))
            d.AddParameter("@Subject6", DBValue(parms("Subject6")))
            d.AddParameter("@Description6", DBValue(parms("Description6")))
            d.AddParameter("@Subject7", DBValue(parms("Subject7")))
            d.AddParameter("@Description7", DBValue(parms("Description7")))
            d.AddParameter("@Subject8", DBValue(parms("Subject8")))
            d.AddParameter("@Description8", DBValue(parms("Description8")))
            d.AddParameter("@Subject9", DBValue(parms("Subject9")))
            d.AddParameter("@Description9", DBValue(parms("Description9")))
            d.AddParameter("@Subject10", DBValue(parms("Subject10")))
            d.AddParameter("@Description10", DBValue(parms("Description10")))
            d.AddParameter("@Subject11", DBValue(parms("Subject11")))
            d.AddParameter("@Description11", DBValue(parms("Description11")))
            d.AddParameter("@Subject12", DBValue(parms("Subject12")))
            d.AddParameter("@Description12", DBValue(parms("Description12")))
            d.ExecNonQuery("sptProjectCreativeBriefUpdate")

            ' LogEvent is given the project key twice, an "Update" action, a fixed "Creative Brief
            ' Updated" text and the ProjectNumber request parameter. It runs only after
            ' ExecNonQuery returns without throwing.
            f.LogEvent(userKey, "Project", parms("ProjectKey"), "Update", parms("ProjectKey"), "Creative Brief Updated", parms("ProjectNumber"))

            Return setResponse()
        End Function

        ''' <summary>
        ''' print does the same fetch as initBrief but never calls packageSetup, so data("brief")
        ''' has the same shape in both.
        ''' </summary>
        Function print(ByVal request As ASObject) As ASObject
            If MyBase.initRequest(request, True) = False Then
                Return response
            End If

            d.RemoveParameters()
            d.AddParameter("@ProjectKey", parms("ProjectKey"))
            data("brief") = d.ExecuteASObject("sptProjectCreativeBriefGet")

            Return setResponse()
        End Function

    End Class
End Namespace
