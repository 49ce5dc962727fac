' Prints a project request. Page_Load checks access to the request named by k and loads its
' header. It joins the file names of the request's attachments into listOfAttachments and loads
' its spec sheets into specList for the markup.
Imports MELVOTRO.u
Imports MELVOTRO.f

Namespace WJAPP.HTMLToPDFReports
    Public Class project_request
        Inherits WJAPP.Framework.HTMLToPDFReportBase

        Protected headerRow As com.TheSilentGroup.Fluorine.ASObject
        Protected specList As Array
        Protected listOfAttachments As String = ""
        Protected printFormat As Boolean = False


        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

            If Not initRequest(True) Then setResponseAccessDenied()

            Dim requestKey As Long = u.OverrideBlank(QS("k", False), 0, "")
            If Not checkAccess("tRequest", requestKey, "", True, False, False, "") Then setResponseAccessDenied()
            printFormat = u.OverrideBlank(io("PrintFormat"), False, "")

            d.RemoveParameters(False)
            d.AddParameter("@RequestKey", requestKey, 0, 0)
            headerRow = d.ExecuteASObject("sptRequestGet")
            If headerRow Is Nothing Then responseEnd()

            d.RemoveParameters(False)
            d.AddParameter("@AssociatedEntity", "ProjectRequest", 0, 0)
            d.AddParameter("@EntityKey", requestKey, 0, 0)
            Dim rs As ArrayList = d.ExecuteArrayList("sptAttachmentGetEntityList")
            ' File names are joined with CRLF and no trailing separator: a.pdf and b.doc give
            ' a.pdf, a line break, then b.doc.
            If Not rs Is Nothing Then
                Dim attachmentListItem As com.TheSilentGroup.Fluorine.ASObject
                For Each attachmentListItem In rs
                    If listOfAttachments.Length = 0 Then
                        listOfAttachments = u.OverrideBlank(attachmentListItem("FileName"))
                    Else
                        listOfAttachments = listOfAttachments & vbCrLf & u.OverrideBlank(attachmentListItem("FileName"))
                    End If
                Next
            End If

            d.RemoveParameters(False)
            ' The same ProjectRequest entity name used for the attachments selects this request's
            ' spec sheets.
            d.AddParameter("@Entity", "ProjectRequest", 0, 0)
            d.AddParameter("@EntityKey", requestKey, 0, 0)
            specList = d.ExecuteArrayList("sptSpecSheetGetList").ToArray

            If specList Is Nothing Then responseEnd()

        End Sub

    End Class
End Namespace
