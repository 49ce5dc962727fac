' Lists a company's project templates. getList checks the request, reads template rows of tProject
' for the current company and returns them as one table in the response. deleteData and updateData
' override the base members and return Nothing for every request.
Imports System.Data.SqlClient
Imports WJAPP.Modules.Communication
Imports MELVOTRO.Modules.Legal.Templates
Imports GALTEVIO.Framework.Classes
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Admin
Public Class ProjectTemplate
    Inherits GALTEVIO.Framework.TransactionEntryBase

    Public Overloads Function getList(ByVal request As ASObject) As ASObject
        ' If initialisation fails, the response already built is returned and no query runs.
        If Not Me.initRequest(request, True, False) Then Return response
        packageSetup(data, "", "adminCreateProject", "", "projectTemplatesList", "")
        d.RemoveParameters(False)
        d.AddParameter("@companyKey", companyKey, 0S, 0S)
        Dim sql As String = "select p.ProjectKey "
        sql += " ,p.ProjectNumber" & vbCrLf
        sql += " ,p.ProjectName" & vbCrLf
        sql += " ,pt.ProjectTypeName" & vbCrLf
        sql += " ,isnull(p.Description, '') as Description" & vbCrLf
        ' A null TemplateActive counts as active (1). The left join keeps templates that have no
        ' project type, and their ProjectTypeName is null.
        sql += " ,isnull(p.TemplateActive, 1) as Active" & vbCrLf
        sql += " from tProject p (NOLOCK)" & vbCrLf
        sql += " left outer join tProjectType pt (NOLOCK) on p.ProjectTypeKey = pt.ProjectTypeKey" & vbCrLf
        sql += " where p.CompanyKey = @companyKey"
        sql += " and p.Template = 1 "
        dt = d.ExecuteDataTable(CommandType.Text, sql)
        addTable(dt, "projectTemplateList", "")
        Return setResponse()
    End Function

    Public Overrides Function deleteData(ByVal request As ASObject) As ASObject
        Return Nothing
    End Function

    Public Overrides Function updateData(ByVal request As ASObject) As ASObject
        Return Nothing
    End Function

End Class
End Namespace
