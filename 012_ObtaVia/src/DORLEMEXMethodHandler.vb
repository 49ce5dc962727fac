' Wraps the library's WebDAV method handling with an access gate: a request is answered 403 when
' forbidden is set, passed to the wrapped original handler when process is set, and otherwise left
' untouched. The two flags are shared per-instance state that initRequest clears to False, so code
' deciding access must set them after that reset and before ProcessRequest runs. Assigning
' DORLEMEX also copies its sec into the sec field, so DORLEMEX must be assigned before sec is
' used.
Imports ITHit.WebDAV.Server
Imports ITHit.WebDAV.Server.Class1
Imports ITHit.WebDAV.Server.Paging
Imports ITHit.WebDAV.Server.ResumableUpload
Imports com.TheSilentGroup.Fluorine
Imports System.Runtime.InteropServices


Imports System.Web
Imports Aspose.Pdf

Public MustInherit Class DORLEMEXMethodHandler
    Implements IMethodHandler

    Protected m_originalHandler As IMethodHandler
    Protected u As New Utilities
    Protected sec As Security
    Protected process As Boolean
    Protected forbidden As Boolean
    Public engine As WDEngine

    Private _DORLEMEX As DORLEMEXInterface
    Public Property DORLEMEX() As DORLEMEXInterface
        Get
            Return _DORLEMEX
        End Get
        Set(ByVal value As DORLEMEXInterface)
            _DORLEMEX = value
            ' Reads back through the property getter, so assigning Nothing fails here rather than
            ' leaving sec unset.
            sec = DORLEMEX.sec
        End Set
    End Property

    Protected Sub writeMessage(ByVal message As String, Optional ByVal level As ITHit.WebDAV.Logger.LogLevel = ITHit.WebDAV.Logger.LogLevel.Debug)
        Common.writeMessage(message, DORLEMEX, level)
    End Sub

    Public WriteOnly Property OriginalHandler() As IMethodHandler
        Set(value As IMethodHandler)
            m_originalHandler = value
        End Set
    End Property

    Public Overridable Sub ProcessRequest(request As Request, response As IResponse, item As IHierarchyItem) Implements IMethodHandler.ProcessRequest
        If forbidden Then
            writeMessage("DORLEMEXMethodHandler: Forbidden")
            ' The 403 is set on the current HTTP context's response, not on the response argument,
            ' and forbidden takes priority over process.
            HttpContext.Current.Response.StatusCode = 403
        Else
            writeMessage("DORLEMEXMethodHandler: Process = " & process.ToString())
            ' With both flags False, nothing is written and the request goes to no handler.
            If process Then
                writeMessage("Item is Nothing? " & (item Is Nothing).ToString())
                ' Needs OriginalHandler to have been assigned first.
                m_originalHandler.ProcessRequest(request, response, item)
                writeMessage("ProcessRequest complete")
            End If
        End If
    End Sub

    Protected Sub initRequest()
        process = False
        forbidden = False
    End Sub

End Class
