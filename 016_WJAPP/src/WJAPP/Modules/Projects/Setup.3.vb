' Serves project setup data to a remote client. Each public getter calls initRequest, reads its
' inputs from parms, runs a stored procedure or text query through the shared db object, and adds
' the results to the response with addTable or the data collection before returning setResponse().
' When initRequest returns False, the getter returns response as it is and runs no query. Every
' query first clears db's parameters so that values from an earlier call do not carry over.
Imports System.Web.HttpContext
Imports WJ = GALTEVIO.Framework
Imports Fl = com.TheSilentGroup.Fluorine
Imports System.Net.Mail
Imports System.Web.Mail
Imports System.Data.SqlDbType
Imports Aspose.Pdf

Imports ComponentSpace.SAML2
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports Aspose.Pdf.Generator
Imports Aspose.Pdf.Text
Imports Aspose.Pdf.Facades

Namespace WJAPP.Modules.Projects
Partial Public Class Setup
    Inherits WJ.RemoteObjectHandler
    Implements WJ.IValidation

#Region "project"

#Region "core functions"



#End Region

#Region "getter functions"

    ''' <summary>
    ''' Returns two tables: the project's role services for the company, and GL company access rows
    ''' for the user keys passed in "users". ShowAllServices comes from the request, but
    ''' IncludeProjectServices is always 0.
    ''' </summary>
    Function getProjectRoleServices(ByVal request As Fl.ASObject) As Fl.ASObject
        Dim projectKey As Long
        Dim rolesToSearch As String
        Dim dtProjectRoleServices As DataTable
        Dim dtUserGLServices As DataTable
        If initRequest(request, True, False) Then
            projectKey = u.OverrideBlank(parms("projectKey"), 0L, "")
            rolesToSearch = parms("users")

            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", companyKey, 0, 0)
            db.AddParameter("@ProjectKey", projectKey, 0, 0)
            db.AddParameter("@ShowAllServices", u.OverrideBlank(parms("showAllServices"), 0L, ""), 0, 0)
            db.AddParameter("@IncludeProjectServices", 0L, 0, 0)
            dtProjectRoleServices = db.ExecuteDataTable("sptProjectGetRoleServices")
            ' Every row gets Index "1" and Label "Other Services", so the client sees all of these
            ' services under one group.
            dtProjectRoleServices.Columns.Add("Index")
            dtProjectRoleServices.Columns.Add("Label")
            For Each dr As Object In dtProjectRoleServices.Rows
                dr("Index") = "1"
                dr("Label") = "Other Services"
            Next
            addTable(dtProjectRoleServices, "projectRoleServices", "")

            ' The first procedure's parameters are cleared before db is reused for the user
            ' lookup.
            db.RemoveParameters(False)
            db.AddParameter("@UserKeys", rolesToSearch, 0, 0)
            dtUserGLServices = db.ExecuteDataTable("sptUserGLCompanyAccessGetUsers")
            addTable(dtUserGLServices, "userGLServices", "")

            Return setResponse()
        Else
            Return response
        End If
    End Function


    ''' <summary>
    ''' Looks up a project by its number, scoped to the caller's user and company keys, and returns
    ''' it as "templateProject". A blank projectNumber is passed to the procedure as an empty
    ''' string.
    ''' </summary>
    Function getProjectInfoFromTemplate(ByVal request As Fl.ASObject) As Fl.ASObject
        Dim projectNumber As String
        Dim dt As DataTable

        If initRequest(request, True, False) Then
            projectNumber = u.OverrideBlank(parms("projectNumber"), "")

            db.RemoveParameters(False)
            db.AddParameter("@UserKey", INT, userKey)
            db.AddParameter("@CompanyKey", INT, companyKey)
            db.AddParameter("@ProjectNumber", VARCHAR, projectNumber)
            dt = db.ExecuteDataTable("sptProjectGetByNumber")

            data("templateProject") = u.getASObjectFromDataRow(dt)

            Return setResponse()
        Else
            Return response
        End If
    End Function

    Function getProjectInfo(ByVal request As Fl.ASObject) As Fl.ASObject
        Dim projectKey As Long
        Dim dt As DataTable

        If initRequest(request, True, False) Then
            ' A blank or missing projectKey falls back to 0L before it is sent as an INT
            ' parameter.
            projectKey = u.OverrideBlank(parms("projectKey"), 0L, "")

            db.RemoveParameters(False)
            db.AddParameter("@ProjectKey", INT, projectKey)
            dt = db.ExecuteDataTable("sptProjectGet")

            data("project") = u.getASObjectFromDataRow(dt)

            Return setResponse()
        Else
            Return response
        End If
    End Function

    Function getGLCompanyInfo(ByVal request As Fl.ASObject) As Fl.ASObject

        'returns the default invoice template key and GL company default layout key
        Dim glCompanyKey As Long
        Dim sql As String

        If initRequest(request, True, False) Then
            glCompanyKey = u.OverrideBlank(parms("GLCompanyKey"), 0L, "")

            ' The left outer joins keep the GL company row even when it has no invoice template or
            ' layout. In that case TemplateName and LayoutName come back null.
            sql = "select glc.InvoiceTemplateKey, it.TemplateName,glc.LayoutKey, lo.LayoutName " & vbCrLf
            sql += " from tGLCompany glc (nolock) " & vbCrLf
            sql += " left outer join tInvoiceTemplate it (nolock) on glc.InvoiceTemplateKey = it.InvoiceTemplateKey " & vbCrLf
            sql += " left outer join tLayout lo (nolock) on glc.LayoutKey = lo.LayoutKey " & vbCrLf
            sql += " where glc.GLCompanyKey = " & glCompanyKey

            data("GLCompanyInfo") = db.ExecuteASObject(CommandType.Text, sql, "")

            Return setResponse()
        Else
            Return response
        End If
    End Function

#End Region

#Region "save functions"



#End Region

#Region "helper functions"

    ''' <summary>
    ''' Counts every row that sptProjectBillingStatusGetList returns for the current company. No
    ''' filtering is applied here, so the result is simply the size of that list.
    ''' </summary>
    Private Function getActiveBillingStatusCount() As Integer

        Dim dt As DataTable

        db.RemoveParameters(False)
        db.AddParameter("@CompanyKey", companyKey, 0, 0)
        dt = db.ExecuteDataTable("sptProjectBillingStatusGetList")
        Return dt.Rows.Count

    End Function

#End Region

#End Region

End Class
End Namespace
