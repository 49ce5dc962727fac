' Exposes a batch endpoint that feeds media plan release records into the EDI import of type
' MediaPlanRelease. POST and PUT run the same steps. The request's "array" must hold 1 to 100
' items. addMediaPlanFields reshapes each item into an action plus a details list of spot link
' IDs, and one shared EDI instance in parent-child mode processes it. Each item gets its own
' success or error entry, so one failing item does not stop the rest of the batch.
#Region " Imports "

Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Framework

#End Region

Namespace WJAPP.API

    Public Class MediaPlanRelease : Inherits APIBase

#Region "Constructor"

        Public Sub New(path As String)
            MyBase.New()
            Me.path = path

        End Sub

#End Region

#Region " HTTP Methods "

        Public Overrides Sub deleteHandler()

        End Sub

        Public Overrides Sub getHandler()

        End Sub

        Public Overrides Sub postHandler()
            log("Inside post handler", context.Request.HttpMethod)
            ' One EDI instance, bound to the caller's company and user keys, serves every item in
            ' the batch.
            Dim edi As New EDI(EDI.ImportType.MediaPlanRelease, companyKey, userKey)
            Dim postResult As New ASObject
            Dim itemData As New ASObject
            Dim payload As New ASObject
            Dim resultMediaPlanReleaseKey As Long = 0
            Dim resultMediaPlanReleaseNumber As Long = 0

            ' Whole-batch gate: more than 100 items is rejected with code -900 and HTTP 429, and
            ' an empty array with -901 and HTTP 400. In both cases no item is processed; for
            ' example, 101 items give a single -900 error and nothing is imported.
            If parms("array").Length > 100 Then
                postResult.Clear()
                postResult.Add("error", responseErrors("-900", "mediaplanvoucher"))
                appendError(postResult)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            ElseIf parms("array").Length = 0 Then
                postResult.Clear()
                postResult.Add("error", responseErrors("-901", "mediaplanvoucher"))
                appendError(postResult)
                setupResponse(context, StatusCodes.BAD_REQUEST)
            Else

                For Each item In parms("array")
                    ' Each item gets fresh result objects, so an entry appended for one item
                    ' carries no keys left over from the previous one.
                    postResult = New ASObject
                    payload = New ASObject
                    itemData = New ASObject
                    resultMediaPlanReleaseKey = 0

                    addMediaPlanFields(itemData, item)

                    ' Parent-child mode is set before every ProcessData call, so it holds for each
                    ' item.
                    edi.parentChildMode = True
                    payload = edi.ProcessData(itemData, True)

                    If payload.ContainsKey("errors") Then
                        Dim errorType As String = ""
                        ' The error type comes from the first entry of the errors list. If that
                        ' lookup throws, for instance because the list is empty or has no
                        ' errorType, the default mediaplanVoucher is used instead.
                        Try
                            errorType = payload("errors")(0)("errorType")
                        Catch ex As Exception
                            errorType = "mediaplanVoucher"
                        End Try
                        postResult.Add("error", responseErrors(payload, errorType, StatusCodes.BAD_REQUEST))
                        appendError(postResult)
                    Else
                        ' On success the original request item is echoed back, not the reshaped
                        ' itemData.
                        postResult.Add("data", item)
                        appendSuccess(postResult)
                    End If

                Next
            End If
        End Sub

        ''' <summary>
        ''' Builds the import record from the isImport flag, Action taken from action, and a details
        ''' array with one new object per source detail holding only its SpotLinkID. When src has no
        ''' details key, the record still gets an empty details array.
        ''' </summary>
        Private Sub addMediaPlanFields(dest As ASObject, src As ASObject)

            dest("isImport") = isImport

            Dim spotLinks As New ArrayList
            Dim item As New ASObject

            addField(dest, src, "Action", "action")

            If src.ContainsKey("details") Then
                For Each sourceSpotLink As ASObject In src("details")
                    item = New ASObject
                    addField(item, sourceSpotLink, "SpotLinkID", "spotLinkID")
                    spotLinks.Add(item)
                Next
            End If
            dest.Add("details", spotLinks.ToArray)
        End Sub

        ''' <summary>
        ''' Runs the same gate, reshaping and per-item EDI processing as postHandler, so PUT and
        ''' POST give the same results for the same body.
        ''' </summary>
        Public Overrides Sub putHandler()

            log("Inside put Handler", context.Request.HttpMethod)
            Dim edi As New EDI(EDI.ImportType.MediaPlanRelease, companyKey, userKey)
            Dim postResult As New ASObject
            Dim itemData As New ASObject
            Dim payload As New ASObject
            Dim resultMediaPlanReleaseKey As Long = 0
            Dim resultMediaPlanReleaseNumber As Long = 0

            If parms("array").Length > 100 Then
                postResult.Clear()
                postResult.Add("error", responseErrors("-900", "mediaplanvoucher"))
                appendError(postResult)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            ElseIf parms("array").Length = 0 Then
                postResult.Clear()
                postResult.Add("error", responseErrors("-901", "mediaplanvoucher"))
                appendError(postResult)
                setupResponse(context, StatusCodes.BAD_REQUEST)
            Else

                For Each item In parms("array")
                    postResult = New ASObject
                    payload = New ASObject
                    itemData = New ASObject
                    resultMediaPlanReleaseKey = 0

                    addMediaPlanFields(itemData, item)

                    edi.parentChildMode = True
                    payload = edi.ProcessData(itemData, True)

                    If payload.ContainsKey("errors") Then
                        Dim errorType As String = ""
                        Try
                            errorType = payload("errors")(0)("errorType")
                        Catch ex As Exception
                            errorType = "mediaplanVoucher"
                        End Try
                        postResult.Add("error", responseErrors(payload, errorType, StatusCodes.BAD_REQUEST))
                        appendError(postResult)
                    Else
                        postResult.Add("data", item)
                        appendSuccess(postResult)
                    End If
                Next
            End If

        End Sub

#End Region

    End Class

End Namespace
