' Loads the default layouts for the request's company: a load_standard worker gets the company
' key, a DataSet read from its XML settings file and a status buffer, then loads layouts before
' layout reports.
Option Strict On
Option Explicit On

Imports System.Text
Imports System.Web.HttpContext
Imports System.Reflection.MethodInfo
Imports System.Configuration.ConfigurationManager
Imports System.Web.Mail
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Common
Imports GALTEVIO.Framework.DBSession
Imports com.TheSilentGroup.Fluorine

Namespace DataExchange

Public Class Layout
    Inherits RemoteObjectHandler

    Protected gDS As DataSet


    Public Function loadDefaultLayouts(ByVal request As ASObject) As ASObject
        ' When initRequest fails, the response it prepared is returned and nothing is loaded.
        If Not initRequest(request, True, False) Then Return response

        Dim dataSetFileName As String = u.MapPath(".")
        Dim buf As New StringBuilder

        With New DataExchange.load_standard
            .mlCompanyKey = companyKey

            Dim ds As New DataSet
            ds.ReadXml(u.EndsWith(dataSetFileName, "\") & "dataexchange\" & .msSettingsFile)
            .gDS = ds
            .msbStatus = buf
            .LoadLayouts()
            .LoadLayoutReports()

            ' A load failure is added to the error list that setResponse returns.
            If .mbLayoutError Then MyBase.appendError("An error has occurred when loading Default Layouts", "row", "", "")
        End With

        Return setResponse()

    End Function

End Class
End Namespace
