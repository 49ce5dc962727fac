' Generates invoices for a remote request by reading the criteria, choosing one billing routine
' from its InvoiceType and passing the criteria to that routine, then returning the built
' response.
Imports MELVOTRO.Scrub
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports WJCOMMON
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Billing
    Partial Public Class MassBilling
        Inherits GALTEVIO.Framework.RemoteObjectHandler
        '-------------------------------------------------------------------------------------------------------------------------
        Function generateInvoices(ByVal request As ASObject) As ASObject
            ' When request setup fails, the current response is returned and no billing routine
            ' runs.
            If Not initRequest(request, True, False) Then Return response
            'rqst variables
            Dim criteria As ASObject = parms("criteria")
            Dim selected As Array = parms("selected")
            Dim otherSelected As Array = parms("otherSelected")

            ' "TM" is the fallback passed for a blank InvoiceType.
            Dim invoicetype As String = u.OverrideBlank(criteria("InvoiceType"), "TM")
            Select Case invoicetype
                Case "TM"
                    billTM(criteria)


                Case "Media"
                    billMedia(criteria)


                Case "Retainer"
                    billRetainer(criteria)

                Case "FF"
                    billFF(criteria)

                Case "FFClient"
                    billFFClient(criteria)

                Case "CampaignFF"
                    billFFCampaign(criteria)

                ' Any unmatched type, such as "Hourly", is billed the same way as "TM".
                Case Else
                    billTM(criteria)

            End Select


            ' The response is built only after the chosen billing routine has returned.
            Return setResponse()
        End Function



    End Class
End Namespace
